' Reads and writes rows of account-payable types in SQL Server, plus checksum upkeep and checks on
' those rows and on their table. Each method takes SQL text from TipoContaAPagarDALSQL, builds an
' SqlCommand on the connection held by BancoDeDados, binds the code and other values as typed
' parameters, and runs it. Insert, update, delete and per-row checksum commands come from private
' builder functions that declare every parameter up front; the public operations then fill in
' values. Any SqlException is wrapped in ExecuteSqlException, whose message merges the command's
' SQL and parameters with the error.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Implements ITipoContaAPagarDAL for SQL Server. Each member runs on BDados.Conexao and keeps no
''' state between calls, so the caller decides the connection and any transaction around several
''' calls.
''' </summary>
Public Class TipoContaAPagarDALSqlServer
    Implements ITipoContaAPagarDAL

    ''' <summary>
    ''' consulta todos os itens
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoContaAPagar As Integer = 0) As DbDataReader Implements ITipoContaAPagarDAL._consultar
        ' The code is passed to the SQL builder too. The parameter below is added only when the
        ' code is nonzero, because an Integer compared with Nothing is compared with 0. A call
        ' with the default 0 therefore sends no @CdTipoContaAPagar parameter.
        Dim cmdTxt As String = TipoContaAPagarDALSQL._consultarSQLSelect(CdTipoContaAPagar)
        Dim dtrReader As SqlDataReader
        '   'Criando um comando para consultar
        Dim cmd As SqlCommand = New SqlCommand(cmdTxt, BDados.Conexao)
        If CdTipoContaAPagar <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoContaAPagar", SqlDbType.Int)
                .Parameters("@CdTipoContaAPagar").Value = CdTipoContaAPagar
            End With
        End If
        Try
            ' The open reader goes back to the caller, who owns it and must close it. Nothing here
            ' disposes the command or the reader.
            dtrReader = cmd.ExecuteReader
            Return dtrReader
        Catch ex As SqlException
            ' The SQL and parameter values of the failing command are folded into the new
            ' exception's message, and the original SqlException is kept as its inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Function

    ''' <summary>
    ''' obtem um item
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoContaAPagar As Integer) As DbDataReader Implements ITipoContaAPagarDAL._obter
        ' Builds the single-item query from the code. As in _consultar, a code of 0 adds no
        ' parameter, and the reader is handed to the caller unclosed.
        Dim cmdTxt As String = TipoContaAPagarDALSQL._obterSQLSelect(CdTipoContaAPagar)
        Dim dtrReader As SqlDataReader
        '   'Criando um comando para consultar
        Dim cmd As SqlCommand = New SqlCommand(cmdTxt, BDados.Conexao)
        If CdTipoContaAPagar <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoContaAPagar", SqlDbType.Int)
                .Parameters("@CdTipoContaAPagar").Value = CdTipoContaAPagar
            End With
        End If
        Try
            dtrReader = cmd.ExecuteReader
            Return dtrReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoContaAPagarBO As TipoContaAPagarBO) Implements ITipoContaAPagarDAL._incluir
        ' The builder declares @Cd_TipoContaAPagar, @Ds_ContaAPagar and @Ic_Sincronizado, so only
        ' their values are set here. Those names must match the insert text from
        ' TipoContaAPagarDALSQL.
        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With TipoContaAPagarBO
            ' A code of 0 equals Nothing for an Integer, so a zero code is sent as NULL and not as
            ' 0.
            If .CdTipoContaAPagar <> Nothing Then
                comando.Parameters("@Cd_TipoContaAPagar").Value = .CdTipoContaAPagar
            Else
                comando.Parameters("@Cd_TipoContaAPagar").Value = Convert.DBNull
            End If
            ' A description of Nothing is stored as NULL. An empty string is not Nothing, so it is
            ' sent as an empty value.
            If .DsContaAPagar IsNot Nothing Then
                comando.Parameters("@Ds_ContaAPagar").Value = .DsContaAPagar
            Else
                comando.Parameters("@Ds_ContaAPagar").Value = Convert.DBNull
            End If
            ' The flag is sent as is unless it holds DBNull, which is passed through as NULL.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoContaAPagarBO As TipoContaAPagarBO) Implements ITipoContaAPagarDAL._alterar
        ' Fills values exactly as _incluir does but on the update command, so a zero code also
        ' becomes NULL here.
        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With TipoContaAPagarBO
            If .CdTipoContaAPagar <> Nothing Then
                comando.Parameters("@Cd_TipoContaAPagar").Value = .CdTipoContaAPagar
            Else
                comando.Parameters("@Cd_TipoContaAPagar").Value = Convert.DBNull
            End If
            If .DsContaAPagar IsNot Nothing Then
                comando.Parameters("@Ds_ContaAPagar").Value = .DsContaAPagar
            Else
                comando.Parameters("@Ds_ContaAPagar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoContaAPagar As Integer) Implements ITipoContaAPagarDAL._excluir
        ' The builder receives the code but only declares the parameter. The value is set on the
        ' next line.
        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdTipoContaAPagar)

        ' Unlike insert and update, a code of 0 is sent as 0 here and is not turned into NULL.
        comando.Parameters("@Cd_TipoContaAPagar").Value = CdTipoContaAPagar
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Sub

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoContaAPagar As Integer) As Boolean Implements ITipoContaAPagarDAL._existe
        ' Asks for a single value for the code. A code of 0 adds no parameter, as in _consultar.
        Dim cmdTxt As String = TipoContaAPagarDALSQL._existeSQLSelect(CdTipoContaAPagar)
        Dim scalar As String

        Dim cmd As SqlCommand = New SqlCommand(cmdTxt, BDados.Conexao)
        If CdTipoContaAPagar <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoContaAPagar", SqlDbType.Int)
                .Parameters("@CdTipoContaAPagar").Value = CdTipoContaAPagar
            End With
        End If
        Try
            ' The scalar object is converted to String. When no row comes back, ExecuteScalar
            ' returns Nothing, and in VB a Nothing string equals String.Empty, so the method
            ' returns False. Any non-empty value returns True.
            scalar = cmd.ExecuteScalar
            If scalar <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Function

    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoContaAPagarDAL._consultarIdentificador
        ' Runs a parameterless query and converts its single result to Integer.
        Dim cmdTxt As String = TipoContaAPagarDALSQL._consultarSQLSelectIdentificador()
        Dim scalar As Integer
        Dim cmd As SqlCommand = New SqlCommand(cmdTxt, BDados.Conexao)
        Try
            scalar = cmd.ExecuteScalar
            Return scalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoContaAPagar As Integer) As Integer Implements ITipoContaAPagarDAL._obterNoCheckSum
        ' Reads one value for the code. A code of 0 adds no parameter.
        Dim cmdTxt As String = TipoContaAPagarDALSQL._obterNoCheckSumSQLSelect(CdTipoContaAPagar)
        '   'Criando um comando para consultar
        Dim cmd As SqlCommand = New SqlCommand(cmdTxt, BDados.Conexao)
        If CdTipoContaAPagar <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoContaAPagar", SqlDbType.Int)
                .Parameters("@CdTipoContaAPagar").Value = CdTipoContaAPagar
            End With
        End If
        Try
            ' The query runs once to test for DBNull and runs again for the value, so it reaches
            ' the server twice. Returning Nothing from an Integer function gives 0, so a NULL
            ' result reads as 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return Nothing
            End If
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Function

    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoContaAPagarBO As TipoContaAPagarBO) Implements ITipoContaAPagarDAL._atualizarCheckSumDeRegistroPAF
        ' Only the code is bound. A zero code becomes NULL, as in _incluir.
        Dim comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With TipoContaAPagarBO
            If .CdTipoContaAPagar <> Nothing Then
                comando.Parameters("@Cd_TipoContaAPagar").Value = .CdTipoContaAPagar
            Else
                comando.Parameters("@Cd_TipoContaAPagar").Value = Convert.DBNull
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Normalmente o desenvolvedor implementa em seu sistema um mecanismo que verifica a integridade dos registros existentes. É uma proteção contra alteração direta de registro no banco de dados, ou até mesmo
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoContaAPagarDAL._atualizarCheckSumDeTabelaPAF
        ' Runs the table-level checksum update with no parameters.
        Dim comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Normalmente o desenvolvedor implementa em seu sistema um mecanismo que verifica a integridade dos registros existentes. É uma proteção contra alteração direta de registro no banco de dados, ou até mesmo
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoContaAPagarDAL._validarCheckSumDeTabelaPAF
        Dim cmdTxt As String = TipoContaAPagarDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As SqlCommand = New SqlCommand(cmdTxt, BDados.Conexao)
        Dim ok As Boolean = False
        Try
            ' The table checks out only when the query's single value equals 0. Any other number
            ' returns False, for example 3 gives False and 0 gives True.
            If cmd.ExecuteScalar = 0 Then
                ok = True
            End If
            Return ok
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Normalmente o desenvolvedor implementa em seu sistema um mecanismo que verifica a integridade dos registros existentes. É uma proteção contra alteração direta de registro no banco de dados, ou até mesmo
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoContaAPagarBO As TipoContaAPagarBO) As Boolean Implements ITipoContaAPagarDAL._validarCheckSumDeRegistroPAF
        ' Validates one row by its code.
        Dim cmdTxt As String = TipoContaAPagarDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As SqlCommand = New SqlCommand(cmdTxt, BDados.Conexao)
        Dim ok As Boolean
        ' Size 10 and source column Cd_TipoContaAPagar are passed in for consistency with the
        ' builders. A zero code is then sent as NULL.
        cmd.Parameters.Add("@Cd_TipoContaAPagar", SqlDbType.Int, 10, "Cd_TipoContaAPagar")
        With TipoContaAPagarBO
            If .CdTipoContaAPagar <> Nothing Then
                cmd.Parameters("@Cd_TipoContaAPagar").Value = .CdTipoContaAPagar
            Else
                cmd.Parameters("@Cd_TipoContaAPagar").Value = Convert.DBNull
            End If
        End With
        Try
            ' ok starts False, so it becomes True only when the scalar equals 0. Any other result
            ' leaves it False.
            If cmd.ExecuteScalar = 0 Then
                ok = True
            End If
            Return ok
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns a command with the three insert parameters declared and no values set. _incluir
    ''' fills them in before it runs the command.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim cmdTxt As String = TipoContaAPagarDALSQL._consultarSQLInsert
        Dim cmd As SqlCommand = New SqlCommand(cmdTxt, conexao)
        With cmd
            .Parameters.Add("@Cd_TipoContaAPagar", SqlDbType.Int, 10, "Cd_TipoContaAPagar")
            ' The size of 30 limits how many characters of the description the parameter sends.
            .Parameters.Add("@Ds_ContaAPagar", SqlDbType.VarChar, 30, "Ds_ContaAPagar")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert builder, against the update text. _alterar
    ''' fills them in.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim cmdTxt As String = TipoContaAPagarDALSQL._consultarSQLUpdate
        Dim cmd As SqlCommand = New SqlCommand(cmdTxt, conexao)
        With cmd
            .Parameters.Add("@Cd_TipoContaAPagar", SqlDbType.Int, 10, "Cd_TipoContaAPagar")
            .Parameters.Add("@Ds_ContaAPagar", SqlDbType.VarChar, 30, "Ds_ContaAPagar")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdTipoContaAPagar As Integer) As DbCommand
        Dim cmdTxt As String = TipoContaAPagarDALSQL._consultarSQLDelete
        Dim cmd As SqlCommand = New SqlCommand(cmdTxt, conexao)
        With cmd
            .Parameters.Add("@Cd_TipoContaAPagar", SqlDbType.Int, 10, "Cd_TipoContaAPagar")
        End With
        Return cmd

    End Function

    ''' <summary>
    ''' Builds the per-row checksum update with only the code parameter declared.
    ''' _atualizarCheckSumDeRegistroPAF sets its value.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim cmdTxt As String = TipoContaAPagarDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As SqlCommand = New SqlCommand(cmdTxt, conexao)
        With cmd
            .Parameters.Add("@Cd_TipoContaAPagar", SqlDbType.Int, 10, "Cd_TipoContaAPagar")
        End With
        Return cmd
    End Function


    ''' <summary>
    ''' Normalmente o desenvolvedor implementa em seu sistema um mecanismo que verifica a integridade dos registros existentes. É uma proteção contra alteração direta de registro no banco de dados, ou até mesmo
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        ' Declares no parameters, so the SQL text must not expect any.
        Dim cmdTxt As String = TipoContaAPagarDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Return New SqlCommand(cmdTxt, conexao)
    End Function

End Class
