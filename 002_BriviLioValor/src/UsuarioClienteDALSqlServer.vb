Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Data access for customer users in SQL Server. Every method runs on BDados.Conexao, which must
''' already be open. An SqlException is rethrown as ExecuteSqlException, with the command text and
''' parameter values merged into its message.
''' </summary>
Public Class UsuarioClienteDALSqlServer : Implements IUsuarioClienteDAL

#Region "Consultar"
    ''' <summary>
    ''' Consulta os dados de um Usuario de Cliente, podendo filtrar o resultado por parâmetros.
    ''' </summary>
    ''' <param name="_CdCliente">Cliente</param>
    ''' <param name="_CdPessoaUsuaria">Usuário</param>
    ''' <param name="_DsEmail">Email</param>
    ''' <returns>System.Data.Common.DbDataReader</returns>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional _CdCliente As Integer = 0, Optional _CdPessoaUsuaria As Integer = 0, Optional _DsEmail As String = "") As System.Data.Common.DbDataReader Implements IUsuarioClienteDAL._consultar
        ' A filter argument of zero, or an e-mail that is blank after trimming, means no filter on
        ' that column. The SQL text is built from the same arguments, so it must reference only
        ' the parameters added below. Filter parameters are named without underscores
        ' (@CdCliente), unlike the insert, update and delete parameters (@Cd_Cliente).
        Dim SqlDBCmd As SqlCommand

        'Criação do comando com a instrução a ser executada
        Dim SQL As String = UsuarioClienteDALSQL._consultarSQLSelect(_CdCliente, _CdPessoaUsuaria, _DsEmail)
        SqlDBCmd = New SqlCommand(SQL, BDados.Conexao)

        'Parâmetros de filtro
        If _CdCliente <> 0 Then
            With SqlDBCmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = _CdCliente
            End With
        End If

        If _CdPessoaUsuaria <> 0 Then
            With SqlDBCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = _CdPessoaUsuaria
            End With
        End If

        ' _DsEmail must not be Nothing, because Trim is called on it. The trim only decides
        ' whether to filter. A non-blank e-mail is sent untrimmed, so " a@b" does not match "a@b".
        If _DsEmail.Trim() <> "" Then
            With SqlDBCmd
                .Parameters.Add("@DsEmail", SqlDbType.VarChar)
                .Parameters("@DsEmail").Value = _DsEmail
            End With
        End If

        'Execução do comando
        Try
            Dim drResultado As SqlDataReader
            ' The reader stays open and keeps the connection busy, so the caller must close it
            ' before running another command on the same connection.
            drResultado = SqlDBCmd.ExecuteReader()
            Return drResultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SqlDBCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Obtém dados de um Usuario de Cliente
    ''' </summary>
    ''' <param name="_CdCliente">Cliente</param>
    ''' <param name="_CdPessoaUsuaria">Usuário</param>
    ''' <param name="_DsEmail">Email</param>
    ''' <returns>System.Data.Common.DbDataReader</returns>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef _CdCliente As Integer, ByRef _CdPessoaUsuaria As Integer, ByRef _DsEmail As String) As System.Data.Common.DbDataReader Implements IUsuarioClienteDAL._obter
        ' Same filter rules as _consultar. Zero or a blank e-mail leaves that column unfiltered,
        ' and _DsEmail must not be Nothing.
        Dim SqlDBCmd As SqlCommand

        'Criação do comando com a instrução a ser executada
        Dim SQL As String = UsuarioClienteDALSQL._obterSQLSelect(_CdCliente, _CdPessoaUsuaria, _DsEmail)
        SqlDBCmd = New SqlCommand(SQL, BDados.Conexao)

        'Parâmetros de filtro
        If _CdCliente <> 0 Then
            With SqlDBCmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = _CdCliente
            End With
        End If

        If _CdPessoaUsuaria <> 0 Then
            With SqlDBCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = _CdPessoaUsuaria
            End With
        End If

        If _DsEmail.Trim() <> "" Then
            With SqlDBCmd
                .Parameters.Add("@DsEmail", SqlDbType.VarChar)
                .Parameters("@DsEmail").Value = _DsEmail
            End With
        End If

        'Execução do comando
        Try
            Dim drResultado As SqlDataReader
            drResultado = SqlDBCmd.ExecuteReader()
            Return drResultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SqlDBCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inclusão de Usuario de Cliente
    ''' </summary>
    ''' <param name="UsuarioClienteBO">Objeto da estrutura de Usuario de Cliente</param>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef UsuarioClienteBO As UsuarioClienteBO) Implements IUsuarioClienteDAL._incluir
        ' Zero codes and an empty or Nothing e-mail are sent as NULL. A Nothing password is sent
        ' as an empty string, not NULL.
        Dim cmd As DbCommand

        'Criação do comando SqlCommand com sua conexao
        cmd = _consultarComandoIncluir(BDados.Conexao)

        'Adição dos valores do objeto 
        With UsuarioClienteBO
            If .CdCliente <> 0 Then
                cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsCriptoSenha IsNot Nothing Then
                cmd.Parameters("@Ds_CriptoSenha").Value = .DsCriptoSenha
            Else
                cmd.Parameters("@Ds_CriptoSenha").Value = String.Empty
            End If
            ' VB string comparison treats Nothing as equal to String.Empty, so both take the NULL
            ' branch.
            If .DsEmail <> String.Empty Then
                cmd.Parameters("@Ds_Email").Value = .DsEmail
            Else
                cmd.Parameters("@Ds_Email").Value = Convert.DBNull
            End If
            ' Only a DBNull value becomes NULL here. Any other value, including False or 0, is
            ' sent as it is.
            If Not IsDBNull(.IcAlterarSenhaProximoAcesso) Then
                cmd.Parameters("@Ic_AlterarSenhaProximoAcesso").Value = .IcAlterarSenhaProximoAcesso
            Else
                cmd.Parameters("@Ic_AlterarSenhaProximoAcesso").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNivelAcesso) Then
                cmd.Parameters("@No_NivelAcesso").Value = .NoNivelAcesso
            Else
                cmd.Parameters("@No_NivelAcesso").Value = Convert.DBNull
            End If
        End With

        'Execução do comando Insert dentro de um try, para capturar e tratar exceções
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Alteração de Usuario de Cliente
    ''' </summary>
    ''' <param name="UsuarioClienteBO">Objeto da estrutura de Usuario de Cliente</param>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef UsuarioClienteBO As UsuarioClienteBO) Implements IUsuarioClienteDAL._alterar
        ' Same value rules as _incluir. Which row is changed depends on the WHERE clause in the
        ' update text, which receives these same parameters.
        Dim cmd As DbCommand

        'Criação do comando SqlCommand com sua conexao
        cmd = _consultarComandoAtualizar(BDados.Conexao)

        'Adição dos valores do objeto 
        With UsuarioClienteBO
            If .CdCliente <> 0 Then
                cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsCriptoSenha IsNot Nothing Then
                cmd.Parameters("@Ds_CriptoSenha").Value = .DsCriptoSenha
            Else
                cmd.Parameters("@Ds_CriptoSenha").Value = String.Empty
            End If
            If .DsEmail <> String.Empty Then
                cmd.Parameters("@Ds_Email").Value = .DsEmail
            Else
                cmd.Parameters("@Ds_Email").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAlterarSenhaProximoAcesso) Then
                cmd.Parameters("@Ic_AlterarSenhaProximoAcesso").Value = .IcAlterarSenhaProximoAcesso
            Else
                cmd.Parameters("@Ic_AlterarSenhaProximoAcesso").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNivelAcesso) Then
                cmd.Parameters("@No_NivelAcesso").Value = .NoNivelAcesso
            Else
                cmd.Parameters("@No_NivelAcesso").Value = Convert.DBNull
            End If
        End With

        'Execução do comando Update dentro de um try, para capturar e tratar exceções
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Exclusão de Usuario de Cliente
    ''' </summary>
    ''' <param name="_CdCliente">Cliente</param>
    ''' <param name="_CdPessoaUsuaria">Usuário</param>
    ''' <param name="_DsEmail">Email</param>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef _CdCliente As Integer, ByRef _CdPessoaUsuaria As Integer, ByRef _DsEmail As String) Implements IUsuarioClienteDAL._excluir
        ' Unlike insert and update, the values go to the parameters unchanged. Zero and an empty
        ' e-mail are sent as 0 and "", not as NULL.
        Dim cmd As DbCommand

        'Criação do comando SqlCommand com sua conexao
        cmd = _consultarComandoExcluir(BDados.Conexao, _CdCliente, _CdPessoaUsuaria, _DsEmail)

        'Adição dos valores do objeto 
        With cmd
            .Parameters("@Cd_Cliente").Value = _CdCliente
            .Parameters("@Cd_PessoaUsuaria").Value = _CdPessoaUsuaria
            .Parameters("@Ds_Email").Value = _DsEmail
        End With

        'Execução do comando Delete dentro de um try, para capturar e tratar exceções
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Existe"
    ''' <summary>
    ''' Verifica a existencia de um Usuario de Cliente, podendo filtrar o resultado por parâmetros.
    ''' </summary>
    ''' <param name="_CdCliente">Cliente</param>
    ''' <param name="_CdPessoaUsuaria">Usuário</param>
    ''' <param name="_DsEmail">Email</param>
    ''' <returns>Boolean</returns>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef _CdCliente As Integer, ByRef _CdPessoaUsuaria As Integer, ByRef _DsEmail As String) As Boolean Implements IUsuarioClienteDAL._existe
        Dim SqlDBCmd As SqlCommand

        'Criação do comando com a instrução a ser executada
        Dim SQL As String = UsuarioClienteDALSQL._existeSQLSelect(_CdCliente, _CdPessoaUsuaria, _DsEmail)
        SqlDBCmd = New SqlCommand(SQL, BDados.Conexao)

        'Parâmetros de filtro
        If _CdCliente <> 0 Then
            With SqlDBCmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = _CdCliente
            End With
        End If

        If _CdPessoaUsuaria <> 0 Then
            With SqlDBCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = _CdPessoaUsuaria
            End With
        End If

        If _DsEmail.Trim() <> "" Then
            With SqlDBCmd
                .Parameters.Add("@DsEmail", SqlDbType.VarChar)
                .Parameters("@DsEmail").Value = _DsEmail
            End With
        End If

        'Execução do comando
        Try
            ' No row makes ExecuteScalar return Nothing. VB compares Nothing equal to
            ' String.Empty, so the result is False. A row whose first column is an empty string
            ' also gives False.
            Dim resultado As String
            resultado = SqlDBCmd.ExecuteScalar
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SqlDBCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Consultar Identificador"
    ''' <summary>
    ''' Consulta o último identificador inserido na tabela.
    ''' </summary>
    ''' <returns>Integer</returns>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IUsuarioClienteDAL._consultarIdentificador
        Dim SqlDBCmd As SqlCommand

        'Criação do comando com a instrução a ser executada
        Dim SQL As String = UsuarioClienteDALSQL._consultarSQLSelectIdentificador
        SqlDBCmd = New SqlCommand(SQL, BDados.Conexao)

        'Execução do comando
        Try
            ' If the query returns no row, ExecuteScalar gives Nothing and CInt turns it into 0.
            Dim resultado As Integer
            resultado = CInt(SqlDBCmd.ExecuteScalar)
            Return resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SqlDBCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Obter Nó CheckSum"
    ''' <summary>
    ''' Obtém o Nó CheckSum de um Usuario de Cliente
    ''' </summary>
    ''' <param name="_CdCliente">Cliente</param>
    ''' <param name="_CdPessoaUsuaria">Usuário</param>
    ''' <param name="_DsEmail">Email</param>
    ''' <returns>Integer</returns>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef _CdCliente As Integer, ByRef _CdPessoaUsuaria As Integer, ByRef _DsEmail As String) As Integer Implements IUsuarioClienteDAL._obterNoCheckSum
        Dim SqlDBCmd As SqlCommand

        'Criação do comando com a instrução a ser executada
        Dim SQL As String = UsuarioClienteDALSQL._obterNoCheckSumSQLSelect(_CdCliente, _CdPessoaUsuaria, _DsEmail)
        SqlDBCmd = New SqlCommand(SQL, BDados.Conexao)

        'Parâmetros de filtro
        If _CdCliente <> 0 Then
            With SqlDBCmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = _CdCliente
            End With
        End If

        If _CdPessoaUsuaria <> 0 Then
            With SqlDBCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = _CdPessoaUsuaria
            End With
        End If

        If _DsEmail.Trim() <> "" Then
            With SqlDBCmd
                .Parameters.Add("@DsEmail", SqlDbType.VarChar)
                .Parameters("@DsEmail").Value = _DsEmail
            End With
        End If

        'Execução do comando
        Try
            ' The query is executed twice: once to test for NULL and again to read the value. A
            ' NULL result gives 0. No row gives Nothing, which also ends up as 0 when assigned to
            ' the Integer.
            If IsDBNull(SqlDBCmd.ExecuteScalar) Then
                Return 0
            Else
                Dim resultado As Integer
                resultado = SqlDBCmd.ExecuteScalar
                Return resultado
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(SqlDBCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Métodos Auxiliares"

#Region "Consultar SqlCommand Incluir"
    ''' <summary>
    ''' Consulta SqlCommand para inclusão
    ''' </summary>
    ''' <param name="_conexao">Conexão com o banco de dados</param>
    ''' <returns>DbCommand</returns>
    Private Function _consultarComandoIncluir(ByRef _conexao As DbConnection) As DbCommand
        ' Parameters are declared with types and sizes here and filled in by _incluir. Their names
        ' must match the insert text exactly.
        Dim sqlCom As SqlCommand

        'Criação do comando com a instrução a ser executada
        Dim SQL As String = UsuarioClienteDALSQL._consultarSQLInsert()
        sqlCom = New SqlCommand(SQL, _conexao)

        'Declaração dos parametros usados no comando Insert
        sqlCom.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        sqlCom.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' For VarChar, Size is the maximum length sent. Longer hashes or e-mails are truncated to
        ' 32 and 60 characters rather than rejected. For Int and Bit the size argument is ignored,
        ' since those types have a fixed length.
        sqlCom.Parameters.Add("@Ds_CriptoSenha", SqlDbType.VarChar, 32, "Ds_CriptoSenha")
        sqlCom.Parameters.Add("@Ds_Email", SqlDbType.VarChar, 60, "Ds_Email")
        sqlCom.Parameters.Add("@Ic_AlterarSenhaProximoAcesso", SqlDbType.Bit, 6, "Ic_AlterarSenhaProximoAcesso")
        sqlCom.Parameters.Add("@No_NivelAcesso", SqlDbType.Int, 10, "No_NivelAcesso")

        'Retorna um DbCommand (SqlCommand) preparado para execução
        Return sqlCom
    End Function
#End Region

#Region "Consultar SqlCommand Atualizar"
    ''' <summary>
    ''' Consulta SqlCommand para alteração
    ''' </summary>
    ''' <param name="_conexao">Conexão com o banco de dados</param>
    ''' <returns>DbCommand</returns>
    Private Function _consultarComandoAtualizar(ByRef _conexao As DbConnection) As DbCommand
        ' The names and sizes must stay identical to the insert parameters, because _alterar fills
        ' both commands the same way.
        Dim sqlCom As SqlCommand

        'Criação do comando com a instrução a ser executada
        Dim SQL As String = UsuarioClienteDALSQL._consultarSQLUpdate()
        sqlCom = New SqlCommand(SQL, _conexao)

        'Declaração dos parametros usados no comando Update
        sqlCom.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        sqlCom.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCom.Parameters.Add("@Ds_CriptoSenha", SqlDbType.VarChar, 32, "Ds_CriptoSenha")
        sqlCom.Parameters.Add("@Ds_Email", SqlDbType.VarChar, 60, "Ds_Email")
        sqlCom.Parameters.Add("@Ic_AlterarSenhaProximoAcesso", SqlDbType.Bit, 6, "Ic_AlterarSenhaProximoAcesso")
        sqlCom.Parameters.Add("@No_NivelAcesso", SqlDbType.Int, 10, "No_NivelAcesso")

        'Retorna um DbCommand (SqlCommand) preparado para execução
        Return sqlCom
    End Function
#End Region

#Region "Consultar SqlCommand Excluir"
    ''' <summary>
    ''' Consulta SqlCommand para exclusão
    ''' </summary>
    ''' <param name="_conexao">Conexão com o banco de dados</param>
    ''' <param name="_CdCliente">Cliente</param>
    ''' <param name="_CdPessoaUsuaria">Usuário</param>
    ''' <param name="_DsEmail">Email</param>
    ''' <returns>DbCommand</returns>
    Private Function _consultarComandoExcluir(ByRef _conexao As DbConnection, ByRef _CdCliente As Integer, ByRef _CdPessoaUsuaria As Integer, ByRef _DsEmail As String) As DbCommand
        ' Only the three key columns are declared. _excluir assigns their values after this
        ' returns.
        Dim sqlCom As SqlCommand

        'Criação do comando com a instrução a ser executada
        Dim SQL As String = UsuarioClienteDALSQL._consultarSQLDelete()
        sqlCom = New SqlCommand(SQL, _conexao)

        'Declaração dos parametros usados no comando Delete
        sqlCom.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        sqlCom.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCom.Parameters.Add("@Ds_Email", SqlDbType.VarChar, 60, "Ds_Email")

        'Retorna um DbCommand (SqlCommand) preparado para execução
        Return sqlCom
    End Function
#End Region

#End Region

End Class
