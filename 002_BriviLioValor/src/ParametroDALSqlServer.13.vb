' Runs a series of schema-update steps against SQL Server, one method per step, and each method
' implements a member of IParametroDAL. Every method asks ParametroDALSQL for the statement text
' of its step, wraps that text in a SqlCommand bound to the connection held by the BancoDeDados
' argument, and executes it without reading any results. The connection is the only state the
' methods share. None of them calls another, so the caller alone decides the order in which steps
' run. SQL Server errors are rethrown as ExecuteSqlException. Steps 1658 Parte2 and Parte9 instead
' discard every exception.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient


Partial Public Class ParametroDALSqlServer
    Implements IParametroDAL

    ''' <summary>
    ''' Runs step 3 of the 1655 group and sets the pattern every later method repeats: fetch text,
    ''' build command, execute, translate failures.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte3
        ' The getter has the same name as this method plus an SQL suffix. To change what a step
        ' does, edit that getter; this method only executes whatever string it returns.
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte3SQL()
        ' No parameters are added, so the command consists of the text alone. The connection must
        ' already be open, because SqlClient raises InvalidOperationException on a closed one.
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ' The rows-affected count that ExecuteNonQuery returns is ignored. A batch that
            ' touches zero rows therefore counts as success just like one that changes many.
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            ' MergeSqlEParametro receives both the command and the server error, and its string
            ' becomes the new message. The SqlException is kept as InnerException, so its error
            ' number and server messages stay reachable.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            ' Anything that is not a SqlException propagates with its own type and is not wrapped.
            ' For example, the InvalidOperationException from a closed connection reaches the
            ' caller as is.
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 4 of the 1655 group, identical in shape to step 3. Only the getter it calls differs.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte4
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte4SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            ' A caller that catches ExecuteSqlException sees only server-side failures of this
            ' step. The raw SqlException type never escapes these methods directly.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 5 of the 1655 group. If it fails, nothing here undoes what earlier steps already did to
    ''' the database.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte5
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte5SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 6 of the 1655 group. The Implements clause ties this Sub to its interface member, so
    ''' the Sub can be renamed freely as long as that clause still names the right member.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte6(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte6
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte6SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 7 of the 1655 group. BDados is declared ByRef but is never reassigned, so the caller's
    ''' reference is left as it was; only its Conexao is read.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte7(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte7
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte7SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 8 of the 1655 group. The command keeps SqlClient's default CommandTimeout of 30
    ''' seconds. A batch that runs longer ends in a SqlException, which is wrapped like any other
    ''' server error.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte8(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte8
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte8SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 9 of the 1655 group. CommandType stays at its default of Text, so the string runs as a
    ''' batch rather than as a stored-procedure name.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte9(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte9
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte9SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 10 of the 1655 group.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte10(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte10
        ' This call sits outside the Try block. An exception thrown while building the text
        ' therefore reaches the caller unwrapped.
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte10SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 11 of the 1655 group.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte11(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte11
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte11SQL()
        ' If BDados is Nothing, the NullReferenceException occurs here, before the Try block, so
        ' it is not converted into ExecuteSqlException.
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 12, the last of the 1655 group in this class. Its error handling matches the steps
    ''' before it.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte12(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte12
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte12SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 1 of the 1656 group. Steps are grouped only by method name; no code links one group to
    ''' the next.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte1
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte1SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 2 of the 1656 group. It opens no connection of its own and relies on the state BDados
    ''' already has.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte2
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte2SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 3 of the 1656 group. It builds a new SqlCommand on each call, so no command object is
    ''' reused between steps.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte3
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte3SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 4 of the 1656 group.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte4
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte4SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            ' Like the other wrapping lines, this passes the command itself so the merged message
            ' can show the text that failed.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 5, the last of the 1656 group.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte5
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte5SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 1 of the 1657 group. This group has two steps here.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1657Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1657Parte1
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1657Parte1SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 2 of the 1657 group, with the same raise-on-failure handling as its neighbours.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1657Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1657Parte2
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1657Parte2SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Step 1 of the 1658 group. It fails loudly, unlike the step right after it.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte1(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte1
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte1SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Step 2 of the 1658 group. Its catch clauses are both empty, so any failure, server-side or
    ''' not, is discarded and the method returns normally.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte2(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte2
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte2SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ' Because nothing is rethrown, a caller cannot tell whether this batch ran, partly
            ' ran, or failed. Later steps run regardless.
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Step 3 of the 1658 group. Here errors are raised again, as in the earlier groups.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte3(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte3
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte3SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 4 of the 1658 group.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte4(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte4
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte4SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 5 of the 1658 group.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte5(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte5
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte5SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 6 of the 1658 group.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte6(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte6
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte6SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 7 of the 1658 group.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte7(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte7
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte7SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 8 of the 1658 group, the last to raise before the silent step 9.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte8(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte8
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte8SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 9 of the 1658 group. Like step 2 of this group, it swallows every exception from
    ''' ExecuteNonQuery.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte9(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte9
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte9SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ' A failure here, whether a server error, a timeout or a closed connection, leaves no
            ' trace. Control simply returns to the caller.
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Step 10 of the 1658 group. Errors propagate again from this step onward.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte10(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte10
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte10SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 11 of the 1658 group.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte11(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte11
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte11SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Step 12, the last method in this class. It keeps the same wrap-or-rethrow handling as most
    ''' other steps.
    ''' </summary>
    Sub _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte12(ByRef BDados As BancoDeDados) Implements IParametroDAL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte12
        Dim strSQL As String = ParametroDALSQL._obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte12SQL()
        Dim ComandoSql As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


End Class
