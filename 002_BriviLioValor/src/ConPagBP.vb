' Business layer for ConPag records. It turns rows from the data layer into ConPagBO objects and
' sends saves, inserts, updates and deletes back through those objects, each bound to this class's
' BancoDeDados. Each public data operation opens that connection, checks the current user's
' permission flag through _acessoPermitido, and closes the connection in a Finally block. The
' Friend _consultar and _obter variants skip opening and closing, so they run on a connection the
' caller already holds. Salvar and Excluir close the connection used for the permission check and
' reopen it inside a new TransactionScope, so the whole batch commits or rolls back together.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Holds one connection wrapper and one user for its whole lifetime. Every ConPagBO it creates,
''' loads or saves is given that same BancoDeDados, through the BO constructor or DefinirBDados, so
''' all of them share its open or closed state.
''' </summary>
Public Class ConPagBP
    ''' <summary>
    ''' Connection wrapper used by every operation. It stays Nothing when the module passed to the
    ''' public constructor matches none of the Select Case branches.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario on every permission check, together with
    ''' BDados.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region " Construtor "
    ''' <summary>
    ''' Throws on every call, so a ConPagBP can only be built with a module and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ConPagBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module is mapped to a BancoDeDados for that same module, with an empty second
    ''' argument. For example, ModuloSistema.NFe yields New BancoDeDados(NFe, ""). Both parameters
    ''' are ByRef but neither is reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.NFCe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFCe, "")
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSe, "")
            Case Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
            Case Enumerador.ModuloSistema.Faturamento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento, "")
            Case Enumerador.ModuloSistema.Contabil
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil, "")
            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.Oficina
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Oficina, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.NFeImportada
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFeImportada, "")
            Case Enumerador.ModuloSistema.NFSeImportada
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSeImportada, "")
             End Select
        ' The user is stored whichever branch ran, even when no BancoDeDados was created.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Lets code in the same assembly reuse a BancoDeDados it already holds, possibly already open.
    ''' This matches the connection-free _consultar and _obter, which expect the caller to manage
    ''' that connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region
#Region " Declaração de Evento "
    Public Event AndamentoConPag(ByVal DsAndamento As String)
#End Region
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Returns every record the DAL yields for the three filters, each of which defaults to 0 and
    ''' is passed to ConPagDAL._consultar unchanged. The DAL decides how a 0 filter is applied. When
    ''' no rows come back, the result is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdConPag As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional NoTipoFaturamento As Integer = 0) As List(Of ConPagBO)
        ' The DAL comes from the factory on each call rather than being kept in a field.
        Dim ConPagDAL As IConPagDAL = FabricaDeDados.FabricarConPagDAL()
        ' Set to Nothing before the Try so the Finally block can tell whether a reader was ever
        ' obtained. A failed permission check leaves it Nothing.
        Dim drConPag As Common.DbDataReader = Nothing
        Dim ConPagBO As New List(Of ConPagBO)

        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' BDados.
            BDados.AbrirConexao()

            ' With the user's FlMConPagC flag not equal to "1", this throws before any query runs.
            ' The Finally block still closes the connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drConPag = ConPagDAL._consultar(BDados, CdConPag, CdPessoaUsuaria, NoTipoFaturamento)
            ' Each row becomes one new ConPagBO. It is built with BDados so it can later save or
            ' delete itself through the same wrapper.
            Do While drConPag.Read
                Dim oConPagBO As New ConPagBO(BDados)
                With oConPagBO
                    ' Every column is read by name, so a reader that lacks any of these columns
                    ' throws IndexOutOfRangeException, and the DAL query must return all of them.
                    ' A DBNull becomes Nothing, the default of the property's type, so a NULL and
                    ' a stored zero look the same afterwards.
                    If Not drConPag.Item("Cd_ConPag") Is DBNull.Value Then
                        .CdConPag = drConPag.Item("Cd_ConPag")
                    Else
                        .CdConPag = Nothing
                    End If
                    If Not drConPag.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = drConPag.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    ' Assigning the Object from the reader converts it to the property's type. A
                    ' value that cannot convert throws and ends the whole read, and no partial
                    ' list is returned.
                    If Not drConPag.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drConPag.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not drConPag.Item("No_TipoFaturamento") Is DBNull.Value Then
                        .NoTipoFaturamento = drConPag.Item("No_TipoFaturamento")
                    Else
                        .NoTipoFaturamento = Nothing
                    End If
                    ' The five numbered Qt_A columns, and the Qt_De, Qt_Fechamento, Qt_Pagamento
                    ' and Ds_Periodo groups below, are each read slot by slot. Adding a slot means
                    ' editing all four mapping blocks in this class.
                    If Not drConPag.Item("Qt_A1") Is DBNull.Value Then
                        .QtA1 = drConPag.Item("Qt_A1")
                    Else
                        .QtA1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A2") Is DBNull.Value Then
                        .QtA2 = drConPag.Item("Qt_A2")
                    Else
                        .QtA2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A3") Is DBNull.Value Then
                        .QtA3 = drConPag.Item("Qt_A3")
                    Else
                        .QtA3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A4") Is DBNull.Value Then
                        .QtA4 = drConPag.Item("Qt_A4")
                    Else
                        .QtA4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A5") Is DBNull.Value Then
                        .QtA5 = drConPag.Item("Qt_A5")
                    Else
                        .QtA5 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De1") Is DBNull.Value Then
                        .QtDe1 = drConPag.Item("Qt_De1")
                    Else
                        .QtDe1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De2") Is DBNull.Value Then
                        .QtDe2 = drConPag.Item("Qt_De2")
                    Else
                        .QtDe2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De3") Is DBNull.Value Then
                        .QtDe3 = drConPag.Item("Qt_De3")
                    Else
                        .QtDe3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De4") Is DBNull.Value Then
                        .QtDe4 = drConPag.Item("Qt_De4")
                    Else
                        .QtDe4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De5") Is DBNull.Value Then
                        .QtDe5 = drConPag.Item("Qt_De5")
                    Else
                        .QtDe5 = Nothing
                    End If
                    ' Single prazo column, mapped with the same NULL-to-default rule as the
                    ' numbered groups.
                    If Not drConPag.Item("Qt_DiasPrazo") Is DBNull.Value Then
                        .QtDiasPrazo = drConPag.Item("Qt_DiasPrazo")
                    Else
                        .QtDiasPrazo = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento1") Is DBNull.Value Then
                        .QtFechamento1 = drConPag.Item("Qt_Fechamento1")
                    Else
                        .QtFechamento1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento2") Is DBNull.Value Then
                        .QtFechamento2 = drConPag.Item("Qt_Fechamento2")
                    Else
                        .QtFechamento2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento3") Is DBNull.Value Then
                        .QtFechamento3 = drConPag.Item("Qt_Fechamento3")
                    Else
                        .QtFechamento3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento4") Is DBNull.Value Then
                        .QtFechamento4 = drConPag.Item("Qt_Fechamento4")
                    Else
                        .QtFechamento4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento5") Is DBNull.Value Then
                        .QtFechamento5 = drConPag.Item("Qt_Fechamento5")
                    Else
                        .QtFechamento5 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento1") Is DBNull.Value Then
                        .QtPagamento1 = drConPag.Item("Qt_Pagamento1")
                    Else
                        .QtPagamento1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento2") Is DBNull.Value Then
                        .QtPagamento2 = drConPag.Item("Qt_Pagamento2")
                    Else
                        .QtPagamento2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento3") Is DBNull.Value Then
                        .QtPagamento3 = drConPag.Item("Qt_Pagamento3")
                    Else
                        .QtPagamento3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento4") Is DBNull.Value Then
                        .QtPagamento4 = drConPag.Item("Qt_Pagamento4")
                    Else
                        .QtPagamento4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento5") Is DBNull.Value Then
                        .QtPagamento5 = drConPag.Item("Qt_Pagamento5")
                    Else
                        .QtPagamento5 = Nothing
                    End If
                    ' Text columns use a different rule: a NULL becomes String.Empty rather than
                    ' Nothing, so callers get a non-null string for these six properties.
                    If Not drConPag.Item("Ds_TipoPeriodo") Is DBNull.Value Then
                        .DsTipoPeriodo = drConPag.Item("Ds_TipoPeriodo")
                    Else
                        .DsTipoPeriodo = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo1") Is DBNull.Value Then
                        .DsPeriodo1 = drConPag.Item("Ds_Periodo1")
                    Else
                        .DsPeriodo1 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo2") Is DBNull.Value Then
                        .DsPeriodo2 = drConPag.Item("Ds_Periodo2")
                    Else
                        .DsPeriodo2 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo3") Is DBNull.Value Then
                        .DsPeriodo3 = drConPag.Item("Ds_Periodo3")
                    Else
                        .DsPeriodo3 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo4") Is DBNull.Value Then
                        .DsPeriodo4 = drConPag.Item("Ds_Periodo4")
                    Else
                        .DsPeriodo4 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo5") Is DBNull.Value Then
                        .DsPeriodo5 = drConPag.Item("Ds_Periodo5")
                    Else
                        .DsPeriodo5 = String.Empty
                    End If
                    ' The checksum is copied as read. Nothing in this class computes or compares
                    ' it.
                    If Not drConPag.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drConPag.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                ' Records are added in the order the reader returns them. No sorting happens here.
                ConPagBO.Add(oConPagBO)
            Loop

        Catch ex As Exception
            ' Rethrows after the Finally block has closed the connection and the reader.
            Throw ex
        Finally
            ' Runs on success and on every failure, including the permission exception. The
            ' connection is closed first, then the reader if one was obtained.
            BDados.FecharConexao()
            If drConPag IsNot Nothing Then
                drConPag.Close()
            End If
        End Try
        Return ConPagBO
    End Function

    ''' <summary>
    ''' Loads at most one record by its two keys and returns Nothing when the DAL yields no row.
    ''' Both keys are ByRef but are only read.
    ''' </summary>
    Public Function Obter(ByRef CdConPag As Integer, ByRef CdPessoaUsuaria As Integer) As ConPagBO
        ' For an Integer, Nothing means 0, so this throws only when both keys are 0. Obter(0, 7)
        ' reaches the DAL, while Obter(0, 0) throws before any connection is opened.
        If CdConPag = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ConPag, não foi informado o código para pesquisa")
        End If

        Dim ConPagDAL As IConPagDAL = FabricaDeDados.FabricarConPagDAL()
        Dim drConPag As Common.DbDataReader = Nothing
        ' Remains Nothing when the reader has no row, and that Nothing is what the method returns.
        Dim ConPag As ConPagBO = Nothing
        Try
            BDados.AbrirConexao()
            ' Same permission rule as Consultar: only FlMConPagC = "1" lets the read proceed.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drConPag = ConPagDAL._obter(BDados, CdConPag, CdPessoaUsuaria)

            ' Only the first row is read. Any further rows the DAL returns are ignored.
            If drConPag.Read Then
                Dim oConPagBO As New ConPagBO(BDados)

                With oConPagBO
                    ' Same column mapping as Consultar, with the same NULL rules. A change to one
                    ' of the four copies must be repeated in the other three.
                    If Not drConPag.Item("Cd_ConPag") Is DBNull.Value Then
                        .CdConPag = drConPag.Item("Cd_ConPag")
                    Else
                        .CdConPag = Nothing
                    End If
                    If Not drConPag.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = drConPag.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not drConPag.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drConPag.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not drConPag.Item("No_TipoFaturamento") Is DBNull.Value Then
                        .NoTipoFaturamento = drConPag.Item("No_TipoFaturamento")
                    Else
                        .NoTipoFaturamento = Nothing
                    End If
                    If Not drConPag.Item("Qt_A1") Is DBNull.Value Then
                        .QtA1 = drConPag.Item("Qt_A1")
                    Else
                        .QtA1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A2") Is DBNull.Value Then
                        .QtA2 = drConPag.Item("Qt_A2")
                    Else
                        .QtA2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A3") Is DBNull.Value Then
                        .QtA3 = drConPag.Item("Qt_A3")
                    Else
                        .QtA3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A4") Is DBNull.Value Then
                        .QtA4 = drConPag.Item("Qt_A4")
                    Else
                        .QtA4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A5") Is DBNull.Value Then
                        .QtA5 = drConPag.Item("Qt_A5")
                    Else
                        .QtA5 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De1") Is DBNull.Value Then
                        .QtDe1 = drConPag.Item("Qt_De1")
                    Else
                        .QtDe1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De2") Is DBNull.Value Then
                        .QtDe2 = drConPag.Item("Qt_De2")
                    Else
                        .QtDe2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De3") Is DBNull.Value Then
                        .QtDe3 = drConPag.Item("Qt_De3")
                    Else
                        .QtDe3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De4") Is DBNull.Value Then
                        .QtDe4 = drConPag.Item("Qt_De4")
                    Else
                        .QtDe4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De5") Is DBNull.Value Then
                        .QtDe5 = drConPag.Item("Qt_De5")
                    Else
                        .QtDe5 = Nothing
                    End If
                    If Not drConPag.Item("Qt_DiasPrazo") Is DBNull.Value Then
                        .QtDiasPrazo = drConPag.Item("Qt_DiasPrazo")
                    Else
                        .QtDiasPrazo = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento1") Is DBNull.Value Then
                        .QtFechamento1 = drConPag.Item("Qt_Fechamento1")
                    Else
                        .QtFechamento1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento2") Is DBNull.Value Then
                        .QtFechamento2 = drConPag.Item("Qt_Fechamento2")
                    Else
                        .QtFechamento2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento3") Is DBNull.Value Then
                        .QtFechamento3 = drConPag.Item("Qt_Fechamento3")
                    Else
                        .QtFechamento3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento4") Is DBNull.Value Then
                        .QtFechamento4 = drConPag.Item("Qt_Fechamento4")
                    Else
                        .QtFechamento4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento5") Is DBNull.Value Then
                        .QtFechamento5 = drConPag.Item("Qt_Fechamento5")
                    Else
                        .QtFechamento5 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento1") Is DBNull.Value Then
                        .QtPagamento1 = drConPag.Item("Qt_Pagamento1")
                    Else
                        .QtPagamento1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento2") Is DBNull.Value Then
                        .QtPagamento2 = drConPag.Item("Qt_Pagamento2")
                    Else
                        .QtPagamento2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento3") Is DBNull.Value Then
                        .QtPagamento3 = drConPag.Item("Qt_Pagamento3")
                    Else
                        .QtPagamento3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento4") Is DBNull.Value Then
                        .QtPagamento4 = drConPag.Item("Qt_Pagamento4")
                    Else
                        .QtPagamento4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento5") Is DBNull.Value Then
                        .QtPagamento5 = drConPag.Item("Qt_Pagamento5")
                    Else
                        .QtPagamento5 = Nothing
                    End If
                    ' As in Consultar, only the Ds_ columns fall back to String.Empty.
                    If Not drConPag.Item("Ds_TipoPeriodo") Is DBNull.Value Then
                        .DsTipoPeriodo = drConPag.Item("Ds_TipoPeriodo")
                    Else
                        .DsTipoPeriodo = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo1") Is DBNull.Value Then
                        .DsPeriodo1 = drConPag.Item("Ds_Periodo1")
                    Else
                        .DsPeriodo1 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo2") Is DBNull.Value Then
                        .DsPeriodo2 = drConPag.Item("Ds_Periodo2")
                    Else
                        .DsPeriodo2 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo3") Is DBNull.Value Then
                        .DsPeriodo3 = drConPag.Item("Ds_Periodo3")
                    Else
                        .DsPeriodo3 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo4") Is DBNull.Value Then
                        .DsPeriodo4 = drConPag.Item("Ds_Periodo4")
                    Else
                        .DsPeriodo4 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo5") Is DBNull.Value Then
                        .DsPeriodo5 = drConPag.Item("Ds_Periodo5")
                    Else
                        .DsPeriodo5 = String.Empty
                    End If
                    If Not drConPag.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drConPag.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ' Published only after every column has mapped, so a conversion error leaves the
                ' result Nothing and the exception propagates.
                ConPag = oConPagBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Connection and reader are closed here whether a record was found or not.
            BDados.FecharConexao()
            If drConPag IsNot Nothing Then
                drConPag.Close()
            End If
        End Try

        Return ConPag
    End Function

    ''' <summary>
    ''' Friend twin of Consultar that neither opens nor closes BDados. The caller must already have
    ''' the connection open, because both the permission check and the DAL query use it. The
    ''' connection is left open for the caller, for example inside a transaction it started.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdConPag As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional NoTipoFaturamento As Integer = 0) As List(Of ConPagBO)
        Dim ConPagDAL As IConPagDAL = FabricaDeDados.FabricarConPagDAL()
        Dim drConPag As Common.DbDataReader = Nothing
        Dim ConPagBO As New List(Of ConPagBO)

        Try
            ' Permission is still enforced here, so callers in the same assembly go through the
            ' same FlMConPagC check.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drConPag = ConPagDAL._consultar(BDados, CdConPag, CdPessoaUsuaria, NoTipoFaturamento)

            ' Same row-to-BO loop and column mapping as Consultar.
            Do While drConPag.Read
                Dim oConPagBO As New ConPagBO(BDados)
                With oConPagBO
                    If Not drConPag.Item("Cd_ConPag") Is DBNull.Value Then
                        .CdConPag = drConPag.Item("Cd_ConPag")
                    Else
                        .CdConPag = Nothing
                    End If
                    If Not drConPag.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = drConPag.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not drConPag.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drConPag.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not drConPag.Item("No_TipoFaturamento") Is DBNull.Value Then
                        .NoTipoFaturamento = drConPag.Item("No_TipoFaturamento")
                    Else
                        .NoTipoFaturamento = Nothing
                    End If
                    If Not drConPag.Item("Qt_A1") Is DBNull.Value Then
                        .QtA1 = drConPag.Item("Qt_A1")
                    Else
                        .QtA1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A2") Is DBNull.Value Then
                        .QtA2 = drConPag.Item("Qt_A2")
                    Else
                        .QtA2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A3") Is DBNull.Value Then
                        .QtA3 = drConPag.Item("Qt_A3")
                    Else
                        .QtA3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A4") Is DBNull.Value Then
                        .QtA4 = drConPag.Item("Qt_A4")
                    Else
                        .QtA4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A5") Is DBNull.Value Then
                        .QtA5 = drConPag.Item("Qt_A5")
                    Else
                        .QtA5 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De1") Is DBNull.Value Then
                        .QtDe1 = drConPag.Item("Qt_De1")
                    Else
                        .QtDe1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De2") Is DBNull.Value Then
                        .QtDe2 = drConPag.Item("Qt_De2")
                    Else
                        .QtDe2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De3") Is DBNull.Value Then
                        .QtDe3 = drConPag.Item("Qt_De3")
                    Else
                        .QtDe3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De4") Is DBNull.Value Then
                        .QtDe4 = drConPag.Item("Qt_De4")
                    Else
                        .QtDe4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De5") Is DBNull.Value Then
                        .QtDe5 = drConPag.Item("Qt_De5")
                    Else
                        .QtDe5 = Nothing
                    End If
                    If Not drConPag.Item("Qt_DiasPrazo") Is DBNull.Value Then
                        .QtDiasPrazo = drConPag.Item("Qt_DiasPrazo")
                    Else
                        .QtDiasPrazo = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento1") Is DBNull.Value Then
                        .QtFechamento1 = drConPag.Item("Qt_Fechamento1")
                    Else
                        .QtFechamento1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento2") Is DBNull.Value Then
                        .QtFechamento2 = drConPag.Item("Qt_Fechamento2")
                    Else
                        .QtFechamento2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento3") Is DBNull.Value Then
                        .QtFechamento3 = drConPag.Item("Qt_Fechamento3")
                    Else
                        .QtFechamento3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento4") Is DBNull.Value Then
                        .QtFechamento4 = drConPag.Item("Qt_Fechamento4")
                    Else
                        .QtFechamento4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento5") Is DBNull.Value Then
                        .QtFechamento5 = drConPag.Item("Qt_Fechamento5")
                    Else
                        .QtFechamento5 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento1") Is DBNull.Value Then
                        .QtPagamento1 = drConPag.Item("Qt_Pagamento1")
                    Else
                        .QtPagamento1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento2") Is DBNull.Value Then
                        .QtPagamento2 = drConPag.Item("Qt_Pagamento2")
                    Else
                        .QtPagamento2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento3") Is DBNull.Value Then
                        .QtPagamento3 = drConPag.Item("Qt_Pagamento3")
                    Else
                        .QtPagamento3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento4") Is DBNull.Value Then
                        .QtPagamento4 = drConPag.Item("Qt_Pagamento4")
                    Else
                        .QtPagamento4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento5") Is DBNull.Value Then
                        .QtPagamento5 = drConPag.Item("Qt_Pagamento5")
                    Else
                        .QtPagamento5 = Nothing
                    End If
                    If Not drConPag.Item("Ds_TipoPeriodo") Is DBNull.Value Then
                        .DsTipoPeriodo = drConPag.Item("Ds_TipoPeriodo")
                    Else
                        .DsTipoPeriodo = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo1") Is DBNull.Value Then
                        .DsPeriodo1 = drConPag.Item("Ds_Periodo1")
                    Else
                        .DsPeriodo1 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo2") Is DBNull.Value Then
                        .DsPeriodo2 = drConPag.Item("Ds_Periodo2")
                    Else
                        .DsPeriodo2 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo3") Is DBNull.Value Then
                        .DsPeriodo3 = drConPag.Item("Ds_Periodo3")
                    Else
                        .DsPeriodo3 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo4") Is DBNull.Value Then
                        .DsPeriodo4 = drConPag.Item("Ds_Periodo4")
                    Else
                        .DsPeriodo4 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo5") Is DBNull.Value Then
                        .DsPeriodo5 = drConPag.Item("Ds_Periodo5")
                    Else
                        .DsPeriodo5 = String.Empty
                    End If
                    If Not drConPag.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drConPag.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                ConPagBO.Add(oConPagBO)
            Loop

        Catch ex As Exception
            ' Rethrows after closing only the reader; the connection remains in whatever state the
            ' caller left it.
            Throw ex
        Finally
            ' Only the reader is closed. Closing BDados here would break a caller that keeps using
            ' the connection afterwards.
            If drConPag IsNot Nothing Then
                drConPag.Close()
            End If
        End Try
        Return ConPagBO
    End Function

    ''' <summary>
    ''' Friend twin of Obter with the same both-keys-zero guard, but without opening or closing
    ''' BDados. The caller must supply an open connection.
    ''' </summary>
    Friend Function _obter(ByRef CdConPag As Integer, ByRef CdPessoaUsuaria As Integer) As ConPagBO
        If CdConPag = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ConPag, não foi informado o código para pesquisa")
        End If

        Dim ConPagDAL As IConPagDAL = FabricaDeDados.FabricarConPagDAL()
        Dim drConPag As Common.DbDataReader = Nothing
        Dim ConPag As ConPagBO = Nothing
        Try
            ' Runs on the caller's open connection. A closed one would make the user lookup in
            ' _acessoPermitido depend on BancoDeDados's own handling.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drConPag = ConPagDAL._obter(BDados, CdConPag, CdPessoaUsuaria)

            ' At most one record, mapped exactly as in Obter.
            If drConPag.Read Then
                Dim oConPagBO As New ConPagBO(BDados)
                With oConPagBO
                    If Not drConPag.Item("Cd_ConPag") Is DBNull.Value Then
                        .CdConPag = drConPag.Item("Cd_ConPag")
                    Else
                        .CdConPag = Nothing
                    End If
                    If Not drConPag.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = drConPag.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not drConPag.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drConPag.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not drConPag.Item("No_TipoFaturamento") Is DBNull.Value Then
                        .NoTipoFaturamento = drConPag.Item("No_TipoFaturamento")
                    Else
                        .NoTipoFaturamento = Nothing
                    End If
                    If Not drConPag.Item("Qt_A1") Is DBNull.Value Then
                        .QtA1 = drConPag.Item("Qt_A1")
                    Else
                        .QtA1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A2") Is DBNull.Value Then
                        .QtA2 = drConPag.Item("Qt_A2")
                    Else
                        .QtA2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A3") Is DBNull.Value Then
                        .QtA3 = drConPag.Item("Qt_A3")
                    Else
                        .QtA3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A4") Is DBNull.Value Then
                        .QtA4 = drConPag.Item("Qt_A4")
                    Else
                        .QtA4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_A5") Is DBNull.Value Then
                        .QtA5 = drConPag.Item("Qt_A5")
                    Else
                        .QtA5 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De1") Is DBNull.Value Then
                        .QtDe1 = drConPag.Item("Qt_De1")
                    Else
                        .QtDe1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De2") Is DBNull.Value Then
                        .QtDe2 = drConPag.Item("Qt_De2")
                    Else
                        .QtDe2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De3") Is DBNull.Value Then
                        .QtDe3 = drConPag.Item("Qt_De3")
                    Else
                        .QtDe3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De4") Is DBNull.Value Then
                        .QtDe4 = drConPag.Item("Qt_De4")
                    Else
                        .QtDe4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_De5") Is DBNull.Value Then
                        .QtDe5 = drConPag.Item("Qt_De5")
                    Else
                        .QtDe5 = Nothing
                    End If
                    If Not drConPag.Item("Qt_DiasPrazo") Is DBNull.Value Then
                        .QtDiasPrazo = drConPag.Item("Qt_DiasPrazo")
                    Else
                        .QtDiasPrazo = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento1") Is DBNull.Value Then
                        .QtFechamento1 = drConPag.Item("Qt_Fechamento1")
                    Else
                        .QtFechamento1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento2") Is DBNull.Value Then
                        .QtFechamento2 = drConPag.Item("Qt_Fechamento2")
                    Else
                        .QtFechamento2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento3") Is DBNull.Value Then
                        .QtFechamento3 = drConPag.Item("Qt_Fechamento3")
                    Else
                        .QtFechamento3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento4") Is DBNull.Value Then
                        .QtFechamento4 = drConPag.Item("Qt_Fechamento4")
                    Else
                        .QtFechamento4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Fechamento5") Is DBNull.Value Then
                        .QtFechamento5 = drConPag.Item("Qt_Fechamento5")
                    Else
                        .QtFechamento5 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento1") Is DBNull.Value Then
                        .QtPagamento1 = drConPag.Item("Qt_Pagamento1")
                    Else
                        .QtPagamento1 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento2") Is DBNull.Value Then
                        .QtPagamento2 = drConPag.Item("Qt_Pagamento2")
                    Else
                        .QtPagamento2 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento3") Is DBNull.Value Then
                        .QtPagamento3 = drConPag.Item("Qt_Pagamento3")
                    Else
                        .QtPagamento3 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento4") Is DBNull.Value Then
                        .QtPagamento4 = drConPag.Item("Qt_Pagamento4")
                    Else
                        .QtPagamento4 = Nothing
                    End If
                    If Not drConPag.Item("Qt_Pagamento5") Is DBNull.Value Then
                        .QtPagamento5 = drConPag.Item("Qt_Pagamento5")
                    Else
                        .QtPagamento5 = Nothing
                    End If
                    If Not drConPag.Item("Ds_TipoPeriodo") Is DBNull.Value Then
                        .DsTipoPeriodo = drConPag.Item("Ds_TipoPeriodo")
                    Else
                        .DsTipoPeriodo = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo1") Is DBNull.Value Then
                        .DsPeriodo1 = drConPag.Item("Ds_Periodo1")
                    Else
                        .DsPeriodo1 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo2") Is DBNull.Value Then
                        .DsPeriodo2 = drConPag.Item("Ds_Periodo2")
                    Else
                        .DsPeriodo2 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo3") Is DBNull.Value Then
                        .DsPeriodo3 = drConPag.Item("Ds_Periodo3")
                    Else
                        .DsPeriodo3 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo4") Is DBNull.Value Then
                        .DsPeriodo4 = drConPag.Item("Ds_Periodo4")
                    Else
                        .DsPeriodo4 = String.Empty
                    End If
                    If Not drConPag.Item("Ds_Periodo5") Is DBNull.Value Then
                        .DsPeriodo5 = drConPag.Item("Ds_Periodo5")
                    Else
                        .DsPeriodo5 = String.Empty
                    End If
                    If Not drConPag.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drConPag.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                ' Still Nothing here when the reader returned no row.
                ConPag = oConPagBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Leaves the connection open for the caller, unlike Obter.
            If drConPag IsNot Nothing Then
                drConPag.Close()
            End If
        End Try
        Return ConPag
    End Function

    ''' <summary>
    ''' Saves, in one new transaction, only the records whose FoiAtualizado is true. If any _salvar
    ''' throws, Complete is never reached, the scope rolls back every save already made in this
    ''' call, and the exception is rethrown.
    ''' </summary>
    Public Sub Salvar(ByRef ConPagBO As List(Of ConPagBO))
        Try
            ' Opened only for the permission check, then closed again before the transaction scope
            ' begins.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closing here means the connection reopened inside the scope is a fresh one.
            ' System.Transactions enlists such connections in the ambient transaction, while one
            ' opened earlier would stay outside it.
            BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even if the caller is already inside
            ' one. This batch therefore commits or rolls back on its own.
            Using oScop As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            For Each ConPag As ConPagBO In ConPagBO
                ' Unchanged records are skipped, so an all-unchanged list opens the scope and
                ' commits without any writes. An empty list does the same.
                If ConPag.FoiAtualizado Then
                    ' Rebinds each record to this instance's BancoDeDados, so a BO loaded through
                    ' another ConPagBP still writes through this connection and transaction.
                    ConPag.DefinirBDados(BDados)
                    ConPag._salvar()
                End If
            Next
            ' Marks the transaction for commit; the commit itself happens when the Using block
            ' disposes the scope.
            oScop.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, on both the commit and the rollback paths.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record form of Salvar: the same permission check and reconnect inside a RequiresNew
    ''' scope. The record is saved regardless of its FoiAtualizado flag.
    ''' </summary>
    Public Sub Salvar(ByRef ConPagBO As ConPagBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' As in the list overload, the connection is reopened inside the scope so the save is
            ' part of the new transaction.
            Using oScop As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()

            ConPagBO.DefinirBDados(BDados)
            ConPagBO._salvar()

            ' Reached only if _salvar did not throw. Otherwise disposing the scope rolls the save
            ' back.
            oScop.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty ConPagBO bound to BDados without writing anything. It requires the Incluir
    ''' permission flag FlMConPagI.
    ''' </summary>
    Public Function Novo() As ConPagBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new record is only persisted later, through Incluir or Salvar.
            Return New ConPagBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the return value is computed, so the caller gets a BO whose shared
            ' connection is already closed.
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record on the plain connection, without a TransactionScope, and returns whatever
    ''' Integer _incluir produces. It requires FlMConPagI = "1".
    ''' </summary>
    Public Function Incluir(ByRef ConPag As ConPagBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binds the record to this connection before inserting, as the other write methods do.
            ConPag.DefinirBDados(BDados)
            Return ConPag._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record on the plain connection, without a TransactionScope. It requires the
    ''' Alterar flag FlMConPagA = "1".
    ''' </summary>
    Public Sub Alterar(ByRef ConPag As ConPagBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ConPag.DefinirBDados(BDados)
            ConPag._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every record in the list inside one new transaction: either all deletes commit or,
    ''' if any _excluir throws, none do. It requires FlMConPagE = "1".
    ''' </summary>
    Public Sub Excluir(ByRef ConPagBO As List(Of ConPagBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed so that the connection reopened inside the scope enlists in the new
            ' transaction, as in Salvar.
            BDados.FecharConexao()

            Using oScop As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Unlike Salvar, there is no FoiAtualizado filter: each element of the list is
                ' deleted.
                For Each ConPag As ConPagBO In ConPagBO
                    ConPag.DefinirBDados(BDados)
                    ConPag._excluir()
                Next
                ' Commits only after the last delete succeeded. An empty list commits an empty
                ' transaction.
                oScop.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record delete with the same permission check and the same RequiresNew transaction as
    ''' the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ConPagBO As ConPagBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using oScop As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ConPagBO.DefinirBDados(BDados)
                ConPagBO._excluir()
                ' Skipped if _excluir throws, so disposing the scope undoes the delete.
                oScop.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an operation name to one of the user's permission flags, loaded fresh through
    ''' Contexto._obterUsuario on each call using the current BDados. A flag grants access only when
    ''' it equals the string "1". The name must match a Case exactly, including letter case.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim bcPermitido As Boolean = False
        ' This lookup uses BDados, which is why the public methods open the connection before
        ' calling here.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                ' Example: FlMConPagC = "1" returns True. "0", an empty string or any other value
                ' returns False, and the caller then throws its own ErroGenericoException.
                Return (UsuarioBO.FlMConPagC = "1")
            Case "Incluir"
                Return (UsuarioBO.FlMConPagI = "1")
            Case "Alterar"
                Return (UsuarioBO.FlMConPagA = "1")
            Case "Excluir"
                Return (UsuarioBO.FlMConPagE = "1")
            ' This name returns True without looking at any flag. No method in this class passes
            ' it.
            Case "Impremir"
                Return (True)
            Case Else
                ' An unrecognised operation name throws instead of returning False, so a
                ' misspelled name in a caller fails loudly rather than silently denying access.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function

End Class
