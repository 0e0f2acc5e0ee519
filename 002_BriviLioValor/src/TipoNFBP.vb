''' <summary>
''' Serves as the business layer for TipoNFBO records: each public method opens the shared
''' BancoDeDados, asks _acessoPermitido about the requested operation, and then either reads rows
''' through the ITipoNFDAL built by FabricaDeDados or hands each TipoNFBO this gateway so the object
''' writes itself. The read methods copy every data-reader row column by column into a new TipoNFBO,
''' turning DBNull into 0, False or String.Empty. Public methods open and close the connection
''' themselves, while the Friend _consultar and _obter run on a connection their caller has already
''' opened. Batch saves and deletes close the connection after the permission check and reopen it
''' inside a new TransactionScope, so a batch either commits as a whole or not at all.
''' </summary>
Public Class TipoNFBP

    ''' <summary>
    ''' Database gateway set only by a constructor. Every method uses it, and it is given to each
    ''' TipoNFBO built or saved here, so this object and its TipoNFBO instances share one gateway.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity that _acessoPermitido passes to Contexto._obterUsuario on each permission
    ''' check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Parameterless construction always throws ContrutorBPSemModuloException. An instance can
    ''' therefore only come from one of the two constructors that set up the gateway.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoNFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given system module. Each listed module gets a gateway created
    ''' with that same module value and an empty second argument. A module value that matches none
    ''' of the Case branches leaves _BDados as Nothing. Both parameters are ByRef, but neither is
    ''' reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ValorGestor
                ' Every branch follows this pattern. A module added to the enumeration needs its
                ' own Case line before it gets a gateway.
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorGestor, "")
            Case Comum.Enumerador.ModuloSistema.ValorPDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPDV, "")
            Case Comum.Enumerador.ModuloSistema.ValorVarejo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorVarejo, "")
            Case Comum.Enumerador.ModuloSistema.ValorMobile
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMobile, "")
            Case Comum.Enumerador.ModuloSistema.ValorECF
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorECF, "")
            Case Comum.Enumerador.ModuloSistema.ValorECFMobile
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorECFMobile, "")
            Case Comum.Enumerador.ModuloSistema.ValorVarejoMobile
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorVarejoMobile, "")
            Case Comum.Enumerador.ModuloSistema.ValorLojaOnline
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorLojaOnline, "")
            Case Comum.Enumerador.ModuloSistema.ValorWS
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWS, "")
            Case Comum.Enumerador.ModuloSistema.ValorDataSync
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorDataSync, "")
            Case Comum.Enumerador.ModuloSistema.ValorServer
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorServer, "")

        End Select
        ' The user is stored whether or not a Case branch matched.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend constructor that reuses a gateway owned by another business object, so both work on
    ''' the same BancoDeDados. Through the Friend _consultar and _obter, that caller can read
    ''' records while its own connection stays open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Read-only: after construction the gateway can only be replaced through the Friend
    ''' constructor of a new instance. The methods below reach it through this property.
    ''' </summary>
    ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read-only access to the stored user, used only by _acessoPermitido.
    ''' </summary>
    ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region "Eventos"

    Public Event AndamentoTipoNF(DsAndamento As String)

#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Consultar Tipos de Notas Fiscais 
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal IcDisponivelNaSaida As Integer = -1, Optional ByVal IcDisponivelNaEntrada As Integer = -1) As List(Of TipoNFBO)
        ' A new data-access object is created on each call. The reader starts as Nothing so the
        ' Finally block can tell whether _consultar ever returned one.
        Dim _TipoNFDAL As ITipoNFDAL = FabricaDeDados.FabricarTipoNFDAL
        Dim _dataReader As Common.DbDataReader = Nothing
        Dim ListaTipoNF As New List(Of TipoNFBO)
        ' Every failure inside this Try, whether from the permission check, the data layer or a
        ' column conversion, goes through the Finally cleanup before it reaches the caller.
        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through Contexto._obterUsuario on this same BDados.
            BDados.AbrirConexao()
            ' Only the name "Consultar" is checked. A name that _acessoPermitido does not list
            ' would throw from inside that method rather than reach this Throw.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The four filters go to the data layer unchanged. The defaults are 0 for both codes
            ' and -1 for both flags; -1 is the same flag value the Friend _consultar always sends,
            ' so Consultar(5, 2) and _consultar(5, 2) send identical arguments.
            _dataReader = _TipoNFDAL._consultar(BDados, CdPessoaUsuaria, CdTipoNF, IcDisponivelNaSaida, IcDisponivelNaEntrada)
            ' Each Read moves to the next row. An empty result skips the loop, so the method
            ' returns an empty list, never Nothing.
            While _dataReader.Read

                ' Each new object gets the same BDados, so later saves made through it use this
                ' business object's gateway.
                Dim _TipoNFBO As New TipoNFBO(BDados)

                With _TipoNFBO
                    ' Each column is tested against DBNull before it is assigned, because
                    ' converting DBNull.Value to a typed property would throw. The Object returned
                    ' by Item is converted to the property's type at run time. Example: a row with
                    ' Cd_PessoaUsuaria NULL yields CdPessoaUsuaria = 0 instead of an exception.
                    If Not _dataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _dataReader.Item("Cd_PessoaUsuaria")
                    Else
                        ' After mapping, 0 is the value for both a NULL code and a stored 0, so
                        ' the two cannot be told apart.
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _dataReader.Item("Cd_SubSerie") Is DBNull.Value Then
                        .CdSubSerie = _dataReader.Item("Cd_SubSerie")
                    Else
                        .CdSubSerie = 0
                    End If
                    If Not _dataReader.Item("Cd_TipoNF") Is DBNull.Value Then
                        .CdTipoNF = _dataReader.Item("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If
                    ' Text columns fall back to String.Empty, so callers can read DsModeloNF,
                    ' DsSerie and DsTipoNF without checking for Nothing.
                    If Not _dataReader.Item("Ds_ModeloNF") Is DBNull.Value Then
                        .DsModeloNF = _dataReader.Item("Ds_ModeloNF")
                    Else
                        .DsModeloNF = String.Empty
                    End If
                    If Not _dataReader.Item("Ds_Serie") Is DBNull.Value Then
                        .DsSerie = _dataReader.Item("Ds_Serie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    If Not _dataReader.Item("Ds_TipoNF") Is DBNull.Value Then
                        .DsTipoNF = _dataReader.Item("Ds_TipoNF")
                    Else
                        .DsTipoNF = String.Empty
                    End If
                    ' Flag columns fall back to False. A NULL Ic_DisponivelNaEntrada reads the
                    ' same as a stored false value, and the difference is lost once the row is
                    ' mapped.
                    If Not _dataReader.Item("Ic_DisponivelNaEntrada") Is DBNull.Value Then
                        .IcDisponivelNaEntrada = _dataReader.Item("Ic_DisponivelNaEntrada")
                    Else
                        ' The same False default applies to every Ic_ column below, including
                        ' Ic_Sincronizado and Ic_Utilizado.
                        .IcDisponivelNaEntrada = False
                    End If
                    If Not _dataReader.Item("Ic_DisponivelNaSaida") Is DBNull.Value Then
                        .IcDisponivelNaSaida = _dataReader.Item("Ic_DisponivelNaSaida")
                    Else
                        .IcDisponivelNaSaida = False
                    End If
                    If Not _dataReader.Item("Ic_ObrigatorioDigPessoa") Is DBNull.Value Then
                        .IcObrigatorioDigPessoa = _dataReader.Item("Ic_ObrigatorioDigPessoa")
                    Else
                        .IcObrigatorioDigPessoa = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirBonificacaoDoacaoBrinde") Is DBNull.Value Then
                        .IcPermitirBonificacaoDoacaoBrinde = _dataReader.Item("Ic_PermitirBonificacaoDoacaoBrinde")
                    Else
                        .IcPermitirBonificacaoDoacaoBrinde = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirCompra") Is DBNull.Value Then
                        .IcPermitirCompra = _dataReader.Item("Ic_PermitirCompra")
                    Else
                        .IcPermitirCompra = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoComodato") Is DBNull.Value Then
                        .IcPermitirDevolucaoComodato = _dataReader.Item("Ic_PermitirDevolucaoComodato")
                    Else
                        .IcPermitirDevolucaoComodato = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoCompra") Is DBNull.Value Then
                        .IcPermitirDevolucaoCompra = _dataReader.Item("Ic_PermitirDevolucaoCompra")
                    Else
                        .IcPermitirDevolucaoCompra = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoDemonstracao") Is DBNull.Value Then
                        .IcPermitirDevolucaoDemonstracao = _dataReader.Item("Ic_PermitirDevolucaoDemonstracao")
                    Else
                        .IcPermitirDevolucaoDemonstracao = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoGarantia") Is DBNull.Value Then
                        .IcPermitirDevolucaoGarantia = _dataReader.Item("Ic_PermitirDevolucaoGarantia")
                    Else
                        .IcPermitirDevolucaoGarantia = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirNotaDeCupom") Is DBNull.Value Then
                        .IcPermitirNotaDeCupom = _dataReader.Item("Ic_PermitirNotaDeCupom")
                    Else
                        .IcPermitirNotaDeCupom = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirOutrasSaida") Is DBNull.Value Then
                        .IcPermitirOutrasSaida = _dataReader.Item("Ic_PermitirOutrasSaida")
                    Else
                        .IcPermitirOutrasSaida = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirPerdaRouboOuDeterioracao") Is DBNull.Value Then
                        .IcPermitirPerdaRouboOuDeterioracao = _dataReader.Item("Ic_PermitirPerdaRouboOuDeterioracao")
                    Else
                        .IcPermitirPerdaRouboOuDeterioracao = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirReclamacaoGarantia") Is DBNull.Value Then
                        .IcPermitirReclamacaoGarantia = _dataReader.Item("Ic_PermitirReclamacaoGarantia")
                    Else
                        .IcPermitirReclamacaoGarantia = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirRemessaConserto") Is DBNull.Value Then
                        .IcPermitirRemessaConserto = _dataReader.Item("Ic_PermitirRemessaConserto")
                    Else
                        .IcPermitirRemessaConserto = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirTransferenciaEntreFiliais") Is DBNull.Value Then
                        .IcPermitirTransferenciaEntreFiliais = _dataReader.Item("Ic_PermitirTransferenciaEntreFiliais")
                    Else
                        .IcPermitirTransferenciaEntreFiliais = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirVendaAntecipada") Is DBNull.Value Then
                        .IcPermitirVendaAntecipada = _dataReader.Item("Ic_PermitirVendaAntecipada")
                    Else
                        .IcPermitirVendaAntecipada = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirVendaComercializacao") Is DBNull.Value Then
                        .IcPermitirVendaComercializacao = _dataReader.Item("Ic_PermitirVendaComercializacao")
                    Else
                        .IcPermitirVendaComercializacao = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirVendaImobilizado") Is DBNull.Value Then
                        .IcPermitirVendaImobilizado = _dataReader.Item("Ic_PermitirVendaImobilizado")
                    Else
                        .IcPermitirVendaImobilizado = False
                    End If
                    If Not _dataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _dataReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _dataReader.Item("Ic_Utilizado") Is DBNull.Value Then
                        .IcUtilizado = _dataReader.Item("Ic_Utilizado")
                    Else
                        .IcUtilizado = False
                    End If
                    ' The No_ and Tp_ numeric columns default to 0 when NULL. A non-null value
                    ' that does not fit the property's type raises a conversion error, which
                    ' aborts the whole list.
                    If Not _dataReader.Item("No_LayOutNF") Is DBNull.Value Then
                        .NoLayOutNF = _dataReader.Item("No_LayOutNF")
                    Else
                        .NoLayOutNF = 0
                    End If
                    If Not _dataReader.Item("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = _dataReader.Item("No_Sequencial")
                    Else
                        .NoSequencial = 0
                    End If
                    If Not _dataReader.Item("Tp_Emissao") Is DBNull.Value Then
                        .TpEmissao = _dataReader.Item("Tp_Emissao")
                    Else
                        ' Tp_Emissao and Tp_Numeracao are copied as stored. Their descriptions in
                        ' Ds_TipoEmissaoNFE and Ds_TipoControleNumeracaoNF are separate columns,
                        ' mapped independently just below.
                        .TpEmissao = 0
                    End If
                    If Not _dataReader.Item("Tp_Numeracao") Is DBNull.Value Then
                        .TpNumeracao = _dataReader.Item("Tp_Numeracao")
                    Else
                        .TpNumeracao = 0
                    End If
                    If Not _dataReader.Item("Ds_TipoEmissaoNFE") Is DBNull.Value Then
                        .DsTipoEmissaoNFE = _dataReader.Item("Ds_TipoEmissaoNFE")
                    Else
                        .DsTipoEmissaoNFE = String.Empty
                    End If
                    If Not _dataReader.Item("Ds_TipoControleNumeracaoNF") Is DBNull.Value Then
                        .DsTipoControleNumeracaoNF = _dataReader.Item("Ds_TipoControleNumeracaoNF")
                    Else
                        .DsTipoControleNumeracaoNF = String.Empty
                    End If
                    ' No_CheckSum is copied as stored, with 0 for NULL. It is not recomputed or
                    ' compared anywhere in these methods.
                    If Not _dataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _dataReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' An object is added only after all of its columns are mapped. Because a failure
                ' on any column leaves the method by an exception, a partly filled list is never
                ' returned.
                ListaTipoNF.Add(_TipoNFBO)
            End While

        Catch ex As Exception
            ' The caught exception is raised again, so callers see the original exception type.
            ' Finally still runs before it leaves the method.
            Throw ex
        Finally
            ' Cleanup runs on every path. The connection is closed first, then the reader if one
            ' was obtained; the reader is still Nothing when the failure happened before
            ' _consultar returned.
            BDados.FecharConexao()
            If _dataReader IsNot Nothing Then
                _dataReader.Close()
            End If
        End Try

        ' The list keeps the order in which the data layer's reader delivered the rows.
        Return ListaTipoNF

    End Function

    ''' <summary>
    ''' Reads at most one record by its two keys and returns Nothing when no row comes back, so
    ''' callers must test the result before using it.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte) As TipoNFBO
        ' Rejects only the case where both keys are zero; either key alone may be zero. Example:
        ' (0, 3) and (12, 0) go on to the query, while (0, 0) throws a plain Exception before any
        ' connection is opened.
        If CdPessoaUsuaria = 0 And CdTipoNF = 0 Then
            Throw New Exception("Erro na consulta da TipoNF, não foi informado o código para pesquisa")
        End If
        Dim _TipoNFDAL As ITipoNFDAL = FabricaDeDados.FabricarTipoNFDAL
        Dim _dataReader As Common.DbDataReader = Nothing

        ' Stays Nothing unless a row is read, and that Nothing is what the method returns.
        Dim _TipoNFBO As TipoNFBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The ByRef keys are passed straight to the data layer and are not changed here.
            _dataReader = _TipoNFDAL._obter(BDados, CdPessoaUsuaria, CdTipoNF)
            ' Only the first row is used; any further rows are ignored. When Read is False,
            ' nothing is raised and the method returns Nothing.
            If _dataReader.Read Then
                ' The single result is tied to this BDados, just like each element of the list
                ' built in Consultar.
                _TipoNFBO = New TipoNFBO(BDados)

                With _TipoNFBO
                    ' Same column mapping and NULL defaults as Consultar, so a record fetched here
                    ' and the same record from the list hold equal field values.
                    If Not _dataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _dataReader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _dataReader.Item("Cd_SubSerie") Is DBNull.Value Then
                        .CdSubSerie = _dataReader.Item("Cd_SubSerie")
                    Else
                        .CdSubSerie = 0
                    End If
                    If Not _dataReader.Item("Cd_TipoNF") Is DBNull.Value Then
                        .CdTipoNF = _dataReader.Item("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If
                    If Not _dataReader.Item("Ds_ModeloNF") Is DBNull.Value Then
                        .DsModeloNF = _dataReader.Item("Ds_ModeloNF")
                    Else
                        .DsModeloNF = String.Empty
                    End If
                    If Not _dataReader.Item("Ds_Serie") Is DBNull.Value Then
                        .DsSerie = _dataReader.Item("Ds_Serie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    If Not _dataReader.Item("Ds_TipoNF") Is DBNull.Value Then
                        .DsTipoNF = _dataReader.Item("Ds_TipoNF")
                    Else
                        .DsTipoNF = String.Empty
                    End If
                    If Not _dataReader.Item("Ic_DisponivelNaEntrada") Is DBNull.Value Then
                        .IcDisponivelNaEntrada = _dataReader.Item("Ic_DisponivelNaEntrada")
                    Else
                        .IcDisponivelNaEntrada = False
                    End If
                    If Not _dataReader.Item("Ic_DisponivelNaSaida") Is DBNull.Value Then
                        .IcDisponivelNaSaida = _dataReader.Item("Ic_DisponivelNaSaida")
                    Else
                        .IcDisponivelNaSaida = False
                    End If
                    If Not _dataReader.Item("Ic_ObrigatorioDigPessoa") Is DBNull.Value Then
                        .IcObrigatorioDigPessoa = _dataReader.Item("Ic_ObrigatorioDigPessoa")
                    Else
                        .IcObrigatorioDigPessoa = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirBonificacaoDoacaoBrinde") Is DBNull.Value Then
                        .IcPermitirBonificacaoDoacaoBrinde = _dataReader.Item("Ic_PermitirBonificacaoDoacaoBrinde")
                    Else
                        .IcPermitirBonificacaoDoacaoBrinde = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirCompra") Is DBNull.Value Then
                        .IcPermitirCompra = _dataReader.Item("Ic_PermitirCompra")
                    Else
                        .IcPermitirCompra = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoComodato") Is DBNull.Value Then
                        .IcPermitirDevolucaoComodato = _dataReader.Item("Ic_PermitirDevolucaoComodato")
                    Else
                        .IcPermitirDevolucaoComodato = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoCompra") Is DBNull.Value Then
                        .IcPermitirDevolucaoCompra = _dataReader.Item("Ic_PermitirDevolucaoCompra")
                    Else
                        .IcPermitirDevolucaoCompra = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoDemonstracao") Is DBNull.Value Then
                        .IcPermitirDevolucaoDemonstracao = _dataReader.Item("Ic_PermitirDevolucaoDemonstracao")
                    Else
                        .IcPermitirDevolucaoDemonstracao = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoGarantia") Is DBNull.Value Then
                        .IcPermitirDevolucaoGarantia = _dataReader.Item("Ic_PermitirDevolucaoGarantia")
                    Else
                        .IcPermitirDevolucaoGarantia = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirNotaDeCupom") Is DBNull.Value Then
                        .IcPermitirNotaDeCupom = _dataReader.Item("Ic_PermitirNotaDeCupom")
                    Else
                        .IcPermitirNotaDeCupom = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirOutrasSaida") Is DBNull.Value Then
                        .IcPermitirOutrasSaida = _dataReader.Item("Ic_PermitirOutrasSaida")
                    Else
                        .IcPermitirOutrasSaida = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirPerdaRouboOuDeterioracao") Is DBNull.Value Then
                        .IcPermitirPerdaRouboOuDeterioracao = _dataReader.Item("Ic_PermitirPerdaRouboOuDeterioracao")
                    Else
                        .IcPermitirPerdaRouboOuDeterioracao = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirReclamacaoGarantia") Is DBNull.Value Then
                        .IcPermitirReclamacaoGarantia = _dataReader.Item("Ic_PermitirReclamacaoGarantia")
                    Else
                        .IcPermitirReclamacaoGarantia = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirRemessaConserto") Is DBNull.Value Then
                        .IcPermitirRemessaConserto = _dataReader.Item("Ic_PermitirRemessaConserto")
                    Else
                        .IcPermitirRemessaConserto = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirTransferenciaEntreFiliais") Is DBNull.Value Then
                        .IcPermitirTransferenciaEntreFiliais = _dataReader.Item("Ic_PermitirTransferenciaEntreFiliais")
                    Else
                        .IcPermitirTransferenciaEntreFiliais = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirVendaAntecipada") Is DBNull.Value Then
                        .IcPermitirVendaAntecipada = _dataReader.Item("Ic_PermitirVendaAntecipada")
                    Else
                        .IcPermitirVendaAntecipada = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirVendaComercializacao") Is DBNull.Value Then
                        .IcPermitirVendaComercializacao = _dataReader.Item("Ic_PermitirVendaComercializacao")
                    Else
                        .IcPermitirVendaComercializacao = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirVendaImobilizado") Is DBNull.Value Then
                        .IcPermitirVendaImobilizado = _dataReader.Item("Ic_PermitirVendaImobilizado")
                    Else
                        .IcPermitirVendaImobilizado = False
                    End If
                    If Not _dataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _dataReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _dataReader.Item("Ic_Utilizado") Is DBNull.Value Then
                        .IcUtilizado = _dataReader.Item("Ic_Utilizado")
                    Else
                        .IcUtilizado = False
                    End If
                    If Not _dataReader.Item("No_LayOutNF") Is DBNull.Value Then
                        .NoLayOutNF = _dataReader.Item("No_LayOutNF")
                    Else
                        .NoLayOutNF = 0
                    End If
                    If Not _dataReader.Item("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = _dataReader.Item("No_Sequencial")
                    Else
                        .NoSequencial = 0
                    End If
                    If Not _dataReader.Item("Tp_Emissao") Is DBNull.Value Then
                        .TpEmissao = _dataReader.Item("Tp_Emissao")
                    Else
                        .TpEmissao = 0
                    End If
                    If Not _dataReader.Item("Tp_Numeracao") Is DBNull.Value Then
                        .TpNumeracao = _dataReader.Item("Tp_Numeracao")
                    Else
                        .TpNumeracao = 0
                    End If
                    If Not _dataReader.Item("Ds_TipoEmissaoNFE") Is DBNull.Value Then
                        .DsTipoEmissaoNFE = _dataReader.Item("Ds_TipoEmissaoNFE")
                    Else
                        .DsTipoEmissaoNFE = String.Empty
                    End If
                    If Not _dataReader.Item("Ds_TipoControleNumeracaoNF") Is DBNull.Value Then
                        .DsTipoControleNumeracaoNF = _dataReader.Item("Ds_TipoControleNumeracaoNF")
                    Else
                        .DsTipoControleNumeracaoNF = String.Empty
                    End If
                    ' Each of the four reading methods repeats this list of columns. A column
                    ' added to the data layer's result appears on the object only in the methods
                    ' that copy it.
                    If Not _dataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _dataReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closed in the same order as Consultar: the connection first, then the reader if one
            ' exists.
            BDados.FecharConexao()
            If _dataReader IsNot Nothing Then
                _dataReader.Close()
            End If
        End Try
        Return _TipoNFBO
    End Function


#End Region
#Region "Métodos Internos"

    ''' <summary>
    ''' Friend variant of Consultar for callers that already hold an open connection on the same
    ''' BancoDeDados, such as one built through the Friend constructor. It neither opens nor closes
    ''' the connection and filters only by the two codes.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0) As List(Of TipoNFBO)
        Dim _TipoNFDAL As ITipoNFDAL = FabricaDeDados.FabricarTipoNFDAL
        Dim _dataReader As Common.DbDataReader = Nothing
        Dim ListaTipoNF As New List(Of TipoNFBO)
        Try

            ' The permission lookup still goes through Contexto._obterUsuario on BDados, so the
            ' caller's connection must already be open when this runs.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Both availability flags are always -1 here, the same values Consultar uses as its
            ' defaults, so the flags cannot be filtered through this path.
            _dataReader = _TipoNFDAL._consultar(BDados, CdPessoaUsuaria, CdTipoNF, -1, -1)
            While _dataReader.Read

                Dim _TipoNFBO As New TipoNFBO(BDados)

                With _TipoNFBO
                    ' Mapping identical to Consultar's, with the same NULL defaults.
                    If Not _dataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _dataReader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _dataReader.Item("Cd_SubSerie") Is DBNull.Value Then
                        .CdSubSerie = _dataReader.Item("Cd_SubSerie")
                    Else
                        .CdSubSerie = 0
                    End If
                    If Not _dataReader.Item("Cd_TipoNF") Is DBNull.Value Then
                        .CdTipoNF = _dataReader.Item("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If
                    If Not _dataReader.Item("Ds_ModeloNF") Is DBNull.Value Then
                        .DsModeloNF = _dataReader.Item("Ds_ModeloNF")
                    Else
                        .DsModeloNF = String.Empty
                    End If
                    If Not _dataReader.Item("Ds_Serie") Is DBNull.Value Then
                        .DsSerie = _dataReader.Item("Ds_Serie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    If Not _dataReader.Item("Ds_TipoNF") Is DBNull.Value Then
                        .DsTipoNF = _dataReader.Item("Ds_TipoNF")
                    Else
                        .DsTipoNF = String.Empty
                    End If
                    If Not _dataReader.Item("Ic_DisponivelNaEntrada") Is DBNull.Value Then
                        .IcDisponivelNaEntrada = _dataReader.Item("Ic_DisponivelNaEntrada")
                    Else
                        .IcDisponivelNaEntrada = False
                    End If
                    If Not _dataReader.Item("Ic_DisponivelNaSaida") Is DBNull.Value Then
                        .IcDisponivelNaSaida = _dataReader.Item("Ic_DisponivelNaSaida")
                    Else
                        .IcDisponivelNaSaida = False
                    End If
                    If Not _dataReader.Item("Ic_ObrigatorioDigPessoa") Is DBNull.Value Then
                        .IcObrigatorioDigPessoa = _dataReader.Item("Ic_ObrigatorioDigPessoa")
                    Else
                        .IcObrigatorioDigPessoa = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirBonificacaoDoacaoBrinde") Is DBNull.Value Then
                        .IcPermitirBonificacaoDoacaoBrinde = _dataReader.Item("Ic_PermitirBonificacaoDoacaoBrinde")
                    Else
                        .IcPermitirBonificacaoDoacaoBrinde = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirCompra") Is DBNull.Value Then
                        .IcPermitirCompra = _dataReader.Item("Ic_PermitirCompra")
                    Else
                        .IcPermitirCompra = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoComodato") Is DBNull.Value Then
                        .IcPermitirDevolucaoComodato = _dataReader.Item("Ic_PermitirDevolucaoComodato")
                    Else
                        .IcPermitirDevolucaoComodato = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoCompra") Is DBNull.Value Then
                        .IcPermitirDevolucaoCompra = _dataReader.Item("Ic_PermitirDevolucaoCompra")
                    Else
                        .IcPermitirDevolucaoCompra = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoDemonstracao") Is DBNull.Value Then
                        .IcPermitirDevolucaoDemonstracao = _dataReader.Item("Ic_PermitirDevolucaoDemonstracao")
                    Else
                        .IcPermitirDevolucaoDemonstracao = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoGarantia") Is DBNull.Value Then
                        .IcPermitirDevolucaoGarantia = _dataReader.Item("Ic_PermitirDevolucaoGarantia")
                    Else
                        .IcPermitirDevolucaoGarantia = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirNotaDeCupom") Is DBNull.Value Then
                        .IcPermitirNotaDeCupom = _dataReader.Item("Ic_PermitirNotaDeCupom")
                    Else
                        .IcPermitirNotaDeCupom = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirOutrasSaida") Is DBNull.Value Then
                        .IcPermitirOutrasSaida = _dataReader.Item("Ic_PermitirOutrasSaida")
                    Else
                        .IcPermitirOutrasSaida = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirPerdaRouboOuDeterioracao") Is DBNull.Value Then
                        .IcPermitirPerdaRouboOuDeterioracao = _dataReader.Item("Ic_PermitirPerdaRouboOuDeterioracao")
                    Else
                        .IcPermitirPerdaRouboOuDeterioracao = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirReclamacaoGarantia") Is DBNull.Value Then
                        .IcPermitirReclamacaoGarantia = _dataReader.Item("Ic_PermitirReclamacaoGarantia")
                    Else
                        .IcPermitirReclamacaoGarantia = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirRemessaConserto") Is DBNull.Value Then
                        .IcPermitirRemessaConserto = _dataReader.Item("Ic_PermitirRemessaConserto")
                    Else
                        .IcPermitirRemessaConserto = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirTransferenciaEntreFiliais") Is DBNull.Value Then
                        .IcPermitirTransferenciaEntreFiliais = _dataReader.Item("Ic_PermitirTransferenciaEntreFiliais")
                    Else
                        .IcPermitirTransferenciaEntreFiliais = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirVendaAntecipada") Is DBNull.Value Then
                        .IcPermitirVendaAntecipada = _dataReader.Item("Ic_PermitirVendaAntecipada")
                    Else
                        .IcPermitirVendaAntecipada = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirVendaComercializacao") Is DBNull.Value Then
                        .IcPermitirVendaComercializacao = _dataReader.Item("Ic_PermitirVendaComercializacao")
                    Else
                        .IcPermitirVendaComercializacao = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirVendaImobilizado") Is DBNull.Value Then
                        .IcPermitirVendaImobilizado = _dataReader.Item("Ic_PermitirVendaImobilizado")
                    Else
                        .IcPermitirVendaImobilizado = False
                    End If
                    If Not _dataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _dataReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _dataReader.Item("Ic_Utilizado") Is DBNull.Value Then
                        .IcUtilizado = _dataReader.Item("Ic_Utilizado")
                    Else
                        .IcUtilizado = False
                    End If
                    If Not _dataReader.Item("No_LayOutNF") Is DBNull.Value Then
                        .NoLayOutNF = _dataReader.Item("No_LayOutNF")
                    Else
                        .NoLayOutNF = 0
                    End If
                    If Not _dataReader.Item("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = _dataReader.Item("No_Sequencial")
                    Else
                        .NoSequencial = 0
                    End If
                    If Not _dataReader.Item("Tp_Emissao") Is DBNull.Value Then
                        .TpEmissao = _dataReader.Item("Tp_Emissao")
                    Else
                        .TpEmissao = 0
                    End If
                    If Not _dataReader.Item("Tp_Numeracao") Is DBNull.Value Then
                        .TpNumeracao = _dataReader.Item("Tp_Numeracao")
                    Else
                        .TpNumeracao = 0
                    End If
                    If Not _dataReader.Item("Ds_TipoEmissaoNFE") Is DBNull.Value Then
                        .DsTipoEmissaoNFE = _dataReader.Item("Ds_TipoEmissaoNFE")
                    Else
                        .DsTipoEmissaoNFE = String.Empty
                    End If
                    If Not _dataReader.Item("Ds_TipoControleNumeracaoNF") Is DBNull.Value Then
                        .DsTipoControleNumeracaoNF = _dataReader.Item("Ds_TipoControleNumeracaoNF")
                    Else
                        .DsTipoControleNumeracaoNF = String.Empty
                    End If
                    If Not _dataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _dataReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaTipoNF.Add(_TipoNFBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection belongs to the caller and stays open for
            ' that caller's further work.
            If _dataReader IsNot Nothing Then
                _dataReader.Close()
            End If
        End Try

        ' Returns an empty list when no row matched.
        Return ListaTipoNF

    End Function

    ''' <summary>
    ''' Friend variant of Obter that runs on the caller's already-open connection. It applies the
    ''' same key rule and returns Nothing when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte) As TipoNFBO
        ' Checked before the permission lookup, so an all-zero key pair fails without touching the
        ' database.
        If CdPessoaUsuaria = 0 And CdTipoNF = 0 Then
            Throw New Exception("Erro na consulta da TipoNF, não foi informado o código para pesquisa")
        End If
        Dim _TipoNFDAL As ITipoNFDAL = FabricaDeDados.FabricarTipoNFDAL
        Dim _dataReader As Common.DbDataReader = Nothing

        ' Nothing until a row is read, and the method returns it unchanged when there is none.
        Dim _TipoNFBO As TipoNFBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' As in Obter, only the first row returned is mapped.
            _dataReader = _TipoNFDAL._obter(BDados, CdPessoaUsuaria, CdTipoNF)
            If _dataReader.Read Then
                _TipoNFBO = New TipoNFBO(BDados)

                With _TipoNFBO
                    ' Mapping identical to Obter's, with the same NULL defaults.
                    If Not _dataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _dataReader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _dataReader.Item("Cd_SubSerie") Is DBNull.Value Then
                        .CdSubSerie = _dataReader.Item("Cd_SubSerie")
                    Else
                        .CdSubSerie = 0
                    End If
                    If Not _dataReader.Item("Cd_TipoNF") Is DBNull.Value Then
                        .CdTipoNF = _dataReader.Item("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If
                    If Not _dataReader.Item("Ds_ModeloNF") Is DBNull.Value Then
                        .DsModeloNF = _dataReader.Item("Ds_ModeloNF")
                    Else
                        .DsModeloNF = String.Empty
                    End If
                    If Not _dataReader.Item("Ds_Serie") Is DBNull.Value Then
                        .DsSerie = _dataReader.Item("Ds_Serie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    If Not _dataReader.Item("Ds_TipoNF") Is DBNull.Value Then
                        .DsTipoNF = _dataReader.Item("Ds_TipoNF")
                    Else
                        .DsTipoNF = String.Empty
                    End If
                    If Not _dataReader.Item("Ic_DisponivelNaEntrada") Is DBNull.Value Then
                        .IcDisponivelNaEntrada = _dataReader.Item("Ic_DisponivelNaEntrada")
                    Else
                        .IcDisponivelNaEntrada = False
                    End If
                    If Not _dataReader.Item("Ic_DisponivelNaSaida") Is DBNull.Value Then
                        .IcDisponivelNaSaida = _dataReader.Item("Ic_DisponivelNaSaida")
                    Else
                        .IcDisponivelNaSaida = False
                    End If
                    If Not _dataReader.Item("Ic_ObrigatorioDigPessoa") Is DBNull.Value Then
                        .IcObrigatorioDigPessoa = _dataReader.Item("Ic_ObrigatorioDigPessoa")
                    Else
                        .IcObrigatorioDigPessoa = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirBonificacaoDoacaoBrinde") Is DBNull.Value Then
                        .IcPermitirBonificacaoDoacaoBrinde = _dataReader.Item("Ic_PermitirBonificacaoDoacaoBrinde")
                    Else
                        .IcPermitirBonificacaoDoacaoBrinde = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirCompra") Is DBNull.Value Then
                        .IcPermitirCompra = _dataReader.Item("Ic_PermitirCompra")
                    Else
                        .IcPermitirCompra = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoComodato") Is DBNull.Value Then
                        .IcPermitirDevolucaoComodato = _dataReader.Item("Ic_PermitirDevolucaoComodato")
                    Else
                        .IcPermitirDevolucaoComodato = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoCompra") Is DBNull.Value Then
                        .IcPermitirDevolucaoCompra = _dataReader.Item("Ic_PermitirDevolucaoCompra")
                    Else
                        .IcPermitirDevolucaoCompra = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoDemonstracao") Is DBNull.Value Then
                        .IcPermitirDevolucaoDemonstracao = _dataReader.Item("Ic_PermitirDevolucaoDemonstracao")
                    Else
                        .IcPermitirDevolucaoDemonstracao = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirDevolucaoGarantia") Is DBNull.Value Then
                        .IcPermitirDevolucaoGarantia = _dataReader.Item("Ic_PermitirDevolucaoGarantia")
                    Else
                        .IcPermitirDevolucaoGarantia = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirNotaDeCupom") Is DBNull.Value Then
                        .IcPermitirNotaDeCupom = _dataReader.Item("Ic_PermitirNotaDeCupom")
                    Else
                        .IcPermitirNotaDeCupom = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirOutrasSaida") Is DBNull.Value Then
                        .IcPermitirOutrasSaida = _dataReader.Item("Ic_PermitirOutrasSaida")
                    Else
                        .IcPermitirOutrasSaida = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirPerdaRouboOuDeterioracao") Is DBNull.Value Then
                        .IcPermitirPerdaRouboOuDeterioracao = _dataReader.Item("Ic_PermitirPerdaRouboOuDeterioracao")
                    Else
                        .IcPermitirPerdaRouboOuDeterioracao = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirReclamacaoGarantia") Is DBNull.Value Then
                        .IcPermitirReclamacaoGarantia = _dataReader.Item("Ic_PermitirReclamacaoGarantia")
                    Else
                        .IcPermitirReclamacaoGarantia = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirRemessaConserto") Is DBNull.Value Then
                        .IcPermitirRemessaConserto = _dataReader.Item("Ic_PermitirRemessaConserto")
                    Else
                        .IcPermitirRemessaConserto = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirTransferenciaEntreFiliais") Is DBNull.Value Then
                        .IcPermitirTransferenciaEntreFiliais = _dataReader.Item("Ic_PermitirTransferenciaEntreFiliais")
                    Else
                        .IcPermitirTransferenciaEntreFiliais = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirVendaAntecipada") Is DBNull.Value Then
                        .IcPermitirVendaAntecipada = _dataReader.Item("Ic_PermitirVendaAntecipada")
                    Else
                        .IcPermitirVendaAntecipada = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirVendaComercializacao") Is DBNull.Value Then
                        .IcPermitirVendaComercializacao = _dataReader.Item("Ic_PermitirVendaComercializacao")
                    Else
                        .IcPermitirVendaComercializacao = False
                    End If
                    If Not _dataReader.Item("Ic_PermitirVendaImobilizado") Is DBNull.Value Then
                        .IcPermitirVendaImobilizado = _dataReader.Item("Ic_PermitirVendaImobilizado")
                    Else
                        .IcPermitirVendaImobilizado = False
                    End If
                    If Not _dataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _dataReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _dataReader.Item("Ic_Utilizado") Is DBNull.Value Then
                        .IcUtilizado = _dataReader.Item("Ic_Utilizado")
                    Else
                        .IcUtilizado = False
                    End If
                    If Not _dataReader.Item("No_LayOutNF") Is DBNull.Value Then
                        .NoLayOutNF = _dataReader.Item("No_LayOutNF")
                    Else
                        .NoLayOutNF = 0
                    End If
                    If Not _dataReader.Item("No_Sequencial") Is DBNull.Value Then
                        .NoSequencial = _dataReader.Item("No_Sequencial")
                    Else
                        .NoSequencial = 0
                    End If
                    If Not _dataReader.Item("Tp_Emissao") Is DBNull.Value Then
                        .TpEmissao = _dataReader.Item("Tp_Emissao")
                    Else
                        .TpEmissao = 0
                    End If
                    If Not _dataReader.Item("Tp_Numeracao") Is DBNull.Value Then
                        .TpNumeracao = _dataReader.Item("Tp_Numeracao")
                    Else
                        .TpNumeracao = 0
                    End If
                    If Not _dataReader.Item("Ds_TipoEmissaoNFE") Is DBNull.Value Then
                        .DsTipoEmissaoNFE = _dataReader.Item("Ds_TipoEmissaoNFE")
                    Else
                        .DsTipoEmissaoNFE = String.Empty
                    End If
                    If Not _dataReader.Item("Ds_TipoControleNumeracaoNF") Is DBNull.Value Then
                        .DsTipoControleNumeracaoNF = _dataReader.Item("Ds_TipoControleNumeracaoNF")
                    Else
                        .DsTipoControleNumeracaoNF = String.Empty
                    End If
                    If Not _dataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _dataReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed, but the connection is left open for the caller that opened it.
            If _dataReader IsNot Nothing Then
                _dataReader.Close()
            End If
        End Try
        Return _TipoNFBO
    End Function


    ''' <summary>
    ''' Saves every object whose FoiAtualizado is True inside one transaction. Objects not marked as
    ''' updated are skipped, and an empty list completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef TipoNFBO As List(Of TipoNFBO))
        Try
            ' The connection is opened here only for the permission check.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closing before the TransactionScope starts matters. System.Transactions enlists a
            ' connection in the ambient transaction when that connection is opened inside the
            ' scope, so the connection is reopened within the scope for the saves to join it.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even if the caller is already inside
            ' one. These saves therefore commit or roll back independently of any outer scope.
            Using TX As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Opening inside the scope is what ties the connection to this transaction.
                BDados.AbrirConexao()

                For Each iTipoNFBO In TipoNFBO
                    ' Items not marked as updated are not given this gateway and are not written.
                    If iTipoNFBO.FoiAtualizado Then
                        ' Each object is pointed at this BDados before saving, so its _salvar runs
                        ' on the connection opened inside the scope, even if the object was built
                        ' with another gateway.
                        iTipoNFBO.DefinirBDados(BDados)
                        iTipoNFBO._salvar()
                    End If
                Next

                ' Complete is reached only if every _salvar returned. An exception skips it, and
                ' disposing the scope at End Using then rolls back every save made earlier in the
                ' batch.
                TX.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' The scope has already been disposed by the time this runs, so closing here neither
            ' commits nor rolls back anything.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object form of Salvar. It does not check FoiAtualizado, so _salvar runs on every
    ''' call.
    ''' </summary>
    Public Sub Salvar(ByRef TipoNFBO As TipoNFBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' Same close-then-reopen pattern as the list form, so the one save runs inside its own
            ' new transaction.
            Using TX As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so that _salvar's work enlists in this transaction.
                BDados.AbrirConexao()
                TipoNFBO.DefinirBDados(BDados)
                TipoNFBO._salvar()
                TX.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty TipoNFBO tied to this gateway after an "Alterar" permission check. Nothing
    ''' is written to the database.
    ''' </summary>
    Public Function Novo() As TipoNFBO
        Try
            ' The connection is opened only so the permission lookup can load the user.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The return value is built before Finally runs, so the caller receives the object
            ' after the connection has already been closed.
            Return New TipoNFBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one object under the "Incluir" permission and returns the Integer produced by its
    ''' _incluir. No TransactionScope is created, so the insert runs on the plain connection opened
    ''' here.
    ''' </summary>
    Public Function Incluir(ByRef TipoNF As TipoNFBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Rebinding to this BDados makes _incluir use the connection opened just above, not
            ' whatever gateway the object held before.
            TipoNF.DefinirBDados(BDados)
            Return TipoNF._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one object through _alterar under the "Alterar" permission, on the connection opened
    ''' here and without a TransactionScope, unlike Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef TipoNF As TipoNFBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' As in Incluir, the object is bound to this gateway first so _alterar runs on the
            ' open connection.
            TipoNF.DefinirBDados(BDados)
            TipoNF._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every object in the list inside one new transaction. If any _excluir fails, none of
    ''' the deletions made in that call are committed.
    ''' </summary>
    Public Sub Excluir(ByRef TipoNFBO As List(Of TipoNFBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            ' Opened only for the permission check, then closed so it can be reopened inside the
            ' transaction scope.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using TX As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Reopening inside the scope enlists the connection in the new transaction that
                ' covers every deletion below.
                BDados.AbrirConexao()
                ' Unlike Salvar, no flag filters the list: every item is bound to this gateway and
                ' deleted.
                For Each iTipoNFBO In TipoNFBO
                    iTipoNFBO.DefinirBDados(BDados)
                    iTipoNFBO._excluir()
                Next
                ' Reached only when every deletion succeeded. Otherwise, disposing the scope rolls
                ' back the ones already done.
                TX.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object delete, wrapped in its own new transaction like the list form.
    ''' </summary>
    Public Sub Excluir(ByRef TipoNFBO As TipoNFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using TX As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Reopened within the scope so this single _excluir runs inside the transaction.
                BDados.AbrirConexao()
                TipoNFBO.DefinirBDados(BDados)
                TipoNFBO._excluir()
                TX.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Maps an operation name to a permission result. The user is first loaded through
    ''' Contexto._obterUsuario with usuarioVO and BDados, so the connection must be open and any
    ''' failure there reaches the caller. Each of the five listed names returns True, and any other
    ''' string throws ErroGenericoException.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim lcRetorno As Boolean = False
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' Callers in this class pass only "Consultar", "Incluir", "Alterar" and "Excluir".
        Select Case dsMetodo
            Case "Consultar"
                lcRetorno = True
            Case "Incluir"
                lcRetorno = True
            Case "Alterar"
                lcRetorno = True
            Case "Excluir"
                lcRetorno = True
            Case "Impremir"
                lcRetorno = True
            Case Else
                ' The message names the requested operation and adds a hint to contact support.
                ' Example: "Aprovar" produces "O usuário não tem permissão para modulo  : Aprovar
                ' procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return lcRetorno
    End Function

#End Region

End Class
