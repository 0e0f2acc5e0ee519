Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' SQL Server implementation of ICartaoFidelidadeDAL. Every method runs on the connection held by
''' BDados, which must already be open because SqlCommand does not open it. The SQL text comes from
''' CartaoFidelidadeDALSQL, and the parameter names used here must match the names in that text.
''' </summary>
Public Class CartaoFidelidadeDALSqlServer
    Implements ICartaoFidelidadeDAL
    
    '''<summary>
    ''' Carrega os valores dos CartaoFidelidades utilizando o critério de pesquisa especificado nos parâmetros.
    '''</summary>
    '''<param name="BDados">Banco que irá fornecer a conexão com o banco de dados.</param>
    '''<param name="CdCartaoFidelidade">Código de controle da tabela CartaoFidelidade.</param>
    '''<param name="CdClienteFidelidade">Código de controle da tabela ClienteFidelidade.</param>
    '''<param name="NmPortador">Nome do Portador do Cartão Fidelidade.</param>
    '''<returns>Um objeto de DataReader com a coleção de CartaoFidelidades obtida.</returns>
    '''<remarks>
    ''' <list type="bullet">
    ''' <item><description>A chamada deste método deve ser feita utilizando a notação de ponto (ponto entre o nome da classe e o método desejado).</description></item>
    ''' <item><description>Cada chamada ocasiona um acesso à fonte de dados. Em cenários com alto acesso de usuários/sessões, pode gerar gargalo.</description></item>
    ''' </list>
    '''</remarks>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCartaoFidelidade As Integer = 0, Optional ByVal CdClienteFidelidade As Integer = 0, _
        Optional ByVal NmPortador As String = "") As Common.DbDataReader Implements ICartaoFidelidadeDAL._consultar
        ' The same three filter values go to the SQL builder and to the parameter checks below. A
        ' zero code or a blank name adds no parameter, so the builder's text may reference a
        ' filter only when that filter is nonzero or non-blank. Otherwise SQL Server rejects the
        ' command because of an undeclared variable.
        Dim comandoSQL As String = CartaoFidelidadeDALSQL._consultarSQLSelect(CdCartaoFidelidade, CdClienteFidelidade, NmPortador)
        Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)
        
        If CdCartaoFidelidade <> 0 Then
            With comando
                .Parameters.Add("@CdCartaoFidelidade", SqlDbType.Int)
                .Parameters("@CdCartaoFidelidade").Value = CdCartaoFidelidade
            End With
        End If  
        
        If CdClienteFidelidade <> 0 Then
            With comando
                .Parameters.Add("@CdClienteFidelidade", SqlDbType.Int)
                .Parameters("@CdClienteFidelidade").Value = CdClienteFidelidade
            End With
        End If  
        
        ' A Nothing name throws here, so pass an empty string for "no name filter". A name of only
        ' spaces counts as blank, but a non-blank name is sent untrimmed.
        If NmPortador.Trim <> "" Then
            With comando
                .Parameters.Add("@NmPortador", SqlDbType.VarChar)
                .Parameters("@NmPortador").Value = NmPortador
            End With
        End If
        
        
        Try
            ' The reader is returned open and the caller must close it. Without MARS, the
            ' connection rejects other commands while this reader is open.
            Return comando.ExecuteReader
        Catch e As SqlException
            ' The SqlException is wrapped with a message built from the command and the error, and
            ' it is kept as the inner exception. Other exceptions are rethrown.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), _
                e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    
    ''' <summary>
    ''' Carrega um objeto DataReader com informações de um CartaoFidelidade.
    ''' </summary>
    ''' <param name="BDados">Banco que irá fornecer a conexão com o banco de dados.</param>
    ''' <param name="CdCartaoFidelidade">Código de controle da tabela CartaoFidelidade.</param>
    ''' <returns>Um DataReader com informações sobre um objeto CartaoFidelidade.</returns>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item><description>A chamada deste método deve ser feita utilizando a notação de ponto (ponto entre o nome da classe e o método desejado).</description></item>
    ''' <item><description>Cada chamada ocasiona um acesso à fonte de dados. Em cenários com alto acesso de usuários/sessões, pode gerar gargalo.</description></item>
    ''' </list>
    ''' </remarks>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdCartaoFidelidade As Integer) As Common.DbDataReader  Implements ICartaoFidelidadeDAL._obter
        Dim comandoSQL As String = CartaoFidelidadeDALSQL._obterSQLSelect(CdCartaoFidelidade)
        Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)
        
        ' A zero code adds no parameter, so the text from _obterSQLSelect must not reference
        ' @CdCartaoFidelidade in that case.
        If CdCartaoFidelidade <> 0 Then
            With comando
                .Parameters.Add("@CdCartaoFidelidade", SqlDbType.Int)
                .Parameters("@CdCartaoFidelidade").Value = CdCartaoFidelidade
            End With
        End If
        
        Try
            Return comando.ExecuteReader
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), _
                e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    
    ''' <summary>
    ''' Inclui um novo CartaoFidelidade ao banco de dados.
    ''' </summary>
    ''' <param name="BDados">Banco que irá fornecer a conexão com o banco de dados.</param>
    ''' <param name="CartaoFidelidadeBO">Objeto com informações do CartaoFidelidade a ser incluído.</param>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item><description>A chamada deste método deve ser feita utilizando a notação de ponto (ponto entre o nome da classe e o método desejado).</description></item>
    ''' <item><description>Cada chamada ocasiona um acesso à fonte de dados. Em cenários com alto acesso de usuários/sessões, pode gerar gargalo.</description></item>
    ''' </list>
    ''' </remarks>
    Private Sub _incluir(ByRef BDados As BancoDeDados, _
               ByRef CartaoFidelidadeBO As CartaoFidelidadeBO)  Implements ICartaoFidelidadeDAL._incluir
        ' The command only declares the parameters, and the values are filled in here. A zero code
        ' is written as NULL, never as 0.
        Dim comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        
        With CartaoFidelidadeBO
            If .CdCartaoFidelidade <> 0 Then
                comando.Parameters("@Cd_CartaoFidelidade").Value = .CdCartaoFidelidade
            Else
                comando.Parameters("@Cd_CartaoFidelidade").Value = Convert.DBNull
            End If
            If .CdClienteFidelidade <> 0 Then
                comando.Parameters("@Cd_ClienteFidelidade").Value = .CdClienteFidelidade
            Else
                comando.Parameters("@Cd_ClienteFidelidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' Nothing becomes NULL, while an empty string is stored as an empty string.
            If .NmPortador IsNot Nothing Then
                comando.Parameters("@Nm_Portador").Value = .NmPortador
            Else
                comando.Parameters("@Nm_Portador").Value = Convert.DBNull
            End If
        End With
        
        Try
            comando.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), _
                e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    
    ''' <summary>
    ''' Atualiza as informações de um CartaoFidelidade existente.
    ''' </summary>
    ''' <param name="BDados">Banco que irá fornecer a conexão com o banco de dados.</param>
    ''' <param name="CartaoFidelidadeBO">Objeto com informações do CartaoFidelidade a ser alterado.</param>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item><description>A chamada deste método deve ser feita utilizando a notação de ponto (ponto entre o nome da classe e o método desejado).</description></item>
    ''' <item><description>Cada chamada ocasiona um acesso à fonte de dados. Em cenários com alto acesso de usuários/sessões, pode gerar gargalo.</description></item>
    ''' </list>
    ''' </remarks>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
               ByRef CartaoFidelidadeBO As CartaoFidelidadeBO)  Implements ICartaoFidelidadeDAL._alterar
        ' The mapping is the same as in _incluir: a zero code becomes NULL and a Nothing name
        ' becomes NULL. The key in CdCartaoFidelidade is sent the same way, so a zero key reaches
        ' the UPDATE as NULL.
        Dim comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        
        With CartaoFidelidadeBO
            If .CdCartaoFidelidade <> 0 Then
                comando.Parameters("@Cd_CartaoFidelidade").Value = .CdCartaoFidelidade
            Else
                comando.Parameters("@Cd_CartaoFidelidade").Value = Convert.DBNull
            End If
            If .CdClienteFidelidade <> 0 Then
                comando.Parameters("@Cd_ClienteFidelidade").Value = .CdClienteFidelidade
            Else
                comando.Parameters("@Cd_ClienteFidelidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmPortador IsNot Nothing Then
                comando.Parameters("@Nm_Portador").Value = .NmPortador
            Else
                comando.Parameters("@Nm_Portador").Value = Convert.DBNull
            End If
        End With
        
        Try
            comando.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), _
                e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    
    ''' <summary>
    ''' Exclui um CartaoFidelidade do banco de dados.
    ''' </summary>
    ''' <param name="BDados">Banco que irá fornecer a conexão com o banco de dados.</param>
    ''' <param name="CdCartaoFidelidade">Código de controle da tabela CartaoFidelidade.</param>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item><description>A chamada deste método deve ser feita utilizando a notação de ponto (ponto entre o nome da classe e o método desejado).</description></item>
    ''' <item><description>Cada chamada ocasiona um acesso à fonte de dados. Em cenários com alto acesso de usuários/sessões, pode gerar gargalo.</description></item>
    ''' </list>
    ''' </remarks>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
               ByRef CdCartaoFidelidade As Integer)  Implements ICartaoFidelidadeDAL._excluir
        ' The delete command only declares @Cd_CartaoFidelidade, and the value is assigned on the
        ' next line.
        Dim comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCartaoFidelidade)
        
        ' A zero code is sent as 0, not NULL, which differs from _incluir and _alterar.
        comando.Parameters("@Cd_CartaoFidelidade").Value = CdCartaoFidelidade
        
        Try
            comando.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), _
                e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    
    ''' <summary>
    ''' Verifica se um CartaoFidelidade existe.
    ''' </summary>
    ''' <param name="BDados">Banco que irá fornecer a conexão com o banco de dados.</param>
    ''' <param name="CdCartaoFidelidade">Código de controle da tabela CartaoFidelidade.</param>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item><description>A chamada deste método deve ser feita utilizando a notação de ponto (ponto entre o nome da classe e o método desejado).</description></item>
    ''' <item><description>Cada chamada ocasiona um acesso à fonte de dados. Em cenários com alto acesso de usuários/sessões, pode gerar gargalo.</description></item>
    ''' </list>
    ''' </remarks>
    Private Function _existe(ByRef BDados As BancoDeDados, _
               ByRef CdCartaoFidelidade As Integer) As Boolean  Implements ICartaoFidelidadeDAL._existe
        Dim comandoSQL As String = CartaoFidelidadeDALSQL._existeSQLSelect(CdCartaoFidelidade)
        Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)
        
        ' A zero code adds no parameter, so the text from _existeSQLSelect must not reference
        ' @CdCartaoFidelidade in that case.
        If CdCartaoFidelidade <> 0 Then
            With comando
                .Parameters.Add("@CdCartaoFidelidade", SqlDbType.Int)
                .Parameters("@CdCartaoFidelidade").Value = CdCartaoFidelidade
            End With
        End If
        
        Dim resultado As String
        
        Try
            ' When there is no row, ExecuteScalar returns Nothing. A Nothing String compares equal
            ' to String.Empty in Visual Basic, so the method returns False. Any non-empty first
            ' column returns True.
            resultado = comando.ExecuteScalar
            If resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), _
                e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    
    ''' <summary>
    ''' Obtém o valor do próximo identificador a ser utilizado.
    ''' </summary>
    ''' <param name="BDados">Banco que irá fornecer a conexão com o banco de dados.</param>
    ''' <returns>Um inteiro representando o próximo identificador.</returns>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item><description>A chamada deste método deve ser feita utilizando a notação de ponto (ponto entre o nome da classe e o método desejado).</description></item>
    ''' <item><description>Cada chamada ocasiona um acesso à fonte de dados. Em cenários com alto acesso de usuários/sessões, pode gerar gargalo.</description></item>
    ''' </list>
    ''' </remarks>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer  Implements ICartaoFidelidadeDAL._consultarIdentificador
        Dim comandoSQL As String = CartaoFidelidadeDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)
        
        Try
            ' The scalar is converted to Integer on return. Nothing becomes 0, and a NULL result
            ' raises InvalidCastException.
            Return comando.ExecuteScalar
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), _
                e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    
    ''' <summary>
    ''' Obtém um CheckSum das informações disponíveis no banco de dados.
    ''' </summary>
    ''' <param name="BDados">Banco que irá fornecer a conexão com o banco de dados.</param>
    ''' <param name="CdCartaoFidelidade">Código de controle da tabela CartaoFidelidade.</param>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item><description>A chamada deste método deve ser feita utilizando a notação de ponto (ponto entre o nome da classe e o método desejado).</description></item>
    ''' <item><description>Cada chamada ocasiona um acesso à fonte de dados. Em cenários com alto acesso de usuários/sessões, pode gerar gargalo.</description></item>
    ''' </list>
    ''' </remarks>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
            ByRef CdCartaoFidelidade As Integer) As Integer  Implements ICartaoFidelidadeDAL._obterNoCheckSum
        Dim comandoSQL As String = CartaoFidelidadeDALSQL._obterNoCheckSumSQLSelect(CdCartaoFidelidade)
        Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)
        
        ' A zero code adds no parameter, so the text from _obterNoCheckSumSQLSelect must not
        ' reference @CdCartaoFidelidade in that case.
        If CdCartaoFidelidade <> 0 Then
            With comando
                .Parameters.Add("@CdCartaoFidelidade", SqlDbType.Int)
                .Parameters("@CdCartaoFidelidade").Value = CdCartaoFidelidade
            End With
        End If
        
        Try
            ' A NULL result returns 0. When there is no row, the scalar is Nothing, which passes
            ' this check and also converts to 0 on the next return. The query runs again there, so
            ' the value returned comes from a second round trip.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            End If
            
            Return comando.ExecuteScalar
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), _
                e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    
    ''' <summary>
    ''' Cria a estrutura de comando para a inclusão de novos registros.
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados.</param>
    ''' <returns>Um objeto contendo a estrutura hipotética de inserção de CartaoFidelidade.</returns>
    ''' <remarks>
    ''' Os valores deste objeto representam um comando e não possuem valores. Para acessá-los, é necessário fornecê-los explicitamente.
    ''' </remarks>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim comandoSQL As String = CartaoFidelidadeDALSQL._consultarSQLInsert
        
        Dim comando As New SqlCommand(comandoSQL, conexao)
        ' The size is ignored for Int and Bit. The source column names tie each parameter to a
        ' DataRow column of the same name when the command is used with a data adapter.
        comando.Parameters.Add("@Cd_CartaoFidelidade", SqlDbType.Int, 10, "Cd_CartaoFidelidade")
        comando.Parameters.Add("@Cd_ClienteFidelidade", SqlDbType.Int, 10, "Cd_ClienteFidelidade")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' With Size 50, SqlClient truncates a longer input string to 50 characters instead of
        ' failing.
        comando.Parameters.Add("@Nm_Portador", SqlDbType.VarChar, 50, "Nm_Portador")
        
        Return comando
    End Function
    
    ''' <summary>
    ''' Cria a estrutura de comando para a atualização de registros existentes.
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados.</param>
    ''' <returns>Um objeto contendo a estrutura hipotética de atualização de CartaoFidelidade.</returns>
    ''' <remarks>
    ''' Os valores deste objeto representam um comando e não possuem valores. Para acessá-los, é necessário fornecê-los explicitamente.
    ''' </remarks>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim comandoSQL As String = CartaoFidelidadeDALSQL._consultarSQLUpdate
        
        Dim comando As New SqlCommand(comandoSQL, conexao)
        ' The parameter names and types must stay identical to those in _consultarComandoIncluir,
        ' because _alterar fills both commands with the same code.
        comando.Parameters.Add("@Cd_CartaoFidelidade", SqlDbType.Int, 10, "Cd_CartaoFidelidade")
        comando.Parameters.Add("@Cd_ClienteFidelidade", SqlDbType.Int, 10, "Cd_ClienteFidelidade")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' With Size 50, SqlClient truncates a longer name to 50 characters.
        comando.Parameters.Add("@Nm_Portador", SqlDbType.VarChar, 50, "Nm_Portador")
        
        Return comando
    End Function
    
    ''' <summary>
    ''' Cria a estrutura de comando para a exclusão de registros existentes.
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados.</param>
    ''' <param name="CdCartaoFidelidade">Código de controle da tabela CartaoFidelidade.</param>
    ''' <returns>Um objeto contendo a estrutura hipotética de exclusão de CartaoFidelidade.</returns>
    ''' <remarks>
    ''' Os valores deste objeto representam um comando e não possuem valores. Para acessá-los, é necessário fornecê-los explicitamente.
    ''' </remarks>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdCartaoFidelidade As Integer) As Common.DbCommand
        Dim comandoSQL As String = CartaoFidelidadeDALSQL._consultarSQLDelete
        
        Dim comando As New SqlCommand(comandoSQL, conexao)
        ' Only the key is declared, so the text from _consultarSQLDelete must use
        ' @Cd_CartaoFidelidade as its only variable.
        comando.Parameters.Add("@Cd_CartaoFidelidade", SqlDbType.Int, 10, "Cd_CartaoFidelidade")
        
        Return comando
    End Function
    
End Class
