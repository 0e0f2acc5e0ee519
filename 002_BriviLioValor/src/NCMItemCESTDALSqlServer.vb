' Reads and writes association rows between a CEST code and the four-part NCM key (capítulo, item,
' posição, subposição) on SQL Server, using the SqlConnection held by BancoDeDados and SQL text
' supplied by NCMItemCESTDALSQL. Lookup methods bind only the keys the caller supplied, treating
' an empty or blank CEST and -1 for any integer key as "not given", and return an open reader or a
' scalar. Write methods take a command from one of the factory functions at the end, which declare
' the parameters without values, then fill each one from the NCMItemCESTBO, turning the same
' sentinels into DBNull. The checksum methods refresh or validate a stored checksum for one row or
' for the whole table. Every SqlException is rethrown as ExecuteSqlException carrying the command
' text and parameters merged by ParaString.MergeSqlEParametro, with the original kept as the inner
' exception.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Every member is Private and exposed only through INCMItemCESTDAL, so callers must hold the
''' instance as that interface to reach any method.
''' </summary>
Public Class NCMItemCESTDALSqlServer
    Implements INCMItemCESTDAL

    ''' <summary>
    ''' Each optional key left at its default is skipped, so the statement filters only on the keys
    ''' given. Every placeholder in the text built from these same arguments needs a parameter added
    ''' below, or SQL Server rejects the batch for an undeclared variable.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdCEST As String = "", Optional CdNCMCapitulo As Integer = -1, Optional CdNCMItem As Integer = -1, Optional CdNCMPosicao As Integer = -1, Optional CdNCMSubPosicao As Integer = -1) As System.Data.Common.DbDataReader Implements INCMItemCESTDAL._consultar
        Dim textoSQL As String = NCMItemCESTDALSQL._consultarSQLSelect(CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

        Dim cmm As New SqlCommand(textoSQL, CType(BDados.Conexao, SqlConnection))

        ' Trim makes a whitespace-only code count as absent, so "   " adds no parameter. A Nothing
        ' argument would throw here instead of being treated as absent.
        If CdCEST.Trim <> "" Then
            With cmm
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        ' Only -1 means "not given"; 0 is a real key and is bound like any other value.
        If CdNCMCapitulo <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If

        If CdNCMItem <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMItem", SqlDbType.Int)
                .Parameters("@CdNCMItem").Value = CdNCMItem
            End With
        End If

        If CdNCMPosicao <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If

        If CdNCMSubPosicao <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Try
            ' The reader is returned still open on the shared connection, so the caller must close
            ' it before running another command on that connection. The connection must already be
            ' open.
            Return cmm.ExecuteReader
        Catch exc As SqlException
            ' The wrapped message includes the SQL and parameter values, which keeps the failing
            ' filter combination visible in logs.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, exc), exc)
        Catch excG As Exception
            Throw excG
        End Try
    End Function

    ''' <summary>
    ''' Same binding rules as _consultar, but every key is required, so an exact-key lookup still
    ''' goes through the -1 and blank checks and can end up less filtered if a sentinel is passed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As System.Data.Common.DbDataReader Implements INCMItemCESTDAL._obter
        Dim textoSQL As String = NCMItemCESTDALSQL._obterSQLSelect(CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

        Dim cmm As New SqlCommand(textoSQL, CType(BDados.Conexao, SqlConnection))

        If CdCEST.Trim <> "" Then
            With cmm
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        If CdNCMCapitulo <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If

        If CdNCMItem <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMItem", SqlDbType.Int)
                .Parameters("@CdNCMItem").Value = CdNCMItem
            End With
        End If

        If CdNCMPosicao <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If

        If CdNCMSubPosicao <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Try
            Return cmm.ExecuteReader
        Catch exc As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, exc), exc)
        Catch excG As Exception
            Throw excG
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. The factory declares all six parameters, and every
    ''' one is given a value here, because a parameter left with no value is not sent and the insert
    ''' would fail.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMItemCESTBO As NCMItemCESTBO) Implements INCMItemCESTDAL._incluir
        Dim cmm As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With NCMItemCESTBO
            ' In VB a Nothing string equals String.Empty, so both Nothing and "" are stored as
            ' NULL. Unlike the lookups there is no Trim, so "  " is stored as written.
            If .CdCEST <> String.Empty Then cmm.Parameters("@Cd_CEST").Value = .CdCEST Else cmm.Parameters("@Cd_CEST").Value = DBNull.Value
            ' A key of -1 becomes NULL in the column; with capítulo 84 and item -1 the row is
            ' written as (84, NULL).
            If .CdNCMCapitulo <> -1 Then cmm.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo Else cmm.Parameters("@Cd_NCMCapitulo").Value = DBNull.Value
            If .CdNCMItem <> -1 Then cmm.Parameters("@Cd_NCMItem").Value = .CdNCMItem Else cmm.Parameters("@Cd_NCMItem").Value = DBNull.Value
            If .CdNCMPosicao <> -1 Then cmm.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao Else cmm.Parameters("@Cd_NCMPosicao").Value = DBNull.Value
            If .CdNCMSubPosicao <> -1 Then cmm.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao Else cmm.Parameters("@Cd_NCMSubPosicao").Value = DBNull.Value
            ' Only a DBNull IcSincronizado is sent as NULL; any other value goes to the Bit
            ' parameter as is.
            If Not IsDBNull(.IcSincronizado) Then cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmm.Parameters("@Ic_Sincronizado").Value = DBNull.Value
        End With
        Try
            cmm.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, exc), exc)
        Catch excG As Exception
            Throw excG
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same mapping as _incluir. Which columns act as the match condition and which are
    ''' overwritten is decided by the UPDATE text from NCMItemCESTDALSQL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMItemCESTBO As NCMItemCESTBO) Implements INCMItemCESTDAL._alterar
        Dim cmm As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With NCMItemCESTBO
            If .CdCEST <> String.Empty Then cmm.Parameters("@Cd_CEST").Value = .CdCEST Else cmm.Parameters("@Cd_CEST").Value = DBNull.Value
            If .CdNCMCapitulo <> -1 Then cmm.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo Else cmm.Parameters("@Cd_NCMCapitulo").Value = DBNull.Value
            If .CdNCMItem <> -1 Then cmm.Parameters("@Cd_NCMItem").Value = .CdNCMItem Else cmm.Parameters("@Cd_NCMItem").Value = DBNull.Value
            If .CdNCMPosicao <> -1 Then cmm.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao Else cmm.Parameters("@Cd_NCMPosicao").Value = DBNull.Value
            If .CdNCMSubPosicao <> -1 Then cmm.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao Else cmm.Parameters("@Cd_NCMSubPosicao").Value = DBNull.Value
            If Not IsDBNull(.IcSincronizado) Then cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmm.Parameters("@Ic_Sincronizado").Value = DBNull.Value
        End With
        Try
            cmm.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, exc), exc)
        Catch excG As Exception
            Throw excG
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by key. Here the values are assigned with no sentinel translation, so -1 and an
    ''' empty CEST are sent as -1 and "" rather than NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) Implements INCMItemCESTDAL._excluir
        Dim cmm As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

        cmm.Parameters("@Cd_CEST").Value = CdCEST
        cmm.Parameters("@Cd_NCMCapitulo").Value = CdNCMCapitulo
        cmm.Parameters("@Cd_NCMItem").Value = CdNCMItem
        cmm.Parameters("@Cd_NCMPosicao").Value = CdNCMPosicao
        cmm.Parameters("@Cd_NCMSubPosicao").Value = CdNCMSubPosicao
        Try
            cmm.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, exc), exc)
        Catch excG As Exception
            Throw excG
        End Try
    End Sub

    ''' <summary>
    ''' Builds the existence query with the same optional-key binding as _consultar and reports
    ''' whether the scalar it returns is non-empty.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As Boolean Implements INCMItemCESTDAL._existe
        Dim textoSQL As String = NCMItemCESTDALSQL._existeSQLSelect(CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)
        Dim cmm As New SqlCommand(textoSQL, CType(BDados.Conexao, SqlConnection))
        Dim ret As String

        If CdCEST.Trim <> "" Then
            With cmm
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        If CdNCMCapitulo <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If

        If CdNCMItem <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMItem", SqlDbType.Int)
                .Parameters("@CdNCMItem").Value = CdNCMItem
            End With
        End If

        If CdNCMPosicao <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If

        If CdNCMSubPosicao <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Try
            ' The scalar is converted to String, so a numeric result such as 1 becomes "1" and
            ' counts as found.
            ret = CType(cmm.ExecuteScalar, String)

            ' When no row comes back, ExecuteScalar yields Nothing, which VB treats as equal to
            ' String.Empty, so the method returns False. A row whose first column is an empty
            ' string also gives False.
            If ret <> String.Empty Then
                Return True
            End If

            Return False
        Catch exc As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, exc), exc)
        Catch excG As Exception
            Throw excG
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value from a parameterless query as an Integer. If no row comes back, the
    ''' Nothing scalar converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INCMItemCESTDAL._consultarIdentificador
        Dim textoSQL As String = NCMItemCESTDALSQL._consultarSQLSelectIdentificador()
        Dim cmm As New SqlCommand(textoSQL, CType(BDados.Conexao, SqlConnection))

        Try
            Return CType(cmm.ExecuteScalar, Integer)
        Catch exc As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, exc), exc)
        Catch excG As Exception
            Throw excG
        End Try
    End Function

    ''' <summary>
    ''' Fetches a stored checksum for the keys given, using the same optional-key binding as the
    ''' lookups above.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As Integer Implements INCMItemCESTDAL._obterNoCheckSum
        Dim textoSQL As String = NCMItemCESTDALSQL._obterNoCheckSumSQLSelect(CdCEST, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

        Dim cmm As New SqlCommand(textoSQL, CType(BDados.Conexao, SqlConnection))

        If CdCEST.Trim <> "" Then
            With cmm
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        If CdNCMCapitulo <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If

        If CdNCMItem <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMItem", SqlDbType.Int)
                .Parameters("@CdNCMItem").Value = CdNCMItem
            End With
        End If

        If CdNCMPosicao <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If

        If CdNCMSubPosicao <> -1 Then
            With cmm
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Try
            ' The query runs twice, once for the DBNull test and again for the conversion, so it
            ' costs two round trips. A NULL result returns 0, and no row also ends as 0 because
            ' Nothing converts to 0.
            If IsDBNull(cmm.ExecuteScalar) Then
                Return 0
            Else
                Return CType(cmm.ExecuteScalar, Integer)
            End If
        Catch exc As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, exc), exc)
        Catch excG As Exception
            Throw excG
        End Try
    End Function

    ''' <summary>
    ''' Asks the database to recompute the checksum of one row. Only the five key parameters are
    ''' bound, with the same sentinel-to-NULL mapping as _incluir and no Ic_Sincronizado value.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMItemCESTBO As NCMItemCESTBO) Implements INCMItemCESTDAL._atualizarCheckSumDeRegistroPAF
        Dim cmm As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With NCMItemCESTBO
            If .CdCEST <> String.Empty Then cmm.Parameters("@Cd_CEST").Value = .CdCEST Else cmm.Parameters("@Cd_CEST").Value = DBNull.Value
            If .CdNCMCapitulo <> -1 Then cmm.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo Else cmm.Parameters("@Cd_NCMCapitulo").Value = DBNull.Value
            If .CdNCMItem <> -1 Then cmm.Parameters("@Cd_NCMItem").Value = .CdNCMItem Else cmm.Parameters("@Cd_NCMItem").Value = DBNull.Value
            If .CdNCMPosicao <> -1 Then cmm.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao Else cmm.Parameters("@Cd_NCMPosicao").Value = DBNull.Value
            If .CdNCMSubPosicao <> -1 Then cmm.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao Else cmm.Parameters("@Cd_NCMSubPosicao").Value = DBNull.Value
        End With
        Try
            cmm.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, exc), exc)
        Catch excG As Exception
            Throw excG
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the checksum for the whole table with a parameterless statement from
    ''' NCMItemCESTDALSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INCMItemCESTDAL._atualizarCheckSumDeTabelaPAF

        Dim cmm As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmm.ExecuteNonQuery()
        Catch exc As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, exc), exc)
        Catch excG As Exception
            Throw excG
        End Try
    End Sub

    ''' <summary>
    ''' The table is valid when the scalar equals 0, for example a count of mismatched rows. Any
    ''' other number returns False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INCMItemCESTDAL._validarCheckSumDeTabelaPAF
        Dim textoSQL As String = NCMItemCESTDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmm As New SqlCommand(textoSQL, CType(BDados.Conexao, SqlConnection))
        Dim devolve As Boolean = False
        Try
            ' The comparison is late-bound on an Object. A Nothing scalar, meaning no row,
            ' compares equal to 0 and so returns True.
            If cmm.ExecuteScalar = 0 Then
                devolve = True
            End If

            Return devolve
        Catch exc As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, exc), exc)
        Catch excG As Exception
            Throw excG
        End Try
    End Function

    ''' <summary>
    ''' Checks one row's checksum. Unlike the other write paths, it declares its five key parameters
    ''' inline instead of using a factory, then maps sentinels to NULL the same way.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMItemCESTBO As NCMItemCESTBO) As Boolean Implements INCMItemCESTDAL._validarCheckSumDeRegistroPAF
        Dim textoSQL As String = NCMItemCESTDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmm As New SqlCommand(textoSQL, CType(BDados.Conexao, SqlConnection))
        Dim devolve As Boolean

        ' For an input VarChar, the size of 7 truncates longer CEST values before they are sent.
        ' The size on Int parameters has no effect, and the source-column names matter only when a
        ' data adapter uses the command.
        cmm.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
        cmm.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        cmm.Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
        cmm.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        cmm.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")

        With NCMItemCESTBO
            If .CdCEST <> String.Empty Then cmm.Parameters("@Cd_CEST").Value = .CdCEST Else cmm.Parameters("@Cd_CEST").Value = DBNull.Value
            If .CdNCMCapitulo <> -1 Then cmm.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo Else cmm.Parameters("@Cd_NCMCapitulo").Value = DBNull.Value
            If .CdNCMItem <> -1 Then cmm.Parameters("@Cd_NCMItem").Value = .CdNCMItem Else cmm.Parameters("@Cd_NCMItem").Value = DBNull.Value
            If .CdNCMPosicao <> -1 Then cmm.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao Else cmm.Parameters("@Cd_NCMPosicao").Value = DBNull.Value
            If .CdNCMSubPosicao <> -1 Then cmm.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao Else cmm.Parameters("@Cd_NCMSubPosicao").Value = DBNull.Value
        End With

        Try
            ' As in the table check, 0 or no row gives True. devolve starts at its default False,
            ' so any other value returns False.
            If cmm.ExecuteScalar = 0 Then
                devolve = True
            End If

            Return devolve
        Catch exc As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, exc), exc)
        Catch excG As Exception
            Throw excG
        End Try
    End Function
    ''' <summary>
    ''' Returns an INSERT command whose six parameters are declared but have no values. _incluir
    ''' must assign every one, using DBNull for absent values, before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim textoSQL As String = NCMItemCESTDALSQL._consultarSQLInsert()
        Dim cmm As New SqlCommand(textoSQL, CType(conexao, SqlConnection))

        cmm.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
        cmm.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        cmm.Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
        cmm.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        cmm.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
        ' Size 6 is ignored for a Bit parameter; only the type matters.
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Return cmm
    End Function

    ''' <summary>
    ''' Same parameter layout as the insert factory, paired with the UPDATE text. Any parameter name
    ''' change must be made here and in _alterar together.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim textoSQL As String = NCMItemCESTDALSQL._consultarSQLUpdate()
        Dim cmm As New SqlCommand(textoSQL, CType(conexao, SqlConnection))

        cmm.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
        cmm.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        cmm.Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
        cmm.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        cmm.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Return cmm
    End Function

    ''' <summary>
    ''' Declares the five key parameters for the DELETE. _excluir assigns their values after this
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdCEST As String, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As DbCommand
        Dim textoSQL As String = NCMItemCESTDALSQL._consultarSQLDelete()
        Dim cmm As New SqlCommand(textoSQL, CType(conexao, SqlConnection))

        cmm.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
        cmm.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        cmm.Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
        cmm.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        cmm.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
        Return cmm
    End Function

    ''' <summary>
    ''' Declares the five key parameters for the single-row checksum update.
    ''' _atualizarCheckSumDeRegistroPAF fills them in.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim textoSQL As String = NCMItemCESTDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmm As New SqlCommand(textoSQL, CType(conexao, SqlConnection))

        cmm.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
        cmm.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        cmm.Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
        cmm.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        cmm.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
        Return cmm
    End Function

    ''' <summary>
    ''' The table-wide checksum statement takes no parameters, so the command is returned as built.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim textoSQL As String = NCMItemCESTDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmm As New SqlCommand(textoSQL, CType(conexao, SqlConnection))
        Return cmm
    End Function

End Class
