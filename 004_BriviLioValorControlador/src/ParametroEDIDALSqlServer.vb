' Runs the SQL Server reads and writes for EDI parameter records, which are keyed by card
' administrator, client and establishment number. Each method takes its SQL text from
' ParametroEDIDALSQL and binds it to the SqlConnection in BancoDeDados. It adds typed parameters
' only for filter values that are set, meaning non-zero ids or non-empty names. Writes use
' commands built with all four parameters, which _incluir and _alterar fill from ParametroEDIBO,
' mapping zero ids to NULL. A SqlException becomes an ExecuteSqlException with the merged SQL and
' parameter text, and other exceptions pass through unchanged.
Imports System.Data
Imports System.Data.SqlClient

Public Class ParametroEDIDALSqlServer
    Implements IParametroEDIDAL

#Region "+ Membros de IParametroEDIDAL"

    Private Function _consultar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, Optional ByVal IdAdministradoraCartao As Integer = Nothing, Optional ByVal IdCliente As Integer = Nothing, Optional ByVal NoEstabelecimento As Integer = Nothing) As Common.DbDataReader Implements IParametroEDIDAL._consultar
        Dim SQLSelect As String = ParametroEDIDALSQL._consultarSQLSelect(IdAdministradoraCartao, IdCliente, NoEstabelecimento)

        ' BDados.Conexao must be a SqlConnection for this cast to succeed.
        Dim comando As New SqlCommand(SQLSelect, CType(BDados.Conexao, SqlConnection))

        ' + SQL de FILTROS Parametro
        If IdAdministradoraCartao <> 0 Then

            With comando

                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao

            End With

        End If

        If IdCliente <> 0 Then

            With comando

                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente

            End With

        End If

        If NoEstabelecimento <> 0 Then

            With comando

                .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                .Parameters("@NoEstabelecimento").Value = NoEstabelecimento

            End With

        End If

        Try

            Dim reader As SqlDataReader

            ' The open reader goes back to the caller, who must close it before the connection
            ' runs another command, unless multiple active result sets are enabled.
            reader = comando.ExecuteReader

            Return reader

        Catch oExcecao As Data.SqlClient.SqlException

            ' The wrapper message carries the SQL text merged with its parameter values, and keeps
            ' the SqlException as the inner exception.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)

        Catch oExcecao As Exception

            Throw oExcecao

        End Try


    End Function

    ''' <summary>
    ''' Looks up by administrator and establishment only; no client id is involved. A 0 for either
    ''' argument leaves its parameter out, matching the values the SQL builder received.
    ''' </summary>
    Private Function _obter(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer) As Common.DbDataReader Implements IParametroEDIDAL._obter
        Dim SQLSelect As String = ParametroEDIDALSQL._obterSQLSelect(IdAdministradoraCartao, NoEstabelecimento)

        Dim comando As New SqlCommand(SQLSelect, CType(BDados.Conexao, SqlConnection))

        If IdAdministradoraCartao <> 0 Then
            With comando
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If NoEstabelecimento <> 0 Then
            With comando
                .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                .Parameters("@NoEstabelecimento").Value = NoEstabelecimento
            End With
        End If

        Try
            Dim reader As SqlDataReader
            reader = comando.ExecuteReader
            Return reader
        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try
    End Function

    ''' <summary>
    ''' Fills the insert from the business object. A Nothing path complement becomes an empty
    ''' string, and a 0 administrator or client id is stored as NULL. The establishment number is
    ''' sent as it is unless IsDBNull reports it as DBNull. For example, IdAdministradoraCartao 3
    ''' with IdCliente 0 sends 3 and NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef ParametroEDIBO As BriviLio.Valor.Controlador.ParametroEDIBO) Implements IParametroEDIDAL._incluir

        ' A new command with all four parameters declared is built on each call, so no values
        ' carry over between calls.
        Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ParametroEDIBO

            If Not .DsComplementoCaminhoArquivosEDI Is Nothing Then
                comando.Parameters("@DsComplementoCaminhoArquivosEDI").Value = .DsComplementoCaminhoArquivosEDI
            Else
                comando.Parameters("@DsComplementoCaminhoArquivosEDI").Value = String.Empty
            End If
            If .IdAdministradoraCartao <> 0 Then
                comando.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
            Else
                comando.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
            End If
            If .IdCliente <> 0 Then
                comando.Parameters("@IdCliente").Value = .IdCliente
            Else
                comando.Parameters("@IdCliente").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoEstabelecimento) Then
                comando.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
            Else
                comando.Parameters("@NoEstabelecimento").Value = DBNull.Value
            End If

        End With

        Try
            ' The number of rows affected is not checked.
            comando.ExecuteNonQuery()
        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the same mapping as _incluir for the update text. For example, an IdCliente of 0 is
    ''' written as NULL by either path, and a Nothing path complement as an empty string.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef ParametroEDIBO As BriviLio.Valor.Controlador.ParametroEDIBO) Implements IParametroEDIDAL._alterar

        Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ParametroEDIBO

            If Not .DsComplementoCaminhoArquivosEDI Is Nothing Then
                comando.Parameters("@DsComplementoCaminhoArquivosEDI").Value = .DsComplementoCaminhoArquivosEDI
            Else
                comando.Parameters("@DsComplementoCaminhoArquivosEDI").Value = String.Empty
            End If
            If .IdAdministradoraCartao <> 0 Then
                comando.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
            Else
                comando.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
            End If
            If .IdCliente <> 0 Then
                comando.Parameters("@IdCliente").Value = .IdCliente
            Else
                comando.Parameters("@IdCliente").Value = DBNull.Value
            End If
            If Not IsDBNull(.NoEstabelecimento) Then
                comando.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
            Else
                comando.Parameters("@NoEstabelecimento").Value = DBNull.Value
            End If

        End With

        Try
            comando.ExecuteNonQuery()
        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try

    End Sub

    ''' <summary>
    ''' Runs the delete text with no parameters supplied by this code, so what it removes depends
    ''' only on that SQL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) Implements IParametroEDIDAL._excluir

        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the scalar is a non-empty string. A missing row gives Nothing, which
    ''' Visual Basic treats as equal to String.Empty, so the result is False. A zero administrator
    ''' or establishment leaves its parameter out, as in _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer) As Boolean Implements IParametroEDIDAL._existe
        Dim SQLSelect As String = ParametroEDIDALSQL._existeSQLSelect(IdAdministradoraCartao, NoEstabelecimento)

        Dim comando As New SqlCommand(SQLSelect, CType(BDados.Conexao, SqlConnection))

        If IdAdministradoraCartao <> 0 Then
            With comando
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If NoEstabelecimento <> 0 Then
            With comando
                .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                .Parameters("@NoEstabelecimento").Value = NoEstabelecimento
            End With
        End If

        Try
            ' The Object from ExecuteScalar is converted to String implicitly before the
            ' comparison.
            Dim resultado As String = comando.ExecuteScalar()

            If resultado <> String.Empty Then Return True

            Return False
        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try
    End Function

    ''' <summary>
    ''' The scalar from the identifier query is converted implicitly to Integer on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Integer Implements IParametroEDIDAL._consultarIdentificador

        Dim SQLSelect As String = ParametroEDIDALSQL._consultarSQLSelectIdentificador()

        Dim comando As New SqlCommand(SQLSelect, CType(BDados.Conexao, SqlConnection))

        Try

            Return comando.ExecuteScalar()

        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try

    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Integer Implements IParametroEDIDAL._obterNoCheckSum

    End Function

    ''' <summary>
    ''' Fetches a folder value for an administrator name and establishment number and returns it as
    ''' text. An empty name, or Nothing, which Visual Basic compares as equal to an empty string,
    ''' leaves the name parameter out. A 0 number leaves its parameter out. A Nothing, empty or
    ''' whitespace-only scalar comes back as String.Empty, so callers can test one value for no
    ''' folder.
    ''' </summary>
    Friend Function _obterPastaArquivos(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef NmAdministradoraCartao As String, ByRef NoEstabelecimento As Integer) As String Implements IParametroEDIDAL._obterPastaArquivos
        Dim SQLSelect As String = ParametroEDIDALSQL._obterPastaArquivos(NmAdministradoraCartao, NoEstabelecimento)
        Dim comando As New SqlCommand(SQLSelect, CType(BDados.Conexao, SqlConnection))

        ' + SQL de FILTROS Parametro

        If NmAdministradoraCartao <> "" Then
            With comando
                ' The name parameter is declared as VarChar with size 50, so names longer than 50
                ' characters are cut to 50 when sent.
                .Parameters.Add("@NmAdministradoraCartao", SqlDbType.VarChar, 50)
                .Parameters("@NmAdministradoraCartao").Value = NmAdministradoraCartao
            End With
        End If

        If NoEstabelecimento <> 0 Then
            With comando
                .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                .Parameters("@NoEstabelecimento").Value = NoEstabelecimento
            End With
        End If

        Dim resultado As Object

        Try
            resultado = comando.ExecuteScalar()

            ' resultado is an Object converted implicitly to String for the whitespace test. A
            ' query that returns no row yields Nothing, and so the method returns String.Empty.
            If String.IsNullOrWhiteSpace(resultado) Then Return String.Empty

            Return resultado.ToString
        Catch oExcecao As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, oExcecao), oExcecao)
        Catch oExcecao As Exception
            Throw oExcecao
        End Try
    End Function

#End Region

#Region "+ Membros de Acesso a Dados"

    ''' <summary>
    ''' Declares the four insert parameters. The path complement has size 50, so longer values are
    ''' cut to 50 characters when sent; the sizes on the Int parameters have no effect.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLInsert As String = _
                        ParametroEDIDALSQL._consultarSQLInsert()

        Dim comando As New SqlCommand(SQLInsert, conexao)

        comando.Parameters.Add("@DsComplementoCaminhoArquivosEDI", SqlDbType.VarChar, 50, "DsComplementoCaminhoArquivosEDI")
        comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        comando.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
        comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")

        Return comando

    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert command. _alterar indexes each one by name,
    ''' so a name left out here makes _alterar fail when it sets that value.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLUpdate As String = _
                        ParametroEDIDALSQL._consultarSQLUpdate()

        Dim comando As New SqlCommand(SQLUpdate, conexao)

        comando.Parameters.Add("@DsComplementoCaminhoArquivosEDI", SqlDbType.VarChar, 50, "DsComplementoCaminhoArquivosEDI")
        comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        comando.Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
        comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")

        Return comando

    End Function

    ''' <summary>
    ''' The delete command is built with no parameters.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQLDelete As String = _
                        ParametroEDIDALSQL._consultarSQLDelete()

        Dim comando As New SqlCommand(SQLDelete, conexao)

        Return comando

    End Function

#End Region

End Class
