' Persists and queries module-system message rows on SQL Server through the open connection held
' by a BancoDeDados instance. Each operation asks MensagemModuloSistemaDALSQL for its statement
' text, wraps it in a SqlCommand on BDados.Conexao, fills named parameters and runs it as a
' reader, a scalar or a non-query. Writes go through private factory functions that declare
' parameter names, types and sizes, and the calling method then assigns values by those same
' names. Every SqlException is rethrown as ExecuteSqlException carrying text built from the
' failing command. Opening, transactions and closing of the connection are left to the caller.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports System.Data.Common

#Region "02 MensagemModuloSistemaDALSqlServer"
''' <summary>
''' All members are Private and bound through Implements, so callers reach them only through an
''' IMensagemModuloSistemaDAL reference, not through this class type.
''' </summary>
Public Class MensagemModuloSistemaDALSqlServer
    Implements IMensagemModuloSistemaDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal NmComputador As String = "", _
                        Optional ByVal NmModuloSistema As String = "", Optional ByVal IcConcluido As Integer = -1) As DbDataReader Implements IMensagemModuloSistemaDAL._consultar
        Dim SQL As String = MensagemModuloSistemaDALSQL._consultarSQLSelect(NmComputador, NmModuloSistema, IcConcluido)
        Dim cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)
        ' These filter parameters use names without underscores, such as @NmComputador, unlike the
        ' @Nm_Computador form used by the insert, update and queue commands.
        If NmComputador <> String.Empty Then
            With cmd
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If
        If NmModuloSistema <> String.Empty Then
            With cmd
                .Parameters.Add("@NmModuloSistema", SqlDbType.VarChar)
                .Parameters("@NmModuloSistema").Value = NmModuloSistema
            End With
        End If
        ' An IcConcluido of 0 is a real filter value; only -1 means no filter.
        If IcConcluido <> -1 Then
            With cmd
                .Parameters.Add("@IcConcluido", SqlDbType.Int)
                .Parameters("@IcConcluido").Value = IcConcluido
            End With
        End If
        ' While this reader stays open, the connection cannot run other commands unless multiple
        ' active result sets are enabled, so the caller should consume and close it before the
        ' next call on BDados.
        Try
            Dim dr As SqlClient.SqlDataReader
            dr = cmd.ExecuteReader
            Return dr
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the fixed select from _obterSQLSelect with no parameters and hands back the open
    ''' reader, under the same close-before-reuse rule as _consultar.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados) As DbDataReader Implements IMensagemModuloSistemaDAL._obter
        Dim SQL As String = MensagemModuloSistemaDALSQL._obterSQLSelect()
        Dim cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)
        Try
            Dim dr As SqlClient.SqlDataReader
            dr = cmd.ExecuteReader
            Return dr
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. The command comes from _consultarComandoIncluir
    ''' with its six parameters already declared, and each property is copied in, with Nothing
    ''' strings sent as DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef MensagemModuloSistemaBO As MensagemModuloSistemaBO) Implements IMensagemModuloSistemaDAL._incluir
        Dim Comando As DbCommand
        Comando = _consultarComandoIncluir(BDados.Conexao)
        With MensagemModuloSistemaBO
            If Not .DsMensagem Is Nothing Then
                Comando.Parameters("@Ds_Mensagem").Value = .DsMensagem
            Else
                Comando.Parameters("@Ds_Mensagem").Value = System.Convert.DBNull
            End If
            If Not .DsRespostaMensagem Is Nothing Then
                Comando.Parameters("@Ds_RespostaMensagem").Value = .DsRespostaMensagem
            Else
                Comando.Parameters("@Ds_RespostaMensagem").Value = System.Convert.DBNull
            End If
            ' IcConcluido is tested with IsDBNull rather than Is Nothing, so only a DBNull value
            ' in the property is sent as NULL.
            If Not IsDBNull(.IcConcluido) Then
                Comando.Parameters("@Ic_Concluido").Value = .IcConcluido
            Else
                Comando.Parameters("@Ic_Concluido").Value = System.Convert.DBNull
            End If
            If Not .NmComputador Is Nothing Then
                Comando.Parameters("@Nm_Computador").Value = .NmComputador
            Else
                Comando.Parameters("@Nm_Computador").Value = System.Convert.DBNull
            End If
            If Not .NmModuloSistema Is Nothing Then
                Comando.Parameters("@Nm_ModuloSistema").Value = .NmModuloSistema
            Else
                Comando.Parameters("@Nm_ModuloSistema").Value = System.Convert.DBNull
            End If
            ' A False IcSincronizado is sent as DBNull rather than 0, so the column receives NULL
            ' in that case; only True is written as a bit value.
            If Not .IcSincronizado = False Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same parameter mapping as _incluir, including False IcSincronizado becoming DBNull,
    ''' but runs the update text from _consultarSQLUpdate. Which rows change is decided by that SQL
    ''' together with these six values.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef MensagemModuloSistemaBO As MensagemModuloSistemaBO) Implements IMensagemModuloSistemaDAL._alterar
        Dim Comando As DbCommand
        Comando = _consultarComandoAtualizar(BDados.Conexao)
        With MensagemModuloSistemaBO
            If Not .DsMensagem Is Nothing Then
                Comando.Parameters("@Ds_Mensagem").Value = .DsMensagem
            Else
                Comando.Parameters("@Ds_Mensagem").Value = System.Convert.DBNull
            End If
            If Not .DsRespostaMensagem Is Nothing Then
                Comando.Parameters("@Ds_RespostaMensagem").Value = .DsRespostaMensagem
            Else
                Comando.Parameters("@Ds_RespostaMensagem").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcConcluido) Then
                Comando.Parameters("@Ic_Concluido").Value = .IcConcluido
            Else
                Comando.Parameters("@Ic_Concluido").Value = System.Convert.DBNull
            End If
            If Not .NmComputador Is Nothing Then
                Comando.Parameters("@Nm_Computador").Value = .NmComputador
            Else
                Comando.Parameters("@Nm_Computador").Value = System.Convert.DBNull
            End If
            If Not .NmModuloSistema Is Nothing Then
                Comando.Parameters("@Nm_ModuloSistema").Value = .NmModuloSistema
            Else
                Comando.Parameters("@Nm_ModuloSistema").Value = System.Convert.DBNull
            End If
            If Not .IcSincronizado = False Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the delete text from _consultarSQLDelete with no parameters bound, so its scope is
    ''' fixed entirely by that SQL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados) Implements IMensagemModuloSistemaDAL._excluir
        Dim Comando As DbCommand
        Comando = _consultarComandoExcluir(BDados.Conexao)
        Try
            Comando.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query yields a value. The scalar is assigned to a String. A
    ''' Nothing result, as when no row comes back, compares equal to String.Empty under VB string
    ''' comparison and returns False, as does an empty string; any non-empty text returns True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados) As Boolean Implements IMensagemModuloSistemaDAL._existe
        Dim SQL As String = MensagemModuloSistemaDALSQL._existeSQLSelect()
        Dim cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)
        Try
            Dim Tmp As String
            Tmp = cmd.ExecuteScalar
            If Not Tmp = String.Empty Then Return True Else Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row from the identifier query, converted to Integer by
    ''' VB's implicit conversion; a Nothing result converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMensagemModuloSistemaDAL._consultarIdentificador
        Dim SQL As String = MensagemModuloSistemaDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)
        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum number from _obterNoCheckSumSQLSelect, mapping a DBNull scalar to 0;
    ''' any other scalar is converted to Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer Implements IMensagemModuloSistemaDAL._obterNoCheckSum
        Dim SQL As String = MensagemModuloSistemaDALSQL._obterNoCheckSumSQLSelect()
        Dim cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        Try
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Opens a reader over the queued messages for one computer and module. Both parameters are
    ''' always added, so the queue SQL must declare both placeholders. The ByRef strings are only
    ''' read, never reassigned.
    ''' </summary>
    Private Function _obterFilaDeMensagem(ByRef BDados As BancoDeDados, ByRef NmComputador As String, ByRef NmModuloSistema As String) As DbDataReader Implements IMensagemModuloSistemaDAL._obterFilaDeMensagem
        Dim SQL As String = MensagemModuloSistemaDALSQL.SelectObterFilaDeMensagemSQL()
        Dim cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)
        With cmd
            .Parameters.Add("@Nm_Computador", SqlDbType.VarChar)
            .Parameters("@Nm_Computador").Value = NmComputador
        End With
        With cmd
            .Parameters.Add("@Nm_ModuloSistema", SqlDbType.VarChar)
            .Parameters("@Nm_ModuloSistema").Value = NmModuloSistema
        End With
        Try
            Dim dr As SqlClient.SqlDataReader
            dr = cmd.ExecuteReader
            Return dr
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Records the reply to a message. The reply is split on semicolons with a case-insensitive
    ''' text comparison, and its second field chooses the action. Example: "OK;1" gives Dados(1) =
    ''' "1", so the ResponderMensagemSQLDelete command runs. "OK;0" instead runs the update with
    ''' Ic_Concluido set to 1 and stores the full reply text.
    ''' </summary>
    Private Sub _responderMensagem(ByRef BDados As BancoDeDados, ByRef NmComputador As String, ByRef NmModuloSistema As String, ByRef DsMensagem As String, ByRef DsRespostaMensagem As String) Implements IMensagemModuloSistemaDAL._responderMensagem

        Dim Dados() As String = Split(DsRespostaMensagem, ";", , CompareMethod.Text)
        Dim Comando As DbCommand

        ' The MEDIDORDETANQUE module always takes the update path without looking at the reply
        ' fields, so its replies need no semicolon.
        If NmModuloSistema = "MEDIDORDETANQUE" Then
            Comando = _obterComandoResponderMensagemAtualizar(BDados.Conexao)
            With Comando
                .Parameters("@Ic_Concluido").Value = 1
                If Not NmComputador Is Nothing Then
                    .Parameters("@Nm_Computador").Value = NmComputador
                Else
                    .Parameters("@Nm_Computador").Value = System.Convert.DBNull
                End If
                If Not NmModuloSistema Is Nothing Then
                    .Parameters("@Nm_ModuloSistema").Value = NmModuloSistema
                Else
                    .Parameters("@Nm_ModuloSistema").Value = System.Convert.DBNull
                End If
                If Not DsMensagem Is Nothing Then
                    .Parameters("@Ds_Mensagem").Value = DsMensagem
                Else
                    .Parameters("@Ds_Mensagem").Value = System.Convert.DBNull
                End If
                If Not DsRespostaMensagem Is Nothing Then
                    .Parameters("@Ds_RespostaMensagem").Value = DsRespostaMensagem
                Else
                    .Parameters("@Ds_RespostaMensagem").Value = System.Convert.DBNull
                End If
            End With
        Else

            ' Every other module needs at least one semicolon in the reply. With a single field,
            ' Dados has only index 0, and this access throws IndexOutOfRangeException before any
            ' command runs.
            If Dados(1) = "1" Then
                ' The delete command binds only computer, module and message text, so
                ' DsRespostaMensagem is not set on this path.
                Comando = _obterComandoResponderMensagemExcluir(BDados.Conexao)
                With Comando
                    If Not NmComputador Is Nothing Then
                        .Parameters("@Nm_Computador").Value = NmComputador
                    Else
                        .Parameters("@Nm_Computador").Value = System.Convert.DBNull
                    End If
                    If Not NmModuloSistema Is Nothing Then
                        .Parameters("@Nm_ModuloSistema").Value = NmModuloSistema
                    Else
                        .Parameters("@Nm_ModuloSistema").Value = System.Convert.DBNull
                    End If
                    If Not DsMensagem Is Nothing Then
                        .Parameters("@Ds_Mensagem").Value = DsMensagem
                    Else
                        .Parameters("@Ds_Mensagem").Value = System.Convert.DBNull
                    End If
                End With
            Else
                ' Uses the same update binding as the MEDIDORDETANQUE branch: Ic_Concluido is
                ' fixed at 1 and the whole reply, unsplit, is stored.
                Comando = _obterComandoResponderMensagemAtualizar(BDados.Conexao)
                With Comando
                    .Parameters("@Ic_Concluido").Value = 1
                    If Not NmComputador Is Nothing Then
                        .Parameters("@Nm_Computador").Value = NmComputador
                    Else
                        .Parameters("@Nm_Computador").Value = System.Convert.DBNull
                    End If
                    If Not NmModuloSistema Is Nothing Then
                        .Parameters("@Nm_ModuloSistema").Value = NmModuloSistema
                    Else
                        .Parameters("@Nm_ModuloSistema").Value = System.Convert.DBNull
                    End If
                    If Not DsMensagem Is Nothing Then
                        .Parameters("@Ds_Mensagem").Value = DsMensagem
                    Else
                        .Parameters("@Ds_Mensagem").Value = System.Convert.DBNull
                    End If
                    If Not DsRespostaMensagem Is Nothing Then
                        .Parameters("@Ds_RespostaMensagem").Value = DsRespostaMensagem
                    Else
                        .Parameters("@Ds_RespostaMensagem").Value = System.Convert.DBNull
                    End If
                End With
            End If
        End If

        ' Comando is assigned on every branch above, so a command always exists at this point.
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by computer, module and message text using the same factory as the delete branch of
    ''' _responderMensagem, so both share one SQL statement and one parameter set.
    ''' </summary>
    Private Sub _excluirMensagem(ByRef BDados As BancoDeDados, ByRef NmComputador As String, ByRef NmModuloSistema As String, ByRef DsMensagem As String) Implements IMensagemModuloSistemaDAL._excluirMensagem
        Dim Comando As DbCommand
        Comando = _obterComandoResponderMensagemExcluir(BDados.Conexao)
        With Comando
            If Not NmComputador Is Nothing Then
                .Parameters("@Nm_Computador").Value = NmComputador
            Else
                .Parameters("@Nm_Computador").Value = System.Convert.DBNull
            End If
            If Not NmModuloSistema Is Nothing Then
                .Parameters("@Nm_ModuloSistema").Value = NmModuloSistema
            Else
                .Parameters("@Nm_ModuloSistema").Value = System.Convert.DBNull
            End If
            If Not DsMensagem Is Nothing Then
                .Parameters("@Ds_Mensagem").Value = DsMensagem
            Else
                .Parameters("@Ds_Mensagem").Value = System.Convert.DBNull
            End If
        End With
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Runs the statement from _selectUpDateCheckSumDeRegistroPAFSQL as a non-query through the
    ''' command built by _obterComandoCheckSumDeRegistroPAF.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MensagemModuloSistema As MensagemModuloSistemaBO) Implements IMensagemModuloSistemaDAL._atualizarCheckSumDeRegistroPAF
        Dim Comando As DbCommand
        Comando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Executes the table-level checksum statement built by
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF, with SqlException wrapped like the other writes.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IMensagemModuloSistemaDAL._atualizarCheckSumDeTabelaPAF
        Dim Comando As DbCommand
        Comando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IMensagemModuloSistemaDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = MensagemModuloSistemaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)
        Dim valido As Boolean = False
        Try

            Return valido

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MensagemModuloSistema As MensagemModuloSistemaBO) As Boolean Implements IMensagemModuloSistemaDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = MensagemModuloSistemaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlClient.SqlCommand(SQL, BDados.Conexao)
        Dim resultado As Boolean
        Try
            Return resultado
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluirMensagemModuloSistema(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoTanque As Integer) Implements IMensagemModuloSistemaDAL._incluirMensagemModuloSistema
        Dim SQL As String = MensagemModuloSistemaDALSQL._incluirMensagemModuloSistemaSQL(NoTanque)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        If NoTanque > 0 Then
            With cmd
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub _ExcluirMensagemModuloSistema(ByRef BDados As BancoDeDados, NmModuloSistema As String) Implements IMensagemModuloSistemaDAL._ExcluirMensagemModuloSistema
        Dim SQL As String = MensagemModuloSistemaDALSQL._excluirMensagemModuloSistemaSQL(NmModuloSistema)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@NmModuloSistema", SqlDbType.VarChar)
            .Parameters("@NmModuloSistema").Value = NmModuloSistema
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '/*
    '* Utilizados nas rotinas de insert, update e delete
    '*/
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        ' Declares the six insert parameters by name, type, maximum size and source column.
        ' _incluir later looks them up by these exact names, so renaming one here means changing
        ' its setter and the SQL text as well, or the lookup fails. Source column names matter
        ' only if the command is used by a data adapter.
        Dim SQL As String = MensagemModuloSistemaDALSQL._consultarSQLInsert()
        Dim Cmd As New SqlCommand(SQL, conexao)
        With Cmd
            .Parameters.Add("@Ds_Mensagem", SqlDbType.VarChar, 100, "Ds_Mensagem")
            .Parameters.Add("@Ds_RespostaMensagem", SqlDbType.VarChar, 400, "Ds_RespostaMensagem")
            .Parameters.Add("@Ic_Concluido", SqlDbType.Bit, 6, "Ic_Concluido")
            .Parameters.Add("@Nm_Computador", SqlDbType.VarChar, 30, "Nm_Computador")
            .Parameters.Add("@Nm_ModuloSistema", SqlDbType.VarChar, 30, "Nm_ModuloSistema")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 2, "Ic_Sincronizado")
        End With
        Return Cmd
    End Function

    ''' <summary>
    ''' Mirrors _consultarComandoIncluir with the update text; _alterar relies on the identical six
    ''' names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = MensagemModuloSistemaDALSQL._consultarSQLUpdate()
        Dim Cmd As New SqlCommand(SQL, conexao)
        With Cmd
            .Parameters.Add("@Ds_Mensagem", SqlDbType.VarChar, 100, "Ds_Mensagem")
            .Parameters.Add("@Ds_RespostaMensagem", SqlDbType.VarChar, 400, "Ds_RespostaMensagem")
            .Parameters.Add("@Ic_Concluido", SqlDbType.Bit, 6, "Ic_Concluido")
            .Parameters.Add("@Nm_Computador", SqlDbType.VarChar, 30, "Nm_Computador")
            .Parameters.Add("@Nm_ModuloSistema", SqlDbType.VarChar, 30, "Nm_ModuloSistema")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 2, "Ic_Sincronizado")
        End With
        Return Cmd
    End Function

    ''' <summary>
    ''' Returns the delete command without declaring any parameters.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = MensagemModuloSistemaDALSQL._consultarSQLDelete()
        Dim Cmd As New SqlCommand(SQL, conexao)
        Return Cmd
    End Function


    ''' <summary>
    ''' Builds the reply-update command. Here Ic_Concluido is declared as Int rather than Bit, and
    ''' no Ic_Sincronizado parameter exists, matching the five values that _responderMensagem sets.
    ''' </summary>
    Private Function _obterComandoResponderMensagemAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = MensagemModuloSistemaDALSQL.ResponderMensagemSQLUpdate()
        Dim Cmd As New SqlCommand(SQL, conexao)
        With Cmd

            .Parameters.Add("@Ds_Mensagem", SqlDbType.VarChar, 100, "Ds_Mensagem")
            .Parameters.Add("@Ds_RespostaMensagem", SqlDbType.VarChar, 400, "Ds_RespostaMensagem")
            .Parameters.Add("@Ic_Concluido", SqlDbType.Int, 2, "Ic_Concluido")
            .Parameters.Add("@Nm_Computador", SqlDbType.VarChar, 30, "Nm_Computador")
            .Parameters.Add("@Nm_ModuloSistema", SqlDbType.VarChar, 30, "Nm_ModuloSistema")
        End With
        Return Cmd
    End Function


    ''' <summary>
    ''' Declares only the three key parameters, which both the delete branch of _responderMensagem
    ''' and _excluirMensagem fill.
    ''' </summary>
    Private Function _obterComandoResponderMensagemExcluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = MensagemModuloSistemaDALSQL.ResponderMensagemSQLDelete()
        Dim Cmd As New SqlCommand(SQL, conexao)
        With Cmd
            .Parameters.Add("@Nm_Computador", SqlDbType.VarChar, 30, "Nm_Computador")
            .Parameters.Add("@Nm_ModuloSistema", SqlDbType.VarChar, 30, "Nm_ModuloSistema")
            .Parameters.Add("@Ds_Mensagem", SqlDbType.VarChar, 100, "Ds_Mensagem")
        End With
        Return Cmd
    End Function


    ''' <summary>
    ''' Wraps the record checksum statement in a command with no declared parameters.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = MensagemModuloSistemaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Cmd As New SqlClient.SqlCommand(SQL, conexao)
        Return Cmd
    End Function

    ''' <summary>
    ''' Wraps the table checksum statement in a command the same way.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = MensagemModuloSistemaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Cmd As New SqlClient.SqlCommand(SQL, conexao)
        Return Cmd
    End Function
End Class
#End Region
