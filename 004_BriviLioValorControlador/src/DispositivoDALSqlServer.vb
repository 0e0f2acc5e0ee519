Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

''' <summary>
''' SQL Server implementation of IDispositivoDAL. Every method runs on the connection held by BDados
''' and never opens or closes it. SQL text comes from DispositivoDALSQL, so the parameters added
''' here must match the placeholders that text contains.
''' </summary>
Public Class DispositivoDALSqlServer
    Implements IDispositivoDAL

    ''' <summary>
    ''' Obtem a lista dos Dispositivo filtrando por uma identificação, descrição e identificação unica.
    ''' </summary>
    ''' <param name="BDados">Referência ao banco de dados utilizado</param>
    ''' <param name="IdDispositivo">Filtro de numero que identifica univocamente uma Dispositivo. Caso seja passado o valor 0, o filtro será ignorado.</param>
    ''' <param name="NmDispositivo">Filtro pelo nome do Dispositivo. Caso seja passado o valor vazio, o filtro será ignorado.</param>
    ''' <param name="NmUsuario">Filtro pelo nome do usuário do Dispositivo. Caso seja passado o valor vazio, o filtro será ignorado.</param>
    ''' <param name="DsSerie">Filtro pela série do Dispositivo. Caso seja passado o valor vazio, o filtro será ignorado.</param>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdDispositivo As Integer = 0, Optional ByVal NmDispositivo As String = "", Optional ByVal NmUsuario As String = "", Optional ByVal DsSerie As String = "") As DbDataReader Implements IDispositivoDAL._consultar

        Dim strSql As String
        strSql = DispositivoDALSQL._consultarSQLSelect(IdDispositivo, NmDispositivo, NmUsuario, DsSerie)
        Dim Cmd As New SqlCommand(strSql, BDados.Conexao)

        ' An Integer in a condition is true for any nonzero value, so 0 means "no filter" and
        ' negative ids still filter. DispositivoDALSQL gets the same values and must leave out the
        ' @IdDispositivo placeholder under the same rule.
        If (IdDispositivo) Then
            With Cmd
                .Parameters.Add("@IdDispositivo", SqlDbType.Int)
                .Parameters("@IdDispositivo").Value = IdDispositivo
            End With
        End If
        ' A blank or whitespace-only filter is skipped, but a non-blank value is sent untrimmed.
        ' For example, " abc " is sent with its spaces.
        If (NmDispositivo.Trim <> "") Then
            With Cmd
                .Parameters.Add("@NmDispositivo", SqlDbType.VarChar)
                .Parameters("@NmDispositivo").Value = NmDispositivo
            End With
        End If
        If (NmUsuario.Trim <> "") Then
            With Cmd
                .Parameters.Add("@NmUsuario", SqlDbType.VarChar)
                .Parameters("@NmUsuario").Value = NmUsuario
            End With
        End If
        If (DsSerie.Trim <> "") Then
            With Cmd
                .Parameters.Add("@DsSerie", SqlDbType.VarChar)
                .Parameters("@DsSerie").Value = DsSerie
            End With
        End If

        Try
            ' The caller owns the returned reader and must close it before running another command
            ' on the same connection.
            Return Cmd.ExecuteReader
        Catch ex As SqlException
            ' SqlException is wrapped so the message carries the command's parameter values. The
            ' original is kept as the inner exception. Other exceptions pass through.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Obtem a lista dos Dispositivo filtrando por uma chave primária.
    ''' </summary>
    ''' <param name="BDados">Referência ao banco de dados utilizado</param>
    ''' <param name="IdDispositivo">Inteiro que representa uma chave primária de uma Dispositivo. Par 0, o filtro é desconsiderado.</param>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdDispositivo As Integer) As DbDataReader Implements IDispositivoDAL._obter

        Dim strSql As String
        strSql = DispositivoDALSQL._obterSQLSelect(IdDispositivo)
        Dim Cmd As New SqlCommand(strSql, BDados.Conexao)

        If (IdDispositivo) Then
            With Cmd
                .Parameters.Add("@IdDispositivo", SqlDbType.Int)
                .Parameters("@IdDispositivo").Value = IdDispositivo
            End With
        End If

        Try
            Return Cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inclui uma nova Dispositivo utilizando um comando SQL.
    ''' </summary>
    ''' <param name="BDados">Referência ao banco de dados utilizado</param>
    ''' <param name="DispositivoBO">Dispositivo que será incluído.</param>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef DispositivoBO As DispositivoBO) Implements IDispositivoDAL._incluir
        Dim Cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With DispositivoBO
            ' A missing string is stored as an empty string, not NULL, so filters on empty text
            ' match these rows.
            If (Not .DsSenha Is Nothing) Then
                Cmd.Parameters("@DsSenha").Value = .DsSenha
            Else
                Cmd.Parameters("@DsSenha").Value = String.Empty
            End If
            If (Not .DsSerie Is Nothing) Then
                Cmd.Parameters("@DsSerie").Value = .DsSerie
            Else
                Cmd.Parameters("@DsSerie").Value = String.Empty
            End If
            If (Not IsDBNull(.IcEServidorBD)) Then
                Cmd.Parameters("@IcEServidorBD").Value = .IcEServidorBD
            Else
                Cmd.Parameters("@IcEServidorBD").Value = Convert.DBNull
            End If
            ' An id of 0 is sent as NULL rather than 0.
            If (.IdDispositivo) Then
                Cmd.Parameters("@IdDispositivo").Value = .IdDispositivo
            Else
                Cmd.Parameters("@IdDispositivo").Value = Convert.DBNull
            End If
            If (Not .NmDispositivo Is Nothing) Then
                Cmd.Parameters("@NmDispositivo").Value = .NmDispositivo
            Else
                Cmd.Parameters("@NmDispositivo").Value = String.Empty
            End If
            If (Not .NmUsuario Is Nothing) Then
                Cmd.Parameters("@NmUsuario").Value = .NmUsuario
            Else
                Cmd.Parameters("@NmUsuario").Value = String.Empty
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Altera uma Dispositivo existente na Base de Dados utilizando um comando SQL.
    ''' </summary>
    ''' <param name="BDados">Referência ao banco de dados utilizado</param>
    ''' <param name="DispositivoBO">Dispositivo que será alterado.</param>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef DispositivoBO As DispositivoBO) Implements IDispositivoDAL._alterar
        Dim Cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With DispositivoBO
            If (Not .DsSenha Is Nothing) Then
                Cmd.Parameters("@DsSenha").Value = .DsSenha
            Else
                Cmd.Parameters("@DsSenha").Value = String.Empty
            End If
            If (Not .DsSerie Is Nothing) Then
                Cmd.Parameters("@DsSerie").Value = .DsSerie
            Else
                Cmd.Parameters("@DsSerie").Value = String.Empty
            End If
            If (Not IsDBNull(.IcEServidorBD)) Then
                Cmd.Parameters("@IcEServidorBD").Value = .IcEServidorBD
            Else
                Cmd.Parameters("@IcEServidorBD").Value = Convert.DBNull
            End If
            If (.IdDispositivo) Then
                Cmd.Parameters("@IdDispositivo").Value = .IdDispositivo
            Else
                Cmd.Parameters("@IdDispositivo").Value = Convert.DBNull
            End If
            If (Not .NmDispositivo Is Nothing) Then
                Cmd.Parameters("@NmDispositivo").Value = .NmDispositivo
            Else
                Cmd.Parameters("@NmDispositivo").Value = String.Empty
            End If
            If (Not .NmUsuario Is Nothing) Then
                Cmd.Parameters("@NmUsuario").Value = .NmUsuario
            Else
                Cmd.Parameters("@NmUsuario").Value = String.Empty
            End If
        End With

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um Dispositivo existente na Base de Dados utilizando um comando SQL.
    ''' </summary>
    ''' <param name="BDados">Referência ao banco de dados utilizado</param>
    ''' <param name="IdDispositivo">Valor numérico que representa uma chave primária válida para a B.D.</param>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdDispositivo As Integer) Implements IDispositivoDAL._excluir
        ' The helper only declares @IdDispositivo. Its value is assigned here.
        Dim Cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdDispositivo)
        Cmd.Parameters("@IdDispositivo").Value = IdDispositivo

        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se uma Dispositivo existe na Base de Dados utilizando um comando SQL.
    ''' </summary>
    ''' <param name="BDados">Referência ao banco de dados utilizado</param>
    ''' <param name="IdDispositivo">Valor numérico que representa uma chave primária válida. Se for passado 0, será desconsiderado do filtro.</param>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdDispositivo As Integer) As Boolean Implements IDispositivoDAL._existe

        Dim strSql As String
        strSql = DispositivoDALSQL._existeSQLSelect(IdDispositivo)
        Dim Cmd As New SqlCommand(strSql, BDados.Conexao)

        If (IdDispositivo) Then
            With Cmd
                .Parameters.Add("@IdDispositivo", SqlDbType.Int)
                .Parameters("@IdDispositivo").Value = IdDispositivo
            End With
        End If

        Try
            Dim retorno As String
            ' ExecuteScalar gives Nothing when no row is returned. In Visual Basic, Nothing
            ' compares equal to String.Empty, so "no row" yields False.
            retorno = Cmd.ExecuteScalar()

            If (retorno <> String.Empty) Then
                Return True
            End If

            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IDispositivoDAL._consultarIdentificador

        Dim strSql As String
        strSql = DispositivoDALSQL._consultarSQLSelectIdentificador()
        Dim Cmd As New SqlCommand(strSql, BDados.Conexao)

        Try
            Dim retorno As Integer
            ' Nothing from an empty result converts to 0 when assigned to an Integer.
            retorno = Cmd.ExecuteScalar()

            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdDispositivo As Integer) As Integer Implements IDispositivoDAL._obterNoCheckSum

        Dim strSql As String
        strSql = DispositivoDALSQL._obterNoCheckSumSQLSelect(IdDispositivo)
        Dim Cmd As New SqlCommand(strSql, BDados.Conexao)

        If (IdDispositivo) Then
            With Cmd
                .Parameters.Add("@IdDispositivo", SqlDbType.Int)
                .Parameters("@IdDispositivo").Value = IdDispositivo
            End With
        End If

        Try

            ' A NULL checksum is returned as 0. Otherwise the query runs a second time, and that
            ' second result is what is returned.
            If (IsDBNull(Cmd.ExecuteScalar())) Then
                Return 0
            Else
                Return Cmd.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Retorna um comando SELECT INSERT já preenchido para realizar a operação de incluir dados
    ''' em banco com otimizações e com tipos definidos de forma a acelerar a operação.
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sqlString As String = DispositivoDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(sqlString, conexao)
        ' The size caps the data sent: a string longer than 50 characters is cut to 50. For Bit
        ' and Int the size has no effect. The last argument names a source column and is only read
        ' by data adapters.
        cmd.Parameters.Add("@DsSenha", SqlDbType.VarChar, 50, "DsSenha")
        cmd.Parameters.Add("@DsSerie", SqlDbType.VarChar, 50, "DsSerie")
        cmd.Parameters.Add("@IcEServidorBD", SqlDbType.Bit, 6, "IcEServidorBD")
        cmd.Parameters.Add("@IdDispositivo", SqlDbType.Int, 10, "IdDispositivo")
        cmd.Parameters.Add("@NmDispositivo", SqlDbType.VarChar, 50, "NmDispositivo")
        cmd.Parameters.Add("@NmUsuario", SqlDbType.VarChar, 50, "NmUsuario")
        Return cmd
    End Function

    ''' <summary>
    ''' Retorna um comando SELECT UPDATE já preenchido para realizar a operação de alterar dados
    ''' em banco com otimizações e com tipos definidos de forma a acelerar a operação.
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        ' Must declare the same parameter set as _consultarComandoIncluir, because _alterar
        ' assigns the same six names.
        Dim sqlString As String = DispositivoDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(sqlString, conexao)
        cmd.Parameters.Add("@DsSenha", SqlDbType.VarChar, 50, "DsSenha")
        cmd.Parameters.Add("@DsSerie", SqlDbType.VarChar, 50, "DsSerie")
        cmd.Parameters.Add("@IcEServidorBD", SqlDbType.Bit, 6, "IcEServidorBD")
        cmd.Parameters.Add("@IdDispositivo", SqlDbType.Int, 10, "IdDispositivo")
        cmd.Parameters.Add("@NmDispositivo", SqlDbType.VarChar, 50, "NmDispositivo")
        cmd.Parameters.Add("@NmUsuario", SqlDbType.VarChar, 50, "NmUsuario")
        Return cmd
    End Function

    ''' <summary>
    ''' Retorna um comando SELECT DELETE já preenchido para realizar a operação de excluir dados
    ''' em banco com otimizações e com tipos definidos de forma a acelerar a operação.
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdDispositivo As Integer) As DbCommand
        Dim sqlString As String = DispositivoDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(sqlString, conexao)
        cmd.Parameters.Add("@IdDispositivo", SqlDbType.Int, 10, "IdDispositivo")
        Return cmd
    End Function

End Class
