' Provides the business layer for CargaFila records: it reads rows through an ICargaFilaDAL, maps
' each row to a CargaFilaBO, and sends saves, inserts, updates and deletes to the CargaFilaBO
' objects themselves. Every operation uses the single BancoDeDados held by the instance and checks
' _acessoPermitido before working. Public methods open and close that connection themselves. The
' Friend _consultar and _obter expect a caller that already owns an open connection, such as an
' instance built with the Friend constructor. Batch saves and deletes run inside a
' TransactionScope that is completed only after every item succeeds.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common
Imports System.Transactions
Public Class CargaFilaBP
#Region "Propriedades"
  ''' <summary>
  ''' The one database handle for the instance; it is passed to every DAL call and attached to every
  ''' CargaFilaBO it creates or persists, so all work shares one connection.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' The user handed to Contexto._obterUsuario on each permission check.
  ''' </summary>
  Dim _usuarioVO As UsuarioVO

#End Region

#Region "Construtores"

  ''' <summary>
  ''' Always throws, so no instance can exist without a module and therefore without a BancoDeDados.
  ''' </summary>
  Public Sub New()
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CargaFilaBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Builds a BancoDeDados for the chosen module, always with an empty second argument.
  ''' </summary>
  Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)

    ' Only the nine modules listed create a handle; for any other ModuloSistema value _BDados
    ' stays Nothing.
    Select Case NoModuloSistema
      Case Enumerador.ModuloSistema.Financeiro
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
      Case Enumerador.ModuloSistema.cte
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.cte, "")
      Case Enumerador.ModuloSistema.MDFe
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
      Case Enumerador.ModuloSistema.Chamada
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Chamada, "")
      Case Enumerador.ModuloSistema.NFe
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
      Case Enumerador.ModuloSistema.App
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.App, "")
      Case Enumerador.ModuloSistema.BPM
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.BPM, "")
      Case Enumerador.ModuloSistema.ANTT
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ANTT, "")
      Case Enumerador.ModuloSistema.AppMotorista
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.AppMotorista, "")
    End Select
    _usuarioVO = UsuarioVO

  End Sub

  ''' <summary>
  ''' Shares an existing BancoDeDados instead of creating one, which lets the Friend _consultar and
  ''' _obter run on a connection the caller already opened.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
    _BDados = BDados
    _usuarioVO = UsuarioVO

  End Sub

#End Region
#Region "Métodos"
  ''' <summary>
  ''' Exposes the shared handle; the methods below read it through this property rather than the
  ''' field.
  ''' </summary>
  Public ReadOnly Property BDados As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property
  Public ReadOnly Property usuarioVO As UsuarioVO
    Get
      Return _usuarioVO
    End Get
  End Property
  Public Event AndamentoCargaFila(ByVal DsAndamento As String)
  ''' <summary>
  ''' Both filters default to 0 (Nothing for Integer), and the DAL receives them as given. Returns
  ''' an empty list when no row matches, never Nothing.
  ''' </summary>
  Public Function Consultar(Optional CdCargaFila As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing) As List(Of CargaFilaBO)

    ' A new DAL is obtained from the factory on each call, so no DAL state is kept between calls.
    Dim _CargaFilaDAL As ICargaFilaDAL = FabricaDeDados.FabricarCargaFilaDAL
    Dim dr As DbDataReader = Nothing
    Dim CargaFilaBO As New List(Of CargaFilaBO)

    Try
      ' The connection is opened before the permission check because _acessoPermitido also uses
      ' BDados when it looks up the user.
      BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' Reads row by row; the BDados connection must stay open until the loop ends, and the
      ' Finally block closes it.
      dr = _CargaFilaDAL._consultar(BDados, CdCargaFila, CdPessoaUsuaria)

      While dr.Read
        Dim _CargaFilaBO As CargaFilaBO
        _CargaFilaBO = New CargaFilaBO(BDados)
        With _CargaFilaBO
        ' Each column is tested for DBNull before it is assigned. Null numbers become 0, null text
        ' becomes String.Empty, null dates become Date.MinValue and a null flag becomes False. For
        ' example, a row whose Dt_Retorno is null yields DtRetorno = Date.MinValue, so callers
        ' must test for that value and not for Nothing.
        If Not dr("Cd_Caixa") Is DBNull.Value Then
          .CdCaixa = dr("Cd_Caixa")
        Else
          .CdCaixa = 0
        End If
        If Not dr("Cd_CargaFila") Is DBNull.Value Then
          .CdCargaFila = dr("Cd_CargaFila")
        Else
          .CdCargaFila = 0
        End If
        If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
          .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
        Else
          .CdPessoaUsuaria = 0
        End If
        If Not dr("Cd_SequencialCartaFrete") Is DBNull.Value Then
          .CdSequencialCartaFrete = dr("Cd_SequencialCartaFrete")
        Else
          .CdSequencialCartaFrete = 0
        End If
        If Not dr("Cd_TerminalDescarga") Is DBNull.Value Then
          .CdTerminalDescarga = dr("Cd_TerminalDescarga")
        Else
          .CdTerminalDescarga = 0
        End If
        If Not dr("Cd_Transportadora") Is DBNull.Value Then
          .CdTransportadora = dr("Cd_Transportadora")
        Else
          .CdTransportadora = 0
        End If
        If Not dr("Cd_Veiculo") Is DBNull.Value Then
          .CdVeiculo = dr("Cd_Veiculo")
        Else
          ' Cd_Veiculo is text, unlike the other Cd_ columns, so its null default is String.Empty
          ' and not 0.
          .CdVeiculo = String.Empty
        End If
        If Not dr("Ds_Obervacao") Is DBNull.Value Then
          .DsObervacao = dr("Ds_Obervacao")
        Else
          .DsObervacao = String.Empty
        End If
        If Not dr("Dt_ChamadaDescarga") Is DBNull.Value Then
          .DtChamadaDescarga = dr("Dt_ChamadaDescarga")
        Else
          .DtChamadaDescarga = Date.MinValue
        End If
        If Not dr("Dt_Chegada") Is DBNull.Value Then
          .DtChegada = dr("Dt_Chegada")
        Else
          .DtChegada = Date.MinValue
        End If
        If Not dr("Dt_Retorno") Is DBNull.Value Then
          .DtRetorno = dr("Dt_Retorno")
        Else
          .DtRetorno = Date.MinValue
        End If
        If Not dr("Ic_Sincronizado") Is DBNull.Value Then
          .IcSincronizado = dr("Ic_Sincronizado")
        Else
          .IcSincronizado = False
        End If
        If Not dr("No_ChamadaFila") Is DBNull.Value Then
          .NoChamadaFila = dr("No_ChamadaFila")
        Else
          .NoChamadaFila = 0
        End If
        If Not dr("No_Ctrc") Is DBNull.Value Then
          .NoCtrc = dr("No_Ctrc")
        Else
          .NoCtrc = 0
        End If
        If Not dr("No_NotaFiscal") Is DBNull.Value Then
          .NoNotaFiscal = dr("No_NotaFiscal")
        Else
          .NoNotaFiscal = 0
        End If
        If Not dr("No_Situacao") Is DBNull.Value Then
          .NoSituacao = dr("No_Situacao")
        Else
          .NoSituacao = 0
        End If
        If Not dr("Qt_PesoDestino") Is DBNull.Value Then
          .QtPesoDestino = dr("Qt_PesoDestino")
        Else
          .QtPesoDestino = 0
        End If
        If Not dr("Qt_PesoOrigem") Is DBNull.Value Then
          .QtPesoOrigem = dr("Qt_PesoOrigem")
        Else
          .QtPesoOrigem = 0
        End If
        If Not dr("Vl_Mercadoria") Is DBNull.Value Then
          .VlMercadoria = dr("Vl_Mercadoria")
        Else
          .VlMercadoria = 0
        End If
        If Not dr("Nm_Terminal") Is DBNull.Value Then
          .NmTerminal = dr("Nm_Terminal")
        Else
          .NmTerminal = String.Empty
        End If
        If Not dr("No_CheckSum") Is DBNull.Value Then
          .NoCheckSum = dr("No_CheckSum")
        Else
          .NoCheckSum = 0
        End If
      End With
        ' Each BO is built with BDados, so later saves through it reuse the same handle.
        CargaFilaBO.Add(_CargaFilaBO)
      End While

    Catch ex As Exception
      Throw ex
    Finally
      ' Runs on success and on failure, so the connection is not left open when mapping or the
      ' permission check throws.
      BDados.FecharConexao()
      If Not dr Is Nothing Then
        dr.Close()
      End If
    End Try

    Return CargaFilaBO

  End Function

  ''' <summary>
  ''' Returns only the first row the DAL yields, or Nothing when there is none, so callers must
  ''' check for Nothing.
  ''' </summary>
  Public Function Obter(ByRef CdCargaFila As Integer, ByRef CdPessoaUsuaria As Integer) As CargaFilaBO

    ' Rejects only the case where both codes are 0. Obter(0, 5) goes ahead and searches by person,
    ' while Obter(0, 0) throws before any connection is opened.
    If CdCargaFila = Nothing And CdPessoaUsuaria = Nothing Then
      Throw New Exception("Erro na consulta da CargaFila, não foi informado o código para pesquisa")
    End If

    Dim _CargaFilaDAL As ICargaFilaDAL = FabricaDeDados.FabricarCargaFilaDAL
    Dim dr As DbDataReader
    Dim CargaFilaBO As CargaFilaBO = Nothing

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      dr = _CargaFilaDAL._obter(BDados, CdCargaFila, CdPessoaUsuaria)

      ' One Read only; if the DAL returns several rows, the rest are ignored.
      If dr.Read() Then
        Dim _CargaFilaBO As CargaFilaBO
        _CargaFilaBO = New CargaFilaBO(BDados)
        With _CargaFilaBO
        If Not dr("Cd_Caixa") Is DBNull.Value Then
          .CdCaixa = dr("Cd_Caixa")
        Else
          .CdCaixa = 0
        End If
        If Not dr("Cd_CargaFila") Is DBNull.Value Then
          .CdCargaFila = dr("Cd_CargaFila")
        Else
          .CdCargaFila = 0
        End If
        If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
          .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
        Else
          .CdPessoaUsuaria = 0
        End If
        If Not dr("Cd_SequencialCartaFrete") Is DBNull.Value Then
          .CdSequencialCartaFrete = dr("Cd_SequencialCartaFrete")
        Else
          .CdSequencialCartaFrete = 0
        End If
        If Not dr("Cd_TerminalDescarga") Is DBNull.Value Then
          .CdTerminalDescarga = dr("Cd_TerminalDescarga")
        Else
          .CdTerminalDescarga = 0
        End If
        If Not dr("Cd_Transportadora") Is DBNull.Value Then
          .CdTransportadora = dr("Cd_Transportadora")
        Else
          .CdTransportadora = 0
        End If
        If Not dr("Cd_Veiculo") Is DBNull.Value Then
          .CdVeiculo = dr("Cd_Veiculo")
        Else
          .CdVeiculo = String.Empty
        End If
        If Not dr("Ds_Obervacao") Is DBNull.Value Then
          .DsObervacao = dr("Ds_Obervacao")
        Else
          .DsObervacao = String.Empty
        End If
        If Not dr("Dt_ChamadaDescarga") Is DBNull.Value Then
          .DtChamadaDescarga = dr("Dt_ChamadaDescarga")
        Else
          .DtChamadaDescarga = Date.MinValue
        End If
        If Not dr("Dt_Chegada") Is DBNull.Value Then
          .DtChegada = dr("Dt_Chegada")
        Else
          .DtChegada = Date.MinValue
        End If
        If Not dr("Dt_Retorno") Is DBNull.Value Then
          .DtRetorno = dr("Dt_Retorno")
        Else
          .DtRetorno = Date.MinValue
        End If
        If Not dr("Ic_Sincronizado") Is DBNull.Value Then
          .IcSincronizado = dr("Ic_Sincronizado")
        Else
          .IcSincronizado = False
        End If
        If Not dr("No_ChamadaFila") Is DBNull.Value Then
          .NoChamadaFila = dr("No_ChamadaFila")
        Else
          .NoChamadaFila = 0
        End If
        If Not dr("No_Ctrc") Is DBNull.Value Then
          .NoCtrc = dr("No_Ctrc")
        Else
          .NoCtrc = 0
        End If
        If Not dr("No_NotaFiscal") Is DBNull.Value Then
          .NoNotaFiscal = dr("No_NotaFiscal")
        Else
          .NoNotaFiscal = 0
        End If
        If Not dr("No_Situacao") Is DBNull.Value Then
          .NoSituacao = dr("No_Situacao")
        Else
          .NoSituacao = 0
        End If
        If Not dr("Qt_PesoDestino") Is DBNull.Value Then
          .QtPesoDestino = dr("Qt_PesoDestino")
        Else
          .QtPesoDestino = 0
        End If
        If Not dr("Qt_PesoOrigem") Is DBNull.Value Then
          .QtPesoOrigem = dr("Qt_PesoOrigem")
        Else
          .QtPesoOrigem = 0
        End If
        If Not dr("Vl_Mercadoria") Is DBNull.Value Then
          .VlMercadoria = dr("Vl_Mercadoria")
        Else
          .VlMercadoria = 0
        End If
        If Not dr("Nm_Terminal") Is DBNull.Value Then
          .NmTerminal = dr("Nm_Terminal")
        Else
          .NmTerminal = String.Empty
        End If
        If Not dr("No_CheckSum") Is DBNull.Value Then
          .NoCheckSum = dr("No_CheckSum")
        Else
          .NoCheckSum = 0
        End If
      End With

        CargaFilaBO = _CargaFilaBO
      End If

    Catch ex As Exception
      Throw ex
    Finally
      ' Closes the connection before the reader, the same order Consultar uses.
      BDados.FecharConexao()
      If Not dr Is Nothing Then
        dr.Close()
      End If
    End Try

    Return CargaFilaBO

  End Function

  ''' <summary>
  ''' Same mapping as Consultar, but it never opens or closes BDados. The caller must open the
  ''' connection first and close it afterwards, which suits code built with the Friend constructor
  ''' around a shared handle.
  ''' </summary>
  Friend Function _consultar(Optional CdCargaFila As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing) As List(Of CargaFilaBO)

    Dim _CargaFilaDAL As ICargaFilaDAL = FabricaDeDados.FabricarCargaFilaDAL
    Dim dr As DbDataReader = Nothing
    Dim CargaFilaBO As New List(Of CargaFilaBO)

    Try

      ' The permission check still runs here, on the connection the caller already opened.
      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      dr = _CargaFilaDAL._consultar(BDados, CdCargaFila, CdPessoaUsuaria)

      While dr.Read
        Dim _CargaFilaBO As CargaFilaBO
        _CargaFilaBO = New CargaFilaBO(BDados)
        With _CargaFilaBO
        If Not dr("Cd_Caixa") Is DBNull.Value Then
          .CdCaixa = dr("Cd_Caixa")
        Else
          .CdCaixa = 0
        End If
        If Not dr("Cd_CargaFila") Is DBNull.Value Then
          .CdCargaFila = dr("Cd_CargaFila")
        Else
          .CdCargaFila = 0
        End If
        If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
          .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
        Else
          .CdPessoaUsuaria = 0
        End If
        If Not dr("Cd_SequencialCartaFrete") Is DBNull.Value Then
          .CdSequencialCartaFrete = dr("Cd_SequencialCartaFrete")
        Else
          .CdSequencialCartaFrete = 0
        End If
        If Not dr("Cd_TerminalDescarga") Is DBNull.Value Then
          .CdTerminalDescarga = dr("Cd_TerminalDescarga")
        Else
          .CdTerminalDescarga = 0
        End If
        If Not dr("Cd_Transportadora") Is DBNull.Value Then
          .CdTransportadora = dr("Cd_Transportadora")
        Else
          .CdTransportadora = 0
        End If
        If Not dr("Cd_Veiculo") Is DBNull.Value Then
          .CdVeiculo = dr("Cd_Veiculo")
        Else
          .CdVeiculo = String.Empty
        End If
        If Not dr("Ds_Obervacao") Is DBNull.Value Then
          .DsObervacao = dr("Ds_Obervacao")
        Else
          .DsObervacao = String.Empty
        End If
        If Not dr("Dt_ChamadaDescarga") Is DBNull.Value Then
          .DtChamadaDescarga = dr("Dt_ChamadaDescarga")
        Else
          .DtChamadaDescarga = Date.MinValue
        End If
        If Not dr("Dt_Chegada") Is DBNull.Value Then
          .DtChegada = dr("Dt_Chegada")
        Else
          .DtChegada = Date.MinValue
        End If
        If Not dr("Dt_Retorno") Is DBNull.Value Then
          .DtRetorno = dr("Dt_Retorno")
        Else
          .DtRetorno = Date.MinValue
        End If
        If Not dr("Ic_Sincronizado") Is DBNull.Value Then
          .IcSincronizado = dr("Ic_Sincronizado")
        Else
          .IcSincronizado = False
        End If
        If Not dr("No_ChamadaFila") Is DBNull.Value Then
          .NoChamadaFila = dr("No_ChamadaFila")
        Else
          .NoChamadaFila = 0
        End If
        If Not dr("No_Ctrc") Is DBNull.Value Then
          .NoCtrc = dr("No_Ctrc")
        Else
          .NoCtrc = 0
        End If
        If Not dr("No_NotaFiscal") Is DBNull.Value Then
          .NoNotaFiscal = dr("No_NotaFiscal")
        Else
          .NoNotaFiscal = 0
        End If
        If Not dr("No_Situacao") Is DBNull.Value Then
          .NoSituacao = dr("No_Situacao")
        Else
          .NoSituacao = 0
        End If
        If Not dr("Qt_PesoDestino") Is DBNull.Value Then
          .QtPesoDestino = dr("Qt_PesoDestino")
        Else
          .QtPesoDestino = 0
        End If
        If Not dr("Qt_PesoOrigem") Is DBNull.Value Then
          .QtPesoOrigem = dr("Qt_PesoOrigem")
        Else
          .QtPesoOrigem = 0
        End If
        If Not dr("Vl_Mercadoria") Is DBNull.Value Then
          .VlMercadoria = dr("Vl_Mercadoria")
        Else
          .VlMercadoria = 0
        End If
        If Not dr("Nm_Terminal") Is DBNull.Value Then
          .NmTerminal = dr("Nm_Terminal")
        Else
          .NmTerminal = String.Empty
        End If
        If Not dr("No_CheckSum") Is DBNull.Value Then
          .NoCheckSum = dr("No_CheckSum")
        Else
          .NoCheckSum = 0
        End If
      End With
        CargaFilaBO.Add(_CargaFilaBO)
      End While

    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed; the connection stays open for the caller to keep using.
      If Not dr Is Nothing Then
        dr.Close()
      End If
    End Try

    Return CargaFilaBO

  End Function

  ''' <summary>
  ''' Friend counterpart of Obter: the same both-zero rule and single-row result, with the
  ''' connection opened and closed by the caller.
  ''' </summary>
  Friend Function _obter(ByRef CdCargaFila As Integer, ByRef CdPessoaUsuaria As Integer) As CargaFilaBO

    If CdCargaFila = Nothing And CdPessoaUsuaria = Nothing Then
      Throw New Exception("Erro na consulta da CargaFila, não foi informado o código para pesquisa")
    End If

    Dim _CargaFilaDAL As ICargaFilaDAL = FabricaDeDados.FabricarCargaFilaDAL
    Dim dr As DbDataReader
    Dim CargaFilaBO As CargaFilaBO = Nothing

    Try

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' Uses the caller's open connection; nothing here opens it.
      dr = _CargaFilaDAL._obter(BDados, CdCargaFila, CdPessoaUsuaria)

      If dr.Read() Then
        Dim _CargaFilaBO As CargaFilaBO
        _CargaFilaBO = New CargaFilaBO(BDados)
        With _CargaFilaBO
        If Not dr("Cd_Caixa") Is DBNull.Value Then
          .CdCaixa = dr("Cd_Caixa")
        Else
          .CdCaixa = 0
        End If
        If Not dr("Cd_CargaFila") Is DBNull.Value Then
          .CdCargaFila = dr("Cd_CargaFila")
        Else
          .CdCargaFila = 0
        End If
        If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
          .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
        Else
          .CdPessoaUsuaria = 0
        End If
        If Not dr("Cd_SequencialCartaFrete") Is DBNull.Value Then
          .CdSequencialCartaFrete = dr("Cd_SequencialCartaFrete")
        Else
          .CdSequencialCartaFrete = 0
        End If
        If Not dr("Cd_TerminalDescarga") Is DBNull.Value Then
          .CdTerminalDescarga = dr("Cd_TerminalDescarga")
        Else
          .CdTerminalDescarga = 0
        End If
        If Not dr("Cd_Transportadora") Is DBNull.Value Then
          .CdTransportadora = dr("Cd_Transportadora")
        Else
          .CdTransportadora = 0
        End If
        If Not dr("Cd_Veiculo") Is DBNull.Value Then
          .CdVeiculo = dr("Cd_Veiculo")
        Else
          .CdVeiculo = String.Empty
        End If
        If Not dr("Ds_Obervacao") Is DBNull.Value Then
          .DsObervacao = dr("Ds_Obervacao")
        Else
          .DsObervacao = String.Empty
        End If
        If Not dr("Dt_ChamadaDescarga") Is DBNull.Value Then
          .DtChamadaDescarga = dr("Dt_ChamadaDescarga")
        Else
          .DtChamadaDescarga = Date.MinValue
        End If
        If Not dr("Dt_Chegada") Is DBNull.Value Then
          .DtChegada = dr("Dt_Chegada")
        Else
          .DtChegada = Date.MinValue
        End If
        If Not dr("Dt_Retorno") Is DBNull.Value Then
          .DtRetorno = dr("Dt_Retorno")
        Else
          .DtRetorno = Date.MinValue
        End If
        If Not dr("Ic_Sincronizado") Is DBNull.Value Then
          .IcSincronizado = dr("Ic_Sincronizado")
        Else
          .IcSincronizado = False
        End If
        If Not dr("No_ChamadaFila") Is DBNull.Value Then
          .NoChamadaFila = dr("No_ChamadaFila")
        Else
          .NoChamadaFila = 0
        End If
        If Not dr("No_Ctrc") Is DBNull.Value Then
          .NoCtrc = dr("No_Ctrc")
        Else
          .NoCtrc = 0
        End If
        If Not dr("No_NotaFiscal") Is DBNull.Value Then
          .NoNotaFiscal = dr("No_NotaFiscal")
        Else
          .NoNotaFiscal = 0
        End If
        If Not dr("No_Situacao") Is DBNull.Value Then
          .NoSituacao = dr("No_Situacao")
        Else
          .NoSituacao = 0
        End If
        If Not dr("Qt_PesoDestino") Is DBNull.Value Then
          .QtPesoDestino = dr("Qt_PesoDestino")
        Else
          .QtPesoDestino = 0
        End If
        If Not dr("Qt_PesoOrigem") Is DBNull.Value Then
          .QtPesoOrigem = dr("Qt_PesoOrigem")
        Else
          .QtPesoOrigem = 0
        End If
        If Not dr("Vl_Mercadoria") Is DBNull.Value Then
          .VlMercadoria = dr("Vl_Mercadoria")
        Else
          .VlMercadoria = 0
        End If
        If Not dr("Nm_Terminal") Is DBNull.Value Then
          .NmTerminal = dr("Nm_Terminal")
        Else
          .NmTerminal = String.Empty
        End If
        If Not dr("No_CheckSum") Is DBNull.Value Then
          .NoCheckSum = dr("No_CheckSum")
        Else
          .NoCheckSum = 0
        End If
      End With

        CargaFilaBO = _CargaFilaBO
      End If

    Catch ex As Exception
      Throw ex
    Finally
      If Not dr Is Nothing Then
        dr.Close()
      End If
    End Try

    ' Nothing when no row was read.
    Return CargaFilaBO

  End Function


  ''' <summary>
  ''' Saves a list atomically: if any _salvar throws, Complete is skipped and disposing the scope
  ''' rolls back every save made in this call.
  ''' </summary>
  Public Sub Salvar(ByRef CargaFilaBO As List(Of CargaFilaBO))

    Try

      ' The connection is opened only for the permission check and is closed again before the
      ' transaction starts.
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If

      BDados.FecharConexao()

      ' RequiresNew starts a fresh transaction even when the caller already has one. The
      ' connection is reopened inside the scope so that it can enlist in this transaction.
      Using _trasacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        For Each _CargaFila As CargaFilaBO In CargaFilaBO
          ' Only items marked FoiAtualizado are written. In a list of three where only the second
          ' is flagged, _salvar runs once and the other two are skipped.
          If _CargaFila.FoiAtualizado Then
            ' Each item is pointed at this instance's handle first, so its _salvar runs on the
            ' connection opened inside the scope.
            _CargaFila.DefinirBDados(BDados)
            _CargaFila._salvar()
          End If
        Next

        ' Reached only after every flagged item was saved; it marks the scope to commit when it is
        ' disposed.
        _trasacaoEscopo.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      ' Also runs after a rollback, so the connection is closed whatever happened.
      BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Single-item form of Salvar. Unlike the list form, it calls _salvar without checking
  ''' FoiAtualizado.
  ''' </summary>
  Public Sub Salvar(ByRef CargaFilaBO As CargaFilaBO)

    Try

      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      BDados.FecharConexao()

      ' Reopening inside the scope lets the save join the new transaction; an exception before
      ' Complete leaves it uncommitted.
      Using _trasacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        CargaFilaBO.DefinirBDados(BDados)
        CargaFilaBO._salvar()
        _trasacaoEscopo.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Needs "Incluir" permission. It returns an unsaved CargaFilaBO bound to BDados, and the
  ''' connection is already closed when it returns.
  ''' </summary>
  Public Function Novo() As CargaFilaBO
    Try

      BDados.AbrirConexao()

      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      Novo = New CargaFilaBO(BDados)

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Function


  ''' <summary>
  ''' Returns whatever integer CargaFila._incluir produces. The insert runs without a
  ''' TransactionScope, on the connection opened here.
  ''' </summary>
  Public Function Incluir(ByRef CargaFila As CargaFilaBO) As Integer

    Try

      BDados.AbrirConexao()

      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If

      ' The BO must be bound to this handle before _incluir, because the connection opened above
      ' belongs to it.
      CargaFila.DefinirBDados(BDados)
      Incluir = CargaFila._incluir()

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Function


  ''' <summary>
  ''' Updates one BO on this instance's connection with no TransactionScope, after an "Alterar"
  ''' check.
  ''' </summary>
  Public Sub Alterar(ByRef CargaFila As CargaFilaBO)

    Try

      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      CargaFila.DefinirBDados(BDados)
      CargaFila._alterar()

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Deletes every item in the list inside one new transaction, so the deletes are committed
  ''' together or not at all.
  ''' </summary>
  Public Sub Excluir(ByRef CargaFilaBO As List(Of CargaFilaBO), Optional ByVal IcSincronizando As Boolean = False)

    Try

      BDados.AbrirConexao()

      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If

      BDados.FecharConexao()

      ' As in Salvar, the connection is closed after the permission check and reopened inside the
      ' scope to take part in the transaction.
      Using _trasacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        ' Unlike the list Salvar, there is no FoiAtualizado filter, so every item is deleted.
        For Each _CargaFila As CargaFilaBO In CargaFilaBO
          _CargaFila.DefinirBDados(BDados)
          _CargaFila._excluir()
        Next
        ' Commits only if the loop finished without an exception.
        _trasacaoEscopo.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Single-item delete, also inside its own RequiresNew transaction.
  ''' </summary>
  Public Sub Excluir(ByRef CargaFilaBO As CargaFilaBO, Optional ByVal IcSincronizando As Boolean = False)

    Try

      BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If

      BDados.FecharConexao()

      ' The connection opened inside this scope is the one _excluir uses through DefinirBDados.
      Using _trasacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)

        BDados.AbrirConexao()
        CargaFilaBO.DefinirBDados(BDados)
        CargaFilaBO._excluir()
        _trasacaoEscopo.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub
  ''' <summary>
  ''' Maps an operation name to a permission. The result does not depend on the loaded user: each of
  ''' the five listed names returns True, and any other text throws instead of returning False, so
  ''' callers' "Not _acessoPermitido" branches can only fire through an exception here.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

    _acessoPermitido = False
    ' The user lookup runs on BDados, which is why callers open the connection before calling this
    ' method.
    Dim _usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

    ' Matching is exact and case-sensitive text: "Impremir" must be spelled this way to match, and
    ' "consultar" in lowercase falls into Case Else.
    Select Case dsMetodo
      Case "Consultar"
        _acessoPermitido = True
      Case "Incluir"
        _acessoPermitido = True
      Case "Alterar"
        _acessoPermitido = True
      Case "Excluir"
        _acessoPermitido = True
      Case "Impremir"
        _acessoPermitido = True
      Case Else
        ' The message puts the operation name in front of the support hint; for "Imprimir" it
        ' reads "O usuário não tem permissão para modulo  : Imprimir procure o suporte técnico".
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select

  End Function
#End Region
End Class
