' Reads and writes SQL Server rows that pair an automation pump code, a user person code and a
' card identifier string, along with a register position number. Each method takes a BancoDeDados
' and runs one command on its open connection, using SQL text from
' MapeamentoIdentificacaoRFIDAutomacaoDALSQL. Query methods treat 0 and blank strings as "not
' supplied" and add only the matching named parameters, while insert and update send those values
' as database NULL. SQL Server errors are rethrown as ExecuteSqlException with message text built
' from the failing command. Every interface member is implemented as Private, so callers reach the
' class through IMapeamentoIdentificacaoRFIDAutomacaoDAL.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports System.Data.Common

''' <summary>
''' Because the interface members are private, callers need an
''' IMapeamentoIdentificacaoRFIDAutomacaoDAL reference. Only
''' _limparTodasNoPosicaoRegistroNoMapeamento can also be called directly, as a Friend.
''' </summary>
Public Class MapeamentoIdentificacaoRFIDAutomacaoDALSqlServer

    Implements IMapeamentoIdentificacaoRFIDAutomacaoDAL

#Region "Métodos _ Públicos Gerados "
    ''' <summary>
    ''' Returns an open reader over the rows the generated SELECT yields for the given filters. All
    ''' three filters are optional, and 0 or a blank string means that filter is absent. The caller
    ''' owns the reader and must close it, because a SqlConnection without MARS cannot run another
    ''' command while a reader is open.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                Optional CdAutomacaoBomba As Integer = 0,
                                Optional CdPessoaUsuaria As Integer = 0,
                                Optional DsIdentificadorCartao As String = "") As DbDataReader Implements IMapeamentoIdentificacaoRFIDAutomacaoDAL._consultar

        ' The builder receives the same three values, so the conditional parameter additions below
        ' must stay in step with the placeholders it writes into the SQL text.
        Dim SQLComando As String = MapeamentoIdentificacaoRFIDAutomacaoDALSQL._consultarSQLSelect(
                                                                               CdAutomacaoBomba,
                                                                               CdPessoaUsuaria,
                                                                               DsIdentificadorCartao)
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        ' 0 means "no filter". For example, CdAutomacaoBomba = 0 adds no @CdAutomacaoBomba
        ' parameter at all. Query parameters are named without underscores, unlike those of the
        ' insert, update and delete commands.
        If CdAutomacaoBomba <> 0 Then
            With Comando
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If


        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Blank or whitespace-only text counts as absent, but a present value is sent untrimmed.
        ' The argument must not be Nothing, since Trim is called on it; callers pass an empty
        ' string instead.
        If DsIdentificadorCartao.Trim <> "" Then
            With Comando
                .Parameters.Add("@DsIdentificadorCartao", SqlDbType.VarChar)
                .Parameters("@DsIdentificadorCartao").Value = DsIdentificadorCartao
            End With
        End If

        Try
            Return Comando.ExecuteReader()
        Catch ex As SqlClient.SqlException
            ' Wraps the SQL Server error in ExecuteSqlException, with text that
            ' ParaString.MergeSqlEParametro builds from the command and the error, and keeps the
            ' original as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception

            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Uses the same presence rules as _consultar, but takes required arguments and gets its SQL
    ''' from _obterSQLSelect. The returned reader likewise holds the connection until the caller
    ''' closes it.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                                         ByRef CdAutomacaoBomba As Integer,
                                         ByRef CdPessoaUsuaria As Integer,
                                         ByRef DsIdentificadorCartao As String) As DbDataReader Implements IMapeamentoIdentificacaoRFIDAutomacaoDAL._obter

        Dim SQLComando As String = MapeamentoIdentificacaoRFIDAutomacaoDALSQL._obterSQLSelect(
                                                                                CdAutomacaoBomba,
                                                                            CdPessoaUsuaria,
                                                                            DsIdentificadorCartao)
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        If CdAutomacaoBomba <> 0 Then
            With Comando
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If


        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsIdentificadorCartao.Trim <> "" Then
            With Comando
                .Parameters.Add("@DsIdentificadorCartao", SqlDbType.VarChar)
                .Parameters("@DsIdentificadorCartao").Value = DsIdentificadorCartao
            End With
        End If

        Try
            Return Comando.ExecuteReader()
        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception

            Throw ex
        End Try

    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados,
                                  ByRef MapeamentoIdentificacaoRFIDAutomacaoBO As MapeamentoIdentificacaoRFIDAutomacaoBO) Implements IMapeamentoIdentificacaoRFIDAutomacaoDAL._incluir

        Dim Comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With MapeamentoIdentificacaoRFIDAutomacaoBO

            ' Here 0 is written as database NULL rather than skipped. A BO with CdAutomacaoBomba =
            ' 0 stores NULL in that column, so a literal 0 is never stored by this method.
            If .CdAutomacaoBomba <> 0 Then
                Comando.Parameters("@Cd_AutomacaoBomba").Value = .CdAutomacaoBomba
            Else
                Comando.Parameters("@Cd_AutomacaoBomba").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' VB compares Nothing as equal to String.Empty, so both Nothing and "" become NULL.
            ' Whitespace is not trimmed here, so "  " is stored as given.
            If .DsIdentificadorCartao <> String.Empty Then
                Comando.Parameters("@Ds_IdentificadorCartao").Value = .DsIdentificadorCartao
            Else
                Comando.Parameters("@Ds_IdentificadorCartao").Value = Convert.DBNull
            End If

            ' The position is sent as NULL only when the property itself holds DBNull. Any other
            ' value is passed through unchanged.
            If Not IsDBNull(.NoPosicaoRegistro) Then
                Comando.Parameters("@No_PosicaoRegistro").Value = .NoPosicaoRegistro
            Else
                Comando.Parameters("@No_PosicaoRegistro").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected row count is discarded; only an exception signals failure.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception

            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates a mapping with the same value rules as _incluir. Which row the UPDATE text from
    ''' _consultarSQLUpdate matches depends on the four values set below.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                                  ByRef MapeamentoIdentificacaoRFIDAutomacaoBO As MapeamentoIdentificacaoRFIDAutomacaoBO) Implements IMapeamentoIdentificacaoRFIDAutomacaoDAL._alterar

        Dim Comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With MapeamentoIdentificacaoRFIDAutomacaoBO

            If .CdAutomacaoBomba <> 0 Then
                Comando.Parameters("@Cd_AutomacaoBomba").Value = .CdAutomacaoBomba
            Else
                Comando.Parameters("@Cd_AutomacaoBomba").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .DsIdentificadorCartao <> String.Empty Then
                Comando.Parameters("@Ds_IdentificadorCartao").Value = .DsIdentificadorCartao
            Else
                Comando.Parameters("@Ds_IdentificadorCartao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoPosicaoRegistro) Then
                Comando.Parameters("@No_PosicaoRegistro").Value = .NoPosicaoRegistro
            Else
                Comando.Parameters("@No_PosicaoRegistro").Value = Convert.DBNull
            End If
        End With

        Try
            ' As with the insert, the row count is discarded, so an update that matches no row
            ' completes without error.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception

            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the mapping identified by the three values. Unlike the other writes, 0 and empty
    ''' strings are sent exactly as given rather than as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                          ByRef CdAutomacaoBomba As Integer,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef DsIdentificadorCartao As String) Implements IMapeamentoIdentificacaoRFIDAutomacaoDAL._excluir

        ' The command comes back with its three parameters declared but holding no values; they
        ' are filled in on the next lines.
        Dim Comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao)

        Comando.Parameters("@Cd_AutomacaoBomba").Value = CdAutomacaoBomba
        Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Comando.Parameters("@Ds_IdentificadorCartao").Value = DsIdentificadorCartao

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception

            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Answers whether the existence query yields a non-empty scalar for the filters, which follow
    ''' the same presence rules as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                          ByRef CdAutomacaoBomba As Integer,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef DsIdentificadorCartao As String) As Boolean Implements IMapeamentoIdentificacaoRFIDAutomacaoDAL._existe

        Dim SQLComando As String = MapeamentoIdentificacaoRFIDAutomacaoDALSQL._existeSQLSelect(
                                                                CdAutomacaoBomba,
                                                                CdPessoaUsuaria,
                                                                DsIdentificadorCartao)
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        If CdAutomacaoBomba <> 0 Then
            With Comando
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If


        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsIdentificadorCartao.Trim <> "" Then
            With Comando
                .Parameters.Add("@DsIdentificadorCartao", SqlDbType.VarChar)
                .Parameters("@DsIdentificadorCartao").Value = DsIdentificadorCartao
            End With
        End If

        Dim Resultado As String

        Try
            ' The scalar is converted to String implicitly. No row gives Nothing, which VB
            ' compares as equal to String.Empty, so the method returns False. A first column of 5
            ' gives "5" and returns True.
            Resultado = Comando.ExecuteScalar()
            If Resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the single value of a parameterless query as an Integer. A result with no rows gives
    ''' Nothing, which the implicit conversion turns into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMapeamentoIdentificacaoRFIDAutomacaoDAL._consultarIdentificador
        Dim SQLComando As String = MapeamentoIdentificacaoRFIDAutomacaoDALSQL._consultarSQLSelectIdentificador
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        Try
            Return Comando.ExecuteScalar()
        Catch SqlEx As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, SqlEx), SqlEx)
        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the Integer that the _obterNoCheckSumSQLSelect query yields for the filters, with 0
    ''' when the value is NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                    ByRef CdAutomacaoBomba As Integer,
                                    ByRef CdPessoaUsuaria As Integer,
                                    ByRef DsIdentificadorCartao As String) As Integer Implements IMapeamentoIdentificacaoRFIDAutomacaoDAL._obterNoCheckSum

        Dim SQLComando As String = MapeamentoIdentificacaoRFIDAutomacaoDALSQL._obterNoCheckSumSQLSelect(
                                                                                CdAutomacaoBomba,
                                                                                CdPessoaUsuaria,
                                                                                DsIdentificadorCartao)
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        If CdAutomacaoBomba <> 0 Then
            With Comando
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If


        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsIdentificadorCartao.Trim <> "" Then
            With Comando
                .Parameters.Add("@DsIdentificadorCartao", SqlDbType.VarChar)
                .Parameters("@DsIdentificadorCartao").Value = DsIdentificadorCartao
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and again to fetch the value, each as
            ' a separate round trip. No row gives Nothing on both calls, which converts to 0.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return 0
            Else
                Return Comando.ExecuteScalar()
            End If

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception

            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Uses fixed SQL text, with no values passed to the builder, plus whichever parameters are
    ''' non-zero or non-blank. It returns the scalar as an Integer, and no row gives Nothing, which
    ''' converts to 0.
    ''' </summary>
    Private Function _verificarSeIdentificacaoEstaSalvaNaAutomacao(ByRef BDados As BancoDeDados,
                                    CdAutomacaoBomba As Integer,
                                    CdPessoaUsuaria As Integer,
                                    DsIdentificadorCartao As String) As Integer Implements IMapeamentoIdentificacaoRFIDAutomacaoDAL._verificarSeIdentificacaoEstaSalvaNaAutomacao

        Dim SQLComando As String = MapeamentoIdentificacaoRFIDAutomacaoDALSQL._verificarSeIdentificacaoEstaSalvaNaAutomacaoSQL
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        If CdAutomacaoBomba <> 0 Then
            With Comando
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If


        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsIdentificadorCartao.Trim <> "" Then
            With Comando
                .Parameters.Add("@DsIdentificadorCartao", SqlDbType.VarChar)
                .Parameters("@DsIdentificadorCartao").Value = DsIdentificadorCartao
            End With
        End If

        Dim Resultado As Integer

        Try

            Resultado = Comando.ExecuteScalar()

            Return Resultado

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the parameterless _limparTodasNoPosicaoRegistroNoMapeamentoSQL statement and discards
    ''' its row count. It is Friend so code in the same assembly can call it without going through
    ''' the interface.
    ''' </summary>
    Friend Sub _limparTodasNoPosicaoRegistroNoMapeamento(ByRef BDados As BancoDeDados)

        Dim SQLComando As String = MapeamentoIdentificacaoRFIDAutomacaoDALSQL._limparTodasNoPosicaoRegistroNoMapeamentoSQL
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' This interface entry point only forwards, so both routes run the same statement on the same
    ''' connection.
    ''' </summary>
    Private Sub _limparTodasNoPosicaoRegistroNoMapeamentoInterface(ByRef BDados As BancoDeDados) Implements IMapeamentoIdentificacaoRFIDAutomacaoDAL._limparTodasNoPosicaoRegistroNoMapeamento
        _limparTodasNoPosicaoRegistroNoMapeamento(BDados)
    End Sub

    ''' <summary>
    ''' Runs _limparNoPosicaoRegistroNoMapeamentoSQL with the non-zero and non-blank values as
    ''' parameters, under the same presence rules as the query methods.
    ''' </summary>
    Private Sub _limparNoPosicaoRegistroNoMapeamento(ByRef BDados As BancoDeDados,
                                    CdAutomacaoBomba As Integer,
                                    CdPessoaUsuaria As Integer,
                                    DsIdentificadorCartao As String) Implements IMapeamentoIdentificacaoRFIDAutomacaoDAL._limparNoPosicaoRegistroNoMapeamento

        Dim SQLComando As String = MapeamentoIdentificacaoRFIDAutomacaoDALSQL._limparNoPosicaoRegistroNoMapeamentoSQL
        Dim Comando As New SqlClient.SqlCommand(SQLComando, BDados.Conexao)

        If CdAutomacaoBomba <> 0 Then
            With Comando
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If


        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsIdentificadorCartao.Trim <> "" Then
            With Comando
                .Parameters.Add("@DsIdentificadorCartao", SqlDbType.VarChar)
                .Parameters("@DsIdentificadorCartao").Value = DsIdentificadorCartao
            End With
        End If

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "Métodos Privados de Acesso a Base de Dados"

    ''' <summary>
    ''' Builds the INSERT command with four parameters declared but unset, and _incluir fills them.
    ''' The fourth argument names a source column, which matters only to a data adapter, since
    ''' values here are assigned directly. The VarChar size limits the card identifier sent to 16
    ''' characters.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQLComando As String = MapeamentoIdentificacaoRFIDAutomacaoDALSQL._consultarSQLInsert
        Dim Comando As New SqlClient.SqlCommand(SQLComando, conexao)

        Comando.Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int, 10, "Cd_AutomacaoBomba")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ds_IdentificadorCartao", SqlDbType.VarChar, 16, "Ds_IdentificadorCartao")
        Comando.Parameters.Add("@No_PosicaoRegistro", SqlDbType.Int, 10, "No_PosicaoRegistro")

        Return Comando

    End Function

    ''' <summary>
    ''' Mirrors _consultarComandoIncluir for the UPDATE text. Keeping the same four parameter names
    ''' lets _alterar fill it with the same code as the insert.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQLComando As String = MapeamentoIdentificacaoRFIDAutomacaoDALSQL._consultarSQLUpdate
        Dim Comando As New SqlClient.SqlCommand(SQLComando, conexao)

        Comando.Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int, 10, "Cd_AutomacaoBomba")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ds_IdentificadorCartao", SqlDbType.VarChar, 16, "Ds_IdentificadorCartao")
        Comando.Parameters.Add("@No_PosicaoRegistro", SqlDbType.Int, 10, "No_PosicaoRegistro")

        Return Comando

    End Function

    ''' <summary>
    ''' Builds the DELETE command with the three key parameters and no position. _excluir assigns
    ''' their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
                                              ByRef CdAutomacaoBomba As Integer,
                                              ByRef CdPessoaUsuaria As Integer,
                                              ByRef DsIdentificadorCartao As String) As DbCommand

        Dim SQLComando As String = MapeamentoIdentificacaoRFIDAutomacaoDALSQL._consultarSQLDelete
        Dim Comando As New SqlClient.SqlCommand(SQLComando, conexao)

        Comando.Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int, 10, "Cd_AutomacaoBomba")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ds_IdentificadorCartao", SqlDbType.VarChar, 16, "Ds_IdentificadorCartao")

        Return Comando

    End Function

#End Region

End Class
