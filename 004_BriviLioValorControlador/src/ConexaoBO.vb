' Keeps one connection record in memory and moves it to and from the database through an
' IConexaoDAL obtained from FabricaDeDados. Change-tracked properties feed _icFoiAtualizado, which
' _consultar clears after loading a row by IdConexao. _salvar picks _incluir or _alterar from
' NoEdicaoObjeto, or asks the DAL whether the id exists. Both paths run _validar, which gathers
' every rule failure and throws them together. _alterar also reloads a clone and writes only when
' _registroFoiAlterado reports a difference. Every DAL call receives BDados, so it must be set
' through the constructor or DefinirBDados before any database method runs.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class ConexaoBO
#Region "Atributos públicos e encapsulamentos privados"
  Private _conexao As DbConnection 'manter este atributo oculto das camadas de amarras
  Private _cdAutomacaoBomba As Integer
  Private _cdFazenda As Integer
  Private _cdPessoaUsuaria As Integer
  Private _dsFormatoData As String
  Private _hrUltimoAcesso As String
  Private _idBD As Integer
  Private _idConexao As Integer
  Private _idDispositivo As Integer
  Private _idModuloSistema As Integer
  Private _idPosto As Integer
  Private _idServicoWeb As Integer
  Private _idUsuarioExterno As Integer
  Private _noTipoConexao As Integer
  Private _nmDispositivo As String
  Private _dsSerie As String
  Private _dsCPF As String
  Private _dsTelefone As String
  Private _nmFantasiaCliente As String
  Private _idCliente As String
  Private _noTipoBD As String
  Private _nmBD As String
  Private _nmEstanciaBD As String
  Private _dsConexao As String
  Private _noLocalidadeBD As String
  Private _nmApelido As String
  Private _nmModuloSistema As String
  Private _DsUrlServicoWeb As String
  Private _idClienteBD As Integer
  Private _nmFantasiaClienteBD As String
  Private _clienteBDNmApelido As String
  Private _CdCnpjOucCpf As String
  Private _clienteBDNoInterface As Integer
  Private _clienteServicoWebNoInterface As Integer
  Private _clienteServicoWebNmApelido As String
  Private _nmServicoWeb As String
  Private _idClienteServicoWeb As Integer
  Private _cdMedidorDeTanque As Integer
  Private _cdClienteNoPosto As Integer
  Private _noCheckSum As Integer
  Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
  Private _icSincronizando As Boolean
  Private _BDados As BancoDeDados

  ''' <summary>
  ''' Dirty flag shared by all change-tracked setters. It starts False and only turns True when a
  ''' setter receives a value different from the stored one. _consultar resets it after a load, and
  ''' FoiAtualizado exposes it.
  ''' </summary>
  Private _icFoiAtualizado As Boolean = False

  ''' <summary>
  ''' Each tracked property follows the same pattern: it compares before assigning, so writing the
  ''' current value again leaves _icFoiAtualizado untouched.
  ''' </summary>
  Public Property CdAutomacaoBomba As Integer
    Get
      Return _cdAutomacaoBomba
    End Get
    Set(ByVal value As Integer)
      If _cdAutomacaoBomba <> value Then
        _cdAutomacaoBomba = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property CdFazenda As Integer
    Get
      Return _cdFazenda
    End Get
    Set(ByVal value As Integer)
      If _cdFazenda <> value Then
        _cdFazenda = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property CdPessoaUsuaria As Integer
    Get
      Return _cdPessoaUsuaria
    End Get
    Set(ByVal value As Integer)
      If _cdPessoaUsuaria <> value Then
        _cdPessoaUsuaria = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property DsFormatoData As String
    Get
      Return _dsFormatoData
    End Get
    Set(ByVal value As String)
      ' String setters compare with VB's <> operator, which treats Nothing and String.Empty as
      ' equal. So setting "" on a field that still holds Nothing neither stores "" nor marks the
      ' object as updated.
      If _dsFormatoData <> value Then
        _dsFormatoData = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property HrUltimoAcesso As String
    Get
      Return _hrUltimoAcesso
    End Get
    Set(ByVal value As String)
      If _hrUltimoAcesso <> value Then
        _hrUltimoAcesso = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdBD As Integer
    Get
      Return _idBD
    End Get
    Set(ByVal value As Integer)
      If _idBD <> value Then
        _idBD = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdConexao As Integer
    Get
      Return _idConexao
    End Get
    Set(ByVal value As Integer)
      If _idConexao <> value Then
        _idConexao = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdDispositivo As Integer
    Get
      Return _idDispositivo
    End Get
    Set(ByVal value As Integer)
      If _idDispositivo <> value Then
        _idDispositivo = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdModuloSistema As Integer
    Get
      Return _idModuloSistema
    End Get
    Set(ByVal value As Integer)
      If _idModuloSistema <> value Then
        _idModuloSistema = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdPosto As Integer
    Get
      Return _idPosto
    End Get
    Set(ByVal value As Integer)
      If _idPosto <> value Then
        _idPosto = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdServicoWeb As Integer
    Get
      Return _idServicoWeb
    End Get
    Set(ByVal value As Integer)
      If _idServicoWeb <> value Then
        _idServicoWeb = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdUsuarioExterno As Integer
    Get
      Return _idUsuarioExterno
    End Get
    Set(ByVal value As Integer)
      If _idUsuarioExterno <> value Then
        _idUsuarioExterno = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NoTipoConexao As Integer
    Get
      Return _noTipoConexao
    End Get
    Set(ByVal value As Integer)
      If _noTipoConexao <> value Then
        _noTipoConexao = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NmDispositivo As String
    Get
      Return _nmDispositivo
    End Get
    Set(ByVal value As String)
      If _nmDispositivo <> value Then
        _nmDispositivo = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property DsSerie As String
    Get
      Return _dsSerie
    End Get
    Set(ByVal value As String)
      If _dsSerie <> value Then
        _dsSerie = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property DsCPF As String
    Get
      Return _dsCPF
    End Get
    Set(ByVal value As String)
      If _dsCPF <> value Then
        _dsCPF = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property DsTelefone As String
    Get
      Return _dsTelefone
    End Get
    Set(ByVal value As String)
      If _dsTelefone <> value Then
        _dsTelefone = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NmFantasiaCliente As String
    Get
      Return _nmFantasiaCliente
    End Get
    Set(ByVal value As String)
      If _nmFantasiaCliente <> value Then
        _nmFantasiaCliente = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdCliente As String
    Get
      Return _idCliente
    End Get
    Set(ByVal value As String)
      If _idCliente <> value Then
        _idCliente = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NoTipoBD As String
    Get
      Return _noTipoBD
    End Get
    Set(ByVal value As String)
      If _noTipoBD <> value Then
        _noTipoBD = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NmBD As String
    Get
      Return _nmBD
    End Get
    Set(ByVal value As String)
      If _nmBD <> value Then
        _nmBD = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NmEstanciaBD As String
    Get
      Return _nmEstanciaBD
    End Get
    Set(ByVal value As String)
      If _nmEstanciaBD <> value Then
        _nmEstanciaBD = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property DsConexao As String
    Get
      Return _dsConexao
    End Get
    Set(ByVal value As String)
      If _dsConexao <> value Then
        _dsConexao = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NoLocalidadeBD As String
    Get
      Return _noLocalidadeBD
    End Get
    Set(ByVal value As String)
      If _noLocalidadeBD <> value Then
        _noLocalidadeBD = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NmApelido As String
    Get
      Return _nmApelido
    End Get
    Set(ByVal value As String)
      If _nmApelido <> value Then
        _nmApelido = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NmModuloSistema As String
    Get
      Return _nmModuloSistema
    End Get
    Set(ByVal value As String)
      If _nmModuloSistema <> value Then
        _nmModuloSistema = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property DsUrlServicoWeb As String
    Get
      Return _DsUrlServicoWeb
    End Get
    Set(ByVal value As String)
      If _DsUrlServicoWeb <> value Then
        _DsUrlServicoWeb = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdClienteBD As Integer
    Get
      Return _idClienteBD
    End Get
    Set(ByVal value As Integer)
      If _idClienteBD <> value Then
        _idClienteBD = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NmFantasiaClienteBD As String
    Get
      Return _nmFantasiaClienteBD
    End Get
    Set(ByVal value As String)
      If _nmFantasiaClienteBD <> value Then
        _nmFantasiaClienteBD = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property ClienteBDNmApelido As String
    Get
      Return _clienteBDNmApelido
    End Get
    Set(ByVal value As String)
      If _clienteBDNmApelido <> value Then
        _clienteBDNmApelido = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property


  Public Property CdCnpjOucCpf() As String
    Get
      Return _CdCnpjOucCpf
    End Get
    Set(ByVal value As String)
      If _CdCnpjOucCpf <> value Then
        _CdCnpjOucCpf = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property ClienteBDNoInterface As Integer
    Get
      Return _clienteBDNoInterface
    End Get
    Set(ByVal value As Integer)
      If _clienteBDNoInterface <> value Then
        _clienteBDNoInterface = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property ClienteServicoWebNoInterface As Integer
    Get
      Return _clienteServicoWebNoInterface
    End Get
    Set(ByVal value As Integer)
      If _clienteServicoWebNoInterface <> value Then
        _clienteServicoWebNoInterface = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property ClienteServicoWebNmApelido As String
    Get
      Return _clienteServicoWebNmApelido
    End Get
    Set(ByVal value As String)
      If _clienteServicoWebNmApelido <> value Then
        _clienteServicoWebNmApelido = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NmServicoWeb As String
    Get
      Return _nmServicoWeb
    End Get
    Set(ByVal value As String)
      If _nmServicoWeb <> value Then
        _nmServicoWeb = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdClienteServicoWeb As Integer
    Get
      Return _idClienteServicoWeb
    End Get
    Set(ByVal value As Integer)
      If _idClienteServicoWeb <> value Then
        _idClienteServicoWeb = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property
  Public Property CdMedidorDeTanque() As Integer
    Get
      Return _cdMedidorDeTanque
    End Get
    Set(ByVal value As Integer)
      If _cdMedidorDeTanque <> value Then
        _cdMedidorDeTanque = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property
  Public Property CdClienteNoPosto() As Integer
    Get
      Return _cdClienteNoPosto
    End Get
    Set(ByVal value As Integer)
      If _cdClienteNoPosto <> value Then
        _cdClienteNoPosto = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property
  ''' <summary>
  ''' Unlike the data properties, NoCheckSum, NoEdicaoObjeto, IcSincronizando and BDados assign
  ''' directly and never touch _icFoiAtualizado, so changing them does not count as an update.
  ''' </summary>
  Public Property NoCheckSum() As Integer
    Get
      Return _noCheckSum
    End Get
    Set(ByVal value As Integer)
      ' Holds the value loaded from the No_CheckSum column. _validar compares it with the database
      ' value before an alteration, so it must come from a recent _consultar.
      _noCheckSum = value
    End Set
  End Property

  ''' <summary>
  ''' Drives _salvar and _validar. Incluindo forces an insert, Alterando forces an update plus the
  ''' checksum check, and any other value lets _salvar decide by asking the DAL whether IdConexao
  ''' exists.
  ''' </summary>
  Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
    Get
      Return _noEdicaoObjeto
    End Get
    Set(ByVal value As Enumerador.TipoEdicao)
      _noEdicaoObjeto = value
    End Set
  End Property

  Public Property IcSincronizando() As Boolean
    Get
      Return _icSincronizando
    End Get
    Set(ByVal value As Boolean)
      _icSincronizando = value
    End Set
  End Property

  ''' <summary>
  ''' Database handle passed unchanged to every DAL call made by this object and by the clones it
  ''' builds.
  ''' </summary>
  Public Property BDados() As BancoDeDados
    Get
      Return _BDados
    End Get
    Set(ByVal value As BancoDeDados)
      _BDados = value
    End Set
  End Property

#End Region
#Region "Construtores"
  ''' <summary>
  '''  Construtor padrão
  ''' </summary>
  ''' <param name="BDados">Banco de dados que será utilizado</param>
  Friend Sub New(ByRef BDados As BancoDeDados)
    ' Only the reference is stored; the constructor is Friend, so instances come from inside this
    ' assembly.
    _BDados = BDados
  End Sub
#End Region
#Region "Métodos não estáticos"

  ''' <summary>
  ''' Prepara o objeto para receber uma nova carga de dados
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Limpar()
    ' Writes backing fields directly instead of going through the properties, so resetting does
    ' not set _icFoiAtualizado. Only the fields listed here are reset; the remaining fields and
    ' the dirty flag keep their current values.
    _cdAutomacaoBomba = 0
    _cdFazenda = 0
    _cdPessoaUsuaria = 0
    _dsFormatoData = String.Empty
    _hrUltimoAcesso = String.Empty
    _idBD = 0
    _idConexao = 0
    _idDispositivo = 0
    _idModuloSistema = 0
    _idPosto = 0
    _idServicoWeb = 0
    _idUsuarioExterno = 0
    _noTipoConexao = 0
    _nmDispositivo = String.Empty
    _dsSerie = String.Empty
    _dsCPF = String.Empty
    _dsTelefone = String.Empty
    _nmFantasiaCliente = String.Empty
    _idCliente = String.Empty
    _noTipoBD = String.Empty
    _nmBD = String.Empty
    _nmEstanciaBD = String.Empty
    _dsConexao = String.Empty
    _noLocalidadeBD = String.Empty
    _nmApelido = String.Empty
    _nmModuloSistema = String.Empty
    _cdClienteNoPosto = 0
    _noCheckSum = 0
  End Sub


  ''' <summary>
  ''' Retorna "true" se o objeto foi atualizado apos a ultima consulta "revercter"
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function FoiAtualizado() As Boolean
    ' True means some tracked property received a different value since construction or since the
    ' last _consultar, which sets the flag to False.
    Return _icFoiAtualizado
  End Function

  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    ' Same effect as the BDados property setter; lets callers rebind the object to another
    ' database before calling the database methods.
    _BDados = BDados
  End Sub

#End Region
#Region "Métodos de Acesso ao Banco de Dados"

  Friend Sub _consultar()
    ' IdConexao is the only key used for the lookup, so zero is rejected before any DAL object is
    ' created.
    If IdConexao = 0 Then Throw New Exception("Erro na consulta da Conexao, não foi informado o código para pesquisa")
    Dim daConexao As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL()
    Dim drConexao As DbDataReader = Nothing
    Try
      ' Only IdConexao is supplied as a real filter; every other argument is a zero or an empty
      ' string.
      drConexao = daConexao._consultar(BDados, IdConexao, 0, 0, "", "", "", "", 0, 0, 0, 0, 0, "", "")

      ' Only the first row is mapped. If the reader has no row, the properties keep their earlier
      ' values, but the dirty flag below is still cleared.
      If drConexao.Read Then
        ' Each column goes through its property setter, so a DBNull becomes 0 or String.Empty.
        ' These assignments may flip _icFoiAtualizado to True, which is why the flag is reset only
        ' after all of them.
        If drConexao("IdConexao") IsNot DBNull.Value Then IdConexao = CInt(drConexao("IdConexao")) Else IdConexao = 0
        If drConexao("CdAutomacaoBomba") IsNot DBNull.Value Then CdAutomacaoBomba = CInt(drConexao("CdAutomacaoBomba")) Else CdAutomacaoBomba = 0
        If drConexao("CdMedidorDeTanque") IsNot DBNull.Value Then CdMedidorDeTanque = CInt(drConexao("CdMedidorDeTanque")) Else CdMedidorDeTanque = 0
        If drConexao("CdFazenda") IsNot DBNull.Value Then CdFazenda = CInt(drConexao("CdFazenda")) Else CdFazenda = 0
        If drConexao("CdPessoaUsuaria") IsNot DBNull.Value Then CdPessoaUsuaria = CInt(drConexao("CdPessoaUsuaria")) Else CdPessoaUsuaria = 0
        If drConexao("DsFormatoData") IsNot DBNull.Value Then DsFormatoData = CStr(drConexao("DsFormatoData")) Else DsFormatoData = String.Empty
        If drConexao("HrUltimoAcesso") IsNot DBNull.Value Then HrUltimoAcesso = CStr(drConexao("HrUltimoAcesso")) Else HrUltimoAcesso = String.Empty
        If drConexao("IdBD") IsNot DBNull.Value Then IdBD = CInt(drConexao("IdBD")) Else IdBD = 0
        If drConexao("IdDispositivo") IsNot DBNull.Value Then IdDispositivo = CInt(drConexao("IdDispositivo")) Else IdDispositivo = 0
        If drConexao("IdModuloSistema") IsNot DBNull.Value Then IdModuloSistema = CInt(drConexao("IdModuloSistema")) Else IdModuloSistema = 0
        If drConexao("IdPosto") IsNot DBNull.Value Then IdPosto = CInt(drConexao("IdPosto")) Else IdPosto = 0
        If drConexao("IdUsuarioExterno") IsNot DBNull.Value Then IdUsuarioExterno = CInt(drConexao("IdUsuarioExterno")) Else IdUsuarioExterno = 0
        If drConexao("NoTipoConexao") IsNot DBNull.Value Then NoTipoConexao = CInt(drConexao("NoTipoConexao")) Else NoTipoConexao = 0
        If drConexao("NmDispositivo") IsNot DBNull.Value Then NmDispositivo = CStr(drConexao("NmDispositivo")) Else NmDispositivo = String.Empty
        If drConexao("DsSerie") IsNot DBNull.Value Then DsSerie = CStr(drConexao("DsSerie")) Else DsSerie = String.Empty
        If drConexao("DsCPF") IsNot DBNull.Value Then DsCPF = CStr(drConexao("DsCPF")) Else DsCPF = String.Empty
        If drConexao("DsTelefone") IsNot DBNull.Value Then DsTelefone = CStr(drConexao("DsTelefone")) Else DsTelefone = String.Empty
        If drConexao("NoTipoBD") IsNot DBNull.Value Then NoTipoBD = CStr(drConexao("NoTipoBD")) Else NoTipoBD = String.Empty
        If drConexao("NmBD") IsNot DBNull.Value Then NmBD = CStr(drConexao("NmBD")) Else NmBD = String.Empty
        If drConexao("NmEstanciaBD") IsNot DBNull.Value Then NmEstanciaBD = CStr(drConexao("NmEstanciaBD")) Else NmEstanciaBD = String.Empty
        If drConexao("DsConexao") IsNot DBNull.Value Then DsConexao = CStr(drConexao("DsConexao")) Else DsConexao = String.Empty
        If drConexao("IdClienteBd") IsNot DBNull.Value Then IdClienteBD = CInt(drConexao("IdClienteBD")) Else IdClienteBD = 0
        If drConexao("NmFantasiaClienteBD") IsNot DBNull.Value Then NmFantasiaClienteBD = CStr(drConexao("NmFantasiaClienteBD")) Else NmFantasiaClienteBD = String.Empty
        If drConexao("ClienteBDNmApelido") IsNot DBNull.Value Then ClienteBDNmApelido = CStr(drConexao("ClienteBDNmApelido")) Else ClienteBDNmApelido = String.Empty
        If drConexao("CdCnpjOucCpf") IsNot DBNull.Value Then CdCnpjOucCpf = CStr(drConexao("CdCnpjOucCpf")) Else CdCnpjOucCpf = String.Empty
        If drConexao("ClienteBDNoInterface") IsNot DBNull.Value Then ClienteBDNoInterface = CInt(drConexao("ClienteBDNoInterface")) Else ClienteBDNoInterface = 0
        If drConexao("IdServicoWeb") IsNot DBNull.Value Then IdServicoWeb = CInt(drConexao("IdServicoWeb")) Else IdServicoWeb = 0
        If drConexao("DsUrlServicoWeb") IsNot DBNull.Value Then DsUrlServicoWeb = CStr(drConexao("DsUrlServicoWeb")) Else DsUrlServicoWeb = String.Empty
        If drConexao("ClienteServicoWebNoInterface") IsNot DBNull.Value Then ClienteServicoWebNoInterface = CInt(drConexao("ClienteServicoWebNoInterface")) Else ClienteServicoWebNoInterface = 0
        If drConexao("ClienteServicoWebNmApelido") IsNot DBNull.Value Then ClienteServicoWebNmApelido = CStr(drConexao("ClienteServicoWebNmApelido")) Else ClienteServicoWebNmApelido = String.Empty
        If drConexao("NmModuloSistema") IsNot DBNull.Value Then NmModuloSistema = CStr(drConexao("NmModuloSistema")) Else NmModuloSistema = String.Empty
        ' A null NoLocalidadeBD becomes the string "0", not String.Empty as in the other text
        ' columns.
        If drConexao("NoLocalidadeBD") IsNot DBNull.Value Then NoLocalidadeBD = CStr(drConexao("NoLocalidadeBD")) Else NoLocalidadeBD = CStr(0)
        If drConexao("NmServicoWeb") IsNot DBNull.Value Then NmServicoWeb = CStr(drConexao("NmServicoWeb")) Else NmServicoWeb = String.Empty
        ' The checksum read here is the value _validar later compares against the database, so
        ' this load is what makes a later Alterando save possible.
        If drConexao("No_CheckSum") IsNot DBNull.Value Then NoCheckSum = CInt(drConexao("No_CheckSum")) Else NoCheckSum = 0
      End If

      ' Marks the freshly loaded state as the new baseline, so FoiAtualizado reports only changes
      ' made after this load.
      _icFoiAtualizado = False
    Catch ex As Exception
      Throw ex
    Finally
      ' Closing in Finally releases the reader even when a cast such as CInt on a non-numeric
      ' column throws partway through the mapping.
      If drConexao IsNot Nothing Then drConexao.Close()
    End Try

  End Sub

  Friend Sub _salvar()
    Try
      ' An explicit edit mode wins over the existence check, so a caller that sets Incluindo skips
      ' the extra DAL round trip.
      If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
        Me._incluir()
      ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
        Me._alterar()
      Else
        Dim daConexao As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL()
        ' Fallback when no edit mode is set: an existing IdConexao leads to an update, anything
        ' else to an insert. On this path NoEdicaoObjeto is not Alterando, so _validar skips its
        ' checksum comparison.
        If daConexao._existe(BDados, IdConexao) Then
          _alterar()
        Else
          _incluir()
        End If
      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  Friend Function _incluir() As Integer
    Try
      Dim daConexao As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL()

      ' A new id is fetched from the DAL before _validar runs, because _validar rejects IdConexao
      ' = 0. With this order, a fresh object with id 0 gets a generated id and then passes that
      ' rule.
      If Me.IdConexao = 0 Then Me.IdConexao = _consultarIdentificadorConexao(daConexao)
      _validar()
      daConexao._incluir(BDados, Me)

    Catch ex As Exception
      Throw ex
    End Try
    ' Returns the id actually used, whether generated above or supplied by the caller.
    Return Me.IdConexao
  End Function

  ''' <summary>
  ''' Declared without a return type, so it returns Object. It returns IdConexao after a write, or
  ''' Nothing when the early exit is taken because _registroFoiAlterado returned False.
  ''' </summary>
  Friend Function _alterar()
    Try
      ' Validation comes before the comparison, so a stale checksum or a missing required field
      ' raises an error even when nothing would be written.
      _validar()
      Dim daConexao As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL()
      If _registroFoiAlterado() Then
        daConexao._alterar(BDados, Me)
      Else
        Exit Function
      End If
    Catch ex As Exception
      Throw ex
    End Try
    Return Me.IdConexao
  End Function

  Friend Sub _excluir()
    Try
      Dim daConexao As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL()
      ' Deletes by IdConexao alone; no other property is consulted and no validation runs.
      daConexao._excluir(BDados, IdConexao)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub


  Friend Function _registroFoiAlterado() As Boolean
    ' The clone carries this IdConexao, so its _consultar loads the stored row into a separate
    ' object and leaves this instance's values and dirty flag untouched.
    Dim objetoNoBanco As ConexaoBO = _clonarObjeto()
    objetoNoBanco._consultar()
    ' The result is the negation of _objetoEIgual, so _alterar writes exactly when _objetoEIgual
    ' returns False.
    Return Not _objetoEIgual(objetoNoBanco)
  End Function

  Friend Overloads Function _clonarObjeto() As ConexaoBO
    ' The clone shares this object's BDados, so the reload reads from the same database as the
    ' save that follows.
    Dim retorno As ConexaoBO = New ConexaoBO(BDados)
    With retorno
      ' Only the properties assigned in this block are copied; the reloaded values from _consultar
      ' replace them whenever the row exists.
      .IdConexao = IdConexao
      .HrUltimoAcesso = HrUltimoAcesso
      .DsConexao = DsConexao
      .DsCPF = DsCPF
      .DsTelefone = DsTelefone
      .CdFazenda = CdFazenda
      .CdPessoaUsuaria = CdFazenda
      .IdPosto = IdPosto
      .NoTipoBD = NoTipoBD
      .IdModuloSistema = IdModuloSistema
      .CdAutomacaoBomba = CdAutomacaoBomba
      .IdCliente = IdCliente
      .DsFormatoData = DsFormatoData
      .NmEstanciaBD = NmEstanciaBD
      .NmBD = NmBD
      .NoLocalidadeBD = NoLocalidadeBD
      .NoTipoConexao = NoTipoConexao
      .IdDispositivo = IdDispositivo
      .IdBD = IdBD
      .IdUsuarioExterno = IdUsuarioExterno
      .CdMedidorDeTanque = CdMedidorDeTanque
      .IdServicoWeb = IdServicoWeb
    End With
    Return retorno
  End Function

  ''' <summary>
  ''' Runs the listed checks in order and returns False at the first one that holds, True only when
  ''' none hold. Example: if CdAutomacaoBomba differs, the first check returns False,
  ''' _registroFoiAlterado returns True, and _alterar performs the write.
  ''' </summary>
  Friend Function _objetoEIgual(ConexaoBO As ConexaoBO) As Boolean
    With ConexaoBO
      If .CdAutomacaoBomba <> CdAutomacaoBomba Then Return False
      If .IdConexao = IdConexao Then Return False
      If .HrUltimoAcesso = HrUltimoAcesso Then Return False
      If .DsConexao = DsConexao Then Return False
      If .DsCPF = DsCPF Then Return False
      If .DsTelefone = DsTelefone Then Return False
      If .CdFazenda = CdFazenda Then Return False
      If .CdPessoaUsuaria = CdFazenda Then Return False
      If .IdPosto = IdPosto Then Return False
      If .NoTipoBD = NoTipoBD Then Return False
      If .IdModuloSistema = IdModuloSistema Then Return False
      If .CdAutomacaoBomba = CdAutomacaoBomba Then Return False
      If .IdCliente = IdCliente Then Return False
      If .DsFormatoData = DsFormatoData Then Return False
      If .NmEstanciaBD = NmEstanciaBD Then Return False
      If .NmBD = NmBD Then Return False
      If .NoLocalidadeBD = NoLocalidadeBD Then Return False
      If .NoTipoConexao = NoTipoConexao Then Return False
      If .IdDispositivo = IdDispositivo Then Return False
      If .IdBD = IdBD Then Return False
      If .IdUsuarioExterno = IdUsuarioExterno Then Return False
      If .CdMedidorDeTanque = CdMedidorDeTanque Then Return False
      If .IdServicoWeb = IdServicoWeb Then Return False
    End With
    Return True
  End Function

  Private Function _consultarIdentificadorConexao(ByRef dal As IConexaoDAL) As Integer
    ' Delegates id generation to the DAL passed in, using this object's BDados.
    Return dal._consultarIdentificador(BDados)
  End Function

  Private Sub _validar()
    Dim daConexao As IConexaoDAL = FabricaDeDados.FabricarConexaoDAL()
    ' Failures are collected instead of thrown one by one, so the caller receives every broken
    ' rule in a single ErroValidacaoException.
    Dim lista As New List(Of ExceptionValidacaoVO)
    Dim erroEncontrado As Boolean = False
    Dim noCheckSumBanco As Integer

    ' Optimistic concurrency check, used only in Alterando mode: the stored checksum must equal
    ' the NoCheckSum loaded earlier, or the save is refused until the record is read again.
    If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
      noCheckSumBanco = daConexao._obterNoCheckSum(BDados, Me.IdConexao)
      If noCheckSumBanco <> Me.NoCheckSum Then
        lista.Add(New ExceptionValidacaoVO("IdConexao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
        erroEncontrado = True
      End If
    End If

    ' Every rule only appends to the list and sets the flag; execution always continues to the
    ' next rule.
    If IdConexao = 0 Then lista.Add(New ExceptionValidacaoVO("IdConexao", "Obrigatório")) : erroEncontrado = True
    If IdModuloSistema = 0 Then lista.Add(New ExceptionValidacaoVO("IdModuloSistema", "Obrigatório")) : erroEncontrado = True
    ' When IdModuloSistema is 14, DsUrlServicoWeb is required and IdBD is not checked; for any
    ' other non-zero module, IdBD is required instead.
    If IdModuloSistema = 14 Then
      If DsUrlServicoWeb = String.Empty Then lista.Add(New ExceptionValidacaoVO("DsUrlServicoWeb", "Obrigatório")) : erroEncontrado = True
    Else
      If IdBD = 0 Then lista.Add(New ExceptionValidacaoVO("IdBD", "Obrigatório")) : erroEncontrado = True
    End If

    If CdPessoaUsuaria = 0 Then lista.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório")) : erroEncontrado = True
    ' A zero NoTipoConexao is reported once and skips the type-specific checks. Example:
    ' NoTipoConexao = Dispositivo with IdDispositivo = 0 and IdModuloSistema = 14 with an empty
    ' URL adds two entries, which are thrown together at the end.
    If NoTipoConexao = 0 Then
      lista.Add(New ExceptionValidacaoVO("NoTipoConexao", "Obrigatório"))
      erroEncontrado = True
    Else
      ' Only the Dispositivo and UsuarioExterno types add a further requirement; any other
      ' non-zero type passes this block unchanged.
      If NoTipoConexao = Enumerador.NoTipoConexao.Dispositivo Then ' Dispositivo
        If IdDispositivo = 0 Then lista.Add(New ExceptionValidacaoVO("IdDispositivo", "Obrigatório")) : erroEncontrado = True
      ElseIf NoTipoConexao = Enumerador.NoTipoConexao.UsuarioExterno Then 'Usuário externo
        If IdUsuarioExterno = 0 Then lista.Add(New ExceptionValidacaoVO("NmEstanciaBD", "Obrigatório")) : erroEncontrado = True
      End If
    End If
    ' The message carries IdConexao, and the list holds one ExceptionValidacaoVO per failed rule.
    If erroEncontrado = True Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdConexao.ToString), Nothing, lista)
  End Sub

#End Region

End Class
