Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
''' <summary>
''' Implements ITEFHouseDAL for SQL Server. The SQL text comes from TEFHouseDALSQL, and every
''' command runs on BDados.Conexao, which must already be open. The parameter names here must match
''' that text.
''' </summary>
Public Class TEFHouseDALSqlServer
    Implements ITEFHouseDAL


    ''' <summary>
    ''' Declares the insert parameters without values; _incluir fills them. DsTefHouse is cut to 30
    ''' characters when sent, so longer descriptions are stored shortened.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = TEFHouseDALSQL._consultarSQLInsert()
        Dim comandoSQL As SqlCommand = New SqlCommand(SQL, conexao)

        comandoSQL.Parameters.Add("@DsTefHouse", SqlDbType.VarChar, 30, "DsTefHouse")
        comandoSQL.Parameters.Add("@IdTefHouse", SqlDbType.Int, 10, "IdTefHouse")

        Return comandoSQL

    End Function

    ''' <summary>
    ''' Declares the same parameters as the insert, and _alterar fills them. IdTefHouse is the key
    ''' of the row to update.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = TEFHouseDALSQL._consultarSQLUpdate()
        Dim comandoSQL As SqlCommand = New SqlCommand(SQL, conexao)

        comandoSQL.Parameters.Add("@DsTefHouse", SqlDbType.VarChar, 30, "DsTefHouse")
        comandoSQL.Parameters.Add("@IdTefHouse", SqlDbType.Int, 10, "IdTefHouse")

        Return comandoSQL

    End Function

    ''' <summary>
    ''' Only the parameter is declared here; _excluir assigns its value afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef IdTefHouse As Integer) As System.Data.Common.DbCommand

        Dim SQL As String = TEFHouseDALSQL._consultarSQLDelete()
        Dim comandoSQL As SqlCommand = New SqlCommand(SQL, conexao)

        comandoSQL.Parameters.Add("@IdTefHouse", SqlDbType.Int, 10, "IdTefHouse")

        Return comandoSQL

    End Function

    
    ''' <summary>
    ''' A zero id or an empty description means "no filter". Parameters are added only for filters
    ''' present in the text built by _consultarSQLSelect, so both checks must change together.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdTefHouse As Integer = 0, Optional ByVal DsTefHouse As String = "") As Data.Common.DbDataReader Implements ITEFHouseDAL._consultar

        Dim SQL As String = TEFHouseDALSQL._consultarSQLSelect(IdTefHouse, DsTefHouse)
        Dim comandoSQL As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        If IdTefHouse <> 0 Then
                
            With comandoSQL
               .Parameters.Add("@IdTefHouse", SqlDbType.Int)
                                
                ' Preenche os valores
                .Parameters("@IdTefHouse").Value = IdTefHouse
                
            End With
            
        End If


        ' There is no Trim here, so "   " counts as a filter and adds the parameter. Nothing
        ' compares equal to String.Empty in VB, so it adds none.
        If DsTefHouse <> String.Empty Then
                   
            With comandoSQL
               .Parameters.Add("@DsTefHouse", SqlDbType.VarChar)
                                
                ' Preenche os valores
                .Parameters("@DsTefHouse").Value = DsTefHouse
                
            End With
            
        End If


        ' The reader is returned open and the caller owns it. It must be closed before another
        ' command runs on the same connection.
        Dim leitorDeDados As SqlDataReader
        ' SQL errors are rethrown as ExecuteSqlException with the original as the inner exception.
        ' Other exceptions propagate.
        Try
            ' Executa a consulta
            leitorDeDados = comandoSQL.ExecuteReader()

            ' Retorna a consulta
            Return leitorDeDados

        Catch ex As SqlException
            ' Caso aconteça um erro, retorna uma exceção
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
        Catch ex As Exception
            ' Caso aconteça um erro, retorna uma exceção
            Throw ex
        End Try

    End Function


    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdTefHouse As Integer) As System.Data.Common.DbDataReader Implements ITEFHouseDAL._obter

        Dim SQL As String = TEFHouseDALSQL._obterSQLSelect(IdTefHouse)
        Dim comandoSQL As SqlCommand = New SqlCommand(SQL, BDados.Conexao)


        ' When IdTefHouse is 0, no parameter is added, so the text from _obterSQLSelect must not
        ' use @IdTefHouse in that case.
        If IdTefHouse <> 0 Then
            With comandoSQL
               .Parameters.Add("@IdTefHouse", SqlDbType.Int)
                
                ' Preenche o valor
                .Parameters("@IdTefHouse").Value = IdTefHouse
                
            End With
        End If


        Dim leitorDeDados As SqlDataReader
        Try
            ' Executa a consulta
            leitorDeDados = comandoSQL.ExecuteReader()

            ' Retorna a consulta
            Return leitorDeDados

        Catch ex As SqlException
            ' Caso aconteça um erro, retorna uma exceção
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
        Catch ex As Exception
            ' Caso aconteça um erro, retorna uma exceção
            Throw ex
        End Try

    End Function
    
      
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TEFHouseBO As TEFHouseBO) Implements ITEFHouseDAL._incluir
        
       Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
       
       ' Deixa os parâmetros no formato da seguinte forma:
       ' Teremos o nome do campo no banco (Exemplo: NomeEmpresa) que vai receber o valor de TEFHouseBO.NomeEmpresa
       
       With TEFHouseBO
           
            ' Nothing is stored as an empty string, so this column receives '' rather than NULL.
            If Not .DsTefHouse Is Nothing Then
                comando.Parameters.Item("@DsTefHouse").Value = .DsTefHouse
            Else
                comando.Parameters.Item("@DsTefHouse").Value = String.Empty
            End If
            
            ' An id of 0 is sent as NULL rather than as 0.
            If Not .IdTefHouse = 0 Then
                comando.Parameters.Item("@IdTefHouse").Value = .IdTefHouse
            Else
                comando.Parameters.Item("@IdTefHouse").Value = Convert.DBNull
            End If
            
            
       End With
       

        Try
            
            ' Executa o comando para inserir o novo registro
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            ' Caso aconteça um erro, retorna uma exceção
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            ' Caso aconteça um erro, retorna uma exceção
            Throw ex
        End Try
        
    End Sub
            
     
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TEFHouseBO As TEFHouseBO) Implements ITEFHouseDAL._alterar
        
       Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
       
       With TEFHouseBO
           
            If Not .DsTefHouse Is Nothing Then
                comando.Parameters.Item("@DsTefHouse").Value = .DsTefHouse
            Else
                comando.Parameters.Item("@DsTefHouse").Value = String.Empty
            End If
            
            ' As in _incluir, an id of 0 goes to the database as NULL.
            If Not .IdTefHouse = 0 Then
                comando.Parameters.Item("@IdTefHouse").Value = .IdTefHouse
            Else
                comando.Parameters.Item("@IdTefHouse").Value = Convert.DBNull
            End If
            
            
       End With
       

        Try
            
            ' Executa o comando para atualizar o registro
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            ' Caso aconteça um erro, retorna uma exceção
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            ' Caso aconteça um erro, retorna uma exceção
            Throw ex
        End Try
               
    End Sub

      
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdTefHouse As Integer) Implements ITEFHouseDAL._excluir

        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, IdTefHouse)

        ' The value is set here from the same id that was passed to _consultarComandoExcluir.
        comando.Parameters.Item("@IdTefHouse").Value = IdTefHouse

        Try

            comando.ExecuteNonQuery()

        Catch ex As SqlException
            ' Caso aconteça um erro, retorna uma exceção
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            ' Caso aconteça um erro, retorna uma exceção
            Throw ex
        End Try
       
    End Sub
    
        
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdTefHouse As Integer) As Boolean Implements ITEFHouseDAL._existe

        Dim SQL As String = TEFHouseDALSQL._existeSQLSelect(IdTefHouse)
        Dim comandoSQL As New SqlCommand(SQL, BDados.Conexao)


        If IdTefHouse <> 0 Then
            With comandoSQL
               .Parameters.Add("@IdTefHouse", SqlDbType.Int)
                
                ' Preenche o valor
                .Parameters("@IdTefHouse").Value = IdTefHouse
                
            End With
        End If


        ' When no row comes back, Nothing compares equal to "", so the result is False. Any
        ' non-empty first value, even "0", returns True.
        Dim retorno As String
        Try
            ' Executa a consulta
            retorno = CType(comandoSQL.ExecuteScalar(), String)

            ' Retorna o valor
            If retorno <> String.Empty Then
                ' Se não está vazio retorno, o valor do retorno indicará se
                ' existe ou não, ou seja, True ou False
                Return True
            Else
                Return False
            End If
    
        Catch ex As SqlException
            ' Caso aconteça um erro, retorna uma exceção
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
        Catch ex As Exception
            ' Caso aconteça um erro, retorna uma exceção
            Throw ex
        End Try
        
    End Function

      
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITEFHouseDAL._consultarIdentificador

    '   A função consultarIdentificador e mergeSqlEParametro é criada caso queira pegar qual é o novo registro
    '   que foi inserido no banco de dados.
    '   Ou ao fazer consultas pegando somente um Identificador
    '   Vamos supor uma chave primaria normal seria IDEmpresa, então podemos fazer uma consulta para pegar o ID
    '   que acabou de ser inserido ou alterado por último. 

        Dim SQL As String = TEFHouseDALSQL._consultarSQLSelectIdentificador()
        Dim comandoSQL As New SqlCommand(SQL, BDados.Conexao)


        ' An empty result gives Nothing, which CType turns into 0.
        Try
            ' Executa a consulta
            Return CType(comandoSQL.ExecuteScalar(), Integer)

        Catch ex As SqlException
            ' Caso aconteça um erro, retorna uma exceção
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
        Catch ex As Exception
            ' Caso aconteça um erro, retorna uma exceção
            Throw ex
        End Try
        
    End Function
        
    ''' <summary>
    ''' Returns the row's checksum, or 0. Callers compare it with the value they read earlier to
    ''' detect a concurrent change.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdTefHouse As Integer) As Integer Implements ITEFHouseDAL._obterNoCheckSum

      ' A função obterNoCheckSum é usado pra verificar se um registro foi apagado ou não
      ' Depois de buscar as informações vamos validar o checksum; se der erro, é porque outro usuário alterou.
      ' Se o nocheksum for vazio é porque o registro foi apagado.
      ' Suponha que você faça uma alteração e dois usuários cliquem em alterar ao mesmo tempo.
      ' um ira inserir novos valores, e ira fazer a uSQL1, o outro ira alterar e ira fazer a uSQL2
      ' depois de clicar em alterar vai para o passo de validação de checksum, o primeiro que fez o checksum será o vencedor
      ' pois o Outro ira apresentar erro dizendo que um determinado registro ais foi alterado, nessa segunda passagem do sistema
      ' vamos ter que trazer os dados novamente, no qual o nocheksum vai ter sido alterado
      ' por quem alterou na primeira vez, e tudo especificado anteriormente novamente.

        Dim SQL As String = TEFHouseDALSQL._obterNoCheckSumSQLSelect(IdTefHouse)
        Dim comandoSQL As SqlCommand = New SqlCommand(SQL, BDados.Conexao)


        If IdTefHouse <> 0 Then
            With comandoSQL
               .Parameters.Add("@IdTefHouse", SqlDbType.Int)
                
                ' Preenche o valor
                .Parameters("@IdTefHouse").Value = IdTefHouse
                
            End With
        End If

        ' Both a NULL checksum and a missing row yield 0. A missing row passes the IsDBNull test,
        ' and CType(Nothing, Integer) gives 0.
        Try
            ' Executa a consulta
            If IsDBNull(comandoSQL.ExecuteScalar()) Then
                Return 0
            Else
                Return CType(comandoSQL.ExecuteScalar(), Integer)
            End If


        Catch ex As SqlException
            ' Caso aconteça um erro, retorna uma exceção
            Throw New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
        Catch ex As Exception
            ' Caso aconteça um erro, retorna uma exceção
            Throw ex
        End Try
        
    End Function

    
End Class
