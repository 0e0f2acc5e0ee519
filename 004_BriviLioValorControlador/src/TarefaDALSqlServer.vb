Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
''' <summary>
''' Implements ITarefaDAL for SQL Server. The SQL text comes from TarefaDALSQL, and every command
''' runs on BDados.Conexao, which must already be open. The parameter names here must match the
''' names used in that text.
''' </summary>
Public Class TarefaDALSqlServer
    Implements ITarefaDAL


    ''' <summary>
    ''' Declares the insert parameters without values; _incluir fills them. Strings longer than the
    ''' declared size are cut to that size when sent, so DsTarefa is stored as at most 8000
    ''' characters and DsTituloTarefa as at most 150.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = TarefaDALSQL._consultarSQLInsert()
        Dim comandoSQL As SqlCommand = New SqlCommand(SQL, conexao)

        comandoSQL.Parameters.Add("@DsTarefa", SqlDbType.VarChar, 8000, "DsTarefa")
        comandoSQL.Parameters.Add("@DsTituloTarefa", SqlDbType.VarChar, 150, "DsTituloTarefa")
        comandoSQL.Parameters.Add("@IdTarefa", SqlDbType.Int, 10, "IdTarefa")

        Return comandoSQL

    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert, and _alterar fills it. IdTarefa is the key of
    ''' the row to update.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = TarefaDALSQL._consultarSQLUpdate()
        Dim comandoSQL As SqlCommand = New SqlCommand(SQL, conexao)

        comandoSQL.Parameters.Add("@DsTarefa", SqlDbType.VarChar, 8000, "DsTarefa")
        comandoSQL.Parameters.Add("@DsTituloTarefa", SqlDbType.VarChar, 150, "DsTituloTarefa")
        comandoSQL.Parameters.Add("@IdTarefa", SqlDbType.Int, 10, "IdTarefa")

        Return comandoSQL

    End Function

    ''' <summary>
    ''' Only the parameter is declared here; _excluir assigns its value afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef IdTarefa As Integer) As System.Data.Common.DbCommand

        Dim SQL As String = TarefaDALSQL._consultarSQLDelete()
        Dim comandoSQL As SqlCommand = New SqlCommand(SQL, conexao)

        comandoSQL.Parameters.Add("@IdTarefa", SqlDbType.Int, 10, "IdTarefa")

        Return comandoSQL

    End Function

    
    ''' <summary>
    ''' A zero id or a blank description means "no filter". The same arguments build the SQL text,
    ''' so a parameter is added only when its filter is present in that text. The checks here and in
    ''' _consultarSQLSelect must change together.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdTarefa As Integer = 0, Optional ByVal DsTarefa As String = "", Optional ByVal DsTituloTarefa As String = "") As Data.Common.DbDataReader Implements ITarefaDAL._consultar

        Dim SQL As String = TarefaDALSQL._consultarSQLSelect(IdTarefa, DsTarefa, DsTituloTarefa)
        Dim comandoSQL As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        If IdTarefa <> 0 Then
                
            With comandoSQL
               .Parameters.Add("@IdTarefa", SqlDbType.Int)
                                
                ' Preenche os valores
                .Parameters("@IdTarefa").Value = IdTarefa
                
            End With
            
        End If


        ' Trim makes a value of only spaces count as no filter, so "   " adds no parameter.
        If DsTarefa.Trim <> "" Then
                   
            With comandoSQL
               .Parameters.Add("@DsTarefa", SqlDbType.VarChar)
                                
                ' Preenche os valores
                .Parameters("@DsTarefa").Value = DsTarefa
                
            End With
            
        End If


        If DsTituloTarefa.Trim <> "" Then
                   
            With comandoSQL
               .Parameters.Add("@DsTituloTarefa", SqlDbType.VarChar)
                                
                ' Preenche os valores
                .Parameters("@DsTituloTarefa").Value = DsTituloTarefa
                
            End With
            
        End If


        ' The reader is returned open and the caller owns it. It must be closed before another
        ' command can run on the same connection.
        Dim leitorDeDados As SqlDataReader
        ' SQL errors are rethrown as ExecuteSqlException with the original as the inner exception.
        ' Any other exception propagates.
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


    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdTarefa As Integer) As System.Data.Common.DbDataReader Implements ITarefaDAL._obter

        Dim SQL As String = TarefaDALSQL._obterSQLSelect(IdTarefa)
        Dim comandoSQL As SqlCommand = New SqlCommand(SQL, BDados.Conexao)


        ' When IdTarefa is 0, no parameter is added. In that case the text from _obterSQLSelect
        ' must not use @IdTarefa, or execution raises an SqlException.
        If IdTarefa <> 0 Then
            With comandoSQL
               .Parameters.Add("@IdTarefa", SqlDbType.Int)
                
                ' Preenche o valor
                .Parameters("@IdTarefa").Value = IdTarefa
                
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
    
      
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TarefaBO As TarefaBO) Implements ITarefaDAL._incluir
        
       Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
       
       ' Deixa os parâmetros no formato da seguinte forma:
       ' Teremos o nome do campo no banco (Exemplo: NomeEmpresa) que vai receber o valor de TarefaBO.NomeEmpresa
       
       With TarefaBO
           
            ' Nothing is stored as an empty string, so this column receives '' rather than NULL.
            If Not .DsTarefa Is Nothing Then
                comando.Parameters.Item("@DsTarefa").Value = .DsTarefa
            Else
                comando.Parameters.Item("@DsTarefa").Value = String.Empty
            End If
            
            If Not .DsTituloTarefa Is Nothing Then
                comando.Parameters.Item("@DsTituloTarefa").Value = .DsTituloTarefa
            Else
                comando.Parameters.Item("@DsTituloTarefa").Value = String.Empty
            End If
            
            ' An id of 0 is sent as NULL rather than as 0.
            If Not .IdTarefa = 0 Then
                comando.Parameters.Item("@IdTarefa").Value = .IdTarefa
            Else
                comando.Parameters.Item("@IdTarefa").Value = Convert.DBNull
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
            
     
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TarefaBO As TarefaBO) Implements ITarefaDAL._alterar
        
       Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
       
       With TarefaBO
           
            If Not .DsTarefa Is Nothing Then
                comando.Parameters.Item("@DsTarefa").Value = .DsTarefa
            Else
                comando.Parameters.Item("@DsTarefa").Value = String.Empty
            End If
            
            If Not .DsTituloTarefa Is Nothing Then
                comando.Parameters.Item("@DsTituloTarefa").Value = .DsTituloTarefa
            Else
                comando.Parameters.Item("@DsTituloTarefa").Value = String.Empty
            End If
            
            ' As in _incluir, an id of 0 goes to the database as NULL.
            If Not .IdTarefa = 0 Then
                comando.Parameters.Item("@IdTarefa").Value = .IdTarefa
            Else
                comando.Parameters.Item("@IdTarefa").Value = Convert.DBNull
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

      
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdTarefa As Integer) Implements ITarefaDAL._excluir

        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, IdTarefa)

        ' The value is set here from the same id that was passed to _consultarComandoExcluir.
        comando.Parameters.Item("@IdTarefa").Value = IdTarefa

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
    
        
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdTarefa As Integer) As Boolean Implements ITarefaDAL._existe

        Dim SQL As String = TarefaDALSQL._existeSQLSelect(IdTarefa)
        Dim comandoSQL As New SqlCommand(SQL, BDados.Conexao)


        ' As in _obter, an id of 0 leaves @IdTarefa undeclared, so the SQL text must not reference
        ' it in that case.
        If IdTarefa <> 0 Then
            With comandoSQL
               .Parameters.Add("@IdTarefa", SqlDbType.Int)
                
                ' Preenche o valor
                .Parameters("@IdTarefa").Value = IdTarefa
                
            End With
        End If


        ' ExecuteScalar gives Nothing when no row comes back. CType keeps it as Nothing, and VB
        ' compares Nothing as equal to "", so a missing row returns False. Any non-empty first
        ' value returns True; for example, "0" still means the record exists.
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

      
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITarefaDAL._consultarIdentificador

    '   A função consultarIdentificador e mergeSqlEParametro é criada caso queira pegar qual é o novo registro
    '   que foi inserido no banco de dados.
    '   Ou ao fazer consultas pegando somente um Identificador
    '   Vamos supor uma chave primaria normal seria IDEmpresa, então podemos fazer uma consulta para pegar o ID
    '   que acabou de ser inserido ou alterado por último. 

        Dim SQL As String = TarefaDALSQL._consultarSQLSelectIdentificador()
        Dim comandoSQL As New SqlCommand(SQL, BDados.Conexao)


        ' An empty result gives Nothing, which CType turns into 0, so a return of 0 means no
        ' identifier was found.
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
    ''' Returns the stored checksum of the row, or 0. Callers compare it with the value they read
    ''' earlier to detect a concurrent change.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdTarefa As Integer) As Integer Implements ITarefaDAL._obterNoCheckSum

      ' A função obterNoCheckSum é usado pra verificar se um registro foi apagado ou não
      ' Depois de buscar as informações vamos validar o checksum; se der erro, é porque outro usuário alterou.
      ' Se o nocheksum for vazio é porque o registro foi apagado.
      ' Suponha que você faça uma alteração e dois usuários cliquem em alterar ao mesmo tempo.
      ' um ira inserir novos valores, e ira fazer a uSQL1, o outro ira alterar e ira fazer a uSQL2
      ' depois de clicar em alterar vai para o passo de validação de checksum, o primeiro que fez o checksum será o vencedor
      ' pois o Outro ira apresentar erro dizendo que um determinado registro ais foi alterado, nessa segunda passagem do sistema
      ' vamos ter que trazer os dados novamente, no qual o nocheksum vai ter sido alterado
      ' por quem alterou na primeira vez, e tudo especificado anteriormente novamente.

        Dim SQL As String = TarefaDALSQL._obterNoCheckSumSQLSelect(IdTarefa)
        Dim comandoSQL As SqlCommand = New SqlCommand(SQL, BDados.Conexao)


        If IdTarefa <> 0 Then
            With comandoSQL
               .Parameters.Add("@IdTarefa", SqlDbType.Int)
                
                ' Preenche o valor
                .Parameters("@IdTarefa").Value = IdTarefa
                
            End With
        End If

        ' A NULL checksum returns 0. With no row, ExecuteScalar gives Nothing, IsDBNull(Nothing)
        ' is False, and CType(Nothing, Integer) also yields 0. So 0 covers both a deleted row and
        ' a NULL checksum.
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
