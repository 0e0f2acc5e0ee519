' Runs SQL Server reads, writes and checksum checks for rows keyed by a CEST code plus NCM
' chapter, position and subposition, implementing INCMSubPosicaoCESTDAL. The SQL text comes from
' NCMSubPosicaoCESTDALSQL, and this class binds parameters and executes the commands on
' BDados.Conexao. Query methods bind a filter only when its argument is not the sentinel (-1, or a
' blank CEST). Write methods take a command with a fixed parameter set from a private factory,
' fill every value and turn sentinels into DBNull. Each SqlException raised during execution is
' rethrown as ExecuteSqlException, with text built by MergeSqlEParametro and the original as inner
' exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class NCMSubPosicaoCESTDALSqlServer
    Implements INCMSubPosicaoCESTDAL

    Private Overloads Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCEST As String = "", Optional ByVal CdNCMCapitulo As Integer = -1, Optional ByVal CdNCMPosicao As Integer = -1, Optional ByVal CdNCMSubPosicao As Integer = -1) As System.Data.Common.DbDataReader Implements INCMSubPosicaoCESTDAL._consultar
        Dim consultaSQL As String = NCMSubPosicaoCESTDALSQL._consultarSQLSelect(CdCEST, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)
        Dim cmdSQLServer As New SqlCommand(consultaSQL, BDados.Conexao)
        ' Trim makes a whitespace-only CEST count as absent, so no @CdCEST is bound for it. CdCEST
        ' must not be Nothing, since Trim is called on it.
        If Not CdCEST.Trim() = "" Then
            With cmdSQLServer
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters.Item("@CdCEST").Value = CdCEST
            End With
        End If
        ' -1 is the "not supplied" sentinel; 0 or any other integer is bound as a real filter
        ' value.
        If Not CdNCMCapitulo = -1 Then
            With cmdSQLServer
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters.Item("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If Not CdNCMPosicao = -1 Then
            With cmdSQLServer
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters.Item("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        If Not CdNCMSubPosicao = -1 Then
            With cmdSQLServer
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters.Item("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If
        ' On a SQL error, the command text and its parameter values are merged into the message of
        ' the new exception, and the SqlException is kept as its inner exception.
        Try
            Return cmdSQLServer.ExecuteReader()
        Catch ex As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSQLServer, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds parameters the same way as _consultar but uses the text from _obterSQLSelect. The four
    ''' keys are required ByRef arguments with no defaults, yet -1 or a blank CEST still leaves out
    ''' the matching parameter.
    ''' </summary>
    Private Overloads Function _obter(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As System.Data.Common.DbDataReader Implements INCMSubPosicaoCESTDAL._obter
        Dim consultaSQL As String = NCMSubPosicaoCESTDALSQL._obterSQLSelect(CdCEST, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)
        Dim cmdSQLServer As New SqlCommand(consultaSQL, BDados.Conexao)
        If Not CdCEST.Trim() = "" Then
            With cmdSQLServer
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters.Item("@CdCEST").Value = CdCEST
            End With
        End If
        If Not CdNCMCapitulo = -1 Then
            With cmdSQLServer
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters.Item("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If Not CdNCMPosicao = -1 Then
            With cmdSQLServer
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters.Item("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        If Not CdNCMSubPosicao = -1 Then
            With cmdSQLServer
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters.Item("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If
        Try
            Return cmdSQLServer.ExecuteReader()
        Catch ex As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSQLServer, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMSubPosicaoCESTBO As NCMSubPosicaoCESTBO) Implements INCMSubPosicaoCESTDAL._incluir
        Dim cmdNCMSubPosicaoCESTInserir As System.Data.Common.DbCommand
        cmdNCMSubPosicaoCESTInserir = _consultarComandoIncluir(BDados.Conexao)
        With NCMSubPosicaoCESTBO
            ' Unlike the query methods, no Trim is applied here, so a whitespace CEST is stored as
            ' given. In VB, Nothing compares equal to String.Empty, so a Nothing CdCEST is also
            ' sent as NULL.
            If Not .CdCEST = String.Empty Then
                cmdNCMSubPosicaoCESTInserir.Parameters.Item("@Cd_CEST").Value = .CdCEST
            Else
                cmdNCMSubPosicaoCESTInserir.Parameters.Item("@Cd_CEST").Value = Convert.DBNull
            End If
            If Not .CdNCMCapitulo = -1 Then
                cmdNCMSubPosicaoCESTInserir.Parameters.Item("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                cmdNCMSubPosicaoCESTInserir.Parameters.Item("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If
            If Not .CdNCMPosicao = -1 Then
                cmdNCMSubPosicaoCESTInserir.Parameters.Item("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                cmdNCMSubPosicaoCESTInserir.Parameters.Item("@Cd_NCMPosicao").Value = Convert.DBNull
            End If
            If Not .CdNCMSubPosicao = -1 Then
                cmdNCMSubPosicaoCESTInserir.Parameters.Item("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            Else
                cmdNCMSubPosicaoCESTInserir.Parameters.Item("@Cd_NCMSubPosicao").Value = Convert.DBNull
            End If
            ' The sync flag is passed through as NULL only when the property holds DBNull.
            ' Otherwise its value is bound to the bit parameter.
            If Not IsDBNull(.IcSincronizado) Then
                cmdNCMSubPosicaoCESTInserir.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdNCMSubPosicaoCESTInserir.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        ' The affected-row count from ExecuteNonQuery is discarded, so an insert that touches no
        ' rows is not reported to the caller.
        Try
            cmdNCMSubPosicaoCESTInserir.ExecuteNonQuery()


        Catch ex As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdNCMSubPosicaoCESTInserir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills the update command with the same mapping as _incluir: each key and the sync flag are
    ''' bound, and sentinels become DBNull. Which columns the statement sets and which it matches on
    ''' is decided by the text from _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMSubPosicaoCESTBO As NCMSubPosicaoCESTBO) Implements INCMSubPosicaoCESTDAL._alterar
        Dim cmdNCMSubPosicaoCESTAlterar As System.Data.Common.DbCommand
        cmdNCMSubPosicaoCESTAlterar = _consultarComandoAtualizar(BDados.Conexao)
        With NCMSubPosicaoCESTBO
            If Not .CdCEST = String.Empty Then
                cmdNCMSubPosicaoCESTAlterar.Parameters.Item("@Cd_CEST").Value = .CdCEST
            Else
                cmdNCMSubPosicaoCESTAlterar.Parameters.Item("@Cd_CEST").Value = Convert.DBNull
            End If
            If Not .CdNCMCapitulo = -1 Then
                cmdNCMSubPosicaoCESTAlterar.Parameters.Item("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                cmdNCMSubPosicaoCESTAlterar.Parameters.Item("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If
            If Not .CdNCMPosicao = -1 Then
                cmdNCMSubPosicaoCESTAlterar.Parameters.Item("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                cmdNCMSubPosicaoCESTAlterar.Parameters.Item("@Cd_NCMPosicao").Value = Convert.DBNull
            End If
            If Not .CdNCMSubPosicao = -1 Then
                cmdNCMSubPosicaoCESTAlterar.Parameters.Item("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            Else
                cmdNCMSubPosicaoCESTAlterar.Parameters.Item("@Cd_NCMSubPosicao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdNCMSubPosicaoCESTAlterar.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdNCMSubPosicaoCESTAlterar.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected-row count is discarded, so an update that matches no row finishes
            ' without error.
            cmdNCMSubPosicaoCESTAlterar.ExecuteNonQuery()


        Catch ex As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdNCMSubPosicaoCESTAlterar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds all four keys without any sentinel check, so -1 or "" are sent as literal key values
    ''' instead of NULL or an omitted filter.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) Implements INCMSubPosicaoCESTDAL._excluir
        Dim cmdNCMSubPosicaoCESTExcluir As System.Data.Common.DbCommand

        ' The key arguments handed to the factory are not read there. The values are assigned by
        ' the With block below.
        cmdNCMSubPosicaoCESTExcluir = _consultarComandoExcluir(BDados.Conexao, CdCEST, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)
        With cmdNCMSubPosicaoCESTExcluir
            .Parameters.Item("@Cd_CEST").Value = CdCEST
            .Parameters.Item("@Cd_NCMCapitulo").Value = CdNCMCapitulo
            .Parameters.Item("@Cd_NCMPosicao").Value = CdNCMPosicao
            .Parameters.Item("@Cd_NCMSubPosicao").Value = CdNCMSubPosicao
        End With
        Try
            cmdNCMSubPosicaoCESTExcluir.ExecuteNonQuery()


        Catch ex As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdNCMSubPosicaoCESTExcluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds the supplied filters like _consultar and runs the text from _existeSQLSelect as a
    ''' scalar query. The first column of the first row is converted to a String, and any non-empty
    ''' result means the row exists.
    ''' </summary>
    Private Overloads Function _existe(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As Boolean Implements INCMSubPosicaoCESTDAL._existe
        Dim ConsultaSQL As String = NCMSubPosicaoCESTDALSQL._existeSQLSelect(CdCEST, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)
        Dim cmdSQLServer As SqlCommand = New SqlCommand(ConsultaSQL, BDados.Conexao)
        If Not CdCEST.Trim() = "" Then
            With cmdSQLServer
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters.Item("@CdCEST").Value = CdCEST
            End With
        End If
        If Not CdNCMCapitulo = -1 Then
            With cmdSQLServer
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters.Item("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If Not CdNCMPosicao = -1 Then
            With cmdSQLServer
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters.Item("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        If Not CdNCMSubPosicao = -1 Then
            With cmdSQLServer
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters.Item("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Dim strcheckExist As String
        Try
            ' When no row matches, ExecuteScalar returns Nothing, and in VB Nothing <>
            ' String.Empty is False, so the method returns False. A scalar of 1 becomes "1" and
            ' gives True.
            strcheckExist = cmdSQLServer.ExecuteScalar()
            If strcheckExist <> String.Empty Then

                Return True
            Else

                Return False
            End If


        Catch ex As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSQLServer, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the parameterless text from _consultarSQLSelectIdentificador and converts the scalar to
    ''' Integer implicitly. A Nothing result (no row) converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INCMSubPosicaoCESTDAL._consultarIdentificador
        Dim consultaSQL = NCMSubPosicaoCESTDALSQL._consultarSQLSelectIdentificador()
        Dim cmdSQLServer As SqlCommand = New SqlCommand(consultaSQL, BDados.Conexao)
        Try

            Return cmdSQLServer.ExecuteScalar()
        Catch ex As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSQLServer, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds the supplied filters like _consultar, then reads the stored checksum as a scalar, with
    ''' a NULL value reported as 0.
    ''' </summary>
    Private Overloads Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As Integer Implements INCMSubPosicaoCESTDAL._obterNoCheckSum
        Dim ConsultaSQL = NCMSubPosicaoCESTDALSQL._obterNoCheckSumSQLSelect(CdCEST, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)
        Dim cmdSQLServer As New SqlCommand(ConsultaSQL, BDados.Conexao)
        If Not CdCEST.Trim() = "" Then
            With cmdSQLServer
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters.Item("@CdCEST").Value = CdCEST
            End With
        End If
        If Not CdNCMCapitulo = -1 Then
            With cmdSQLServer
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters.Item("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If Not CdNCMPosicao = -1 Then
            With cmdSQLServer
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters.Item("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        If Not CdNCMSubPosicao = -1 Then
            With cmdSQLServer
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters.Item("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If
        Try
            ' The query is executed once to test for DBNull and a second time to fetch the value
            ' returned. If no row matches, the scalar is Nothing rather than DBNull, so the second
            ' call runs and Nothing converts to 0.
            If IsDBNull(cmdSQLServer.ExecuteScalar()) Then
                Return 0
            Else
                Return cmdSQLServer.ExecuteScalar()
            End If
        Catch ex As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSQLServer, ex), ex)
        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the four key parameters of the record checksum command, with sentinels sent as DBNull,
    ''' and runs the text from _selectUpDateCheckSumDeRegistroPAFSQL. The sync flag takes no part in
    ''' it.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubPosicaoCESTBO As NCMSubPosicaoCESTBO) Implements INCMSubPosicaoCESTDAL._atualizarCheckSumDeRegistroPAF
        Dim cmdNCMSubPosicaoCESTAtualizarCkSum As System.Data.Common.DbCommand
        cmdNCMSubPosicaoCESTAtualizarCkSum = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With NCMSubPosicaoCESTBO
            If Not .CdCEST = String.Empty Then
                cmdNCMSubPosicaoCESTAtualizarCkSum.Parameters.Item("@Cd_CEST").Value = .CdCEST
            Else
                cmdNCMSubPosicaoCESTAtualizarCkSum.Parameters.Item("@Cd_CEST").Value = Convert.DBNull
            End If
            If Not .CdNCMCapitulo = -1 Then
                cmdNCMSubPosicaoCESTAtualizarCkSum.Parameters.Item("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                cmdNCMSubPosicaoCESTAtualizarCkSum.Parameters.Item("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If
            If Not .CdNCMPosicao = -1 Then
                cmdNCMSubPosicaoCESTAtualizarCkSum.Parameters.Item("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                cmdNCMSubPosicaoCESTAtualizarCkSum.Parameters.Item("@Cd_NCMPosicao").Value = Convert.DBNull
            End If
            If Not .CdNCMSubPosicao = -1 Then
                cmdNCMSubPosicaoCESTAtualizarCkSum.Parameters.Item("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            Else
                cmdNCMSubPosicaoCESTAtualizarCkSum.Parameters.Item("@Cd_NCMSubPosicao").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected-row count is discarded, so keys that match no row leave nothing updated
            ' and raise no error.
            cmdNCMSubPosicaoCESTAtualizarCkSum.ExecuteNonQuery()

        Catch ex As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdNCMSubPosicaoCESTAtualizarCkSum, ex), ex)
        Catch ex As Exception

            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update from _selectUpDateCheckSumDeTabelaPAFSQL, which takes no
    ''' parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INCMSubPosicaoCESTDAL._atualizarCheckSumDeTabelaPAF
        Dim cmdNCMSubPosicaoCESTAtualizarCkSum As System.Data.Common.DbCommand
        cmdNCMSubPosicaoCESTAtualizarCkSum = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmdNCMSubPosicaoCESTAtualizarCkSum.ExecuteNonQuery()

        Catch ex As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdNCMSubPosicaoCESTAtualizarCkSum, ex), ex)
        Catch ex As Exception

            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table checksum validation query and returns True only when the scalar equals 0. Any
    ''' other count, such as 3, leaves achou False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INCMSubPosicaoCESTDAL._validarCheckSumDeTabelaPAF
        Dim ConsultaSQL = NCMSubPosicaoCESTDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmdSQLServer As SqlCommand = New SqlCommand(ConsultaSQL, BDados.Conexao)
        Dim achou As Boolean = False
        Try
            ' The Object result is compared with 0 through late binding, so the scalar must be
            ' numeric or convertible to a number.
            If cmdSQLServer.ExecuteScalar() = 0 Then
                achou = True
            End If

            Return achou
        Catch ex As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSQLServer, ex), ex)
        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks one record's checksum and returns True only when the scalar is 0. Unlike the write
    ''' methods, a sentinel key here leaves out its parameter instead of binding NULL.
    ''' </summary>
    Private Overloads Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubPosicaoCESTBO As NCMSubPosicaoCESTBO) As Boolean Implements INCMSubPosicaoCESTDAL._validarCheckSumDeRegistroPAF
        Dim ConsultaSQL = NCMSubPosicaoCESTDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmdSQLServer As SqlCommand = New SqlCommand(ConsultaSQL, BDados.Conexao)
        Dim achou As Boolean
        With NCMSubPosicaoCESTBO
            If Not .CdCEST = String.Empty Then
                ' These names use underscores (@Cd_CEST), unlike the @CdCEST style of the query
                ' methods, so they must match the text from
                ' _selectValidarCheckSumDeRegistroPAFSQL.
                cmdSQLServer.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST").Value = .CdCEST
            End If
            If Not .CdNCMCapitulo = -1 Then
                cmdSQLServer.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo").Value = .CdNCMCapitulo
            End If
            If Not .CdNCMPosicao = -1 Then
                cmdSQLServer.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao").Value = .CdNCMPosicao
            End If
            If Not .CdNCMSubPosicao = -1 Then
                cmdSQLServer.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            End If
        End With
        Try
            ' achou starts as False by default, so any non-zero scalar returns False.
            If cmdSQLServer.ExecuteScalar() = 0 Then
                achou = True
            End If

            Return achou
        Catch ex As SqlException

            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSQLServer, ex), ex)
        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares the five insert parameters with type, size and source column but no values, so the
    ''' caller must set every one before executing. _incluir does this for all five.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim consultaSQL = NCMSubPosicaoCESTDALSQL._consultarSQLInsert()
        Dim cmdInserir As SqlCommand = New SqlCommand(consultaSQL, conexao)
        With cmdInserir
            ' Size 7 caps the CEST value sent for this VarChar parameter, so longer strings are
            ' cut to seven characters. The size given for the Int and Bit parameters has no effect
            ' on those fixed-size types.
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
            .Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
            .Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
            .Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return cmdInserir
    End Function

    ''' <summary>
    ''' Builds the same five-parameter set as the insert command, so _alterar can use the same
    ''' assignment code as _incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim consultaSQL = NCMSubPosicaoCESTDALSQL._consultarSQLUpdate()
        Dim cmdAtualizar As SqlCommand = New SqlCommand(consultaSQL, conexao)
        With cmdAtualizar
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
            .Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
            .Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
            .Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return cmdAtualizar
    End Function

    ''' <summary>
    ''' Declares only the four key parameters, with no sync flag. The key arguments are not read
    ''' here, and _excluir sets the values after the call.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdCEST As String, ByRef CdNCMCapitulo As Int32, ByRef CdNCMPosicao As Int32, ByRef CdNCMSubPosicao As Int32) As System.Data.Common.DbCommand
        Dim consultaSQL = NCMSubPosicaoCESTDALSQL._consultarSQLDelete()
        Dim cmdExcluir As SqlCommand = New SqlCommand(consultaSQL, conexao)
        With cmdExcluir
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
            .Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
            .Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
            .Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
        End With
        Return cmdExcluir
    End Function

    ''' <summary>
    ''' Declares the four key parameters for the record checksum update, to be filled by
    ''' _atualizarCheckSumDeRegistroPAF.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim consultaSQL = NCMSubPosicaoCESTDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmdAtualizar As SqlCommand = New SqlCommand(consultaSQL, conexao)
        With cmdAtualizar
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
            .Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
            .Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
            .Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
        End With
        Return cmdAtualizar
    End Function

    ''' <summary>
    ''' Returns the table-wide checksum command with no parameters, since its SQL needs none.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim consultaSQL = NCMSubPosicaoCESTDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlCommand(consultaSQL, conexao)
    End Function

End Class
