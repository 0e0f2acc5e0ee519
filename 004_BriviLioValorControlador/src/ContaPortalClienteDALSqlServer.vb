Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports Microsoft.VisualBasic

''' <summary>
''' Data access for customer portal accounts on SQL Server. Every method runs on the connection
''' held by BDados and never opens or closes it, so the caller must hand in an open connection.
''' That connection must be a SqlConnection, or the casts below throw InvalidCastException.
''' </summary>
Public Class ContaPortalClienteDALSqlServer
    Implements IContaPortalClienteDAL

#Region " Métodos _consultar "

    ''' <summary>
    ''' Searches accounts by any mix of filters. Zero or blank means "no filter" for that
    ''' argument, so a search for an ID or code equal to 0 can't be expressed.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdContaPortalCliente As Integer = 0, Optional ByVal CdClienteNoPosto As Integer = 0, Optional ByVal DsContaPortalCliente As String = "", Optional ByVal IdConexao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As Global.System.Data.Common.DbDataReader Implements IContaPortalClienteDAL._consultar
        _consultar = Nothing

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Definindo os comandos necessários para a consulta.

        Dim seleciona As String = ContaPortalClienteDALSQL._consultarSQLSelect(IdContaPortalCliente, CdClienteNoPosto, DsContaPortalCliente, IdConexao, CdPessoaUsuaria)
        Dim comando As SqlCommand = New SqlCommand(seleciona, CType(BDados.Conexao, SqlConnection))

        ' A parameter is added only when its filter is set. The SQL text is built from the
        ' same arguments, so the two must agree: a placeholder with no parameter makes the
        ' query fail with a SqlException.
        If IdContaPortalCliente <> 0 Then
            With comando
                .Parameters.Add("@IdContaPortalCliente", SqlDbType.Int)
                .Parameters("@IdContaPortalCliente").Value = IdContaPortalCliente
            End With
        End If

        If CdClienteNoPosto <> 0 Then
            With comando
                .Parameters.Add("@CdClienteNoPosto", SqlDbType.Int)
                .Parameters("@CdClienteNoPosto").Value = CdClienteNoPosto
            End With
        End If

        ' Only the blank test trims. The value is sent as given, so leading or trailing spaces
        ' stay in the filter.
        If DsContaPortalCliente.Trim <> "" Then
            With comando
                .Parameters.Add("@DsContaPortalCliente", SqlDbType.VarChar)
                .Parameters("@DsContaPortalCliente").Value = DsContaPortalCliente
            End With
        End If

        If IdConexao <> 0 Then
            With comando
                .Parameters.Add("@IdConexao", SqlDbType.Int)
                .Parameters("@IdConexao").Value = IdConexao
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Executando o comando SQL para consulta.

        Dim leitor As SqlDataReader

        Try
            ' The caller owns the open reader and must close it. Until then the connection is
            ' busy, and another command on it may fail unless the connection allows multiple
            ' active result sets.
            leitor = comando.ExecuteReader
            Return leitor

        Catch excecaoSQL As SqlException
            'Colocando os parâmetros da consulta no SQL para facilitar a depuração em caso de erro.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)

        Catch excecao As Exception
            'A camada anterior (quem utilizou DALFactory) trata esta exceção. Se aplica a todo try/catch que segue.
            Throw excecao

        End Try

    End Function

#End Region

#Region " Métodos _obter "

    ''' <summary>
    ''' Loads one account by ID and returns an open reader that the caller must close.
    ''' </summary>
    Friend Function _obter(ByRef BDados As BancoDeDados, ByRef IdContaPortalCliente As Integer) As Global.System.Data.Common.DbDataReader Implements IContaPortalClienteDAL._obter
        _obter = Nothing

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Definindo os comandos necessários para a consulta.

        Dim seleciona As String = ContaPortalClienteDALSQL._obterSQLSelect(IdContaPortalCliente)
        Dim comando As SqlCommand = New SqlCommand(seleciona, CType(BDados.Conexao, SqlConnection))

        ' With 0 no parameter is added, so the SQL built for 0 must not reference
        ' @IdContaPortalCliente.
        If IdContaPortalCliente <> 0 Then
            With comando
                .Parameters.Add("@IdContaPortalCliente", SqlDbType.Int)
                .Parameters("@IdContaPortalCliente").Value = IdContaPortalCliente
            End With
        End If


        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Executando o comando SQL para consulta.

        Dim leitor As SqlDataReader

        Try
            leitor = comando.ExecuteReader
            Return leitor

        Catch excecaoSQL As SqlException
            'Colocando os parâmetros da consulta no SQL para facilitar a depuração em caso de erro.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)

        Catch excecao As Exception
            'A camada anterior (quem utilizou DALFactory) trata esta exceção. Se aplica a todo try/catch que segue.
            Throw excecao

        End Try

    End Function

#End Region

#Region " Métodos _incluir "

    ''' <summary>
    ''' Inserts the account with the parameter set from _consultarComandoIncluir. Zero in an ID
    ''' or code is treated as unset.
    ''' </summary>
    Friend Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContaPortalClienteBO As ContaPortalClienteBO) Implements IContaPortalClienteDAL._incluir

        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ContaPortalClienteBO

            ' Zero is written as NULL, not 0.
            If .IdContaPortalCliente <> 0 Then
                comando.Parameters("@IdContaPortalCliente").Value = .IdContaPortalCliente

            Else
                comando.Parameters("@IdContaPortalCliente").Value = Convert.DBNull

            End If

            ' NULL is sent only when the property itself holds DBNull. Any other value,
            ' including 0, is sent as is.
            If IsDBNull(.CdClienteNoPosto) = False Then
                comando.Parameters("@CdClienteNoPosto").Value = .CdClienteNoPosto

            Else
                comando.Parameters("@CdClienteNoPosto").Value = Convert.DBNull

            End If

            ' A missing description is stored as an empty string, not NULL, so a search for
            ' NULL will not find these rows.
            If (.DsContaPortalCliente Is Nothing) = False Then
                comando.Parameters("@DsContaPortalCliente").Value = .DsContaPortalCliente

            Else
                comando.Parameters("@DsContaPortalCliente").Value = String.Empty

            End If

            If .IdConexao <> 0 Then
                comando.Parameters("@IdConexao").Value = .IdConexao

            Else
                comando.Parameters("@IdConexao").Value = Convert.DBNull

            End If

            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@CdPessoaUsuaria").Value = .CdPessoaUsuaria

            Else
                comando.Parameters("@CdPessoaUsuaria").Value = Convert.DBNull

            End If

        End With


        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Executando o comando SQL para inclusão.

        Try
            comando.ExecuteNonQuery()

        Catch excecaoSQL As SqlException
            'Colocando os parâmetros da consulta no SQL para facilitar a depuração em caso de erro.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)

        Catch excecao As Exception
            'A camada anterior (quem utilizou DALFactory) trata esta exceção. Se aplica a todo try/catch que segue.
            Throw excecao

        End Try

    End Sub

#End Region

#Region " Métodos _alterar "

    ''' <summary>
    ''' Uses the same zero, null and empty rules as _incluir, so an update writes the same
    ''' values an insert would for the same object.
    ''' </summary>
    Friend Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContaPortalClienteBO As ContaPortalClienteBO) Implements IContaPortalClienteDAL._alterar

        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ContaPortalClienteBO

            If .IdContaPortalCliente <> 0 Then
                comando.Parameters("@IdContaPortalCliente").Value = .IdContaPortalCliente

            Else
                comando.Parameters("@IdContaPortalCliente").Value = Convert.DBNull

            End If

            If IsDBNull(.CdClienteNoPosto) = False Then
                comando.Parameters("@CdClienteNoPosto").Value = .CdClienteNoPosto

            Else
                comando.Parameters("@CdClienteNoPosto").Value = Convert.DBNull

            End If

            If (.DsContaPortalCliente Is Nothing) = False Then
                comando.Parameters("@DsContaPortalCliente").Value = .DsContaPortalCliente

            Else
                comando.Parameters("@DsContaPortalCliente").Value = String.Empty

            End If

            If .IdConexao <> 0 Then
                comando.Parameters("@IdConexao").Value = .IdConexao

            Else
                comando.Parameters("@IdConexao").Value = Convert.DBNull

            End If

            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@CdPessoaUsuaria").Value = .CdPessoaUsuaria

            Else
                comando.Parameters("@CdPessoaUsuaria").Value = Convert.DBNull

            End If

        End With


        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Executando o comando SQL para alteração.

        Try
            comando.ExecuteNonQuery()

        Catch excecaoSQL As SqlException
            'Colocando os parâmetros da consulta no SQL para facilitar a depuração em caso de erro.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)

        Catch excecao As Exception
            'A camada anterior (quem utilizou DALFactory) trata esta exceção. Se aplica a todo try/catch que segue.
            Throw excecao

        End Try

    End Sub

#End Region

#Region " Métodos _excluir "

    ''' <summary>
    ''' Deletes by ID. The number of rows affected is not checked, so deleting a missing ID does
    ''' not raise an error.
    ''' </summary>
    Friend Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdContaPortalCliente As Integer) Implements IContaPortalClienteDAL._excluir

        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdContaPortalCliente)

        ' The helper only declares the parameter. Its value is set here.
        comando.Parameters("@IdContaPortalCliente").Value = IdContaPortalCliente

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Executando o comando SQL para exclusão.

        Try
            comando.ExecuteNonQuery()

        Catch excecaoSQL As SqlException
            'Colocando os parâmetros da consulta no SQL para facilitar a depuração em caso de erro.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)

        Catch excecao As Exception
            'A camada anterior (quem utilizou DALFactory) trata esta exceção. Se aplica a todo try/catch que segue.
            Throw excecao

        End Try

    End Sub

#End Region

#Region " Métodos _existe e _consultarIdentificador e _obterNoCheckSum "

    ''' <summary>
    ''' True when the query returns a non-empty first value. With 0 no parameter is added, under
    ''' the same rule as _obter.
    ''' </summary>
    Friend Function _existe(ByRef BDados As BancoDeDados, ByRef IdContaPortalCliente As Integer) As Boolean Implements IContaPortalClienteDAL._existe

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Definindo os comandos necessários para a consulta.

        Dim seleciona As String = ContaPortalClienteDALSQL._existeSQLSelect(IdContaPortalCliente)
        Dim comando As SqlCommand = New SqlCommand(seleciona, CType(BDados.Conexao, SqlConnection))

        If IdContaPortalCliente <> 0 Then
            With comando
                .Parameters.Add("@IdContaPortalCliente", SqlDbType.Int)
                .Parameters("@IdContaPortalCliente").Value = IdContaPortalCliente
            End With
        End If


        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Executando o comando SQL para consulta.

        Dim retorno As String

        Try
            retorno = comando.ExecuteScalar

            ' In Visual Basic, Nothing compares equal to String.Empty. When no row is returned
            ' the result is therefore False, not an error.
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch excecaoSQL As SqlException
            'Colocando os parâmetros da consulta no SQL para facilitar a depuração em caso de erro.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)

        Catch excecao As Exception
            'A camada anterior (quem utilizou DALFactory) trata esta exceção. Se aplica a todo try/catch que segue.
            Throw excecao

        End Try

    End Function

    ''' <summary>
    ''' Returns the single value produced by the identifier query, converted to Integer.
    ''' </summary>
    Friend Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IContaPortalClienteDAL._consultarIdentificador

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Definindo os comandos necessários para a consulta.

        Dim seleciona As String = ContaPortalClienteDALSQL._consultarSQLSelectIdentificador()
        Dim comando As SqlCommand = New SqlCommand(seleciona, CType(BDados.Conexao, SqlConnection))


        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Executando o comando SQL para consulta.

        Dim retorno As Integer

        Try
            ' When no row is returned, ExecuteScalar gives Nothing, which converts to 0.
            retorno = comando.ExecuteScalar
            Return retorno

        Catch excecaoSQL As SqlException
            'Colocando os parâmetros da consulta no SQL para facilitar a depuração em caso de erro.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)

        Catch excecao As Exception
            'A camada anterior (quem utilizou DALFactory) trata esta exceção. Se aplica a todo try/catch que segue.
            Throw excecao

        End Try

    End Function

    ''' <summary>
    ''' Returns the checksum of one account, or 0 when it is NULL or no row exists.
    ''' </summary>
    Friend Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdContaPortalCliente As Integer) As Integer Implements IContaPortalClienteDAL._obterNoCheckSum

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Definindo os comandos necessários para a consulta.

        Dim seleciona As String = ContaPortalClienteDALSQL._obterNoCheckSumSQLSelect(IdContaPortalCliente)
        Dim comando As SqlCommand = New SqlCommand(seleciona, CType(BDados.Conexao, SqlConnection))

        If IdContaPortalCliente <> 0 Then
            With comando
                .Parameters.Add("@IdContaPortalCliente", SqlDbType.Int)
                .Parameters("@IdContaPortalCliente").Value = IdContaPortalCliente
            End With
        End If


        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Executando o comando SQL para consulta.

        Try
            ' The query runs once for the NULL test and again to read the value, so the value
            ' returned comes from the second run. A missing row gives Nothing, which passes
            ' the test and converts to 0.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If

        Catch excecaoSQL As SqlException
            'Colocando os parâmetros da consulta no SQL para facilitar a depuração em caso de erro.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, excecaoSQL), excecaoSQL)

        Catch excecao As Exception
            'A camada anterior (quem utilizou DALFactory) trata esta exceção. Se aplica a todo try/catch que segue.
            Throw excecao

        End Try

    End Function

#End Region

#Region " Métodos _consultarComando "

    ''' <summary>
    ''' Declares every insert parameter with no values set. The callers fill them in afterwards,
    ''' so names here must match both the SQL text and the callers.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim seleciona As String = ContaPortalClienteDALSQL._consultarSQLInsert()
        Dim comando As SqlCommand = New SqlCommand(seleciona, CType(conexao, SqlConnection))

        With comando
            ' For Int the size 10 has no effect. The source column names only matter if the
            ' command is used with a DataAdapter.
            .Parameters.Add("@IdContaPortalCliente", SqlDbType.Int, 10, "IdContaPortalCliente")
            .Parameters.Add("@CdClienteNoPosto", SqlDbType.Int, 10, "CdClienteNoPosto")
            ' Size 21 limits what is sent. A longer description is cut to its first 21
            ' characters without an error.
            .Parameters.Add("@DsContaPortalCliente", SqlDbType.VarChar, 100, "DsContaPortalCliente")
            .Parameters.Add("@IdConexao", SqlDbType.Int, 10, "IdConexao")
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int, 10, "CdPessoaUsuaria")
        End With

        Return comando

    End Function

    ''' <summary>
    ''' Same parameter set as the insert command. Both lists must change together, because
    ''' _alterar and _incluir fill the same names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim seleciona As String = ContaPortalClienteDALSQL._consultarSQLUpdate()
        Dim comando As SqlCommand = New SqlCommand(seleciona, CType(conexao, SqlConnection))

        With comando
            .Parameters.Add("@IdContaPortalCliente", SqlDbType.Int, 10, "IdContaPortalCliente")
            .Parameters.Add("@CdClienteNoPosto", SqlDbType.Int, 10, "CdClienteNoPosto")
            .Parameters.Add("@DsContaPortalCliente", SqlDbType.VarChar, 100, "DsContaPortalCliente")
            .Parameters.Add("@IdConexao", SqlDbType.Int, 10, "IdConexao")
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int, 10, "CdPessoaUsuaria")
        End With

        Return comando

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdContaPortalCliente As Integer) As DbCommand

        Dim seleciona As String = ContaPortalClienteDALSQL._consultarSQLDelete()
        Dim comando As SqlCommand = New SqlCommand(seleciona, CType(conexao, SqlConnection))

        With comando
            .Parameters.Add("@IdContaPortalCliente", SqlDbType.Int, 10, "IdContaPortalCliente")
        End With

        Return comando

    End Function

#End Region


End Class
