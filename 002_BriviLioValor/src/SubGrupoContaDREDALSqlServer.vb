' Reads and writes rows of the SubGrupoContaDRE table on SQL Server, and keeps per-row and
' per-table checksums for them. Each interface method takes its SQL text from
' SubGrupoContaDREDALSQL, wraps it in a SqlCommand on the connection held by BancoDeDados, binds
' parameters and runs it. Nothing here opens, closes or commits, so the connection must already be
' open and any transaction belongs to the caller. Insert, update, delete and checksum-update
' commands come from private factory methods that declare the parameter names; the calling method
' then fills the values using those exact names. An integer of 0 means "no value" in most methods:
' it is left out of filters, or written as NULL. Any SqlException is rethrown as
' ExecuteSqlException, with a message that MergeSqlEParametro builds from the command and the
' error.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient
Imports System.Transactions

''' <summary>
''' Every member is Private and tied to the interface with Implements, so callers reach them only
''' through an ISubGrupoContaDREDAL reference, not through this class type.
''' </summary>
Public Class SubGrupoContaDREDALSqlServer
    Implements ISubGrupoContaDREDAL

    '-------------------------------------------------------
    ' Método para consultar itens da tabela SubGrupoContaDRE
    ' 
#Region "_consultar"
    ''' <summary>
    ''' Returns an open reader over the matching rows, and the caller owns it and must close it.
    ''' Each filter is optional and counts as absent when it holds its default: 0 for the integers,
    ''' and a blank or whitespace-only string for the name.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoContaDRE As Int32 = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdSubGrupoContaDRE As Int32 = Nothing, Optional ByVal NmSubGrupoContaDRE As String = "") As Common.DbDataReader Implements ISubGrupoContaDREDAL._consultar

        ' The same four values go to the SQL builder and to the parameter checks below, so a
        ' filter's placeholder and its parameter should appear together. Changing the absent rule
        ' in one place means changing it in the other.
        Dim strComandoSQL = SubGrupoContaDREDALSQL._consultarSQLSelect(CdGrupoContaDRE, CdPessoaUsuaria, CdSubGrupoContaDRE, NmSubGrupoContaDRE)
        Dim cmdPesquisar As New SqlClient.SqlCommand(strComandoSQL, BDados.Conexao)

        '------------------------------------------------------------------------------------
        If Not CdGrupoContaDRE = Nothing Then
            ' For example, CdGrupoContaDRE = 7 with all other arguments left at their defaults
            ' adds only @CdGrupoContaDRE = 7. Passing 0 adds nothing, so 0 can never be used as a
            ' real filter value.
            With cmdPesquisar
                .Parameters.Add("@CdGrupoContaDRE", SqlDbType.Int)
                .Parameters("@CdGrupoContaDRE").Value = CdGrupoContaDRE
            End With
        End If

        '------------------------------------------------------------------------------------
        If Not CdPessoaUsuaria = Nothing Then
            With cmdPesquisar
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        '------------------------------------------------------------------------------------
        If Not CdSubGrupoContaDRE = Nothing Then
            With cmdPesquisar
                .Parameters.Add("@CdSubGrupoContaDRE", SqlDbType.Int)
                .Parameters("@CdSubGrupoContaDRE").Value = CdSubGrupoContaDRE
            End With
        End If

        '------------------------------------------------------------------------------------
        If Not NmSubGrupoContaDRE.Trim = "" Then
            ' The presence test uses the trimmed text, but the value is bound untrimmed, so any
            ' leading or trailing spaces reach the query as part of the name.
            With cmdPesquisar
                .Parameters.Add("@NmSubGrupoContaDRE", SqlDbType.VarChar)
                .Parameters("@NmSubGrupoContaDRE").Value = NmSubGrupoContaDRE
            End With
        End If

        'Executa o comando de consulta.
        Try
            ' ExecuteReader needs BDados.Conexao to be open, and the returned reader keeps using
            ' that connection until it is closed.
            Return cmdPesquisar.ExecuteReader()
        Catch ex As SqlClient.SqlException
            ' The original SqlException stays as InnerException, so code that catches
            ' ExecuteSqlException can still read the SQL Server error details.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdPesquisar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

    '-------------------------------------------------------
    ' Método para consultar um item único na tabela SubGrupoContaDRE
    '
#Region "_obter"
    ''' <summary>
    ''' Fetches a single row by its two-part key, using the same zero-means-absent binding as
    ''' _consultar. The returned reader must be closed by the caller. Both keys are declared ByRef
    ''' but are only read.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdSubGrupoContaDRE As Int32) As Common.DbDataReader Implements ISubGrupoContaDREDAL._obter

        Dim strComandoSQL = SubGrupoContaDREDALSQL._obterSQLSelect(CdPessoaUsuaria, CdSubGrupoContaDRE)
        Dim cmdPesquisar As New SqlClient.SqlCommand(strComandoSQL, BDados.Conexao)

        '--Específicos da tabela---------------------------------------------------
        If CdPessoaUsuaria <> Nothing Then
            With cmdPesquisar
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdSubGrupoContaDRE <> Nothing Then
            With cmdPesquisar
                .Parameters.Add("@CdSubGrupoContaDRE", SqlDbType.Int)
                .Parameters("@CdSubGrupoContaDRE").Value = CdSubGrupoContaDRE
            End With
        End If

        'Executa o comando de consulta.
        Try
            Return cmdPesquisar.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdPesquisar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
    '-------------------------------------------------------
    ' Método para executar o "INSERT" de um novo item na tabela SubGrupoContaDRE.
    '
#Region "_incluir"
    ''' <summary>
    ''' Inserts one row from the business object. An integer field of 0 is stored as NULL, not 0. A
    ''' name of Nothing becomes NULL, while an empty string is stored as an empty string. The sync
    ''' flag is sent as NULL only when it holds DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef SubGrupoContaDREBO As SubGrupoContaDREBO) Implements ISubGrupoContaDREDAL._incluir

        ' Parameters are looked up by name below, so each name used here must be one that
        ' _consultarComandoIncluir added. Looking up a missing name throws before anything is sent
        ' to the server.
        Dim cmdInserir = _consultarComandoIncluir(BDados.Conexao)
        With SubGrupoContaDREBO
            ' Example: a business object with CdGrupoContaDRE = 0 and CdSubGrupoContaDRE = 12
            ' writes NULL and 12 to those two columns.
            If .CdGrupoContaDRE <> Nothing Then
                cmdInserir.Parameters("@Cd_GrupoContaDRE").Value = .CdGrupoContaDRE
            Else
                cmdInserir.Parameters("@Cd_GrupoContaDRE").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                cmdInserir.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdInserir.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdSubGrupoContaDRE <> Nothing Then
                cmdInserir.Parameters("@Cd_SubGrupoContaDRE").Value = .CdSubGrupoContaDRE
            Else
                cmdInserir.Parameters("@Cd_SubGrupoContaDRE").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdInserir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdInserir.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmSubGrupoContaDRE Is Nothing Then
                cmdInserir.Parameters("@Nm_SubGrupoContaDRE").Value = .NmSubGrupoContaDRE
            Else
                cmdInserir.Parameters("@Nm_SubGrupoContaDRE").Value = Convert.DBNull
            End If

        End With

        'Executa o comando de consulta.
        Try
            ' The affected-row count is discarded, so only a thrown exception signals failure.
            cmdInserir.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdInserir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

    '-------------------------------------------------------
    ' Método para executar o "UPDATE" de um item na tabela SubGrupoContaDRE
    '
#Region "_alterar"
    ''' <summary>
    ''' Updates the row from the business object, mapping values the same way as _incluir. The
    ''' command's SQL decides which parameters act as the key and which as new values, so the key
    ''' fields must be filled for the intended row to match. A key that matches no row just affects
    ''' zero rows, and no error is raised.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef SubGrupoContaDREBO As SubGrupoContaDREBO) Implements ISubGrupoContaDREDAL._alterar
        Dim cmdAtualizar = _consultarComandoAtualizar(BDados.Conexao)
        With SubGrupoContaDREBO
            If .CdGrupoContaDRE <> Nothing Then
                cmdAtualizar.Parameters("@Cd_GrupoContaDRE").Value = .CdGrupoContaDRE
            Else
                cmdAtualizar.Parameters("@Cd_GrupoContaDRE").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                cmdAtualizar.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdAtualizar.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdSubGrupoContaDRE <> Nothing Then
                cmdAtualizar.Parameters("@Cd_SubGrupoContaDRE").Value = .CdSubGrupoContaDRE
            Else
                cmdAtualizar.Parameters("@Cd_SubGrupoContaDRE").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdAtualizar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdAtualizar.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmSubGrupoContaDRE Is Nothing Then
                cmdAtualizar.Parameters("@Nm_SubGrupoContaDRE").Value = .NmSubGrupoContaDRE
            Else
                cmdAtualizar.Parameters("@Nm_SubGrupoContaDRE").Value = Convert.DBNull
            End If

        End With

        'Executa o comando de atualização.
        Try
            cmdAtualizar.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdAtualizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

    '-------------------------------------------------------
    ' Método para executar o "DELETE" de um item na tabela SubGrupoContaDRE
    '
#Region "_excluir"
    ''' <summary>
    ''' Deletes one row by its two-part key. Unlike insert and update, the key values are bound as
    ''' given, so a key of 0 is sent as 0 rather than NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdSubGrupoContaDRE As Int32) Implements ISubGrupoContaDREDAL._excluir

        Dim cmdExcluir = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdSubGrupoContaDRE)
        cmdExcluir.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmdExcluir.Parameters("@Cd_SubGrupoContaDRE").Value = CdSubGrupoContaDRE

        'Executa o comando de exclusão.
        Try
            ' Deleting a key that matches nothing affects zero rows and raises no error.
            cmdExcluir.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdExcluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

    '-------------------------------------------------------
    ' Método para verificar se um item de uma determinada tabela existe.
    '
#Region "_existe"
    ''' <summary>
    ''' Reports whether the lookup query returns a value. ExecuteScalar reads the first column of
    ''' the first row, or gives Nothing when there is no row. CStr turns Nothing into an empty
    ''' string, so no row yields False and any non-empty value yields True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdSubGrupoContaDRE As Int32) As Boolean Implements ISubGrupoContaDREDAL._existe

        Dim strComandoSQL = SubGrupoContaDREDALSQL._existeSQLSelect(CdPessoaUsuaria, CdSubGrupoContaDRE)
        Dim cmdVerificarExiste As New SqlClient.SqlCommand(strComandoSQL, BDados.Conexao)

        '--Específicos da tabela---------------------------------------------------
        If CdPessoaUsuaria <> Nothing Then
            With cmdVerificarExiste
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdSubGrupoContaDRE <> Nothing Then
            With cmdVerificarExiste
                .Parameters.Add("@CdSubGrupoContaDRE", SqlDbType.Int)
                .Parameters("@CdSubGrupoContaDRE").Value = CdSubGrupoContaDRE
            End With
        End If
        Dim retorno As String

        'Executa o comando de consulta.
        Try
            retorno = CStr(cmdVerificarExiste.ExecuteScalar())

            ' A row whose first column converts to an empty string, such as a blank text value, is
            ' also reported as not existing.
            If (retorno <> String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdVerificarExiste, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region


    '-----------------------------------------------------------------------------------------
    ' Método para consultar o identificador de um item na tabela SubGrupoContaDRE.
    '
#Region "_consultarIdentificador"
    ''' <summary>
    ''' Runs a query with no parameters and converts its single value with CInt. If the query
    ''' returns no row, CInt(Nothing) gives 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements ISubGrupoContaDREDAL._consultarIdentificador
        Dim strComandoSQL = SubGrupoContaDREDALSQL._consultarSQLSelectIdentificador()
        Dim cmdConsultarIdentificador As New SqlClient.SqlCommand(strComandoSQL, BDados.Conexao)
        'Executa o comando de consulta.
        Try
            Return CInt(cmdConsultarIdentificador.ExecuteScalar())
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdConsultarIdentificador, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
    '-----------------------------------------------------------------------------------------
    ' Método para consultar o número do checksum de um item na tabela SubGrupoContaDRE
    '
#Region "_obterNoCheckSum"
    ''' <summary>
    ''' Returns the stored checksum number for one row, with the same zero-means-absent key binding
    ''' as the query methods. A DBNull result returns Nothing, which is 0 for an Int32 function, so
    ''' a NULL checksum and a checksum of 0 look the same to the caller.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdSubGrupoContaDRE As Int32) As Int32 Implements ISubGrupoContaDREDAL._obterNoCheckSum
        Dim strComandoSQL = SubGrupoContaDREDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdSubGrupoContaDRE)
        Dim cmdConsultarNoCheckSun As New SqlClient.SqlCommand(strComandoSQL, BDados.Conexao)

        '------------------------------------------------------------------------------------
        If Not CdPessoaUsuaria = Nothing Then
            With cmdConsultarNoCheckSun
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        '------------------------------------------------------------------------------------
        If Not CdSubGrupoContaDRE = Nothing Then
            With cmdConsultarNoCheckSun
                .Parameters.Add("@CdSubGrupoContaDRE", SqlDbType.Int)
                .Parameters("@CdSubGrupoContaDRE").Value = CdSubGrupoContaDRE
            End With
        End If
        'Executa o comando de consulta.
        Try
            If IsDBNull(cmdConsultarNoCheckSun.ExecuteScalar()) Then
                Return Nothing
            End If
            Return CInt(cmdConsultarNoCheckSun.ExecuteScalar())
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdConsultarNoCheckSun, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
    '------------------------------------------------------------------------------------------------
    ' atualiza o checksum de registro.
    '
#Region "_atualizarCheckSumDeRegistroPAF"
    ''' <summary>
    ''' Recalculates the checksum of the single row named by the business object's two keys. Only
    ''' those two fields are read from the object, and a key of 0 is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SubGrupoContaDREBO As SubGrupoContaDREBO) Implements ISubGrupoContaDREDAL._atualizarCheckSumDeRegistroPAF
        ' The factory declares exactly the two parameter names that are set below. Setting any
        ' other name would throw.
        Dim cmdExcuterUpDateCheckSumDeRegistro = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With SubGrupoContaDREBO
            If .CdPessoaUsuaria <> Nothing Then
                cmdExcuterUpDateCheckSumDeRegistro.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdExcuterUpDateCheckSumDeRegistro.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdSubGrupoContaDRE <> Nothing Then
                cmdExcuterUpDateCheckSumDeRegistro.Parameters("@Cd_SubGrupoContaDRE").Value = .CdSubGrupoContaDRE
            Else
                cmdExcuterUpDateCheckSumDeRegistro.Parameters("@Cd_SubGrupoContaDRE").Value = Convert.DBNull
            End If
        End With
        Try
            cmdExcuterUpDateCheckSumDeRegistro.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdExcuterUpDateCheckSumDeRegistro, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
    '------------------------------------------------------------------------------------------------
    ' atualiza o checksum de tabela do PAF.
    '
#Region "_atualizarCheckSumDeTabelaPAF"
    ''' <summary>
    ''' Refreshes the table-level checksum with a command that has no parameters, so it does not
    ''' depend on any single row's values.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ISubGrupoContaDREDAL._atualizarCheckSumDeTabelaPAF
        Dim cmdExcuterUpDateCheckSum = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmdExcuterUpDateCheckSum.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdExcuterUpDateCheckSum, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
    '------------------------------------------------------------------------------------------------
    ' Valida se o checksum no registro é igual ao da tabela
    '   
#Region "_validarCheckSumDeTabelaPAF"
    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0, and False for any other
    ''' number. For example, 0 gives True and 2 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ISubGrupoContaDREDAL._validarCheckSumDeTabelaPAF
        Dim strComandoSQL = SubGrupoContaDREDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmdVerificaCheckSum As New SqlClient.SqlCommand(strComandoSQL, BDados.Conexao)
        Dim ValCheckDeTabela As Boolean = False
        Try
            ' The comparison is between an Object and an Integer, so the scalar is converted at
            ' run time. A result that cannot be converted throws, and that exception goes out
            ' through the general catch block.
            If cmdVerificaCheckSum.ExecuteScalar() = 0 Then
                ValCheckDeTabela = True
            End If
            Return ValCheckDeTabela
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdVerificaCheckSum, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
    '------------------------------------------------------------------------------------------------
    ' Valida se o checksum no registro é igual ao da tabela
    '   
#Region "_validarCheckSumDeRegistroPAF"
    ''' <summary>
    ''' Checks one row's checksum and returns True only for a scalar of 0; any other number, such as
    ''' 1, gives False. Unlike _atualizarCheckSumDeRegistroPAF, a key of 0 is not bound at all,
    ''' rather than being sent as NULL.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SubGrupoContaDREBO As SubGrupoContaDREBO) As Boolean Implements ISubGrupoContaDREDAL._validarCheckSumDeRegistroPAF
        Dim strComandoSQL = SubGrupoContaDREDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmdValidaCheckSum As New SqlClient.SqlCommand(strComandoSQL, BDados.Conexao)
        ' ValCheckDeRegistro starts at the Boolean default of False, so only the zero branch below
        ' changes it.
        Dim ValCheckDeRegistro As Boolean
        ' These names use the underscore form of the update commands, not the @CdPessoaUsuaria
        ' style of the query methods. So the SQL from _selectValidarCheckSumDeRegistroPAFSQL must
        ' use these spellings.
        With SubGrupoContaDREBO
            If .CdPessoaUsuaria <> Nothing Then
                cmdValidaCheckSum.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = .CdPessoaUsuaria
            End If
            If .CdSubGrupoContaDRE <> Nothing Then
                cmdValidaCheckSum.Parameters.Add("@Cd_SubGrupoContaDRE", SqlDbType.Int).Value = .CdSubGrupoContaDRE
            End If
        End With
        Try
            If cmdValidaCheckSum.ExecuteScalar() = 0 Then
                ValCheckDeRegistro = True
            End If
            Return ValCheckDeRegistro
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdValidaCheckSum, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
    '-----------------------------------------------------------------------------------------
    ' Método para consultar a string de comando SQL utilizada para executar o comando
    ' responsável por incluir um item na tabela SubGrupoContaDRE
    '
#Region "_consultarComandoIncluir"
    ''' <summary>
    ''' Builds the insert command with its five parameters declared but not yet valued; _incluir
    ''' fills them. The source-column argument matters only when a data adapter uses the command,
    ''' because here values are assigned directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strComandoSQL = SubGrupoContaDREDALSQL._consultarSQLInsert
        Dim cmdIncluir_Renamed As New SqlClient.SqlCommand(strComandoSQL, conexao)
        cmdIncluir_Renamed.Parameters.Add("@Cd_GrupoContaDRE", SqlDbType.Int, 10, "Cd_GrupoContaDRE")
        cmdIncluir_Renamed.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdIncluir_Renamed.Parameters.Add("@Cd_SubGrupoContaDRE", SqlDbType.Int, 10, "Cd_SubGrupoContaDRE")
        ' The size given for Int and Bit has no effect, since those types have a fixed length.
        ' Only the 40 on the name limits what is sent, and longer strings are cut to 40
        ' characters.
        cmdIncluir_Renamed.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdIncluir_Renamed.Parameters.Add("@Nm_SubGrupoContaDRE", SqlDbType.VarChar, 40, "Nm_SubGrupoContaDRE")

        Return cmdIncluir_Renamed
    End Function
#End Region

    '-----------------------------------------------------------------------------------------
    ' Método para consultar a string de comando SQL utilizada para executar o comando
    ' responsável por atualizar um item na tabela SubGrupoContaDRE
    '
#Region "_consultarComandoAtualizar"
    ''' <summary>
    ''' Declares the same five parameters as the insert command, so _alterar can fill them with the
    ''' same mapping.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim strComandoSQL = SubGrupoContaDREDALSQL._consultarSQLUpdate
        Dim cmdAtualizar_Renamed As New SqlClient.SqlCommand(strComandoSQL, conexao)
        cmdAtualizar_Renamed.Parameters.Add("@Cd_GrupoContaDRE", SqlDbType.Int, 10, "Cd_GrupoContaDRE")
        cmdAtualizar_Renamed.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdAtualizar_Renamed.Parameters.Add("@Cd_SubGrupoContaDRE", SqlDbType.Int, 10, "Cd_SubGrupoContaDRE")
        cmdAtualizar_Renamed.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdAtualizar_Renamed.Parameters.Add("@Nm_SubGrupoContaDRE", SqlDbType.VarChar, 40, "Nm_SubGrupoContaDRE")

        Return cmdAtualizar_Renamed
    End Function
#End Region

    '-----------------------------------------------------------------------------------------
    ' Método para consultar a string de comando SQL utilizada para executar o comando
    ' responsável por excluir um item na tabela SubGrupoContaDRE
    '
#Region "_consultarComandoExcluir"
    ''' <summary>
    ''' Declares only the two key parameters. _excluir assigns the key values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef CdSubGrupoContaDRE As Int32) As Common.DbCommand
        Dim strComandoSQL = SubGrupoContaDREDALSQL._consultarSQLDelete
        Dim cmdExcluir As New SqlClient.SqlCommand(strComandoSQL, conexao)
        cmdExcluir.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdExcluir.Parameters.Add("@Cd_SubGrupoContaDRE", SqlDbType.Int, 10, "Cd_SubGrupoContaDRE")

        Return cmdExcluir
    End Function
#End Region

#Region "_ComandoSelectCheckSumDeRegistro"
    '------------------------------------------------------------------------------------------------------------------------
    ' Método para consultar o Comando Select utilizado para atualizar o CheckSum de registro
    '
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' Declares the two key parameters that _atualizarCheckSumDeRegistroPAF fills from the
        ' business object.
        Dim sqlNoCheckSumDeRegistro = SubGrupoContaDREDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmdNoCheckSumDeRegistro As New SqlClient.SqlCommand(sqlNoCheckSumDeRegistro, conexao)
        cmdNoCheckSumDeRegistro.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdNoCheckSumDeRegistro.Parameters.Add("@Cd_SubGrupoContaDRE", SqlDbType.Int, 10, "Cd_SubGrupoContaDRE")
        Return cmdNoCheckSumDeRegistro
    End Function
#End Region
#Region "_ComandoUpDateCheckSumDeTabelaPAF"
    '------------------------------------------------------------------------------------------------------------------------
    ' Método para consultar o Comando Select utilizado para atualizar o CheckSum de tabela
    '
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' Declares no parameters, which matches _atualizarCheckSumDeTabelaPAF: it runs the command
        ' without setting any values.
        Dim sqlUpdatecheckSumDeTabela = SubGrupoContaDREDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmdUpdatecheckSumDeTabela As New SqlClient.SqlCommand(sqlUpdatecheckSumDeTabela, conexao)
        Return cmdUpdatecheckSumDeTabela
    End Function
#End Region

End Class
