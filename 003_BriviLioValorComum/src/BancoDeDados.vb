Imports System.Data.Common

''' <summary>
''' The database session every BP hands to its DALs: the connection of a system module (or of a
''' controller), opened and closed around each call, the transaction in course and the user.
''' Connections are built by the parts that know where each database lives: the program hands in
''' FabricaDeDados.ObterConexao of the business layer (per module) and of the Controlador (per
''' controller name) at start, through ObterConexaoDoModulo and ObterConexaoDoControlador.
''' </summary>
Public Class BancoDeDados

    Public Shared ObterConexaoDoModulo As Func(Of Enumerador.ModuloSistema, String, DbConnection)
    Public Shared ObterConexaoDoControlador As Func(Of String, String, DbConnection)

    ' Several sessions may share one cached connection, so nested opens are counted per
    ' connection and only the last close really closes it.
    Private Shared ReadOnly _aberturas As New Dictionary(Of DbConnection, Integer)

    Public Property Conexao As DbConnection
    Public Property transacao As DbTransaction
    Public Property UsuarioVO As UsuarioVO
    Public Property NoModuloSistema As Enumerador.ModuloSistema
    Public Property NmControlador As String
    Public Property DsConexao As String
    Public Property CdSequencia As Integer

    Public Sub New(ByVal NoModuloSistema As Enumerador.ModuloSistema, Optional ByVal DsConexao As String = "")
        Me.NoModuloSistema = NoModuloSistema
        Me.DsConexao = DsConexao
        Me.Conexao = ObterConexaoDoModulo(NoModuloSistema, DsConexao)
    End Sub

    Public Sub New(ByVal NmControlador As String, ByVal DsConexao As String)
        Me.NmControlador = NmControlador
        Me.DsConexao = DsConexao
        Me.Conexao = ObterConexaoDoControlador(NmControlador, DsConexao)
    End Sub

    Public Sub AbrirConexao()
        SyncLock _aberturas
            If Conexao.State <> ConnectionState.Open Then
                Conexao.Open()
                _aberturas(Conexao) = 1
                If Transactions.Transaction.Current IsNot Nothing Then
                    ' Under Mono a connection still open when its TransactionScope ends stays bound to
                    ' the ended transaction and refuses every later command, so it is opened again
                    ' outside it (as .NET unbinds it), for the sessions that go on using it.
                    Dim ConexaoAlistada As DbConnection = Conexao
                    AddHandler Transactions.Transaction.Current.TransactionCompleted,
                        Sub()
                            SyncLock _aberturas
                                If Not _aberturas.ContainsKey(ConexaoAlistada) Then Return
                                ConexaoAlistada.Close()
                                Using New Transactions.TransactionScope(Transactions.TransactionScopeOption.Suppress)
                                    ConexaoAlistada.Open()
                                End Using
                            End SyncLock
                        End Sub
                End If
            ElseIf _aberturas.ContainsKey(Conexao) Then
                _aberturas(Conexao) += 1
            End If
        End SyncLock
    End Sub

    Public Sub FecharConexao()
        If Conexao Is Nothing Then Return
        SyncLock _aberturas
            Dim QtAberturas As Integer = 0
            _aberturas.TryGetValue(Conexao, QtAberturas)
            If QtAberturas > 1 Then
                _aberturas(Conexao) = QtAberturas - 1
            Else
                _aberturas.Remove(Conexao)
                If Transactions.Transaction.Current IsNot Nothing Then
                    ' Under Mono, closing an enlisted connection before its TransactionScope ends
                    ' makes the commit fail, so it is closed once the transaction has completed.
                    Dim ConexaoAlistada As DbConnection = Conexao
                    AddHandler Transactions.Transaction.Current.TransactionCompleted,
                        Sub()
                            SyncLock _aberturas
                                If Not _aberturas.ContainsKey(ConexaoAlistada) Then ConexaoAlistada.Close()
                            End SyncLock
                        End Sub
                ElseIf Conexao.State <> ConnectionState.Closed Then
                    Conexao.Close()
                End If
            End If
        End SyncLock
    End Sub

    Private Function _criarComando(ByVal TipoComando As CommandType, ByVal DsComando As String) As DbCommand
        Dim Comando As DbCommand = Conexao.CreateCommand()
        Comando.CommandType = TipoComando
        Comando.CommandText = DsComando
        Comando.Transaction = transacao
        Return Comando
    End Function

    Public Function ExecutarConsulta(ByVal TipoComando As CommandType, ByVal DsComando As String) As DbDataReader
        Return _criarComando(TipoComando, DsComando).ExecuteReader()
    End Function

    Public Function ExecutarManipulacao(ByVal TipoComando As CommandType, ByVal DsComando As String) As Integer
        Return _criarComando(TipoComando, DsComando).ExecuteNonQuery()
    End Function

    Public Function ExecutarScalar(ByVal TipoComando As CommandType, ByVal DsComando As String) As Object
        Return _criarComando(TipoComando, DsComando).ExecuteScalar()
    End Function

End Class
