' Manages CT-e correction letters as a business layer over the database object held in _BDados.
' Each public method opens the connection, checks the operation name through _acessoPermitido,
' then either reads rows through the DAL built by FabricaDeDados or hands a CorrecaoCteBO its
' database object and calls the BO's own save, insert, update, delete, send, print or e-mail
' method. The connection is closed in every Finally. The Friend _consultar and _obter variants do
' not open or close the connection, so the caller must already hold it open. The list Salvar and
' both Excluir overloads check permission first, close the connection, and then reopen it inside a
' new TransactionScope so that the writes commit together or not at all.
Imports System.ComponentModel
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports BriviLio.Valor.Comum.CredenciaisEDadosAPI
Imports System.ServiceModel
Imports BriviLio.Valor.BPLog
Imports System.Data.Common
Imports BriviLio.Valor.ControladorSEFAZ
Imports DFe.Utils
Imports DFe.Classes.Entidades
Imports System.Xml.Serialization
Imports BriviLio.Valor.Comum.Biblioteca

''' <summary>
''' Business class for correction letters. Every instance is bound to one BancoDeDados and one user
''' for its whole life, and both are fixed when it is constructed.
''' </summary>
Public Class CorrecaoCTeBP
#Region "Construtores"
  ''' <summary>
  ''' The parameterless constructor always throws, so an instance can only be created with a module
  ''' (or a database object) and a user.
  ''' </summary>
  Sub New()
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CorrecaoCTeBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Construtor público para que seja usado nos projetos de BPTest e BPServicoNFe
  ''' </summary>
  ''' <param name="NoModuloSistema"></param>
  Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
    ' Each listed module gets a BancoDeDados for that same module, built with an empty second
    ' argument. A module value matching no Case leaves _BDados as Nothing, and any later call that
    ' touches BDados would then fail.
    Select Case NoModuloSistema
      Case Enumerador.ModuloSistema.ADM
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ADM, "")
      Case Enumerador.ModuloSistema.PRO
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.PRO, "")
      Case Enumerador.ModuloSistema.NFE
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFE, "")
      Case Enumerador.ModuloSistema.MOB
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.MOB, "")
      Case Enumerador.ModuloSistema.CNC
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.CNC, "")
      Case Enumerador.ModuloSistema.PDA
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.PDA, "")
      Case Enumerador.ModuloSistema.CTE
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTE, "")
      Case Enumerador.ModuloSistema.ROF
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.ROF, "")
      Case Enumerador.ModuloSistema.SDV
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.SDV, "")
      Case Enumerador.ModuloSistema.DFE
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.DFE, "")
    End Select
    ' The user is kept so that _acessoPermitido can load the matching UsuarioBO on every
    ' permission check.
    _usuarioVO = UsuarioVO
  End Sub

  ''' <summary>
  ''' Construtor interno para que somente o Controlador possa criar uma instancia da classe sem passar o usuário
  ''' </summary>
  ''' <param name="BDados"></param>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
    ' This instance uses the caller's BancoDeDados object directly instead of creating its own, so
    ' connection opens and closes here act on the object the caller shares.
    _BDados = BDados
    _usuarioVO = UsuarioVO
  End Sub

#End Region

#Region "Propriedades"
  ''' <summary>
  ''' This one database object is used by every method and handed to every BO that is created or
  ''' saved, so all of them work over the same connection.
  ''' </summary>
  Private _BDados As BancoDeDados

  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property
#End Region

#Region "Metodos Publicos"
  Private _usuarioVO As UsuarioVO
  Public ReadOnly Property usuarioVO() As UsuarioVO
    Get
      Return _usuarioVO
    End Get
  End Property
#End Region

#Region "Eventos "
  Public Event AndamentoCorrecaoCTe(ByVal DsAndamento As String)
#End Region

#Region "Consulta"

  ''' <summary>
  ''' Método responsável por consultar as cartas de correção do CTe
  ''' </summary>
  ''' <param name="CdCorrecaoCte"></param>
  ''' <param name="CdPessoaUsuaria"></param>
  ''' <param name="DtEnvioInicial"></param>
  ''' <param name="DtEnvioFinal"></param>
  ''' <returns></returns>
  Public Function Consultar(Optional CdCorrecaoCte As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional DtEnvioInicial As Date = Nothing, Optional DtEnvioFinal As Date = Nothing, Optional NoCTe As Integer = 0) As List(Of CorrecaoCteBO)
    ' The optional filters are passed unchanged to the DAL. Zero and Nothing are the defaults that
    ' mean no value was given.
    Dim dal As ICorrecaoCteDAL = FabricaDeDados.FabricarCorrecaoCteDAL
    Dim drCorrecaoCte As DbDataReader = Nothing
    Dim lCorrecaoCteBO As New List(Of CorrecaoCteBO)

    Try

      ' The connection is opened before the permission check because _acessoPermitido loads the
      ' user through Contexto using BDados.
      BDados.AbrirConexao()

      ' verificar se o usuario tem permissão no metodo
      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

      drCorrecaoCte = dal._consultar(BDados, CdCorrecaoCte, CdPessoaUsuaria, DtEnvioInicial, DtEnvioFinal, NoCTe)

      ' Each row becomes a new BO bound to BDados. Every column read here is checked for DBNull
      ' and replaced by a neutral value: 0 for codes and numbers, String.Empty for text, Nothing
      ' for the date, and False for the flag. For example, a row whose Ds_Protocolo is NULL yields
      ' DsProtocolo = "".
      While drCorrecaoCte.Read
        Dim CorrecaoCteBO As New CorrecaoCteBO(BDados)
        With CorrecaoCteBO
          If Not drCorrecaoCte("Cd_CondecaoDeUsoCorrecaoCte") Is DBNull.Value Then .CdCondecaoDeUsoCorrecaoCte = drCorrecaoCte("Cd_CondecaoDeUsoCorrecaoCte") Else .CdCondecaoDeUsoCorrecaoCte = 0
          If Not drCorrecaoCte("Cd_CorrecaoCte") Is DBNull.Value Then .CdCorrecaoCte = drCorrecaoCte("Cd_CorrecaoCte") Else .CdCorrecaoCte = 0
          If Not drCorrecaoCte("Cd_PessoaEmitente") Is DBNull.Value Then .CdPessoaEmitente = drCorrecaoCte("Cd_PessoaEmitente") Else .CdPessoaEmitente = 0
          If Not drCorrecaoCte("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = drCorrecaoCte("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
          If Not drCorrecaoCte("Cd_TipoCTe") Is DBNull.Value Then .CdTipoCTe = drCorrecaoCte("Cd_TipoCTe") Else .CdTipoCTe = 0
          If Not drCorrecaoCte("Ds_Alteracao") Is DBNull.Value Then .DsAlteracao = drCorrecaoCte("Ds_Alteracao") Else .DsAlteracao = String.Empty
          If Not drCorrecaoCte("Ds_Correcao") Is DBNull.Value Then .DsCorrecao = drCorrecaoCte("Ds_Correcao") Else .DsCorrecao = String.Empty
          If Not drCorrecaoCte("Ds_Evento") Is DBNull.Value Then .DsEvento = drCorrecaoCte("Ds_Evento") Else .DsEvento = String.Empty
          If Not drCorrecaoCte("Ds_GrupoAlterado") Is DBNull.Value Then .DsGrupoAlterado = drCorrecaoCte("Ds_GrupoAlterado") Else .DsGrupoAlterado = String.Empty
          If Not drCorrecaoCte("Ds_MotivoRejeicao") Is DBNull.Value Then .DsMotivoRejeicao = drCorrecaoCte("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
          If Not drCorrecaoCte("Ds_Protocolo") Is DBNull.Value Then .DsProtocolo = drCorrecaoCte("Ds_Protocolo") Else .DsProtocolo = String.Empty
          If Not drCorrecaoCte("Ds_ProtocoloCancelamento") Is DBNull.Value Then .DsProtocoloCancelamento = drCorrecaoCte("Ds_ProtocoloCancelamento") Else .DsProtocoloCancelamento = String.Empty
          ' A NULL send date becomes Nothing, which is the default value of the property's type,
          ' not a real send date.
          If Not drCorrecaoCte("Dt_Envio") Is DBNull.Value Then .DtEnvio = drCorrecaoCte("Dt_Envio") Else .DtEnvio = Nothing
          If Not drCorrecaoCte("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drCorrecaoCte("Ic_Sincronizado") Else .IcSincronizado = False
          If Not drCorrecaoCte("Nm_CampoAlterado") Is DBNull.Value Then .NmCampoAlterado = drCorrecaoCte("Nm_CampoAlterado") Else .NmCampoAlterado = String.Empty
          If Not drCorrecaoCte("No_CTe") Is DBNull.Value Then .NoCTe = drCorrecaoCte("No_CTe") Else .NoCTe = 0
          If Not drCorrecaoCte("No_SequencialCorrecao") Is DBNull.Value Then .NoSequencialCorrecao = drCorrecaoCte("No_SequencialCorrecao") Else .NoSequencialCorrecao = 0
          If Not drCorrecaoCte("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drCorrecaoCte("No_CheckSum") Else .NoCheckSum = 0
        End With
        lCorrecaoCteBO.Add(CorrecaoCteBO)
      End While

    Catch ex As Exception
      Throw ex
    Finally
      ' The Finally block runs on both success and failure, so the connection is always released
      ' even when the permission check or the DAL call throws.
      BDados.FecharConexao()
      ' The reader is still Nothing when an exception happens before the DAL call returns, so the
      ' guard prevents a second exception inside Finally.
      If Not drCorrecaoCte Is Nothing Then
        drCorrecaoCte.Close()
      End If
    End Try

    ' When no row matches, the result is an empty list, never Nothing.
    Return lCorrecaoCteBO

  End Function
#End Region

#Region "Obter"
  ''' <summary>
  ''' Método responsável por Obter o de uma carta de correção do CTe. Parâmetrização da SEFAZ não tem ID 
  ''' de Sistema e é carregada e gerida no módulo PRO, por isso não tem parâmetro ID de Sistema neste 
  ''' procedimento.
  ''' </summary>
  ''' <param name="CdCorrecaoCte"></param>
  ''' <param name="CdPessoaUsuaria"></param>
  ''' <returns></returns>
  Public Function Obter(ByRef CdCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As CorrecaoCteBO
    ' The call is rejected only when both codes are zero. One zero code is accepted. For example,
    ' (0, 5) passes and goes to the DAL, while (0, 0) throws.
    If CdCorrecaoCte = 0 And CdPessoaUsuaria = 0 Then
      Throw New System.Exception("Erro na consulta da CorrecaoCte, não foi informado o código para pesquisa")
    End If

    Dim dal As ICorrecaoCteDAL = FabricaDeDados.FabricarCorrecaoCteDAL()
    Dim drCorrecaoCte As DbDataReader
    Dim CorrecaoCteBO As CorrecaoCteBO = Nothing

    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      drCorrecaoCte = dal._obter(BDados, CdCorrecaoCte, CdPessoaUsuaria)

      ' Only the first row is read. When the reader has no rows, CorrecaoCteBO stays Nothing and
      ' Nothing is returned, so callers must test for it.
      If drCorrecaoCte.Read Then
        CorrecaoCteBO = New CorrecaoCteBO(BDados)
        With CorrecaoCteBO
          If Not drCorrecaoCte("Cd_CondecaoDeUsoCorrecaoCte") Is DBNull.Value Then .CdCondecaoDeUsoCorrecaoCte = drCorrecaoCte("Cd_CondecaoDeUsoCorrecaoCte") Else .CdCondecaoDeUsoCorrecaoCte = 0
          If Not drCorrecaoCte("Cd_CorrecaoCte") Is DBNull.Value Then .CdCorrecaoCte = drCorrecaoCte("Cd_CorrecaoCte") Else .CdCorrecaoCte = 0
          If Not drCorrecaoCte("Cd_PessoaEmitente") Is DBNull.Value Then .CdPessoaEmitente = drCorrecaoCte("Cd_PessoaEmitente") Else .CdPessoaEmitente = 0
          If Not drCorrecaoCte("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = drCorrecaoCte("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
          If Not drCorrecaoCte("Cd_TipoCTe") Is DBNull.Value Then .CdTipoCTe = drCorrecaoCte("Cd_TipoCTe") Else .CdTipoCTe = 0
          If Not drCorrecaoCte("Ds_Alteracao") Is DBNull.Value Then .DsAlteracao = drCorrecaoCte("Ds_Alteracao") Else .DsAlteracao = String.Empty
          If Not drCorrecaoCte("Ds_Correcao") Is DBNull.Value Then .DsCorrecao = drCorrecaoCte("Ds_Correcao") Else .DsCorrecao = String.Empty
          If Not drCorrecaoCte("Ds_Evento") Is DBNull.Value Then .DsEvento = drCorrecaoCte("Ds_Evento") Else .DsEvento = String.Empty
          If Not drCorrecaoCte("Ds_GrupoAlterado") Is DBNull.Value Then .DsGrupoAlterado = drCorrecaoCte("Ds_GrupoAlterado") Else .DsGrupoAlterado = String.Empty
          If Not drCorrecaoCte("Ds_MotivoRejeicao") Is DBNull.Value Then .DsMotivoRejeicao = drCorrecaoCte("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
          If Not drCorrecaoCte("Ds_Protocolo") Is DBNull.Value Then .DsProtocolo = drCorrecaoCte("Ds_Protocolo") Else .DsProtocolo = String.Empty
          If Not drCorrecaoCte("Ds_ProtocoloCancelamento") Is DBNull.Value Then .DsProtocoloCancelamento = drCorrecaoCte("Ds_ProtocoloCancelamento") Else .DsProtocoloCancelamento = String.Empty
          If Not drCorrecaoCte("Dt_Envio") Is DBNull.Value Then .DtEnvio = drCorrecaoCte("Dt_Envio") Else .DtEnvio = Nothing
          If Not drCorrecaoCte("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drCorrecaoCte("Ic_Sincronizado") Else .IcSincronizado = False
          If Not drCorrecaoCte("Nm_CampoAlterado") Is DBNull.Value Then .NmCampoAlterado = drCorrecaoCte("Nm_CampoAlterado") Else .NmCampoAlterado = String.Empty
          If Not drCorrecaoCte("No_CTe") Is DBNull.Value Then .NoCTe = drCorrecaoCte("No_CTe") Else .NoCTe = 0
          If Not drCorrecaoCte("No_SequencialCorrecao") Is DBNull.Value Then .NoSequencialCorrecao = drCorrecaoCte("No_SequencialCorrecao") Else .NoSequencialCorrecao = 0
          If Not drCorrecaoCte("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drCorrecaoCte("No_CheckSum") Else .NoCheckSum = 0
        End With
      End If

    Catch ex As Exception
      Throw ex

    Finally
      BDados.FecharConexao()
      ' The reader is Nothing when the permission check or the DAL call threw before assigning it.
      If Not drCorrecaoCte Is Nothing Then
        drCorrecaoCte.Close()
      End If
    End Try

    Return CorrecaoCteBO

  End Function
#End Region

#Region "Consultar Interno"
  ''' <summary>
  ''' Versão interna do consultar
  ''' </summary>
  ''' <param name="CdCorrecaoCte"></param>
  ''' <param name="CdPessoaUsuaria"></param>
  ''' <param name="DtEnvioInicial"></param>
  ''' <param name="DtEnvioFinal"></param>
  ''' <returns></returns>
  Friend Function _consultar(Optional CdCorrecaoCte As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional DtEnvioInicial As Date = Nothing, Optional DtEnvioFinal As Date = Nothing, Optional NoCTe As Integer = 0) As List(Of CorrecaoCteBO)
    ' Same mapping as Consultar, but it never opens or closes BDados. It must only be called while
    ' the connection is already open, and its Finally closes just the reader.
    Dim dal As ICorrecaoCteDAL = FabricaDeDados.FabricarCorrecaoCteDAL
    Dim drCorrecaoCte As DbDataReader = Nothing
    Dim lCorrecaoCteBO As New List(Of CorrecaoCteBO)

    Try

      ' verificar se o usuario tem permissão no metodo
      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

      drCorrecaoCte = dal._consultar(BDados, CdCorrecaoCte, CdPessoaUsuaria, DtEnvioInicial, DtEnvioFinal, NoCTe)

      While drCorrecaoCte.Read
        Dim CorrecaoCteBO As New CorrecaoCteBO(BDados)
        With CorrecaoCteBO
          If Not drCorrecaoCte("Cd_CondecaoDeUsoCorrecaoCte") Is DBNull.Value Then .CdCondecaoDeUsoCorrecaoCte = drCorrecaoCte("Cd_CondecaoDeUsoCorrecaoCte") Else .CdCondecaoDeUsoCorrecaoCte = 0
          If Not drCorrecaoCte("Cd_CorrecaoCte") Is DBNull.Value Then .CdCorrecaoCte = drCorrecaoCte("Cd_CorrecaoCte") Else .CdCorrecaoCte = 0
          If Not drCorrecaoCte("Cd_PessoaEmitente") Is DBNull.Value Then .CdPessoaEmitente = drCorrecaoCte("Cd_PessoaEmitente") Else .CdPessoaEmitente = 0
          If Not drCorrecaoCte("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = drCorrecaoCte("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
          If Not drCorrecaoCte("Cd_TipoCTe") Is DBNull.Value Then .CdTipoCTe = drCorrecaoCte("Cd_TipoCTe") Else .CdTipoCTe = 0
          If Not drCorrecaoCte("Ds_Alteracao") Is DBNull.Value Then .DsAlteracao = drCorrecaoCte("Ds_Alteracao") Else .DsAlteracao = String.Empty
          If Not drCorrecaoCte("Ds_Correcao") Is DBNull.Value Then .DsCorrecao = drCorrecaoCte("Ds_Correcao") Else .DsCorrecao = String.Empty
          If Not drCorrecaoCte("Ds_Evento") Is DBNull.Value Then .DsEvento = drCorrecaoCte("Ds_Evento") Else .DsEvento = String.Empty
          If Not drCorrecaoCte("Ds_GrupoAlterado") Is DBNull.Value Then .DsGrupoAlterado = drCorrecaoCte("Ds_GrupoAlterado") Else .DsGrupoAlterado = String.Empty
          If Not drCorrecaoCte("Ds_MotivoRejeicao") Is DBNull.Value Then .DsMotivoRejeicao = drCorrecaoCte("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
          If Not drCorrecaoCte("Ds_Protocolo") Is DBNull.Value Then .DsProtocolo = drCorrecaoCte("Ds_Protocolo") Else .DsProtocolo = String.Empty
          If Not drCorrecaoCte("Ds_ProtocoloCancelamento") Is DBNull.Value Then .DsProtocoloCancelamento = drCorrecaoCte("Ds_ProtocoloCancelamento") Else .DsProtocoloCancelamento = String.Empty
          If Not drCorrecaoCte("Dt_Envio") Is DBNull.Value Then .DtEnvio = drCorrecaoCte("Dt_Envio") Else .DtEnvio = Nothing
          If Not drCorrecaoCte("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drCorrecaoCte("Ic_Sincronizado") Else .IcSincronizado = False
          If Not drCorrecaoCte("Nm_CampoAlterado") Is DBNull.Value Then .NmCampoAlterado = drCorrecaoCte("Nm_CampoAlterado") Else .NmCampoAlterado = String.Empty
          If Not drCorrecaoCte("No_CTe") Is DBNull.Value Then .NoCTe = drCorrecaoCte("No_CTe") Else .NoCTe = 0
          If Not drCorrecaoCte("No_SequencialCorrecao") Is DBNull.Value Then .NoSequencialCorrecao = drCorrecaoCte("No_SequencialCorrecao") Else .NoSequencialCorrecao = 0
          If Not drCorrecaoCte("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drCorrecaoCte("No_CheckSum") Else .NoCheckSum = 0
        End With
        lCorrecaoCteBO.Add(CorrecaoCteBO)
      End While

    Catch ex As Exception
      Throw ex
    Finally
      If Not drCorrecaoCte Is Nothing Then
        drCorrecaoCte.Close()
      End If
    End Try

    Return lCorrecaoCteBO

  End Function
#End Region

#Region "Obter Interno"
  ''' <summary>
  ''' Versão interna do obter
  ''' </summary>
  ''' <param name="CdCorrecaoCte"></param>
  ''' <param name="CdPessoaUsuaria"></param>
  ''' <returns></returns>
  Friend Function _obter(ByRef CdCorrecaoCte As Integer, ByRef CdPessoaUsuaria As Integer) As CorrecaoCteBO
    ' Internal form of Obter that relies on an already open connection. EnviarParaSefaz,
    ' ImprimirCartaCorrecao and EnviarEmailDaCartaCorrecao call it after opening BDados
    ' themselves.
    If CdCorrecaoCte = 0 And CdPessoaUsuaria = 0 Then
      Throw New System.Exception("Erro na consulta da CorrecaoCte, não foi informado o código para pesquisa")
    End If

    Dim dal As ICorrecaoCteDAL = FabricaDeDados.FabricarCorrecaoCteDAL()
    Dim drCorrecaoCte As DbDataReader
    Dim CorrecaoCteBO As CorrecaoCteBO = Nothing

    Try
      If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      drCorrecaoCte = dal._obter(BDados, CdCorrecaoCte, CdPessoaUsuaria)

      If drCorrecaoCte.Read Then
        CorrecaoCteBO = New CorrecaoCteBO(BDados)
        With CorrecaoCteBO
          If Not drCorrecaoCte("Cd_CondecaoDeUsoCorrecaoCte") Is DBNull.Value Then .CdCondecaoDeUsoCorrecaoCte = drCorrecaoCte("Cd_CondecaoDeUsoCorrecaoCte") Else .CdCondecaoDeUsoCorrecaoCte = 0
          If Not drCorrecaoCte("Cd_CorrecaoCte") Is DBNull.Value Then .CdCorrecaoCte = drCorrecaoCte("Cd_CorrecaoCte") Else .CdCorrecaoCte = 0
          If Not drCorrecaoCte("Cd_PessoaEmitente") Is DBNull.Value Then .CdPessoaEmitente = drCorrecaoCte("Cd_PessoaEmitente") Else .CdPessoaEmitente = 0
          If Not drCorrecaoCte("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = drCorrecaoCte("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
          If Not drCorrecaoCte("Cd_TipoCTe") Is DBNull.Value Then .CdTipoCTe = drCorrecaoCte("Cd_TipoCTe") Else .CdTipoCTe = 0
          If Not drCorrecaoCte("Ds_Alteracao") Is DBNull.Value Then .DsAlteracao = drCorrecaoCte("Ds_Alteracao") Else .DsAlteracao = String.Empty
          If Not drCorrecaoCte("Ds_Correcao") Is DBNull.Value Then .DsCorrecao = drCorrecaoCte("Ds_Correcao") Else .DsCorrecao = String.Empty
          If Not drCorrecaoCte("Ds_Evento") Is DBNull.Value Then .DsEvento = drCorrecaoCte("Ds_Evento") Else .DsEvento = String.Empty
          If Not drCorrecaoCte("Ds_GrupoAlterado") Is DBNull.Value Then .DsGrupoAlterado = drCorrecaoCte("Ds_GrupoAlterado") Else .DsGrupoAlterado = String.Empty
          If Not drCorrecaoCte("Ds_MotivoRejeicao") Is DBNull.Value Then .DsMotivoRejeicao = drCorrecaoCte("Ds_MotivoRejeicao") Else .DsMotivoRejeicao = String.Empty
          If Not drCorrecaoCte("Ds_Protocolo") Is DBNull.Value Then .DsProtocolo = drCorrecaoCte("Ds_Protocolo") Else .DsProtocolo = String.Empty
          If Not drCorrecaoCte("Ds_ProtocoloCancelamento") Is DBNull.Value Then .DsProtocoloCancelamento = drCorrecaoCte("Ds_ProtocoloCancelamento") Else .DsProtocoloCancelamento = String.Empty
          If Not drCorrecaoCte("Dt_Envio") Is DBNull.Value Then .DtEnvio = drCorrecaoCte("Dt_Envio") Else .DtEnvio = Nothing
          If Not drCorrecaoCte("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drCorrecaoCte("Ic_Sincronizado") Else .IcSincronizado = False
          If Not drCorrecaoCte("Nm_CampoAlterado") Is DBNull.Value Then .NmCampoAlterado = drCorrecaoCte("Nm_CampoAlterado") Else .NmCampoAlterado = String.Empty
          If Not drCorrecaoCte("No_CTe") Is DBNull.Value Then .NoCTe = drCorrecaoCte("No_CTe") Else .NoCTe = 0
          If Not drCorrecaoCte("No_SequencialCorrecao") Is DBNull.Value Then .NoSequencialCorrecao = drCorrecaoCte("No_SequencialCorrecao") Else .NoSequencialCorrecao = 0
          If Not drCorrecaoCte("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drCorrecaoCte("No_CheckSum") Else .NoCheckSum = 0
        End With
      End If

    Catch ex As Exception
      Throw ex
    Finally
      ' The connection is left open here on purpose, because the caller opened it and closes it in
      ' its own Finally.
      If Not drCorrecaoCte Is Nothing Then
        drCorrecaoCte.Close()
      End If
    End Try

    Return CorrecaoCteBO

  End Function

#End Region

#Region "Salvar"
  ''' <summary>
  ''' Método responsável por Salvar de uma carta de correção do CTe
  ''' </summary>
  ''' <param name="CorrecaoCteBO"></param>
  Public Sub Salvar(ByRef CorrecaoCteBO As List(Of CorrecaoCteBO))
    ' The permission check gets its own short-lived connection, which is closed again before the
    ' transaction starts.
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      BDados.FecharConexao()

      ' RequiresNew always starts a fresh transaction, independent of any ambient one the caller
      ' may hold. The connection is reopened inside the scope so that the saves below run within
      ' it.
      Using txScope As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        For Each Correcao As CorrecaoCteBO In CorrecaoCteBO
          ' Only BOs flagged as changed are saved. Each one is rebound to this BDados first so
          ' that its _salvar runs on the connection opened inside the scope. An empty list, or one
          ' with no changed items, completes with nothing written.
          If Correcao.FoiAtualizado Then
            Correcao.DefinirBDados(BDados)
            Correcao._salvar()
          End If
        Next

        ' Complete is reached only when every _salvar succeeded. If any save throws, disposing the
        ' scope without Complete rolls back the earlier saves in the batch.
        txScope.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      ' This closes the connection reopened inside the scope, and also closes the first one when
      ' the permission check threw.
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Método responsável por Salvar de uma carta de correção do CTe
  ''' </summary>
  ''' <param name="CorrecaoCteBO"></param>
  Public Sub Salvar(ByRef CorrecaoCteBO As CorrecaoCteBO)
    ' Single-item form of the transactional save. It has no FoiAtualizado check, so the BO is
    ' saved unconditionally.
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      BDados.FecharConexao()

      Using txScope As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()

        CorrecaoCteBO.DefinirBDados(BDados)
        CorrecaoCteBO._salvar()

        txScope.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
#End Region

#Region "Novo"
  ''' <summary>
  ''' Método responsável por novo uma nova carta de correção do CTe
  ''' </summary>
  ''' <returns></returns>
  Public Function Novo() As CorrecaoCteBO
    ' The connection is opened only for the permission check. The new BO is bound to BDados, but
    ' Finally closes the connection right after the Return value is built, so the BO is returned
    ' with a closed connection.
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      Return New CorrecaoCteBO(BDados)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
#End Region

#Region "Incluir"
  ''' <summary>
  ''' Método responsável por incluir uma carta de correção do CTe
  ''' </summary>
  ''' <param name="CorrecaoCte"></param>
  ''' <returns></returns>
  Public Function Incluir(ByRef CorrecaoCte As CorrecaoCteBO) As Integer
    ' Unlike Salvar, the insert runs without a TransactionScope. Its atomicity depends only on
    ' what _incluir does.
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

      CorrecaoCte.DefinirBDados(BDados)

      ' The integer produced by the BO's _incluir is returned as is. Finally still closes the
      ' connection after this Return.
      Return CorrecaoCte._incluir()
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function
#End Region

#Region "Alterar"
  ''' <summary>
  ''' Método responsável por alterar uma carta de correção do CTe
  ''' </summary>
  ''' <param name="CorrecaoCte"></param>
  Public Sub Alterar(ByRef CorrecaoCte As CorrecaoCteBO)
    ' The update runs on the connection opened here, with no TransactionScope around it.
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

      CorrecaoCte.DefinirBDados(BDados)
      CorrecaoCte._alterar()

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub
#End Region

#Region "Excluir"

  ''' <summary>
  ''' Método responsável por excluir uma carta de correção do CTe
  ''' </summary>
  ''' <param name="CorrecaoCteBO"></param>
  Public Sub Excluir(ByRef CorrecaoCteBO As List(Of CorrecaoCteBO), Optional IcSincronizando As Boolean = False)
    ' Every item in the list is deleted, with no FoiAtualizado filter as in Salvar. One failed
    ' _excluir rolls back the deletions already made in the batch.
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      BDados.FecharConexao()

      Using txScope As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()

        For Each Correcao In CorrecaoCteBO
          Correcao.DefinirBDados(BDados)
          Correcao._excluir()
        Next

        txScope.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Método responsável por excluir uma carta de correção do CTe
  ''' </summary>
  ''' <param name="CorrecaoCteBO"></param>
  Public Sub Excluir(ByRef CorrecaoCteBO As CorrecaoCteBO, Optional IcSincronizando As Boolean = False)
    ' Single-item delete, using the same close, reopen and RequiresNew transaction pattern as the
    ' list overload.
    Try
      BDados.AbrirConexao()

      If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      BDados.FecharConexao()

      Using txScope As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()

        CorrecaoCteBO.DefinirBDados(BDados)
        CorrecaoCteBO._excluir()

        txScope.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Sub

#End Region

#Region "Regra de Acesso"

  ''' <summary>
  ''' Needs BDados open because the user is loaded through Contexto first, so a failure in that load
  ''' surfaces as the exception of whichever public method called this.
  ''' </summary>
  Private Function _acessoPermitido(dsMetodo As String) As Boolean
    Dim retorno As Boolean = False

    Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

    ' Each of the five known operation names returns True. Any other name throws instead of
    ' returning False. For example, "Imprimir" returns True, while a misspelt "Alterarr" raises
    ' ErroGenericoException with that name in the message.
    Select Case dsMetodo
      Case "Consultar"
        retorno = True
      Case "Incluir"
        retorno = True
      Case "Alterar"
        retorno = True
      Case "Excluir"
        retorno = True
      Case "Imprimir"
        retorno = True
      Case Else
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select

    Return retorno
  End Function
#End Region

#Region "Metodos Publicos"

  ''' <summary>
  ''' Envia uma carta de correção do CT-e para a SEFAZ
  ''' </summary>
  ''' <param name="CdPessoaUsuaria"></param>
  ''' <param name="CdCorrecaoCTe"></param>
  ''' <param name="IcEnviarEmailDoFormulario"></param>
  ''' <param name="NoCTe"></param>
  ''' <returns></returns>
  Public Function EnviarParaSefaz(ByVal CdPessoaUsuaria As Integer, ByVal CdCorrecaoCTe As Integer, ByVal IcEnviarEmailDoFormulario As Boolean, ByVal NoCTe As Integer) As Boolean
    ' This BO is replaced by the result of _obter, which may be Nothing.
    Dim CorrecaoCTeBO As New CorrecaoCteBO(BDados)
    Dim retorno As Boolean = True
    Try
      BDados.AbrirConexao()

      ' _obter takes the correction code first and the user code second, the reverse of this
      ' method's parameter order. It runs on the connection opened just above.
      CorrecaoCTeBO = _obter(CdCorrecaoCTe, CdPessoaUsuaria)

      ' Returning from inside Try still runs Finally, so the connection is closed on the False
      ' paths as well.
      If CorrecaoCTeBO Is Nothing Then Return False
      With CorrecaoCTeBO
        ' The method returns False when the BO's send routine reports failure. Exceptions from
        ' that routine propagate after the connection is closed.
        If Not ._enviarCartaCorrecaoCTeParaSefaz(NoCTe) Then Return False
      End With

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

    Return retorno

  End Function

  ''' <summary>
  ''' Imprimir a CorrecaoCte
  ''' </summary>
  ''' <param name="CdCorrecaoCTe"></param>
  ''' <param name="CdPessoaUsuaria"></param>
  ''' <returns></returns>
  Public Function ImprimirCartaCorrecao(ByVal CdPessoaUsuaria As Integer, ByVal CdCorrecaoCTe As Integer, ByVal IcEnviarEmailDoFormulario As Boolean, ByVal NoCTe As Integer) As Boolean
    ' Loads the letter the same way as EnviarParaSefaz, then delegates printing to the BO. It
    ' returns False when the record is missing or printing reports failure.
    Dim CorrecaoCTeBO As New CorrecaoCteBO(BDados)
    Dim retorno As Boolean = True

    Try
      BDados.AbrirConexao()

      CorrecaoCTeBO = _obter(CdCorrecaoCTe, CdPessoaUsuaria)

      If CorrecaoCTeBO Is Nothing Then Return False
      With CorrecaoCTeBO
        If Not ._imprimirCartaCarrecaoCTe() Then Return False
      End With

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

    Return retorno
  End Function

  ''' <summary>
  ''' Envia por e-mail a carta de correção do CT-e
  ''' </summary>
  ''' <param name="CdPessoaUsuaria"></param>
  ''' <param name="CdCorrecaoCTe"></param>
  ''' <returns></returns>
  Public Function EnviarEmailDaCartaCorrecao(ByVal CdPessoaUsuaria As Integer, ByVal CdCorrecaoCTe As Integer, ByVal IcEnviarEmailDoFormulario As Boolean) As Boolean
    ' Loads the letter through _obter and passes the form flag on to the BO's e-mail routine. It
    ' returns True only when the record exists and the send reports success.
    Dim CorrecaoCTeBO As New CorrecaoCteBO(BDados)
    Dim retorno As Boolean = True
    Try
      BDados.AbrirConexao()

      CorrecaoCTeBO = _obter(CdCorrecaoCTe, CdPessoaUsuaria)

      If CorrecaoCTeBO Is Nothing Then Return False
      With CorrecaoCTeBO
        If Not ._enviarEmailCTe(IcEnviarEmailDoFormulario) Then Return False
      End With


    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

    Return retorno

  End Function

  ''' <summary>
  ''' Obtem o XML Carta de Correção CTe 
  ''' </summary>
  ''' <param name="CdPessoaUsuaria"></param>
  ''' <param name="NoCTe"></param>
  ''' <returns></returns>
  Public Function ObterUltimaCartaCorrecao(ByVal CdPessoaUsuaria As Integer, ByVal NoCTe As Integer) As String

    ' The string comes straight from the DAL for this user and CT-e number, and no BO is built.
    ' Finally closes the connection after the Return value is taken.
    Dim dal As ICorrecaoCteDAL = FabricaDeDados.FabricarCorrecaoCteDAL
    Try

      BDados.AbrirConexao()

      Return dal._obterUltimaCartaCorrecao(BDados, CdPessoaUsuaria, NoCTe)

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Metodo para Obter o Número Sequencial da Carta de Correção (CC-e) ja Transmitida no
  ''' evento da Adm.Tributária (SEFAZ). O SELECT neste metodo carrega a numeração das cc-e's
  ''' consideradas somente as cartas validadas e transmitidas.
  ''' </summary>
  ''' <param name="CdPessoaUsuaria">Identificador Pessoa Usuária é para segregar os Dados
  ''' por ambiente multi Cliente</param>
  ''' <param name="NoCTe">Numero do CT-e para consultar as cartas somente deste documento</param>
  ''' <returns>Maior Numero de sequencial da tabela CorrecaoCte foi consultado</returns>
  Public Function ObterNoSequencialCartaCorrecaoCTe(ByVal CdPessoaUsuaria As Integer,
                                                    ByVal NoCTe As Integer) As Integer
    ' Public wrapper that owns the connection. Code that already holds BDados open should call the
    ' private variant so the connection is not opened and closed twice.
    Try
      BDados.AbrirConexao()

      Return _obterNoSequencialCartaCorrecaoCTe(CdPessoaUsuaria, NoCTe)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Does no connection handling and no permission check. It simply returns the DAL's sequence
  ''' number for this user and CT-e number, so BDados must already be open.
  ''' </summary>
  Private Function _obterNoSequencialCartaCorrecaoCTe(ByVal CdPessoaUsuaria As Integer,
                                                      ByVal NoCTe As Integer) As Integer

    Dim dal As ICorrecaoCteDAL = FabricaDeDados.FabricarCorrecaoCteDAL()

    Return dal._obterNoSequencialCartaCorrecaoCTe(BDados, CdPessoaUsuaria, NoCTe)

  End Function

#End Region

End Class
