Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Data access for TEF receipt settings on SQL Server. Every command runs on the connection held by
''' BDados, so that connection must already be open and must be a SqlConnection, or DirectCast
''' throws InvalidCastException.
''' </summary>
Public Class ParametroRecebimentoTEFDALSqlServer
    Implements IParametroRecebimentoTEFDAL

    ''' <summary>
    ''' Serviço de consulta do ParametroRecebimentoTEF
    ''' </summary>
    ''' <param name="BDados">Seção de conexao com o banco</param>
    ''' <returns>DbDataReader do ParametroRecebimentoTEF</returns>
    Private Function iParametroRecebimentoTEFDAL_Consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal NmAdquirente As String = "", Optional ByVal NmBandeira As String = "") As System.Data.Common.DbDataReader Implements IParametroRecebimentoTEFDAL._consultar

        Dim textoSQL = ParametroRecebimentoTEFDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTipoRecebimento, NmAdquirente, NmBandeira)
        ' No transaction is assigned to the command. If the connection has a pending local
        ' SqlTransaction, execution throws.
        Dim comandoSQL As New System.Data.SqlClient.SqlCommand(textoSQL, _
                                    DirectCast(BDados.Conexao, SqlConnection))


        ' For an Integer, Nothing is 0, so a zero user code adds no parameter. The SQL text is
        ' built from the same arguments and must refer to @CdPessoaUsuaria only when it is sent,
        ' or SQL Server rejects the undeclared variable.
        If CdPessoaUsuaria <> Nothing Then
            With comandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' For a Byte, Nothing is also 0, so a zero receipt type sends no @CdTipoRecebimento. It is
        ' sent as Int even though the argument is a Byte.
        If CdTipoRecebimento <> Nothing Then
            With comandoSQL
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If

        ' A name that is only spaces counts as absent. Otherwise the untrimmed value is sent. A
        ' Nothing argument makes Trim throw NullReferenceException, and the "" default avoids
        ' that.
        If NmAdquirente.Trim = "" Then
            'Não existe condição no WHERE
        Else
            With comandoSQL
                .Parameters.Add("@NmAdquirente", SqlDbType.VarChar)
                .Parameters("@NmAdquirente").Value = NmAdquirente
            End With
        End If


        If NmBandeira.Trim = "" Then
            'Não existe condição no WHERE
        Else
            With comandoSQL
                .Parameters.Add("@NmBandeira", SqlDbType.VarChar)
                .Parameters("@NmBandeira").Value = NmBandeira
            End With
        End If

        Try
            ' The open reader is handed to the caller, who must close it. Until it is closed,
            ' other commands on the same connection fail unless the connection allows multiple
            ' active result sets.
            Return comandoSQL.ExecuteReader()

        Catch ex As SqlException
            ' The SqlException stays as the inner exception. The message comes from
            ' MergeSqlEParametro, built with the command so its parameters can be reported.
            Dim sqlException = New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
            Throw sqlException

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Serviço de consulta de ParametroRecebimentoTEF
    ''' </summary>
    ''' <param name="BDados">Seção de conexao com o banco</param>
    ''' <param name="CdPessoaUsuaria">Chave primária</param>
    ''' <param name="NmAdquirente">Chave primária</param>
    ''' <param name="NmBandeira">Chave primária</param>
    ''' <returns>DbDataReader do ParametroRecebimentoTEF</returns>
    Private Function iParametroRecebimentoTEFDAL_Obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NmAdquirente As String, ByRef NmBandeira As String) As System.Data.Common.DbDataReader Implements IParametroRecebimentoTEFDAL._obter

        Dim textoSQL = ParametroRecebimentoTEFDALSQL._obterSQLSelect(CdPessoaUsuaria, NmAdquirente, NmBandeira)
        Dim comandoSQL As New System.Data.SqlClient.SqlCommand(textoSQL, _
                                    DirectCast(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> Nothing Then
            With comandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' These arguments are ByRef with no default, so the caller must not pass Nothing or Trim
        ' throws.
        If NmAdquirente.Trim = "" Then
            'Não existe condição no WHERE
        Else
            With comandoSQL
                .Parameters.Add("@NmAdquirente", SqlDbType.VarChar)
                .Parameters("@NmAdquirente").Value = NmAdquirente
            End With
        End If


        If NmBandeira.Trim = "" Then
            'Não existe condição no WHERE
        Else
            With comandoSQL
                .Parameters.Add("@NmBandeira", SqlDbType.VarChar)
                .Parameters("@NmBandeira").Value = NmBandeira
            End With
        End If

        Try

            Return comandoSQL.ExecuteReader()
        Catch ex As SqlException
            Dim sqlException = New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
            Throw sqlException
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Serviço de inclusão de ParametroRecebimentoTEF
    ''' </summary>
    ''' <remarks>Os serviços de inclusão, alteração e exclusão preparam e definem os parâmetros de acordo com a
    ''' estrutura do BO e ParametroRecebimentoTEF e em seguida executa o comando.</remarks>
    ''' <param name="BDados">Seção de conexao com o banco</param>
    ''' <param name="ParametroRecebimentoTEFBO">Bussiness object do ParametroRecebimentoTEF</param>
    Private Sub iParametroRecebimentoTEFDAL_Incluir(ByRef BDados As BancoDeDados, ByRef ParametroRecebimentoTEFBO As ParametroRecebimentoTEFBO) Implements IParametroRecebimentoTEFDAL._incluir

        'Obter o comando
        Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ParametroRecebimentoTEFBO

            ' A zero code is stored as NULL, not 0.
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdTipoRecebimento <> Nothing Then
                comando.Parameters.Item("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                comando.Parameters.Item("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If

            ' IsDBNull is True only for DBNull.Value, so any other value, including Nothing, goes
            ' to the parameter as it is.
            If IsDBNull(.IcSincronizado) = False Then
                comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' VB string comparison treats Nothing as equal to String.Empty, so both a missing name
            ' and an empty name are stored as NULL.
            If .NmAdquirente <> String.Empty Then
                comando.Parameters.Item("@Nm_Adquirente").Value = .NmAdquirente
            Else
                comando.Parameters.Item("@Nm_Adquirente").Value = Convert.DBNull
            End If

            If .NmBandeira <> String.Empty Then
                comando.Parameters.Item("@Nm_Bandeira").Value = .NmBandeira
            Else
                comando.Parameters.Item("@Nm_Bandeira").Value = Convert.DBNull
            End If

            If IsDBNull(.NoBDFezAtualizacao) = False Then
                comando.Parameters.Item("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                comando.Parameters.Item("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            Dim sqlException = New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
            Throw sqlException
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Serviço de alteração de ParametroRecebimentoTEF
    ''' </summary>
    ''' <remarks>Os serviços de inclusão, alteração e exclusão preparam e definem os parâmetros de acordo com a
    ''' estrutura do BO e ParametroRecebimentoTEF e em seguida executa o comando.</remarks>
    ''' <param name="BDados">Seção de conexao com o banco</param>
    ''' <param name="ParametroRecebimentoTEFBO">Bussiness object do ParametroRecebimentoTEF</param>
    Private Sub iParametroRecebimentoTEFDAL_Alterar(ByRef BDados As BancoDeDados, ByRef ParametroRecebimentoTEFBO As ParametroRecebimentoTEFBO) Implements IParametroRecebimentoTEFDAL._alterar

        'Obter o comando
        Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ParametroRecebimentoTEFBO

            ' Same null rules as the insert: zero codes and empty names become NULL.
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdTipoRecebimento <> Nothing Then
                comando.Parameters.Item("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                comando.Parameters.Item("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If

            If IsDBNull(.IcSincronizado) = False Then
                comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NmAdquirente <> String.Empty Then
                comando.Parameters.Item("@Nm_Adquirente").Value = .NmAdquirente
            Else
                comando.Parameters.Item("@Nm_Adquirente").Value = Convert.DBNull
            End If

            If .NmBandeira <> String.Empty Then
                comando.Parameters.Item("@Nm_Bandeira").Value = .NmBandeira
            Else
                comando.Parameters.Item("@Nm_Bandeira").Value = Convert.DBNull
            End If

            If IsDBNull(.NoBDFezAtualizacao) = False Then
                comando.Parameters.Item("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                comando.Parameters.Item("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            Dim sqlException = New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
            Throw sqlException
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Serviço de exclusão do ParametroRecebimentoTEF
    ''' </summary>
    ''' <remarks>Os serviços de inclusão, alteração e exclusão preparam e definem os parâmetros de acordo com a
    ''' estrutura do BO e ParametroRecebimentoTEF e em seguida executa o comando.</remarks>
    ''' <param name="BDados">Seção de conexao com o banco</param>
    ''' <param name="CdPessoaUsuaria">Chave primária</param>
    ''' <param name="NmAdquirente">Chave primária</param>
    ''' <param name="NmBandeira">Chave primária</param>
    Private Sub iParametroRecebimentoTEFDAL_Excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NmAdquirente As String, ByRef NmBandeira As String) Implements IParametroRecebimentoTEFDAL._excluir

        'Obter o comando
        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NmAdquirente, NmBandeira)

        ' Values are assigned without checks, unlike the other methods. Each key argument must
        ' hold a real value for the delete to match a row.
        comando.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters.Item("@Nm_Adquirente").Value = NmAdquirente
        comando.Parameters.Item("@Nm_Bandeira").Value = NmBandeira


        Try
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            Dim sqlException = New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
            Throw sqlException
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Serviço de consulta de existência de um ParametroRecebimentoTEF
    ''' </summary>
    ''' <param name="BDados">Seção de conexao com o banco</param>
    ''' <param name="CdPessoaUsuaria">Chave primária</param>
    ''' <param name="NmAdquirente">Chave primária</param>
    ''' <param name="NmBandeira">Chave primária</param>
    ''' <returns>Indicador de existência de um ParametroRecebimentoTEF</returns>
    Private Function iParametroRecebimentoTEFDAL_Existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NmAdquirente As String, ByRef NmBandeira As String) As Boolean Implements IParametroRecebimentoTEFDAL._existe

        'Texto do SQL
        Dim textoSQL = ParametroRecebimentoTEFDALSQL._existeSQLSelect(CdPessoaUsuaria, NmAdquirente, NmBandeira)

        'Obter o comando
        Dim comandoSQL As New System.Data.SqlClient.SqlCommand(textoSQL, _
                                                               DirectCast(BDados.Conexao, SqlConnection))

        ' ExecuteScalar returns Object, which is converted to this String, so the first column of
        ' the first row is read as text.
        Dim retorno As String

        If CdPessoaUsuaria <> Nothing Then
            With comandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NmAdquirente.Trim = "" Then
            'Não existe condição no WHERE
        Else
            With comandoSQL
                .Parameters.Add("@NmAdquirente", SqlDbType.VarChar)
                .Parameters("@NmAdquirente").Value = NmAdquirente
            End With
        End If


        If NmBandeira.Trim = "" Then
            'Não existe condição no WHERE
        Else
            With comandoSQL
                .Parameters.Add("@NmBandeira", SqlDbType.VarChar)
                .Parameters("@NmBandeira").Value = NmBandeira
            End With
        End If

        Try
            retorno = comandoSQL.ExecuteScalar()

            ' A missing row gives Nothing, and Nothing equals String.Empty in VB, so the result is
            ' False. Any non-empty text counts as existing, including "0" from a count query.
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Dim sqlException = New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
            Throw sqlException
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Serviço para consulta da última chave primária
    ''' </summary>
    ''' <param name="BDados">Seção de conexao com o banco</param>
    ''' <returns>Número da última chave primária utilizada</returns>
    ''' <remarks>Caso haja composição de chave primária, informar a(s) chave(s) anterior(es) dentro do escopo de restrição da consulta.</remarks>
    Private Function iParametroRecebimentoTEFDAL_ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroRecebimentoTEFDAL._consultarIdentificador
        'Texto do SQL
        Dim textoSQL = ParametroRecebimentoTEFDALSQL._consultarSQLSelectIdentificador
        'Obter o comando
        Dim comandoSQL As New System.Data.SqlClient.SqlCommand(textoSQL, _
                                    DirectCast(BDados.Conexao, SqlConnection))

        Try
            Dim identificador As Integer
            ' A missing row gives Nothing, which converts to 0, so an empty table yields 0.
            identificador = comandoSQL.ExecuteScalar()
            Return identificador
        Catch ex As SqlException
            Dim sqlException = New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
            Throw sqlException
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function iParametroRecebimentoTEFDAL_ObterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NmAdquirente As String, ByRef NmBandeira As String) As Integer Implements IParametroRecebimentoTEFDAL._obterNoCheckSum

        Dim textoSQL = ParametroRecebimentoTEFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NmAdquirente, NmBandeira)
        Dim comandoSQL As New System.Data.SqlClient.SqlCommand(textoSQL, _
                                    DirectCast(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> Nothing Then
            With comandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NmAdquirente.Trim = "" Then
            'Não existe condição no WHERE
        Else
            With comandoSQL
                .Parameters.Add("@NmAdquirente", SqlDbType.VarChar)
                .Parameters("@NmAdquirente").Value = NmAdquirente
            End With
        End If


        If NmBandeira.Trim = "" Then
            'Não existe condição no WHERE
        Else
            With comandoSQL
                .Parameters.Add("@NmBandeira", SqlDbType.VarChar)
                .Parameters("@NmBandeira").Value = NmBandeira
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and again to return the value. Each
            ' call is a separate round trip, so a row changed in between can yield a different
            ' number. With no row, ExecuteScalar gives Nothing, IsDBNull is False, and Nothing
            ' converts to 0.
            If IsDBNull(comandoSQL.ExecuteScalar()) = True Then
                Return 0
            Else
                Return comandoSQL.ExecuteScalar()
            End If
        Catch ex As SqlException
            Dim sqlException = New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
            Throw sqlException
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function imParametroRecebimentoTEFDAL_VerificarSeExistePreAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Integer Implements IParametroRecebimentoTEFDAL._verificarSeExistePreAbastecimento
        'Texto do SQL
        Dim textoSQL = ParametroRecebimentoTEFDALSQL._verificarSeExistePreAbastecimento()

        'Obter o comando
        Dim comandoSQL As New System.Data.SqlClient.SqlCommand(textoSQL, _
                                                               DirectCast(BDados.Conexao, SqlConnection))

        ' The SQL text here takes no arguments, so it cannot drop its condition. With a zero user
        ' code no parameter is sent, and the text must not require one.
        If CdPessoaUsuaria <> Nothing Then
            With comandoSQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The scalar is converted to Integer on return. A missing row gives 0.
            Return comandoSQL.ExecuteScalar()

        Catch ex As SqlException
            Dim sqlException = New ExecuteSqlException(MergeSqlEParametro(comandoSQL, ex), ex)
            Throw sqlException
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Serviço que retorna um comando para inclusão de ParametroRecebimentoTEF
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    ''' <returns>Comando</returns>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        'Texto do SQL
        Dim textoSQL = ParametroRecebimentoTEFDALSQL._consultarSQLInsert()

        'Obter o comando
        Dim comandoSQL As New System.Data.SqlClient.SqlCommand(textoSQL, _
                                    DirectCast(conexao, SqlConnection))

        ' Size is ignored for Int and Bit, so the 10 and 6 have no effect. The source column names
        ' are used only by a data adapter. The methods here set Value directly.
        With comandoSQL
            'Definir os parâmetros
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' A VarChar value longer than 25 characters is cut to 25 when sent, because Size is
            ' set. A longer name is stored shortened and no error is raised.
            .Parameters.Add("@Nm_Adquirente", SqlDbType.VarChar, 25, "Nm_Adquirente")
            .Parameters.Add("@Nm_Bandeira", SqlDbType.VarChar, 25, "Nm_Bandeira")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")

        End With

        Return comandoSQL

    End Function

    ''' <summary>
    ''' Serviço que retorna um comando para atualização de ParametroRecebimentoTEF
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    ''' <returns>Comando</returns>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        'Texto do SQL
        Dim textoSQL = ParametroRecebimentoTEFDALSQL._consultarSQLUpdate()

        'Obter o comando
        Dim comandoSQL As New System.Data.SqlClient.SqlCommand(textoSQL, _
                                    DirectCast(conexao, SqlConnection))

        ' Parameter names, types and sizes must match the insert command, because _alterar fills
        ' them the same way.
        With comandoSQL
            'Definir os parâmetros
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Adquirente", SqlDbType.VarChar, 25, "Nm_Adquirente")
            .Parameters.Add("@Nm_Bandeira", SqlDbType.VarChar, 25, "Nm_Bandeira")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")

        End With

        Return comandoSQL

    End Function

    ''' <summary>
    ''' Serviço que retorna um comando para exclusão de ParametroRecebimentoTEF
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    ''' <param name="CdPessoaUsuaria">Chave primária</param>
    ''' <param name="NmAdquirente">Chave primária</param>
    ''' <param name="NmBandeira">Chave primária</param>
    ''' <returns>Comando</returns>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef NmAdquirente As String, ByRef NmBandeira As String) As System.Data.Common.DbCommand
        'Texto do SQL
        Dim textoSQL = ParametroRecebimentoTEFDALSQL._consultarSQLDelete()

        'Obter o comando
        Dim comandoSQL As New System.Data.SqlClient.SqlCommand(textoSQL, _
                                    DirectCast(conexao, SqlConnection))

        ' Only the three key parameters exist here. Any other name used in the delete text would
        ' be undeclared.
        With comandoSQL
            'Definir os parâmetros
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Nm_Adquirente", SqlDbType.VarChar, 25, "Nm_Adquirente")
            .Parameters.Add("@Nm_Bandeira", SqlDbType.VarChar, 25, "Nm_Bandeira")

        End With

        Return comandoSQL

    End Function

End Class
