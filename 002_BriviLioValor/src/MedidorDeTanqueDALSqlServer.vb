' Reads and writes tank meter rows on SQL Server for the IMedidorDeTanqueDAL interface. SQL text
' comes from MedidorDeTanqueDALSQL, and this class binds typed parameters and runs the commands.
' Every method runs on the connection held by the BancoDeDados it is given and never opens or
' closes that connection. The query methods add a filter parameter only for a nonzero code. The
' insert and update methods take a command from a private builder that declares the parameters,
' then copy the BO's fields into it. Every SqlException comes back out as ExecuteSqlException.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Members are Private and bound with Implements, so outside this class they can be reached only
''' through an IMedidorDeTanqueDAL reference.
''' </summary>
Public Class MedidorDeTanqueDALSqlServer
    Implements IMedidorDeTanqueDAL



    ''' <summary>
    ''' Returns an open reader over the rows that the _consultarSQLSelect text selects. The caller
    ''' owns the reader and must close it before running another command on BDados.Conexao, because
    ''' the connection stays busy while the reader is open.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdMedidorDeTanque As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As DbDataReader Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._consultar

        '1) Criar o Command
        Dim strSQL As String = MedidorDeTanqueDALSQL._consultarSQLSelect(CdMedidorDeTanque, CdPessoaUsuaria)
        ' The command uses the caller's connection as it is, so BDados.Conexao must already be
        ' open when ExecuteReader runs.
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        '2) Popular a coleção Paramters
        If Not CdMedidorDeTanque = 0 Then
            With cmdSQL
                .Parameters.Add("@CdMedidorDeTanque", SqlDbType.Int)
                .Parameters("@CdMedidorDeTanque").Value = CdMedidorDeTanque
            End With
        End If

        If Not CdPessoaUsuaria = 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        '3) Executar o Command
        Try
            Return cmdSQL.ExecuteReader()

        Catch e As SqlException
            ' A SQL Server error is rethrown as ExecuteSqlException. Its message is built by
            ' ParaString.MergeSqlEParametro from the command and the error, and the SqlException
            ' is kept as the inner exception so callers can still read its details.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, e), e)
        Catch ex As Exception
            ' A failure that is not a SqlException, such as InvalidOperationException from a
            ' closed connection, is passed on without wrapping.
            Throw ex
        Finally

        End Try
    End Function


    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As DbDataReader Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._obter

        '1) Criar o Command
        Dim strSQL As String = MedidorDeTanqueDALSQL._obterSQLSelect(CdMedidorDeTanque, CdPessoaUsuaria)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        '2) Popular a coleção Paramters
        If Not CdMedidorDeTanque = 0 Then
            With cmdSQL
                .Parameters.Add("@CdMedidorDeTanque", SqlDbType.Int)
                .Parameters("@CdMedidorDeTanque").Value = CdMedidorDeTanque
            End With
        End If

        If Not CdPessoaUsuaria = 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        '3) Executar o Command
        Try
            Return cmdSQL.ExecuteReader()

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, e), e)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Fills the INSERT prepared by _consultarComandoIncluir from the BO and runs it, sending
    ''' DBNull so the column gets NULL for any value treated as absent. Nothing compares equal to 0
    ''' for a numeric property, so a code of 0 is written as NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef MedidorDeTanqueBO As MedidorDeTanqueBO) Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._incluir
        Dim _cmdInsert As DbCommand = Me._consultarComandoIncluir(BDados.Conexao)

        With MedidorDeTanqueBO
            If .CdMedidorDeTanque <> Nothing Then
                _cmdInsert.Parameters("@Cd_MedidorDeTanque").Value = .CdMedidorDeTanque
            Else
                _cmdInsert.Parameters("@Cd_MedidorDeTanque").Value = Convert.DBNull
            End If
            If .CdModeloMedidorDeTanque <> Nothing Then
                _cmdInsert.Parameters("@Cd_ModeloMedidorDeTanque").Value = .CdModeloMedidorDeTanque
            Else
                _cmdInsert.Parameters("@Cd_ModeloMedidorDeTanque").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                _cmdInsert.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _cmdInsert.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' IsDBNull is true only for a DBNull value, so any other value, including False or 0,
            ' is passed through as is.
            If Not IsDBNull(.IcSincronizado) Then
                _cmdInsert.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                _cmdInsert.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' String fields are tested with IsNot Nothing, so an empty string is stored as an
            ' empty string, not as NULL.
            If .NmComputador IsNot Nothing Then
                _cmdInsert.Parameters("@Nm_Computador").Value = .NmComputador
            Else
                _cmdInsert.Parameters("@Nm_Computador").Value = Convert.DBNull
            End If
            If .NoIP IsNot Nothing Then
                _cmdInsert.Parameters("@No_IP").Value = .NoIP
            Else
                _cmdInsert.Parameters("@No_IP").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoPortaAutomacao) Then
                _cmdInsert.Parameters("@No_PortaAutomacao").Value = .NoPortaAutomacao
            Else
                _cmdInsert.Parameters("@No_PortaAutomacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoPortaMedidor) Then
                _cmdInsert.Parameters("@No_PortaMedidor").Value = .NoPortaMedidor
            Else
                _cmdInsert.Parameters("@No_PortaMedidor").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count from ExecuteNonQuery is discarded, so a statement that writes
            ' no row raises no error here.
            _cmdInsert.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmdInsert, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef MedidorDeTanqueBO As MedidorDeTanqueBO) Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._alterar
        Dim _cmdUpdate As DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

        With MedidorDeTanqueBO
            If .CdMedidorDeTanque <> Nothing Then
                _cmdUpdate.Parameters("@Cd_MedidorDeTanque").Value = .CdMedidorDeTanque
            Else
                _cmdUpdate.Parameters("@Cd_MedidorDeTanque").Value = Convert.DBNull
            End If
            If .CdModeloMedidorDeTanque <> Nothing Then
                _cmdUpdate.Parameters("@Cd_ModeloMedidorDeTanque").Value = .CdModeloMedidorDeTanque
            Else
                _cmdUpdate.Parameters("@Cd_ModeloMedidorDeTanque").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                _cmdUpdate.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _cmdUpdate.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                _cmdUpdate.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                _cmdUpdate.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmComputador IsNot Nothing Then
                _cmdUpdate.Parameters("@Nm_Computador").Value = .NmComputador
            Else
                _cmdUpdate.Parameters("@Nm_Computador").Value = Convert.DBNull
            End If
            If .NoIP IsNot Nothing Then
                _cmdUpdate.Parameters("@No_IP").Value = .NoIP
            Else
                _cmdUpdate.Parameters("@No_IP").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoPortaAutomacao) Then
                _cmdUpdate.Parameters("@No_PortaAutomacao").Value = .NoPortaAutomacao
            Else
                _cmdUpdate.Parameters("@No_PortaAutomacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoPortaMedidor) Then
                _cmdUpdate.Parameters("@No_PortaMedidor").Value = .NoPortaMedidor
            Else
                _cmdUpdate.Parameters("@No_PortaMedidor").Value = Convert.DBNull
            End If
        End With

        Try
            ' As in _incluir, the row count is ignored, so an update that matches no row completes
            ' silently.
            _cmdUpdate.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmdUpdate, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the insert and update methods, the two codes are bound exactly as given, with no
    ''' zero-to-NULL mapping, so 0 is sent as the integer 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._excluir
        Dim _cmdDelete As DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdMedidorDeTanque, CdPessoaUsuaria)

        _cmdDelete.Parameters("@Cd_MedidorDeTanque").Value = CdMedidorDeTanque
        _cmdDelete.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            _cmdDelete.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmdDelete, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the scalar query from _existeSQLSelect yields a non-empty value, using the
    ''' same zero-means-no-parameter rule as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._existe
        '1) Criar o Command
        Dim strSQL As String = MedidorDeTanqueDALSQL._existeSQLSelect(CdMedidorDeTanque, CdPessoaUsuaria)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        '2) Popular a coleção Paramters
        If Not CdMedidorDeTanque = 0 Then
            With cmdSQL
                .Parameters.Add("@CdMedidorDeTanque", SqlDbType.Int)
                .Parameters("@CdMedidorDeTanque").Value = CdMedidorDeTanque
            End With
        End If

        If Not CdPessoaUsuaria = 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        '3) Executar o Command
        Try
            ' When the query returns no rows, ExecuteScalar gives Nothing, which CStr turns into
            ' an empty string, so the method returns False. A value such as 7 becomes "7" and the
            ' method returns True.
            Dim resultadoConsulta As String = CStr(cmdSQL.ExecuteScalar())

            If resultadoConsulta = String.Empty Then
                Return False
            End If

            Return True

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, e), e)
        Catch ex As Exception
            Throw ex
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Runs the parameterless query from _consultarSQLSelectIdentificador and converts the first
    ''' column of the first row with CInt. An empty result set gives Nothing, which CInt turns into
    ''' 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._consultarIdentificador
        '1) Criar o Command
        Dim strSQL As String = MedidorDeTanqueDALSQL._consultarSQLSelectIdentificador()
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        '3) Executar o Command
        Try
            Return CInt(cmdSQL.ExecuteScalar)

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, e), e)
        Catch ex As Exception
            Throw ex
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Returns the scalar from _obterNoCheckSumSQLSelect, with parameters added under the same
    ''' nonzero rule as _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As Int32 Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._obterNoCheckSum

        '1) Criar o Command
        Dim strSQL As String = MedidorDeTanqueDALSQL._obterNoCheckSumSQLSelect(CdMedidorDeTanque, CdPessoaUsuaria)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        '2) Popular a coleção Paramters
        If Not CdMedidorDeTanque = 0 Then
            With cmdSQL
                .Parameters.Add("@CdMedidorDeTanque", SqlDbType.Int)
                .Parameters("@CdMedidorDeTanque").Value = CdMedidorDeTanque
            End With
        End If

        If Not CdPessoaUsuaria = 0 Then
            With cmdSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        '3) Executar o Command
        Try
            If IsDBNull(cmdSQL.ExecuteScalar()) Then
                ' Returning Nothing from an Int32 function yields 0, so the caller sees the same
                ' value for a NULL result and for a stored 0.
                Return Nothing
            Else
                Return CInt(cmdSQL.ExecuteScalar())
            End If

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, e), e)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Binds only the BO's two key fields to the command from _obterComandoCheckSumDeRegistroPAF
    ''' and runs it as a non-query. The other BO fields play no part, and a code of 0 is sent as
    ''' NULL, as in _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MedidorDeTanqueBO As MedidorDeTanqueBO) Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._atualizarCheckSumDeRegistroPAF
        Dim _cmdUpdate As DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With MedidorDeTanqueBO
            If .CdMedidorDeTanque <> Nothing Then
                _cmdUpdate.Parameters("@Cd_MedidorDeTanque").Value = .CdMedidorDeTanque
            Else
                _cmdUpdate.Parameters("@Cd_MedidorDeTanque").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                _cmdUpdate.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                _cmdUpdate.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

        End With

        Try
            _cmdUpdate.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmdUpdate, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds no parameters, so the rows this statement touches are chosen by the text from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL alone.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._atualizarCheckSumDeTabelaPAF
        Dim _cmdUpdate As DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            _cmdUpdate.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmdUpdate, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Success means the scalar equals 0: a result of 0 returns True, and any other number, such as
    ''' 2, returns False. The comparison is made on the Object returned by ExecuteScalar.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._validarCheckSumDeTabelaPAF
        '1) Criar o Command
        Dim strSQL As String = MedidorDeTanqueDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        Dim resultadoValidacao As Boolean = False
        Try
            If cmdSQL.ExecuteScalar() = 0 Then
                resultadoValidacao = True
            End If
            Return resultadoValidacao
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, e), e)
        Catch ex As Exception
            Throw ex
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Applies the same rule to one record. The BO's two codes are bound to the query from
    ''' _selectValidarCheckSumDeRegistroPAFSQL, with 0 sent as NULL, and a scalar of 0 returns True.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MedidorDeTanqueBO As MedidorDeTanqueBO) As Boolean Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._validarCheckSumDeRegistroPAF
        '1) Criar o Command
        Dim strSQL As String = MedidorDeTanqueDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        '2) Popular a coleção Paramters
        With cmdSQL.Parameters
            ' The text from _selectValidarCheckSumDeRegistroPAFSQL must use these underscore
            ' names, which differ from the @CdMedidorDeTanque form used by the filter queries.
            .Add("@Cd_MedidorDeTanque", SqlDbType.Int, 10, "Cd_MedidorDeTanque")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        With MedidorDeTanqueBO
            If .CdMedidorDeTanque <> Nothing Then
                cmdSQL.Parameters("@Cd_MedidorDeTanque").Value = .CdMedidorDeTanque
            Else
                cmdSQL.Parameters("@Cd_MedidorDeTanque").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdSQL.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        '3) Executar o Command
        Dim resultadoValidacao As Boolean
        Try
            ' resultadoValidacao starts as False because it is not assigned, so only a scalar
            ' equal to 0 changes the result.
            If cmdSQL.ExecuteScalar() = 0 Then
                resultadoValidacao = True
            End If
            Return resultadoValidacao
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, e), e)
        Catch ex As Exception
            Throw ex
        Finally

        End Try

    End Function


    Private Sub _incluirMensagemModuloSistema(BDados As BancoDeDados, CdPessoaUsuaria As Int32, NoTanque As Int32) Implements Global.BriviLio.Valor.IMedidorDeTanqueDAL._incluirMensagemModuloSistema

        '1) Criar o Command
        Dim strSQL As String = MedidorDeTanqueDALSQL._incluirMensagemModuloSistemaSQL(NoTanque)
        Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

        '2) Popular a coleção Paramters
        With cmdSQL
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        If NoTanque > 0 Then
            With cmdSQL
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If

        '3) Executar o Command
        Try
            cmdSQL.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, e), e)
        Catch ex As Exception
            Throw ex
        Finally

        End Try


    End Sub


    ''' <summary>
    ''' Builds an INSERT command with all eight column parameters declared but no values; _incluir
    ''' fills them in. The names must match the placeholders in _consultarSQLInsert and the lookups
    ''' in _incluir, so a rename has to be made in all three places.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strSql As String = MedidorDeTanqueDALSQL._consultarSQLInsert()

        Dim cmdSQL As New SqlCommand(strSql, conexao)

        With cmdSQL.Parameters
            ' The fourth argument names a source column, which only data adapters use; here the
            ' values are assigned directly.
            .Add("@Cd_MedidorDeTanque", SqlDbType.Int, 10, "Cd_MedidorDeTanque")
            .Add("@Cd_ModeloMedidorDeTanque", SqlDbType.Int, 10, "Cd_ModeloMedidorDeTanque")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' The declared sizes limit the strings sent: SqlClient truncates a longer
            ' Nm_Computador to 30 characters and a longer No_IP to 100.
            .Add("@Nm_Computador", SqlDbType.VarChar, 30, "Nm_Computador")
            .Add("@No_IP", SqlDbType.VarChar, 100, "No_IP")
            .Add("@No_PortaAutomacao", SqlDbType.Int, 10, "No_PortaAutomacao")
            .Add("@No_PortaMedidor", SqlDbType.Int, 10, "No_PortaMedidor")
        End With

        Return cmdSQL
    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert builder but pairs it with _consultarSQLUpdate,
    ''' so this list must stay in step with the assignments in _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim strSql As String = MedidorDeTanqueDALSQL._consultarSQLUpdate()
        Dim cmdSQL As New SqlCommand(strSql, conexao)

        With cmdSQL.Parameters
            .Add("@Cd_MedidorDeTanque", SqlDbType.Int, 10, "Cd_MedidorDeTanque")
            .Add("@Cd_ModeloMedidorDeTanque", SqlDbType.Int, 10, "Cd_ModeloMedidorDeTanque")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@Nm_Computador", SqlDbType.VarChar, 30, "Nm_Computador")
            .Add("@No_IP", SqlDbType.VarChar, 100, "No_IP")
            .Add("@No_PortaAutomacao", SqlDbType.Int, 10, "No_PortaAutomacao")
            .Add("@No_PortaMedidor", SqlDbType.Int, 10, "No_PortaMedidor")
        End With

        Return cmdSQL
    End Function

    ''' <summary>
    ''' Declares only the two key parameters that _excluir sets, around the fixed text from
    ''' _consultarSQLDelete.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdMedidorDeTanque As Int32, ByRef CdPessoaUsuaria As Int32) As DbCommand

        Dim strSql As String = MedidorDeTanqueDALSQL._consultarSQLDelete()
        Dim cmdSQL As New SqlCommand(strSql, conexao)

        With cmdSQL.Parameters
            .Add("@Cd_MedidorDeTanque", SqlDbType.Int, 10, "Cd_MedidorDeTanque")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return cmdSQL
    End Function

    ''' <summary>
    ''' Prepares the per-record statement from _selectUpDateCheckSumDeRegistroPAFSQL with the two
    ''' key parameters that _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand


        Dim strSql As String = MedidorDeTanqueDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmdSQL As New SqlCommand(strSql, conexao)

        With cmdSQL.Parameters
            .Add("@Cd_MedidorDeTanque", SqlDbType.Int, 10, "Cd_MedidorDeTanque")
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return cmdSQL
    End Function

    ''' <summary>
    ''' Wraps the text from _selectUpDateCheckSumDeTabelaPAFSQL in a command with no parameters,
    ''' which _atualizarCheckSumDeTabelaPAF runs as is.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand


        Dim strSql As String = MedidorDeTanqueDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmdSQL As New SqlCommand(strSql, conexao)

        Return cmdSQL
    End Function

End Class
