' Builds a business layer for revenue items (ItemReceitaBO) that sits between callers and the
' data-access object made by FabricaDeDados.FabricarItemReceitaDAL. Public reads open the shared
' BancoDeDados connection, run a permission check, turn each DbDataReader row into an
' ItemReceitaBO with DBNull mapped to 0, False or String.Empty, and close the connection in
' Finally. The Friend variants _consultar and _obter do the same mapping but expect the caller to
' have opened the connection already. Writes hand the shared BancoDeDados to each object through
' DefinirBDados and let the object persist itself; saves and deletes run inside a new
' TransactionScope, while Incluir and Alterar do not.
Imports System.Transactions
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class ItemReceitaBP

    ''' <summary>
    ''' The one database handle behind every call in this class; it is also handed to each
    ''' ItemReceitaBO built or saved here, so objects and this class work through the same
    ''' connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The caller's user data, passed with BDados to Contexto._obterUsuario each time
    ''' _acessoPermitido runs.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public Event AndamentoItemReceita(ByVal DsAndamento As String)

    ''' <summary>
    ''' Refuses construction without a system module by always throwing
    ''' ContrutorBPSemModuloException, so no instance can exist with _BDados unset through this
    ''' path.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ItemReceitaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument; each listed module
    ''' maps to itself. A module value not listed in the Select Case leaves _BDados as Nothing, and
    ''' the first later call that uses BDados fails.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Web
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Web, "")
            Case Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.ValorSync
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorSync, "")
            Case Enumerador.ModuloSistema.CT_e
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CT_e, "")
            Case Enumerador.ModuloSistema.ValorListagem
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorListagem, "")
            Case Enumerador.ModuloSistema.PedidoDQ
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PedidoDQ, "")
            Case Enumerador.ModuloSistema.ControleCAT
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleCAT, "")
            Case Enumerador.ModuloSistema.GFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GFe, "")
            Case Enumerador.ModuloSistema.SuporteEstoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SuporteEstoque, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Takes an existing BancoDeDados rather than creating one, so another component can share its
    ''' connection and call the Friend methods _consultar and _obter on it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Returns every row the DAL's _consultar yields for the three keys, in reader order; each key
    ''' defaults to 0 and is passed to the DAL unchanged. Opens and closes the connection itself, so
    ''' it must not be called where the caller's open connection should stay open.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSeqReceita As Integer = 0, Optional ByVal NoItemReceita As Integer = 0) As List(Of ItemReceitaBO)
        Dim ItemReceitaDAL As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL()
        Dim DadosItemReceita As DbDataReader = Nothing
        Dim ItemReceitas As New List(Of ItemReceitaBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            DadosItemReceita = ItemReceitaDAL._consultar(Me.BDados, CdPessoaUsuaria, CdSeqReceita, NoItemReceita)
            While DadosItemReceita.Read()
                ' Each object is created bound to the same BDados so it can later save or delete
                ' through it.
                Dim objItemReceita As ItemReceitaBO = New ItemReceitaBO(Me.BDados)
                With objItemReceita
                    ' Every column follows the same rule: DBNull becomes the type's empty value (0
                    ' for codes, False for Ic_Sincronizado, String.Empty for names, 0.0@ for the
                    ' amount), otherwise the value is converted with CInt, CBool, CStr or CDec.
                    If (DadosItemReceita("Cd_CentroDeResultado") IsNot DBNull.Value) Then
                        .CdCentroDeResultado = CInt(DadosItemReceita("Cd_CentroDeResultado"))
                    Else : .CdCentroDeResultado = 0
                    End If
                    If (DadosItemReceita("Cd_ContaGerencial") IsNot DBNull.Value) Then
                        .CdContaGerencial = CInt(DadosItemReceita("Cd_ContaGerencial"))
                    Else : .CdContaGerencial = 0
                    End If
                    If (DadosItemReceita("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = CInt(DadosItemReceita("Cd_PessoaUsuaria"))
                    Else : .CdPessoaUsuaria = 0
                    End If
                    If (DadosItemReceita("Cd_SeqReceita") IsNot DBNull.Value) Then
                        .CdSeqReceita = CInt(DadosItemReceita("Cd_SeqReceita"))
                    Else : .CdSeqReceita = 0
                    End If
                    If (DadosItemReceita("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = CBool(DadosItemReceita("Ic_Sincronizado"))
                    Else : .IcSincronizado = False
                    End If
                    If (DadosItemReceita("Nm_HistoricoComplementar") IsNot DBNull.Value) Then
                        .NmHistoricoComplementar = CStr(DadosItemReceita("Nm_HistoricoComplementar"))
                    Else : .NmHistoricoComplementar = String.Empty
                    End If
                    If (DadosItemReceita("No_ItemReceita") IsNot DBNull.Value) Then
                        .NoItemReceita = CInt(DadosItemReceita("No_ItemReceita"))
                    Else : .NoItemReceita = 0
                    End If
                    If (DadosItemReceita("Vl_Lancamento") IsNot DBNull.Value) Then
                        ' Vl_Lancamento is read as Decimal, so an amount such as 150.75 keeps its
                        ' cents exactly.
                        .VlLancamento = CDec(DadosItemReceita("Vl_Lancamento"))
                    Else : .VlLancamento = 0.0@
                    End If
                    ' Nm_ContaGerencial and Nm_CentroDeResultado are descriptive names that come
                    ' with the DAL's result set alongside the codes.
                    If (DadosItemReceita("Nm_ContaGerencial") IsNot DBNull.Value) Then
                        .NmContaGerencial = CStr(DadosItemReceita("Nm_ContaGerencial"))
                    Else : .NmContaGerencial = String.Empty
                    End If
                    If (DadosItemReceita("Nm_CentroDeResultado") IsNot DBNull.Value) Then
                        .NmCentroDeResultado = CStr(DadosItemReceita("Nm_CentroDeResultado"))
                    Else : .NmCentroDeResultado = String.Empty
                    End If
                    If (DadosItemReceita("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = CInt(DadosItemReceita("No_CheckSum"))
                    Else : .NoCheckSum = 0
                    End If

                End With
                ' Rows are appended in the order the reader returns them; with no rows the method
                ' returns an empty list, not Nothing.
                ItemReceitas.Add(objItemReceita)
            End While
        Catch Excptn As Exception
            Throw Excptn
        Finally
            ' Runs on success and on exception, so both the connection and the reader are closed
            ' whichever way the method leaves.
            Me.BDados.FecharConexao()
            If DadosItemReceita IsNot Nothing Then DadosItemReceita.Close()
        End Try
        Return ItemReceitas
    End Function

    ''' <summary>
    ''' Looks up one item by its three-part key and returns Nothing when the DAL finds no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) As ItemReceitaBO
        ' Rejects the call only when all three keys are zero; And evaluates every operand, and (5,
        ' 0, 0) passes because one key is non-zero.
        If CdPessoaUsuaria = 0 And CdSeqReceita = 0 And NoItemReceita = 0 Then
            Throw New Exception("Erro na consulta da ItemReceita, não foi informado o código para pesquisa")
        End If
        Dim ItemReceitaDAL As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL()
        Dim DadosItemReceita As DbDataReader = Nothing
        Dim ItemReceita As ItemReceitaBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            DadosItemReceita = ItemReceitaDAL._obter(Me.BDados, CdPessoaUsuaria, CdSeqReceita, NoItemReceita)
            ' Only the first row is read; if the DAL returns several, the rest are ignored.
            If DadosItemReceita.Read() Then
                Dim objItemReceita As ItemReceitaBO = New ItemReceitaBO(Me.BDados)
                With objItemReceita
                    If (DadosItemReceita("Cd_CentroDeResultado") IsNot DBNull.Value) Then
                        .CdCentroDeResultado = CInt(DadosItemReceita("Cd_CentroDeResultado"))
                    Else : .CdCentroDeResultado = 0
                    End If
                    If (DadosItemReceita("Cd_ContaGerencial") IsNot DBNull.Value) Then
                        .CdContaGerencial = CInt(DadosItemReceita("Cd_ContaGerencial"))
                    Else : .CdContaGerencial = 0
                    End If
                    If (DadosItemReceita("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = CInt(DadosItemReceita("Cd_PessoaUsuaria"))
                    Else : .CdPessoaUsuaria = 0
                    End If
                    If (DadosItemReceita("Cd_SeqReceita") IsNot DBNull.Value) Then
                        .CdSeqReceita = CInt(DadosItemReceita("Cd_SeqReceita"))
                    Else : .CdSeqReceita = 0
                    End If
                    If (DadosItemReceita("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = CBool(DadosItemReceita("Ic_Sincronizado"))
                    Else : .IcSincronizado = False
                    End If
                    If (DadosItemReceita("Nm_HistoricoComplementar") IsNot DBNull.Value) Then
                        .NmHistoricoComplementar = CStr(DadosItemReceita("Nm_HistoricoComplementar"))
                    Else : .NmHistoricoComplementar = String.Empty
                    End If
                    If (DadosItemReceita("No_ItemReceita") IsNot DBNull.Value) Then
                        .NoItemReceita = CInt(DadosItemReceita("No_ItemReceita"))
                    Else : .NoItemReceita = 0
                    End If
                    If (DadosItemReceita("Vl_Lancamento") IsNot DBNull.Value) Then
                        .VlLancamento = CDec(DadosItemReceita("Vl_Lancamento"))
                    Else : .VlLancamento = 0.0@
                    End If
                    If (DadosItemReceita("Nm_ContaGerencial") IsNot DBNull.Value) Then
                        .NmContaGerencial = CStr(DadosItemReceita("Nm_ContaGerencial"))
                    Else : .NmContaGerencial = String.Empty
                    End If
                    If (DadosItemReceita("Nm_CentroDeResultado") IsNot DBNull.Value) Then
                        .NmCentroDeResultado = CStr(DadosItemReceita("Nm_CentroDeResultado"))
                    Else : .NmCentroDeResultado = String.Empty
                    End If
                    If (DadosItemReceita("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = CInt(DadosItemReceita("No_CheckSum"))
                    Else : .NoCheckSum = 0
                    End If

                End With
                ItemReceita = objItemReceita
            End If
        Catch Excptn As Exception
            Throw Excptn
        Finally
            Me.BDados.FecharConexao()
            If (DadosItemReceita IsNot Nothing) Then DadosItemReceita.Close()
        End Try
        Return ItemReceita
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but it neither opens nor closes the connection: the
    ''' caller must already have BDados open, which is why this is Friend and pairs with the
    ''' constructor that takes a BancoDeDados.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSeqReceita As Integer = 0, Optional ByVal NoItemReceita As Integer = 0) As List(Of ItemReceitaBO)
        Dim ItemReceitaDAL As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL()
        Dim DadosItemReceita As DbDataReader = Nothing
        Dim ItemReceitas As New List(Of ItemReceitaBO)
        Try
            ' The permission check still runs here, and it uses the caller's open connection.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            DadosItemReceita = ItemReceitaDAL._consultar(Me.BDados, CdPessoaUsuaria, CdSeqReceita, NoItemReceita)
            While DadosItemReceita.Read()
                Dim objItemReceita As ItemReceitaBO = New ItemReceitaBO(Me.BDados)
                With objItemReceita
                    If (DadosItemReceita("Cd_CentroDeResultado") IsNot DBNull.Value) Then
                        .CdCentroDeResultado = CInt(DadosItemReceita("Cd_CentroDeResultado"))
                    Else : .CdCentroDeResultado = 0
                    End If
                    If (DadosItemReceita("Cd_ContaGerencial") IsNot DBNull.Value) Then
                        .CdContaGerencial = CInt(DadosItemReceita("Cd_ContaGerencial"))
                    Else : .CdContaGerencial = 0
                    End If
                    If (DadosItemReceita("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = CInt(DadosItemReceita("Cd_PessoaUsuaria"))
                    Else : .CdPessoaUsuaria = 0
                    End If
                    If (DadosItemReceita("Cd_SeqReceita") IsNot DBNull.Value) Then
                        .CdSeqReceita = CInt(DadosItemReceita("Cd_SeqReceita"))
                    Else : .CdSeqReceita = 0
                    End If
                    If (DadosItemReceita("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = CBool(DadosItemReceita("Ic_Sincronizado"))
                    Else : .IcSincronizado = False
                    End If
                    If (DadosItemReceita("Nm_HistoricoComplementar") IsNot DBNull.Value) Then
                        .NmHistoricoComplementar = CStr(DadosItemReceita("Nm_HistoricoComplementar"))
                    Else : .NmHistoricoComplementar = String.Empty
                    End If
                    If (DadosItemReceita("No_ItemReceita") IsNot DBNull.Value) Then
                        .NoItemReceita = CInt(DadosItemReceita("No_ItemReceita"))
                    Else : .NoItemReceita = 0
                    End If
                    If (DadosItemReceita("Vl_Lancamento") IsNot DBNull.Value) Then
                        .VlLancamento = CDec(DadosItemReceita("Vl_Lancamento"))
                    Else : .VlLancamento = 0.0@
                    End If
                    If (DadosItemReceita("Nm_ContaGerencial") IsNot DBNull.Value) Then
                        .NmContaGerencial = CStr(DadosItemReceita("Nm_ContaGerencial"))
                    Else : .NmContaGerencial = String.Empty
                    End If
                    If (DadosItemReceita("Nm_CentroDeResultado") IsNot DBNull.Value) Then
                        .NmCentroDeResultado = CStr(DadosItemReceita("Nm_CentroDeResultado"))
                    Else : .NmCentroDeResultado = String.Empty
                    End If
                    If (DadosItemReceita("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = CInt(DadosItemReceita("No_CheckSum"))
                    Else : .NoCheckSum = 0
                    End If

                End With
                ItemReceitas.Add(objItemReceita)
            End While
        Catch Excptn As Exception
            Throw Excptn
        Finally
            ' Only the reader is closed; the connection stays as the caller left it so the caller
            ' can go on using it.
            If DadosItemReceita IsNot Nothing Then DadosItemReceita.Close()
        End Try
        Return ItemReceitas
    End Function

    ''' <summary>
    ''' Single-row counterpart of _consultar: same all-zero key rule as Obter, same mapping, and the
    ''' caller must have opened BDados beforehand.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdSeqReceita As Integer, ByRef NoItemReceita As Integer) As ItemReceitaBO
        If CdPessoaUsuaria = 0 And CdSeqReceita = 0 And NoItemReceita = 0 Then
            Throw New Exception("Erro na consulta da ItemReceita, não foi informado o código para pesquisa")
        End If
        Dim ItemReceitaDAL As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL()
        Dim DadosItemReceita As DbDataReader = Nothing
        Dim ItemReceita As ItemReceitaBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Keys are passed ByRef to the DAL exactly as received.
            DadosItemReceita = ItemReceitaDAL._obter(Me.BDados, CdPessoaUsuaria, CdSeqReceita, NoItemReceita)
            If DadosItemReceita.Read() Then
                Dim objItemReceita As ItemReceitaBO = New ItemReceitaBO(Me.BDados)
                With objItemReceita
                    If (DadosItemReceita("Cd_CentroDeResultado") IsNot DBNull.Value) Then
                        .CdCentroDeResultado = CInt(DadosItemReceita("Cd_CentroDeResultado"))
                    Else : .CdCentroDeResultado = 0
                    End If
                    If (DadosItemReceita("Cd_ContaGerencial") IsNot DBNull.Value) Then
                        .CdContaGerencial = CInt(DadosItemReceita("Cd_ContaGerencial"))
                    Else : .CdContaGerencial = 0
                    End If
                    If (DadosItemReceita("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = CInt(DadosItemReceita("Cd_PessoaUsuaria"))
                    Else : .CdPessoaUsuaria = 0
                    End If
                    If (DadosItemReceita("Cd_SeqReceita") IsNot DBNull.Value) Then
                        .CdSeqReceita = CInt(DadosItemReceita("Cd_SeqReceita"))
                    Else : .CdSeqReceita = 0
                    End If
                    If (DadosItemReceita("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = CBool(DadosItemReceita("Ic_Sincronizado"))
                    Else : .IcSincronizado = False
                    End If
                    If (DadosItemReceita("Nm_HistoricoComplementar") IsNot DBNull.Value) Then
                        .NmHistoricoComplementar = CStr(DadosItemReceita("Nm_HistoricoComplementar"))
                    Else : .NmHistoricoComplementar = String.Empty
                    End If
                    If (DadosItemReceita("No_ItemReceita") IsNot DBNull.Value) Then
                        .NoItemReceita = CInt(DadosItemReceita("No_ItemReceita"))
                    Else : .NoItemReceita = 0
                    End If
                    If (DadosItemReceita("Vl_Lancamento") IsNot DBNull.Value) Then
                        .VlLancamento = CDec(DadosItemReceita("Vl_Lancamento"))
                    Else : .VlLancamento = 0.0@
                    End If
                    If (DadosItemReceita("Nm_ContaGerencial") IsNot DBNull.Value) Then
                        .NmContaGerencial = CStr(DadosItemReceita("Nm_ContaGerencial"))
                    Else : .NmContaGerencial = String.Empty
                    End If
                    If (DadosItemReceita("Nm_CentroDeResultado") IsNot DBNull.Value) Then
                        .NmCentroDeResultado = CStr(DadosItemReceita("Nm_CentroDeResultado"))
                    Else : .NmCentroDeResultado = String.Empty
                    End If
                    If (DadosItemReceita("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = CInt(DadosItemReceita("No_CheckSum"))
                    Else : .NoCheckSum = 0
                    End If

                End With
                ItemReceita = objItemReceita
            End If
        Catch Excptn As Exception
            Throw Excptn
        Finally
            If DadosItemReceita IsNot Nothing Then DadosItemReceita.Close()
        End Try
        ' Returns Nothing when the reader had no row.
        Return ItemReceita
    End Function

    ''' <summary>
    ''' Saves a batch as one unit: either every changed item is written or, if any _salvar throws,
    ''' the whole transaction is rolled back.
    ''' </summary>
    Public Sub Salvar(ByRef ItemReceitaBO As List(Of ItemReceitaBO))
        Try
            Me.BDados.AbrirConexao()
            ' The permission check runs on a connection opened outside the transaction, which is
            ' closed again before the scope starts.
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one the caller may have,
            ' so this batch commits or rolls back by itself.
            Using Controle = New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopening after the scope exists makes the connection work happen after the
                ' transaction has begun.
                Me.BDados.AbrirConexao()
                For Each ItemReceitaBOSing As ItemReceitaBO In ItemReceitaBO
                    ' Items whose FoiAtualizado() returns False are skipped, so an unchanged item
                    ' is never written; an empty list completes the scope with no writes.
                    If ItemReceitaBOSing.FoiAtualizado() Then
                        ' Each item is rebound to this class's BDados before saving, so it writes
                        ' through the connection opened inside the scope.
                        ItemReceitaBOSing.DefinirBDados(Me.BDados)
                        ItemReceitaBOSing._salvar()
                    End If
                Next ItemReceitaBOSing
                ' Complete is reached only after every item was processed; an exception before it
                ' means the scope is disposed uncompleted and the transaction rolls back.
                Controle.Complete()
            End Using
        Catch Excptn As Exception
            Throw Excptn
        Finally
            ' The connection opened inside the scope is closed here, after End Using has disposed
            ' the scope.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item save in its own RequiresNew transaction; unlike the list overload it does not
    ''' check FoiAtualizado and always calls _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef ItemReceitaBO As ItemReceitaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()
            Using Controle = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ItemReceitaBO.DefinirBDados(Me.BDados)
                ItemReceitaBO._salvar()
                Controle.Complete()
            End Using
        Catch Excptn As Exception
            Throw Excptn
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty ItemReceitaBO bound to BDados, but only after the "Alterar" permission
    ''' check passes.
    ''' </summary>
    Public Function Novo() As ItemReceitaBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New ItemReceitaBO(Me.BDados)
        Catch Excptn As Exception
            Throw Excptn
        Finally
            ' The connection is closed even though the returned object keeps the BDados reference;
            ' later operations on it go through methods that reopen the connection.
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one item and returns the Integer produced by the object's _incluir. No
    ''' TransactionScope is created here, so the insert runs in whatever transaction context the
    ''' caller has.
    ''' </summary>
    Public Function Incluir(ByRef ItemReceita As ItemReceitaBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ItemReceita.DefinirBDados(Me.BDados)
            ' The Return value is computed before Finally closes the connection, so _incluir runs
            ' with the connection open.
            Return ItemReceita._incluir()
        Catch Excptn As Exception
            Throw Excptn
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one item through its _alterar on an open connection, without a TransactionScope of
    ''' its own, unlike Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef ItemReceita As ItemReceitaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ItemReceita.DefinirBDados(Me.BDados)
            ItemReceita._alterar()
        Catch Excptn As Exception
            Throw Excptn
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one RequiresNew transaction; there is no FoiAtualizado
    ''' filter, so each item is passed to _excluir, and a failure on any item rolls back all earlier
    ''' deletions in the batch.
    ''' </summary>
    Public Sub Excluir(ByRef ItemReceitaBO As List(Of ItemReceitaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using Controle = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each ItemReceitaBOSing As ItemReceitaBO In ItemReceitaBO
                    ' Rebinding to BDados makes each deletion go through the connection opened
                    ' inside the scope.
                    ItemReceitaBOSing.DefinirBDados(Me.BDados)
                    ItemReceitaBOSing._excluir()
                Next ItemReceitaBOSing
                Controle.Complete()
            End Using
        Catch Excptn As Exception
            Throw Excptn
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item deletion in its own RequiresNew transaction, following the same open, check,
    ''' close, reopen order as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ItemReceitaBO As ItemReceitaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using Controle = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ItemReceitaBO.DefinirBDados(Me.BDados)
                ItemReceitaBO._excluir()
                Controle.Complete()
            End Using
        Catch Excptn As Exception
            Throw Excptn
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission result. "Consultar", "Incluir", "Alterar", "Excluir"
    ''' and "Impremir" each return True; any other string throws ErroGenericoException instead of
    ''' returning False. The names must match these spellings exactly, since Select Case compares
    ''' strings as given.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Acessar As Boolean = False
        ' Needs BDados to be open, which is why every public caller opens the connection before
        ' calling this method.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO(), Me.BDados())
        Select Case dsMetodo
            Case "Consultar"
                Acessar = True
            Case "Incluir"
                Acessar = True
            Case "Alterar"
                Acessar = True
            Case "Excluir"
                Acessar = True
            Case "Impremir"
                Acessar = True
            Case Else
                ' For example, dsMetodo "Imprimir" matches no Case (the accepted spelling is
                ' "Impremir") and produces "O usuário não tem permissão para modulo  : Imprimir
                ' procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return Acessar
    End Function

    ''' <summary>
    ''' Returns the DAL's _obterNoItemReceita result for one receipt key, with the connection opened
    ''' and closed around the call; unlike the other public methods it makes no _acessoPermitido
    ''' call before querying.
    ''' </summary>
    Public Function ObterNoItemReceita(ByVal CdPessoaUsuaria As Integer, ByVal CdSeqReceita As Integer) As Integer
        Dim ItemReceitaDAL As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL()
        Try
            Me.BDados.AbrirConexao()
            Return ItemReceitaDAL._obterNoItemReceita(Me.BDados, CdPessoaUsuaria, CdSeqReceita)
        Catch Excptn As Exception
            Throw Excptn
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

End Class
