' Loads granted-gift records (BrindeConcedidoBO) from a data-access object obtained from
' FabricaDeDados, and sends saves, inserts, updates and deletes back through each BO's own
' internal methods. Every instance shares one BancoDeDados, held in _BDados, plus the UsuarioVO
' passed at construction. It hands that same BancoDeDados to each BO it creates or receives. Most
' public operations follow a fixed order: open the connection, check access through
' _acessoPermitido, do the work, and close the connection in Finally. Both Salvar and both Excluir
' overloads close that first connection and reopen it inside a new TransactionScope, so their
' writes commit or roll back together. The Friend query methods never open or close the
' connection, leaving it as the caller set it.
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum

Public Class BrindeConcedidoBP


#Region "Atributos"
    ''' <summary>
    ''' Set only by a constructor and never replaced afterwards in this class; every BO built or
    ''' rebound here receives this same instance.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Stored as received and passed to Contexto._obterUsuario on every access check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region


#Region "Membro de ConstrutorBP"


    ' Construtores
    Public Sub New()
        ' Parameterless construction is rejected outright, so any working instance has gone
        ' through an overload that supplies a module or an existing BancoDeDados.
        Throw (New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BrindeConcedidoBP sem informar o módulo do Sistema"))
    End Sub


    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module, each case passing that same module value
    ''' and an empty second argument; the ByRef module argument is only read here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' inicializa a conexão e Usuario
        Select Case NoModuloSistema
            Case ModuloSistema.Sincronizador
                _BDados = New BancoDeDados(ModuloSistema.Sincronizador, "")
            Case ModuloSistema.ValorBase
                _BDados = New BancoDeDados(ModuloSistema.ValorBase, "")
            Case ModuloSistema.ValorCentralizador
                _BDados = New BancoDeDados(ModuloSistema.ValorCentralizador, "")
            Case ModuloSistema.ValorEstoque
                _BDados = New BancoDeDados(ModuloSistema.ValorEstoque, "")
            Case ModuloSistema.ValorEnxuto
                _BDados = New BancoDeDados(ModuloSistema.ValorEnxuto, "")
            Case ModuloSistema.ValorFuturo
                _BDados = New BancoDeDados(ModuloSistema.ValorFuturo, "")
            Case ModuloSistema.ValorLivre
                _BDados = New BancoDeDados(ModuloSistema.ValorLivre, "")
            Case ModuloSistema.ValorPremium
                _BDados = New BancoDeDados(ModuloSistema.ValorPremium, "")
            Case ModuloSistema.ValorSocial
                _BDados = New BancoDeDados(ModuloSistema.ValorSocial, "")
            Case ModuloSistema.ValorFBfaturamento
                _BDados = New BancoDeDados(ModuloSistema.ValorFBfaturamento, "")
            Case ModuloSistema.ValorFBNfce
                _BDados = New BancoDeDados(ModuloSistema.ValorFBNfce, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' For code in the same assembly that already holds a BancoDeDados: reusing it puts this
    ''' instance on that caller's connection, which the Friend _consultar and _obter below use
    ''' without opening or closing it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Returns the shared instance itself, so opening or closing it through any BO built here
    ''' affects all of them at once.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region


#Region " CONSULTAR "

    ''' <summary>
    ''' Returns every row the DAL's _consultar yields for the five filters, mapped to BOs. Each
    ''' filter defaults to 0 and is passed unchanged, so the DAL decides how 0 is treated. A query
    ''' with no rows gives an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdBrindeConcedido As Int32 = 0, _
                             Optional CdPessoaUsuaria As Int32 = 0, _
                             Optional CdPromocao As Int32 = 0, _
                             Optional CdTipoNF As Int32 = 0, _
                             Optional NoNota As Int32 = 0) As List(Of BrindeConcedidoBO)
        ' A new DAL object is obtained from the factory on each call; nothing is cached between
        ' calls.
        Dim dao As IBrindeConcedidoDAL = FabricaDeDados.FabricarBrindeConcedidoDAL
        ' Starts as Nothing so the Finally block can tell whether the query ever produced a
        ' reader.
        Dim leitor As Common.DbDataReader = Nothing
        Dim Lista As List(Of BrindeConcedidoBO) = New List(Of BrindeConcedidoBO)
        Try
            ' The connection is opened before the access check, which also uses BDados when it
            ' looks up the user.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            leitor = dao._consultar(Me.BDados, CdBrindeConcedido, CdPessoaUsuaria, CdPromocao, CdTipoNF, NoNota)
            ' One BO is built per row in reader order, so the list keeps the order the DAL's query
            ' returns.
            While leitor.Read
                Dim o As BrindeConcedidoBO = New BrindeConcedidoBO(Me.BDados)
                With o
                    ' Every column follows the same pattern. A DBNull becomes a neutral default:
                    ' 0, False, String.Empty, or Nothing for dates. Otherwise the Object from the
                    ' reader is converted implicitly to the property's type. A value that can't
                    ' convert throws a conversion exception, and a column name missing from the
                    ' result makes the indexer throw.
                    If Not leitor.Item("Cd_Brinde") Is DBNull.Value Then
                        .CdBrinde = leitor.Item("Cd_Brinde")
                    Else
                        .CdBrinde = 0
                    End If

                    If Not leitor.Item("Cd_BrindeConcedido") Is DBNull.Value Then
                        .CdBrindeConcedido = leitor.Item("Cd_BrindeConcedido")
                    Else
                        .CdBrindeConcedido = 0
                    End If

                    If Not leitor.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = leitor.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not leitor.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = leitor.Item("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If Not leitor.Item("Cd_Promocao") Is DBNull.Value Then
                        .CdPromocao = leitor.Item("Cd_Promocao")
                    Else
                        .CdPromocao = 0
                    End If

                    If Not leitor.Item("Cd_TipoNF") Is DBNull.Value Then
                        .CdTipoNF = leitor.Item("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If

                    ' Nothing assigned to a value-typed Date property becomes that type's default
                    ' value, so a null emission date can't be told apart from that default
                    ' afterwards.
                    If Not leitor.Item("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = leitor.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    ' A null flag is read as False, the same as a stored False.
                    If Not leitor.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = leitor.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not leitor.Item("No_CupomFiscal") Is DBNull.Value Then
                        .NoCupomFiscal = leitor.Item("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If

                    If Not leitor.Item("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = leitor.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If Not leitor.Item("No_Nota") Is DBNull.Value Then
                        .NoNota = leitor.Item("No_Nota")
                    Else
                        .NoNota = 0
                    End If

                    If Not leitor.Item("Qt_Brinde") Is DBNull.Value Then
                        .QtBrinde = leitor.Item("Qt_Brinde")
                    Else
                        .QtBrinde = 0
                    End If

                    If Not leitor.Item("Qt_Produto") Is DBNull.Value Then
                        .QtProduto = leitor.Item("Qt_Produto")
                    Else
                        .QtProduto = 0
                    End If

                    ' Text columns default to String.Empty, so the names are never Nothing after
                    ' mapping.
                    If Not leitor.Item("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = leitor.Item("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not leitor.Item("Nm_Brinde") Is DBNull.Value Then
                        .NmBrinde = leitor.Item("Nm_Brinde")
                    Else
                        .NmBrinde = String.Empty
                    End If

                    If Not leitor.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = leitor.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                Lista.Add(o)
            End While
        Catch ex As System.Exception
            Throw ex
        Finally
            ' The connection is closed before the reader; both steps run whether the loop
            ' completed or an exception was rethrown.
            Me.BDados.FecharConexao()
            ' Only a reader that was actually returned is closed; if opening the connection, the
            ' access check or the DAL call threw, leitor is still Nothing.
            If leitor Is Nothing Then
            Else
                leitor.Close()
            End If
        End Try
        Return Lista
    End Function

    ''' <summary>
    ''' Loads a single record by code and user. Only the first row the DAL returns is mapped, so
    ''' several matching rows still yield one BO, and no match yields Nothing.
    ''' </summary>
    Public Function Obter(ByRef CdBrindeConcedido As Int32, ByRef CdPessoaUsuaria As Int32) As BrindeConcedidoBO
        ' Throws only when both keys are 0; for example CdBrindeConcedido = 0 with CdPessoaUsuaria
        ' = 7 passes, and the lookup runs with one key set.
        If CdBrindeConcedido = 0 And CdPessoaUsuaria = 0 Then
            Throw (New Exception("Erro na consulta da BrindeConcedido, não foi informado o código para pesquisa"))
        End If
        Dim dao As IBrindeConcedidoDAL = FabricaDeDados.FabricarBrindeConcedidoDAL
        Dim leitor As Common.DbDataReader
        ' Stays Nothing when the reader has no row, which is what the method then returns.
        Dim o As BrindeConcedidoBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            leitor = dao._obter(Me.BDados, CdBrindeConcedido, CdPessoaUsuaria)
            ' If rather than While: at most one row is read.
            If leitor.Read Then
                Dim BrindeConcedido As BrindeConcedidoBO = New BrindeConcedidoBO(Me.BDados)
                With BrindeConcedido
                    If Not leitor.Item("Cd_Brinde") Is DBNull.Value Then
                        .CdBrinde = leitor.Item("Cd_Brinde")
                    Else
                        .CdBrinde = 0
                    End If

                    If Not leitor.Item("Cd_BrindeConcedido") Is DBNull.Value Then
                        .CdBrindeConcedido = leitor.Item("Cd_BrindeConcedido")
                    Else
                        .CdBrindeConcedido = 0
                    End If

                    If Not leitor.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = leitor.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not leitor.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = leitor.Item("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If Not leitor.Item("Cd_Promocao") Is DBNull.Value Then
                        .CdPromocao = leitor.Item("Cd_Promocao")
                    Else
                        .CdPromocao = 0
                    End If

                    If Not leitor.Item("Cd_TipoNF") Is DBNull.Value Then
                        .CdTipoNF = leitor.Item("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If

                    If Not leitor.Item("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = leitor.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If Not leitor.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = leitor.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not leitor.Item("No_CupomFiscal") Is DBNull.Value Then
                        .NoCupomFiscal = leitor.Item("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If

                    If Not leitor.Item("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = leitor.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If Not leitor.Item("No_Nota") Is DBNull.Value Then
                        .NoNota = leitor.Item("No_Nota")
                    Else
                        .NoNota = 0
                    End If

                    If Not leitor.Item("Qt_Brinde") Is DBNull.Value Then
                        .QtBrinde = leitor.Item("Qt_Brinde")
                    Else
                        .QtBrinde = 0
                    End If

                    If Not leitor.Item("Qt_Produto") Is DBNull.Value Then
                        .QtProduto = leitor.Item("Qt_Produto")
                    Else
                        .QtProduto = 0
                    End If

                    If Not leitor.Item("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = leitor.Item("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not leitor.Item("Nm_Brinde") Is DBNull.Value Then
                        .NmBrinde = leitor.Item("Nm_Brinde")
                    Else
                        .NmBrinde = String.Empty
                    End If

                    If Not leitor.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = leitor.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                o = BrindeConcedido
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Same cleanup order as Consultar: connection first, then the reader if one was
            ' obtained.
            Me.BDados.FecharConexao()
            If leitor Is Nothing Then
            Else
                leitor.Close()
            End If
        End Try
        Return o
    End Function

    ''' <summary>
    ''' Same filters and mapping as Consultar, but without opening or closing the connection. It
    ''' relies on BDados already being usable by the caller in this assembly.
    ''' </summary>
    Friend Function _consultar(Optional CdBrindeConcedido As Int32 = 0, _
                               Optional CdPessoaUsuaria As Int32 = 0, _
                               Optional CdPromocao As Int32 = 0, _
                               Optional CdTipoNF As Int32 = 0, _
                               Optional NoNota As Int32 = 0) As List(Of BrindeConcedidoBO)
        Dim dao As IBrindeConcedidoDAL = FabricaDeDados.FabricarBrindeConcedidoDAL
        Dim leitor As Common.DbDataReader = Nothing
        Dim Lista As List(Of BrindeConcedidoBO) = New List(Of BrindeConcedidoBO)
        Try
            ' The access check still runs on this Friend path.
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            leitor = dao._consultar(Me.BDados, CdBrindeConcedido, CdPessoaUsuaria, CdPromocao, CdTipoNF, NoNota)
            While leitor.Read
                Dim o As BrindeConcedidoBO = New BrindeConcedidoBO(Me.BDados)
                With o
                    If Not leitor.Item("Cd_Brinde") Is DBNull.Value Then
                        .CdBrinde = leitor.Item("Cd_Brinde")
                    Else
                        .CdBrinde = 0
                    End If

                    If Not leitor.Item("Cd_BrindeConcedido") Is DBNull.Value Then
                        .CdBrindeConcedido = leitor.Item("Cd_BrindeConcedido")
                    Else
                        .CdBrindeConcedido = 0
                    End If

                    If Not leitor.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = leitor.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not leitor.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = leitor.Item("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If Not leitor.Item("Cd_Promocao") Is DBNull.Value Then
                        .CdPromocao = leitor.Item("Cd_Promocao")
                    Else
                        .CdPromocao = 0
                    End If

                    If Not leitor.Item("Cd_TipoNF") Is DBNull.Value Then
                        .CdTipoNF = leitor.Item("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If

                    If Not leitor.Item("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = leitor.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If Not leitor.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = leitor.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not leitor.Item("No_CupomFiscal") Is DBNull.Value Then
                        .NoCupomFiscal = leitor.Item("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If

                    If Not leitor.Item("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = leitor.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If Not leitor.Item("No_Nota") Is DBNull.Value Then
                        .NoNota = leitor.Item("No_Nota")
                    Else
                        .NoNota = 0
                    End If

                    If Not leitor.Item("Qt_Brinde") Is DBNull.Value Then
                        .QtBrinde = leitor.Item("Qt_Brinde")
                    Else
                        .QtBrinde = 0
                    End If

                    If Not leitor.Item("Qt_Produto") Is DBNull.Value Then
                        .QtProduto = leitor.Item("Qt_Produto")
                    Else
                        .QtProduto = 0
                    End If

                    If Not leitor.Item("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = leitor.Item("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not leitor.Item("Nm_Brinde") Is DBNull.Value Then
                        .NmBrinde = leitor.Item("Nm_Brinde")
                    Else
                        .NmBrinde = String.Empty
                    End If

                    If Not leitor.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = leitor.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                Lista.Add(o)
            End While
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Only the reader is released; the connection stays as the caller left it.
            If leitor Is Nothing Then
            Else
                leitor.Close()
            End If
        End Try
        Return Lista
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter: same both-zero check and single-row mapping, with no connection
    ''' handling.
    ''' </summary>
    Friend Function _obter(ByRef CdBrindeConcedido As Int32, ByRef CdPessoaUsuaria As Int32) As BrindeConcedidoBO
        If CdBrindeConcedido = 0 And CdPessoaUsuaria = 0 Then
            Throw (New Exception("Erro na consulta da BrindeConcedido, não foi informado o código para pesquisa"))
        End If
        Dim dao As IBrindeConcedidoDAL = FabricaDeDados.FabricarBrindeConcedidoDAL
        Dim leitor As Common.DbDataReader
        Dim o As BrindeConcedidoBO = Nothing
        Try
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            leitor = dao._obter(Me.BDados, CdBrindeConcedido, CdPessoaUsuaria)
            ' Reads at most one row, as in Obter.
            If leitor.Read Then
                Dim BrindeConcedido As BrindeConcedidoBO = New BrindeConcedidoBO(Me.BDados)
                With BrindeConcedido
                    If Not leitor.Item("Cd_Brinde") Is DBNull.Value Then
                        .CdBrinde = leitor.Item("Cd_Brinde")
                    Else
                        .CdBrinde = 0
                    End If

                    If Not leitor.Item("Cd_BrindeConcedido") Is DBNull.Value Then
                        .CdBrindeConcedido = leitor.Item("Cd_BrindeConcedido")
                    Else
                        .CdBrindeConcedido = 0
                    End If

                    If Not leitor.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = leitor.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not leitor.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = leitor.Item("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If Not leitor.Item("Cd_Promocao") Is DBNull.Value Then
                        .CdPromocao = leitor.Item("Cd_Promocao")
                    Else
                        .CdPromocao = 0
                    End If

                    If Not leitor.Item("Cd_TipoNF") Is DBNull.Value Then
                        .CdTipoNF = leitor.Item("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If

                    If Not leitor.Item("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = leitor.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If Not leitor.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = leitor.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not leitor.Item("No_CupomFiscal") Is DBNull.Value Then
                        .NoCupomFiscal = leitor.Item("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If

                    If Not leitor.Item("No_Impressora") Is DBNull.Value Then
                        .NoImpressora = leitor.Item("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If Not leitor.Item("No_Nota") Is DBNull.Value Then
                        .NoNota = leitor.Item("No_Nota")
                    Else
                        .NoNota = 0
                    End If

                    If Not leitor.Item("Qt_Brinde") Is DBNull.Value Then
                        .QtBrinde = leitor.Item("Qt_Brinde")
                    Else
                        .QtBrinde = 0
                    End If

                    If Not leitor.Item("Qt_Produto") Is DBNull.Value Then
                        .QtProduto = leitor.Item("Qt_Produto")
                    Else
                        .QtProduto = 0
                    End If

                    If Not leitor.Item("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = leitor.Item("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not leitor.Item("Nm_Brinde") Is DBNull.Value Then
                        .NmBrinde = leitor.Item("Nm_Brinde")
                    Else
                        .NmBrinde = String.Empty
                    End If

                    If Not leitor.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = leitor.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                o = BrindeConcedido
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            If leitor Is Nothing Then
            Else
                leitor.Close()
            End If
        End Try
        ' Nothing when no row matched.
        Return o
    End Function

#End Region

#Region " SALVAR "
    ''' <summary>
    ''' Saves, in one transaction, only the list items whose FoiAtualizado is True; unchanged items
    ''' are skipped and not rebound to BDados.
    ''' </summary>
    Public Sub Salvar(ByRef BrindeConcedidoBO As List(Of BrindeConcedidoBO))
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' The connection used for the access check is closed before the scope starts, so the
            ' connection is opened again inside the scope, where it can enlist in the new
            ' transaction.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one, so once Complete
            ' has run and the scope is disposed, a caller's outer rollback does not undo these
            ' saves.
            Using transacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each o As BrindeConcedidoBO In BrindeConcedidoBO
                    ' An empty list, or one with no changed item, still opens and completes a
                    ' transaction that writes nothing.
                    If o.FoiAtualizado Then
                        ' Each saved item is pointed at this class's BancoDeDados first, so a BO
                        ' loaded elsewhere writes through the connection opened inside the scope.
                        o.DefinirBDados(Me.BDados)
                        o._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned. Any exception skips it, and disposing
                ' the scope at End Using then rolls back every save made in the loop.
                transacao.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, closing the connection whether the
            ' transaction committed or rolled back.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form: unlike the list overload it does not check FoiAtualizado, so _salvar runs
    ''' even for an unchanged BO.
    ''' </summary>
    Public Sub Salvar(ByRef BrindeConcedidoBO As BrindeConcedidoBO)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()
            Using transacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                BrindeConcedidoBO.DefinirBDados(Me.BDados)
                BrindeConcedidoBO._salvar()
                transacao.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " INCLUIR "

    ''' <summary>
    ''' Returns an empty BO tied to BDados once the Incluir check passes, and writes nothing to the
    ''' database. Finally closes the connection after the return value has been built.
    ''' </summary>
    Public Function Novo() As BrindeConcedidoBO
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New BrindeConcedidoBO(Me.BDados)
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one BO and returns the Integer its _incluir produces. Unlike Salvar and Excluir it
    ''' opens no TransactionScope, so the insert runs on the plain connection.
    ''' </summary>
    Public Function Incluir(ByRef BrindeConcedido As BrindeConcedidoBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ' Rebinding makes a BO created by another BrindeConcedidoBP, or given another
            ' BancoDeDados, write through this instance's open connection.
            BrindeConcedido.DefinirBDados(Me.BDados)
            Return BrindeConcedido._incluir
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region " ALTERAR "

    ''' <summary>
    ''' Updates one BO with no transaction scope and no FoiAtualizado check; _alterar runs whenever
    ''' the access check passes.
    ''' </summary>
    Public Sub Alterar(ByRef BrindeConcedido As BrindeConcedidoBO)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            BrindeConcedido.DefinirBDados(Me.BDados)
            BrindeConcedido._alterar()
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " EXCLUIR "
    ''' <summary>
    ''' Exclui um objeto da classe BrindeConcedido
    ''' </summary>
    Public Sub Excluir(ByRef BrindeConcedidoBO As List(Of BrindeConcedidoBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes every item of the list in one new transaction, with no FoiAtualizado filter,
        ' using the same close-then-reopen-inside-scope sequence as Salvar.
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()
            Using transacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each o As BrindeConcedidoBO In BrindeConcedidoBO
                    o.DefinirBDados(Me.BDados)
                    o._excluir()
                Next
                ' Any _excluir failure skips this, so disposal rolls back the deletes already made
                ' for earlier items.
                transacao.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um objeto da classe BrindeConcedido
    ''' </summary>
    Public Sub Excluir(ByRef BrindeConcedidoBO As BrindeConcedidoBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-item delete using the same scope sequence as the list overload; the delete
        ' commits only when Complete is reached.
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()
            Using transacao As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                BrindeConcedidoBO.DefinirBDados(Me.BDados)
                BrindeConcedidoBO._excluir()
                transacao.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

    Public Event AndamentoBrindeConcedido(ByVal DsAndamento As String)

    ''' <summary>
    ''' Maps an operation name to a permission result. Each name the callers in this class pass
    ''' (Consultar, Incluir, Alterar, Excluir) returns True, so their "= False" checks let the call
    ''' through. A name outside the list throws ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim v_retorno As Boolean = False

        ' The user is resolved from _usuarioVO through Contexto, using BDados, before the name is
        ' matched; any exception from that lookup reaches the caller.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"

                v_retorno = True
            Case "Incluir"

                v_retorno = True
            Case "Alterar"

                v_retorno = True
            Case "Excluir"

                v_retorno = True
            ' Matched exactly as spelled.
            Case "Impremir"

                v_retorno = True
            ' The message names the unknown operation as a module the user may not use.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", (dsMetodo & " procure o suporte técnico")))
        End Select
        Return v_retorno
    End Function


#Region "Membros específicos"

    ''' <summary>
    ''' Loads gifts granted for one user, invoice type and invoice number through the DAL's
    ''' _consultarBrindeConcedido. All three arguments are required. The mapped columns include
    ''' promotion coupon text, redemption limit, validity and conversion value instead of the
    ''' product columns read by Consultar.
    ''' </summary>
    Public Function ConsultarBrindeConcedido(ByVal CdPessoaUsuaria As Int32, _
                                             ByVal CdTipoNF As Int32, _
                                             ByVal NoNota As Int32) As List(Of BrindeConcedidoBO)
        Dim dao As IBrindeConcedidoDAL = FabricaDeDados.FabricarBrindeConcedidoDAL
        Dim leitor As Common.DbDataReader = Nothing
        Dim Lista As List(Of BrindeConcedidoBO) = New List(Of BrindeConcedidoBO)
        Try
            ' Unlike Consultar, this method makes no _acessoPermitido call, so the query runs as
            ' soon as the connection opens.
            Me.BDados.AbrirConexao()
            leitor = dao._consultarBrindeConcedido(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            While leitor.Read
                ' Only the columns read below are filled; CdPessoaUsuaria, CdProduto, CdPromocao
                ' and the other fields Consultar sets keep whatever value a new BrindeConcedidoBO
                ' starts with.
                Dim o As BrindeConcedidoBO = New BrindeConcedidoBO(Me.BDados)
                With o
                    If Not leitor.Item("Cd_BrindeConcedido") Is DBNull.Value Then
                        .CdBrindeConcedido = leitor.Item("Cd_BrindeConcedido")
                    Else
                        .CdBrindeConcedido = 0
                    End If

                    If Not leitor.Item("Cd_Brinde") Is DBNull.Value Then
                        .CdBrinde = leitor.Item("Cd_Brinde")
                    Else
                        .CdBrinde = 0
                    End If

                    If Not leitor.Item("Cd_TipoNF") Is DBNull.Value Then
                        .CdTipoNF = leitor.Item("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If

                    If Not leitor.Item("No_Nota") Is DBNull.Value Then
                        .NoNota = leitor.Item("No_Nota")
                    Else
                        .NoNota = 0
                    End If

                    If Not leitor.Item("Dt_Emissao") Is DBNull.Value Then
                        .DtEmissao = leitor.Item("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If Not leitor.Item("Nm_Brinde") Is DBNull.Value Then
                        .NmBrinde = leitor.Item("Nm_Brinde")
                    Else
                        .NmBrinde = String.Empty
                    End If

                    If Not leitor.Item("Qt_Brinde") Is DBNull.Value Then
                        .QtBrinde = leitor.Item("Qt_Brinde")
                    Else
                        .QtBrinde = 0
                    End If

                    ' A null print flag is treated as False.
                    If Not leitor.Item("Ic_ImprimirUmaUnidadePorRelatorio") Is DBNull.Value Then
                        .IcImprimirUmaUnidadePorRelatorio = leitor.Item("Ic_ImprimirUmaUnidadePorRelatorio")
                    Else
                        .IcImprimirUmaUnidadePorRelatorio = False
                    End If

                    ' The five coupon text lines are mapped one by one, each defaulting to
                    ' String.Empty, so none of them is Nothing after mapping.
                    If Not leitor.Item("Ds_TextoCupomPromocaoLinha1") Is DBNull.Value Then
                        .DsTextoCupomPromocaoLinha1 = leitor.Item("Ds_TextoCupomPromocaoLinha1")
                    Else
                        .DsTextoCupomPromocaoLinha1 = String.Empty
                    End If

                    If Not leitor.Item("Ds_TextoCupomPromocaoLinha2") Is DBNull.Value Then
                        .DsTextoCupomPromocaoLinha2 = leitor.Item("Ds_TextoCupomPromocaoLinha2")
                    Else
                        .DsTextoCupomPromocaoLinha2 = String.Empty
                    End If

                    If Not leitor.Item("Ds_TextoCupomPromocaoLinha3") Is DBNull.Value Then
                        .DsTextoCupomPromocaoLinha3 = leitor.Item("Ds_TextoCupomPromocaoLinha3")
                    Else
                        .DsTextoCupomPromocaoLinha3 = String.Empty
                    End If

                    If Not leitor.Item("Ds_TextoCupomPromocaoLinha4") Is DBNull.Value Then
                        .DsTextoCupomPromocaoLinha4 = leitor.Item("Ds_TextoCupomPromocaoLinha4")
                    Else
                        .DsTextoCupomPromocaoLinha4 = String.Empty
                    End If

                    If Not leitor.Item("Ds_TextoCupomPromocaoLinha5") Is DBNull.Value Then
                        .DsTextoCupomPromocaoLinha5 = leitor.Item("Ds_TextoCupomPromocaoLinha5")
                    Else
                        .DsTextoCupomPromocaoLinha5 = String.Empty
                    End If

                    ' A null limit becomes 0 days, which can't be told apart here from a stored 0.
                    If Not leitor.Item("Qt_DiasLimiteResgate") Is DBNull.Value Then
                        .QtDiasLimiteResgate = leitor.Item("Qt_DiasLimiteResgate")
                    Else
                        .QtDiasLimiteResgate = 0
                    End If

                    If Not leitor.Item("Dt_Validade") Is DBNull.Value Then
                        ' A null validity date becomes Nothing, as DtEmissao does.
                        .DtValidade = leitor.Item("Dt_Validade")
                    Else
                        .DtValidade = Nothing
                    End If

                    ' A null conversion value becomes 0.
                    If Not leitor.Item("Vl_ConversaoEmReais") Is DBNull.Value Then
                        .VlConversaoEmReais = leitor.Item("Vl_ConversaoEmReais")
                    Else
                        .VlConversaoEmReais = 0
                    End If

                End With
                Lista.Add(o)
            End While
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Same cleanup as Consultar: connection closed, then the reader if the DAL returned
            ' one.
            Me.BDados.FecharConexao()
            If leitor Is Nothing Then
            Else
                leitor.Close()
            End If
        End Try
        ' An empty list when nothing matched.
        Return Lista
    End Function

#End Region

End Class
