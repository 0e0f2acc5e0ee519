' Gives SQL Server data access for IPonVenDAL records. Each method gets its SQL text from
' PonVenDALSQL, wraps it in a SqlCommand on the connection held by BancoDeDados, binds parameters,
' and runs it as a reader, scalar or non-query. Lookups bind a parameter only for a nonzero code
' or a nonblank name, so the SQL builder and this class must agree on which placeholders appear.
' Writes take prebuilt commands from the private factory methods at the end and fill in values,
' turning zero codes into DBNull. Each execution rethrows a SqlException as ExecuteSqlException
' and passes other exceptions through.
Imports System.Data
Imports System.Data.SqlClient
''' <summary>
''' Holds no state of its own; each call works only on the connection passed in through BDados, so
''' opening and closing that connection is the caller's job.
''' </summary>
Public Class PonVenDALSqlServer
    Implements IPonVenDAL
#Region " consultar "
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCaixa As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdPonVen As Int32 = 0, Optional ByVal NmPonVen As String = "") As Common.DbDataReader Implements IPonVenDAL._consultar
        ' Monta o SQLCommand
        Dim strSQLSelect As String
        strSQLSelect = PonVenDALSQL._consultarSQLSelect(CdCaixa, CdPessoaUsuaria, CdPonVen, NmPonVen)
        ' ExecuteReader needs BDados.Conexao to be open already, because nothing here opens it.
        Dim cmmSelect As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)

        ' Set valor do parametro
        If CdCaixa <> 0 Then
            With cmmSelect
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        ' Set valor do parametro
        If CdPessoaUsuaria <> 0 Then
            With cmmSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Set valor do parametro
        If CdPonVen <> 0 Then
            With cmmSelect
                .Parameters.Add("@CdPonVen", SqlDbType.Int)
                .Parameters("@CdPonVen").Value = CdPonVen
            End With
        End If
        ' Set valor do parametro
        If NmPonVen.Trim <> "" Then
            With cmmSelect
                ' VarChar is added without a size, so the provider takes the size from the length
                ' of the value assigned.
                .Parameters.Add("@NmPonVen", SqlDbType.VarChar)
                .Parameters("@NmPonVen").Value = NmPonVen
            End With
        End If

        ' Executa e retorna o DataReader
        Try
            ' The reader is returned still open, and the caller must read it and close it. Unless
            ' multiple active result sets are enabled, the same connection cannot run another
            ' command until then.
            Return cmmSelect.ExecuteReader()
            ' ********************************************************************************************************************
        Catch eSqlException As SqlException
            ' Wraps the database error in ExecuteSqlException, with a message built by
            ' MergeSqlEParametro from the failing command and the error. The SqlException is kept
            ' as the inner exception so callers can still inspect its number and details.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmSelect, eSqlException), eSqlException)
            ' ********************************************************************************************************************
        Catch e As Exception
            ' Any other failure, such as an InvalidOperationException from a closed connection,
            ' goes back to the caller as the same exception object.
            Throw e
            ' ********************************************************************************************************************
        End Try
    End Function
#End Region
#Region " obter "
    ''' <summary>
    ''' Looks up records by the pair of codes, with the same conditional binding as _consultar: a
    ''' zero code leaves its placeholder out of both the SQL text and the parameters. The ByRef
    ''' codes are only read, so callers' variables are never changed, and the open reader belongs to
    ''' the caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdPonVen As Int32) As Common.DbDataReader Implements IPonVenDAL._obter
        ' Monta o SQLCommand
        Dim strSQLSelect As String
        strSQLSelect = PonVenDALSQL._obterSQLSelect(CdPessoaUsuaria, CdPonVen)
        Dim cmmSelect As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)

        ' Set valor do parametro
        If CdPessoaUsuaria <> 0 Then
            With cmmSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Set valor do parametro
        If CdPonVen <> 0 Then
            With cmmSelect
                .Parameters.Add("@CdPonVen", SqlDbType.Int)
                .Parameters("@CdPonVen").Value = CdPonVen
            End With
        End If

        ' Executa e retorna o DataReader
        Try
            Return cmmSelect.ExecuteReader()
            ' ********************************************************************************************************************
        Catch eSqlException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmSelect, eSqlException), eSqlException)
            ' ********************************************************************************************************************
        Catch e As Exception
            Throw e
            ' ********************************************************************************************************************
        End Try
    End Function
#End Region
#Region " incluir "
    ''' <summary>
    ''' Inserts the values of PonVenBO. It takes a fresh command with all five parameters already
    ''' declared, copies each BO value in, then executes. Zero codes become DBNull, so a BO with
    ''' CdCaixa=0 inserts a NULL Cd_Caixa rather than 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef PonVenBO As PonVenBO) Implements IPonVenDAL._incluir
        Dim cmmSQLInsert As Common.DbCommand

        ' Monta SQLCommand
        cmmSQLInsert = Me._consultarComandoIncluir(BDados.Conexao)
        ' Inclui parametro
        With PonVenBO
            If .CdCaixa <> 0 Then
                ' Codes use 0 as their no-value marker, so a real code of 0 can never be written;
                ' it always arrives as NULL.
                cmmSQLInsert.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmmSQLInsert.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmmSQLInsert.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmmSQLInsert.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdPonVen <> 0 Then
                cmmSQLInsert.Parameters("@Cd_PonVen").Value = .CdPonVen
            Else
                cmmSQLInsert.Parameters("@Cd_PonVen").Value = Convert.DBNull
            End If
            ' IcSincronizado is tested with IsDBNull rather than against zero, so False is stored
            ' as bit 0 and only a DBNull value is stored as NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmmSQLInsert.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmmSQLInsert.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' Only a Nothing name maps to NULL; an empty string is written as an empty string.
            If Not .NmPonVen Is Nothing Then
                cmmSQLInsert.Parameters("@Nm_PonVen").Value = .NmPonVen
            Else
                cmmSQLInsert.Parameters("@Nm_PonVen").Value = Convert.DBNull
            End If
        End With
        Try
            ' The row count returned by ExecuteNonQuery is discarded, so success here means only
            ' that SQL Server raised no error.
            cmmSQLInsert.ExecuteNonQuery()
            ' ********************************************************************************************************************
        Catch eSqlException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmSQLInsert, eSqlException), eSqlException)
            ' ********************************************************************************************************************
        Catch e As Exception
            Throw e
            ' ********************************************************************************************************************
        End Try
    End Sub
#End Region
#Region " alterar "
    ''' <summary>
    ''' Applies the same value mapping as _incluir to the update command, with zero codes and a
    ''' Nothing name sent as DBNull. Which columns are matched and which are changed is decided only
    ''' by the text from PonVenDALSQL._consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef PonVenBO As PonVenBO) Implements IPonVenDAL._alterar
        Dim cmmUpdate As Common.DbCommand

        cmmUpdate = Me._consultarComandoAtualizar(BDados.Conexao)
        ' Atualiza parametro
        With PonVenBO
            If .CdCaixa <> 0 Then
                cmmUpdate.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmmUpdate.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmmUpdate.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmmUpdate.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdPonVen <> 0 Then
                cmmUpdate.Parameters("@Cd_PonVen").Value = .CdPonVen
            Else
                cmmUpdate.Parameters("@Cd_PonVen").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmmUpdate.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmmUpdate.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmPonVen Is Nothing Then
                cmmUpdate.Parameters("@Nm_PonVen").Value = .NmPonVen
            Else
                cmmUpdate.Parameters("@Nm_PonVen").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected row count is discarded, so an update that matches no row finishes
            ' without any signal to the caller.
            cmmUpdate.ExecuteNonQuery()
            ' ********************************************************************************************************************
        Catch eSqlException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmUpdate, eSqlException), eSqlException)
            ' ********************************************************************************************************************
        Catch e As Exception
            Throw e
            ' ********************************************************************************************************************
        End Try
    End Sub
#End Region
#Region " excluir "
    ''' <summary>
    ''' Deletes by the two codes. Unlike the insert and update paths, the codes are sent exactly as
    ''' given, so a zero is sent as 0 and not as DBNull.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdPonVen As Int32) Implements IPonVenDAL._excluir
        Dim cmmDelete As Common.DbCommand

        ' The factory only declares the two parameters, so their values must be set, as done just
        ' below, before the command runs.
        cmmDelete = Me._consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdPonVen)
        ' Atualiza parametro
        With cmmDelete
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_PonVen").Value = CdPonVen
        End With
        Try
            cmmDelete.ExecuteNonQuery()
            ' ********************************************************************************************************************
        Catch eSqlException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmDelete, eSqlException), eSqlException)
            ' ********************************************************************************************************************
        Catch e As Exception
            Throw e
            ' ********************************************************************************************************************
        End Try
    End Sub
#End Region
#Region " existe "
    ''' <summary>
    ''' Reports whether the query for the two codes returns a non-empty first value, binding each
    ''' nonzero code as in _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdPonVen As Int32) As Boolean Implements IPonVenDAL._existe
        ' Monta o SQLCommand
        Dim strSQLSelect As String
        strSQLSelect = PonVenDALSQL._existeSQLSelect(CdPessoaUsuaria, CdPonVen)
        Dim cmmSelect As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)
        ' Set valor do parametro
        If CdPessoaUsuaria <> 0 Then
            With cmmSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Set valor do parametro
        If CdPonVen <> 0 Then
            With cmmSelect
                .Parameters.Add("@CdPonVen", SqlDbType.Int)
                .Parameters("@CdPonVen").Value = CdPonVen
            End With
        End If
        Dim strRetornoObtido As String
        ' Executa e verifica o retorno
        Try
            ' The scalar is assigned to a String. With no rows ExecuteScalar yields Nothing, and
            ' VB string comparison treats Nothing as equal to String.Empty, so the result is
            ' False; a first value such as 7 becomes "7" and gives True.
            strRetornoObtido = cmmSelect.ExecuteScalar()
            If strRetornoObtido <> String.Empty Then
                Return True
            Else
                Return False
            End If
            ' ********************************************************************************************************************
        Catch eSqlException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmSelect, eSqlException), eSqlException)
            ' ********************************************************************************************************************
        Catch e As Exception
            Throw e
            ' ********************************************************************************************************************
        End Try
    End Function
#End Region
#Region " consultarIdentificador "
    ''' <summary>
    ''' Returns the single scalar of a parameterless query converted to Integer, so the value
    ''' depends only on the text from _consultarSQLSelectIdentificador. If the query returns no
    ''' rows, CType turns the Nothing scalar into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IPonVenDAL._consultarIdentificador
        ' Monta o SQLCommand
        Dim strSQLSelect As String
        strSQLSelect = PonVenDALSQL._consultarSQLSelectIdentificador()
        Dim cmmSelect As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)
        Try
            Return CType(cmmSelect.ExecuteScalar(), Integer)
            ' ********************************************************************************************************************
        Catch eSqlException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmSelect, eSqlException), eSqlException)
            ' ********************************************************************************************************************
        Catch e As Exception
            Throw e
            ' ********************************************************************************************************************
        End Try
    End Function
#End Region
#Region " CheckSum "
    ''' <summary>
    ''' Obter Numero de CheckSum
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdPonVen"></param>
    ''' <remarks></remarks>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdPonVen As Int32) As Integer Implements IPonVenDAL._obterNoCheckSum
        ' Monta o SQLCommand
        Dim strSQLSelect As String
        ' Reads one integer for the two codes, binding nonzero codes the same way as _obter, and
        ' returns 0 when the database yields DBNull.
        strSQLSelect = PonVenDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdPonVen)
        Dim cmmSelect As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)
        ' Set valor do parametro
        If CdPessoaUsuaria <> 0 Then
            With cmmSelect
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Set valor do parametro
        If CdPonVen <> 0 Then
            With cmmSelect
                .Parameters.Add("@CdPonVen", SqlDbType.Int)
                .Parameters("@CdPonVen").Value = CdPonVen
            End With
        End If
        ' Executa e retorna o valor
        Try
            ' The query runs twice, once to test for DBNull and again to read the value, so there
            ' are two round trips and both must see the same data for the result to match the
            ' test.
            If IsDBNull(cmmSelect.ExecuteScalar()) Then
                Return 0
            Else
                Return CType(cmmSelect.ExecuteScalar(), Integer)
            End If
            ' ********************************************************************************************************************
        Catch eSqlException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmSelect, eSqlException), eSqlException)
            ' ********************************************************************************************************************
        Catch e As Exception
            Throw e
            ' ********************************************************************************************************************
        End Try
    End Function

    ''' <summary>
    ''' Atualizar Numero de CheckSum
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="PonVenBO"></param>
    ''' <remarks></remarks>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PonVenBO As PonVenBO) Implements IPonVenDAL._atualizarCheckSumDeRegistroPAF
        ' Runs the per-record update from _obterComandoCheckSumDeRegistroPAF for the BO's two
        ' codes. Only CdPessoaUsuaria and CdPonVen are read from PonVenBO.
        Dim cmmUpdate As Common.DbCommand
        cmmUpdate = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With PonVenBO
            ' Zero codes become DBNull, following the same convention as the insert and update
            ' paths.
            If .CdPessoaUsuaria <> 0 Then
                cmmUpdate.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmmUpdate.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdPonVen <> 0 Then
                cmmUpdate.Parameters("@Cd_PonVen").Value = .CdPonVen
            Else
                cmmUpdate.Parameters("@Cd_PonVen").Value = Convert.DBNull
            End If
        End With
        ' Executa
        Try
            cmmUpdate.ExecuteNonQuery()
            ' ********************************************************************************************************************
        Catch eSqlException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmUpdate, eSqlException), eSqlException)
            ' ********************************************************************************************************************
        Catch e As Exception
            Throw e
            ' ********************************************************************************************************************
        End Try
    End Sub
    ''' <summary>
    ''' Atualizar Numero de CheckSum
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <remarks></remarks>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IPonVenDAL._atualizarCheckSumDeTabelaPAF
        ' Runs the table-wide command, which takes no parameters, so what it touches is decided
        ' only by the SQL text from _selectUpDateCheckSumDeTabelaPAFSQL.
        Dim cmmUpdate As Common.DbCommand
        cmmUpdate = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        ' Executa
        Try
            cmmUpdate.ExecuteNonQuery()
            ' ********************************************************************************************************************
        Catch eSqlException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmUpdate, eSqlException), eSqlException)
            ' ********************************************************************************************************************
        Catch e As Exception
            Throw e
            ' ********************************************************************************************************************
        End Try
    End Sub
    ''' <summary>
    ''' Validar Numero de CheckSum
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <remarks></remarks>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IPonVenDAL._validarCheckSumDeTabelaPAF
        ' Monta o SQLCommand
        Dim strSQLSelect As String
        ' Returns True only when the scalar equals 0; any other value gives False. The comparison
        ' is late-bound on the Object that ExecuteScalar returns.
        strSQLSelect = PonVenDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmmSelect As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)
        ' Retorno da funcao
        Dim boRetorno As Boolean = False
        ' Executa e verifica o retorno
        Try
            ' boRetorno starts as False, so a nonzero scalar falls through and returns False.
            If cmmSelect.ExecuteScalar() = 0 Then
                boRetorno = True
            End If
            Return boRetorno
            ' ********************************************************************************************************************
        Catch eSqlException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmSelect, eSqlException), eSqlException)
            ' ********************************************************************************************************************
        Catch e As Exception
            Throw e
            ' ********************************************************************************************************************
        End Try
    End Function
    ''' <summary>
    ''' Validar Numero de CheckSum
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="PonVenBO"></param>
    ''' <remarks></remarks>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PonVenBO As PonVenBO) As Boolean Implements IPonVenDAL._validarCheckSumDeRegistroPAF
        ' Monta o SQLCommand
        Dim strSQLSelect As String
        ' Uses the same zero test as _validarCheckSumDeTabelaPAF, scoped to the two codes of one
        ' BO.
        strSQLSelect = PonVenDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmmSelect As New SqlClient.SqlCommand(strSQLSelect, BDados.Conexao)
        ' Cria os parametros
        cmmSelect.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Both parameters are always declared here, and a zero code is sent as DBNull, unlike the
        ' lookups above that leave the parameter out for a zero code.
        cmmSelect.Parameters.Add("@Cd_PonVen", SqlDbType.Int, 10, "Cd_PonVen")
        With PonVenBO
            If .CdPessoaUsuaria <> 0 Then
                cmmSelect.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmmSelect.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdPonVen <> 0 Then
                cmmSelect.Parameters("@Cd_PonVen").Value = .CdPonVen
            Else
                cmmSelect.Parameters("@Cd_PonVen").Value = Convert.DBNull
            End If
        End With
        ' Retorno da funcao
        Dim boRetorno As Boolean
        ' Executa e verifica o retorno
        Try
            ' boRetorno has no explicit initial value, but a Boolean defaults to False, so a
            ' nonzero scalar returns False.
            If cmmSelect.ExecuteScalar() = 0 Then
                boRetorno = True
            End If
            Return boRetorno
            ' ********************************************************************************************************************
        Catch eSqlException As SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmmSelect, eSqlException), eSqlException)
            ' ********************************************************************************************************************
        Catch e As Exception
            Throw e
            ' ********************************************************************************************************************
        End Try
    End Function
#End Region
#Region " ConsultarComando "
    ''' <summary>
    ''' Builds the insert command on the given connection with all five parameters declared but
    ''' holding no value, and _incluir fills every one before executing. A parameter added here must
    ''' also be set there. The fourth argument, the source column, matters only for DataAdapter row
    ''' mapping, since values are assigned directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQLInsert As String
        strSQLInsert = PonVenDALSQL._consultarSQLInsert()
        Dim cmmSQLInsert As New SqlClient.SqlCommand(strSQLInsert, conexao)

        ' Adiciona parametro
        cmmSQLInsert.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")

        cmmSQLInsert.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        cmmSQLInsert.Parameters.Add("@Cd_PonVen", SqlDbType.Int, 10, "Cd_PonVen")

        ' Size 6 has no effect on a Bit parameter, because the provider ignores Size for
        ' fixed-length types such as Bit and Int.
        cmmSQLInsert.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        ' Size 30 caps the text sent for Nm_PonVen, so a longer name is cut to its first 30
        ' characters instead of raising an error.
        cmmSQLInsert.Parameters.Add("@Nm_PonVen", SqlDbType.VarChar, 30, "Nm_PonVen")

        Return cmmSQLInsert
    End Function
    ''' <summary>
    ''' Mirrors _consultarComandoIncluir for the update text, with the same parameter names, types
    ''' and sizes, so _alterar can fill it with the same mapping as the insert.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strSQLUpdate As String
        strSQLUpdate = PonVenDALSQL._consultarSQLUpdate()
        Dim cmmSQLUpdate As New SqlClient.SqlCommand(strSQLUpdate, conexao)

        ' Adiciona parametro
        cmmSQLUpdate.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")

        cmmSQLUpdate.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        cmmSQLUpdate.Parameters.Add("@Cd_PonVen", SqlDbType.Int, 10, "Cd_PonVen")

        cmmSQLUpdate.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        cmmSQLUpdate.Parameters.Add("@Nm_PonVen", SqlDbType.VarChar, 30, "Nm_PonVen")

        Return cmmSQLUpdate
    End Function
    ''' <summary>
    ''' Declares only the two code parameters with no values, and _excluir assigns those values
    ''' after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef CdPonVen As Int32) As Common.DbCommand
        Dim strSQLDelete As String
        strSQLDelete = PonVenDALSQL._consultarSQLDelete()
        Dim cmmSQLDelete As New SqlClient.SqlCommand(strSQLDelete, conexao)

        ' Cria os parametros
        cmmSQLDelete.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmmSQLDelete.Parameters.Add("@Cd_PonVen", SqlDbType.Int, 10, "Cd_PonVen")
        Return cmmSQLDelete
    End Function
    ''' <summary>
    ''' Obter Comando de CheckSum
    ''' </summary>
    ''' <param name="conexao"></param>
    ''' <remarks></remarks>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' Builds the per-record update command with the two code parameters, which
        ' _atualizarCheckSumDeRegistroPAF fills, sending DBNull for zero codes.
        Dim strSQL As String
        strSQL = PonVenDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmmSQL As New SqlClient.SqlCommand(strSQL, conexao)
        ' Cria os parametros
        cmmSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmmSQL.Parameters.Add("@Cd_PonVen", SqlDbType.Int, 10, "Cd_PonVen")
        Return cmmSQL
    End Function
    ''' <summary>
    ''' Obter Comando de CheckSum
    ''' </summary>
    ''' <param name="conexao"></param>
    ''' <remarks></remarks>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' Declares no parameters, matching the table-wide command that
        ' _atualizarCheckSumDeTabelaPAF runs as returned.
        Dim strSQL As String
        strSQL = PonVenDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmmSQL As New SqlClient.SqlCommand(strSQL, conexao)
        Return cmmSQL
    End Function
#End Region
End Class
