' Holds one card sale receipt record from an EDI file and moves it to and from the database
' through an IComprovanteDeVendaEDIDAL obtained from FabricaDeDados, with each DAL call receiving
' the BancoDeDados kept in _BDados. Every tracked property setter raises a shared change flag.
' _consultar fills the properties from the first row the DAL returns and then clears that flag.
' _salvar picks _incluir or _alterar from NoEdicaoObjeto, or asks the DAL whether the record
' exists. _alterar writes only when a fresh copy built by _clonarObjeto and _consultar differs
' from this object according to _objetoEIgual.
Imports System
Imports System.Data.Common
Imports _
  BriviLio.Valor.Comum

Public Class ComprovanteDeVendaEDIBO

#Region " Atributos "

  Private _conexao As DbConnection = Nothing
  Private _dsAutorizacao As String
  Private _dsComprovanteVenda As String
  Private _dsNumeroCartao As String
  Private _dsTerminal As String
  Private _dtComprovanteVenda As Date
  Private _idAdministradoraCartao As Integer
  Private _idArquivoEDI As Integer
  Private _idComprovanteVenda As Integer
  Private _idMotivoRejeicao As Integer
  Private _idResumoDeVenda As Integer
  Private _idTipoCaptura As Integer
  Private _noEstabelecimento As Integer
  Private _vlComprovanteVenda As Decimal
  Private _vlDesconto As Decimal
  Private _vlGorjeta As Decimal
  Private _vlLiquido As Decimal
  Private _icGeradoDaVenda As Boolean
  ''' <summary>
  ''' Not tracked by the change flag, not copied by _clonarObjeto and not compared by _objetoEIgual.
  ''' </summary>
  Private _noCheckSum As Integer

  Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
  Private _icSincronizando As Boolean
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Nothing converts to False, so a new object starts unchanged. The tracked setters raise the
  ''' flag, and only the end of _consultar clears it.
  ''' </summary>
  Private _icFoiAtualizado As Boolean = Nothing

#End Region

#Region " Construtores "

  ''' <summary>
  ''' Friend, so only code in this assembly creates instances. Every later DAL call uses this
  ''' BancoDeDados reference until DefinirBDados replaces it.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados)
    _BDados = BDados
  End Sub

#End Region

#Region " Propriedades Públicas "

  Public Property DsAutorizacao() As String
    Get
      Return _dsAutorizacao
    End Get
    Set(ByVal Value As String)
      ' The flag is raised only when the value really differs. Under VB string comparison Nothing
      ' and String.Empty are equal, so setting "" on a field that is still Nothing leaves the flag
      ' False. Every setter below repeats this pattern up to IcGeradoDaVenda.
      If _dsAutorizacao <> Value Then
        _dsAutorizacao = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property DsComprovanteVenda() As String
    Get
      Return _dsComprovanteVenda
    End Get
    Set(ByVal Value As String)
      If _dsComprovanteVenda <> Value Then
        _dsComprovanteVenda = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property DsNumeroCartao() As String
    Get
      Return _dsNumeroCartao
    End Get
    Set(ByVal Value As String)
      If _dsNumeroCartao <> Value Then
        _dsNumeroCartao = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property DsTerminal() As String
    Get
      Return _dsTerminal
    End Get
    Set(ByVal Value As String)
      If _dsTerminal <> Value Then
        _dsTerminal = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property DtComprovanteVenda() As Date
    Get
      Return _dtComprovanteVenda
    End Get
    Set(ByVal Value As Date)
      If _dtComprovanteVenda <> Value Then
        _dtComprovanteVenda = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdAdministradoraCartao() As Integer
    Get
      Return _idAdministradoraCartao
    End Get
    Set(ByVal Value As Integer)
      If _idAdministradoraCartao <> Value Then
        _idAdministradoraCartao = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdArquivoEDI() As Integer
    Get
      Return _idArquivoEDI
    End Get
    Set(ByVal Value As Integer)
      If _idArquivoEDI <> Value Then
        _idArquivoEDI = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdComprovanteVenda() As Integer
    Get
      Return _idComprovanteVenda
    End Get
    Set(ByVal Value As Integer)
      If _idComprovanteVenda <> Value Then
        _idComprovanteVenda = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdMotivoRejeicao() As Integer
    Get
      Return _idMotivoRejeicao
    End Get
    Set(ByVal Value As Integer)
      If _idMotivoRejeicao <> Value Then
        _idMotivoRejeicao = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdResumoDeVenda() As Integer
    Get
      Return _idResumoDeVenda
    End Get
    Set(ByVal Value As Integer)
      If _idResumoDeVenda <> Value Then
        _idResumoDeVenda = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IdTipoCaptura() As Integer
    Get
      Return _idTipoCaptura
    End Get
    Set(ByVal Value As Integer)
      If _idTipoCaptura <> Value Then
        _idTipoCaptura = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NoEstabelecimento() As Integer
    Get
      Return _noEstabelecimento
    End Get
    Set(ByVal Value As Integer)
      If _noEstabelecimento <> Value Then
        _noEstabelecimento = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property VlComprovanteVenda() As Decimal
    Get
      Return _vlComprovanteVenda
    End Get
    Set(ByVal Value As Decimal)
      If _vlComprovanteVenda <> Value Then
        _vlComprovanteVenda = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property VlDesconto() As Decimal
    Get
      Return _vlDesconto
    End Get
    Set(ByVal Value As Decimal)
      If _vlDesconto <> Value Then
        _vlDesconto = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property VlGorjeta() As Decimal
    Get
      Return _vlGorjeta
    End Get
    Set(ByVal Value As Decimal)
      If _vlGorjeta <> Value Then
        _vlGorjeta = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property VlLiquido() As Decimal
    Get
      Return _vlLiquido
    End Get
    Set(ByVal Value As Decimal)
      If _vlLiquido <> Value Then
        _vlLiquido = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IcGeradoDaVenda() As Boolean
    Get
      Return _icGeradoDaVenda
    End Get
    Set(ByVal Value As Boolean)
      If _icGeradoDaVenda <> Value Then
        _icGeradoDaVenda = Value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NoCheckSum() As Integer
    Get
      Return _noCheckSum
    End Get
    Set(ByVal Value As Integer)
      ' No comparison and no flag, so changing only the checksum never makes FoiAtualizado return
      ' True.
      _noCheckSum = Value
    End Set
  End Property

  ''' <summary>
  ''' Utilizado para verificar se o objeto vai Incluir ou Alterar durante 
  ''' a sincronização.
  ''' Evita consultar se já existe e entrar em um loop de inclusão/exclusão/verificação
  ''' no processo de sincronização.
  ''' </summary>
  Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Get
      Return _noEdicaoObjeto
    End Get
    Set(ByVal Value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
      _noEdicaoObjeto = Value
    End Set
  End Property

  ''' <summary>
  ''' Propriedade que identifica que o objeto está sendo persistido
  ''' pela sincronização.
  ''' </summary>
  Public Property IcSincronizando() As Boolean
    Get
      Return _icSincronizando
    End Get
    Set(ByVal Value As Boolean)
      _icSincronizando = Value
    End Set
  End Property

  ''' <summary>
  ''' Conexão atual com o banco.
  ''' </summary>
  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property

#End Region

#Region " Métodos Públicos "

  ''' <summary>
  ''' Reset os valores dos atributos para Nothing.
  ''' </summary>
  Public Sub Limpar()

    ' Fields are written directly, not through the properties, so the change flag keeps whatever
    ' value it had. NoEdicaoObjeto, IcSincronizando, IcGeradoDaVenda and BDados are left as they
    ' were.
    _dsAutorizacao = String.Empty
    _dsComprovanteVenda = String.Empty
    _dsNumeroCartao = String.Empty
    _dsTerminal = String.Empty
    ' Nothing gives the Date its default value, Date.MinValue, which is the same value _consultar
    ' stores for a null DtComprovanteVenda.
    _dtComprovanteVenda = Nothing
    _idAdministradoraCartao = 0
    _idArquivoEDI = 0
    _idComprovanteVenda = 0
    _idMotivoRejeicao = 0
    _idResumoDeVenda = 0
    _idTipoCaptura = 0
    _noEstabelecimento = 0
    _vlComprovanteVenda = 0
    _vlDesconto = 0
    _vlGorjeta = 0
    _vlLiquido = 0
    _noCheckSum = 0
  End Sub

  ''' <summary>
  ''' Retorna um booleano indicando se algum dado do objeto foi atualizado
  ''' desde a última consulta.
  ''' </summary>
  Public Function FoiAtualizado() As Boolean
    ' Returns True once any tracked setter has changed a value since the last _consultar. Limpar
    ' does not reset this flag.
    Return _icFoiAtualizado
  End Function

  ''' <summary>
  ''' Redefine o banco de dados do objeto.
  ''' </summary>
  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    ' Clones made afterwards by _clonarObjeto also use the new database, because they are built
    ' from BDados.
    _BDados = BDados
  End Sub

#End Region

#Region " Métodos Amigos "

  Friend Sub _consultar()

    ' The DAL is obtained from the factory on each call rather than kept in a field.
    Dim dal As IComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarComprovanteDeVendaEDIDAL

    Dim oRegistro As DbDataReader = Nothing

    Try

      ' Only BDados and eight Nothing arguments are passed. Just the first row of the returned
      ' reader is used below.
      oRegistro = dal._consultar(BDados, _
      Nothing, _
      Nothing, _
      Nothing, _
      Nothing, _
      Nothing, _
      Nothing, _
      Nothing, _
      Nothing)

      ' When no row comes back, every property keeps its previous value, yet the change flag is
      ' still cleared below.
      If oRegistro.Read() Then

         ' Each column goes through the public setter. A null becomes String.Empty, 0 or the
         ' default Date, and any value that differs briefly raises the change flag.
         If oRegistro.Item("DsAutorizacao") IsNot DBNull.Value Then
           Me.DsAutorizacao = CType(oRegistro.Item("DsAutorizacao"), String)
         Else
           Me.DsAutorizacao = String.Empty
         End If

         If oRegistro.Item("DsComprovanteVenda") IsNot DBNull.Value Then
           Me.DsComprovanteVenda = CType(oRegistro.Item("DsComprovanteVenda"), String)
         Else
           Me.DsComprovanteVenda = String.Empty
         End If

         If oRegistro.Item("DsNumeroCartao") IsNot DBNull.Value Then
           Me.DsNumeroCartao = CType(oRegistro.Item("DsNumeroCartao"), String)
         Else
           Me.DsNumeroCartao = String.Empty
         End If

         If oRegistro.Item("DsTerminal") IsNot DBNull.Value Then
           Me.DsTerminal = CType(oRegistro.Item("DsTerminal"), String)
         Else
           Me.DsTerminal = String.Empty
         End If

         If oRegistro.Item("DtComprovanteVenda") IsNot DBNull.Value Then
           Me.DtComprovanteVenda = CType(oRegistro.Item("DtComprovanteVenda"), Date)
         Else
           Me.DtComprovanteVenda = Nothing
         End If

        If oRegistro.Item("IdAdministradoraCartao") IsNot DBNull.Value Then
          Me.IdAdministradoraCartao = CType(oRegistro.Item("IdAdministradoraCartao"), Integer)
        Else
          Me.IdAdministradoraCartao = 0
        End If

        If oRegistro.Item("IdArquivoEDI") IsNot DBNull.Value Then
          Me.IdArquivoEDI = CType(oRegistro.Item("IdArquivoEDI"), Integer)
        Else
          Me.IdArquivoEDI = 0
        End If

        If oRegistro.Item("IdComprovanteVenda") IsNot DBNull.Value Then
          Me.IdComprovanteVenda = CType(oRegistro.Item("IdComprovanteVenda"), Integer)
        Else
          Me.IdComprovanteVenda = 0
        End If

        If oRegistro.Item("IdMotivoRejeicao") IsNot DBNull.Value Then
          Me.IdMotivoRejeicao = CType(oRegistro.Item("IdMotivoRejeicao"), Integer)
        Else
          Me.IdMotivoRejeicao = 0
        End If

        If oRegistro.Item("IdResumoDeVenda") IsNot DBNull.Value Then
          Me.IdResumoDeVenda = CType(oRegistro.Item("IdResumoDeVenda"), Integer)
        Else
          Me.IdResumoDeVenda = 0
        End If

        If oRegistro.Item("IdTipoCaptura") IsNot DBNull.Value Then
          Me.IdTipoCaptura = CType(oRegistro.Item("IdTipoCaptura"), Integer)
        Else
          Me.IdTipoCaptura = 0
        End If

        If oRegistro.Item("NoEstabelecimento") IsNot DBNull.Value Then
          Me.NoEstabelecimento = CType(oRegistro.Item("NoEstabelecimento"), Integer)
        Else
          Me.NoEstabelecimento = 0
        End If

        If oRegistro.Item("VlComprovanteVenda") IsNot DBNull.Value Then
          Me.VlComprovanteVenda = CType(oRegistro.Item("VlComprovanteVenda"), Decimal)
        Else
          Me.VlComprovanteVenda = 0
        End If

        If oRegistro.Item("VlDesconto") IsNot DBNull.Value Then
          Me.VlDesconto = CType(oRegistro.Item("VlDesconto"), Decimal)
        Else
          Me.VlDesconto = 0
        End If

        If oRegistro.Item("VlGorjeta") IsNot DBNull.Value Then
          Me.VlGorjeta = CType(oRegistro.Item("VlGorjeta"), Decimal)
        Else
          Me.VlGorjeta = 0
        End If

        If oRegistro.Item("VlLiquido") IsNot DBNull.Value Then
          Me.VlLiquido = CType(oRegistro.Item("VlLiquido"), Decimal)
        Else
          Me.VlLiquido = 0
        End If

        ' The column is named No_CheckSum, unlike the property. No column is read for
        ' IcGeradoDaVenda, so it keeps its current value.
        If oRegistro.Item("No_CheckSum") IsNot DBNull.Value Then
          Me.NoCheckSum = CType(oRegistro.Item("No_CheckSum"), Integer)
        Else
          Me.NoCheckSum = 0
        End If

      End If

      ' This must come after all the setters, which raise the flag while loading. Clearing it here
      ' makes a freshly loaded object report FoiAtualizado as False.
      _icFoiAtualizado = False

    Catch ex As Exception
      Throw ex
    Finally
      ' If dal._consultar throws before returning, oRegistro is still Nothing and this check skips
      ' Close. Otherwise the reader is closed whether reading succeeded or failed.
      If Not (oRegistro Is Nothing) Then
        oRegistro.Close()
      End If
    End Try

  End Sub

  Friend Sub _salvar()

    Try

      ' An explicit Incluindo or Alterando skips the existence query entirely. Any other value
      ' falls through to dal._existe, which decides between update and insert.
      If (NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo) Then
        _incluir()
      ElseIf (NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando) Then
        _alterar()
      Else
        Dim dal As IComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarComprovanteDeVendaEDIDAL
        If dal._existe(BDados) Then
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

      Dim dal As IComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarComprovanteDeVendaEDIDAL
      ' Only a zero identifier is replaced. A new object with IdComprovanteVenda = 0 gets the
      ' value returned by the DAL, while one already holding 57 keeps 57. Assigning through the
      ' property also raises the change flag.
      If IdComprovanteVenda = 0 Then IdComprovanteVenda = _consultarIdentificadorComprovanteDeVendaEDI(dal)

      ' Validation runs after the identifier is assigned and before the insert, so nothing is
      ' written if it throws.
      _validar()

      ' The object itself is passed, so the values stored are whatever the properties hold at this
      ' moment.
      dal._incluir(BDados, Me)

    Catch ex As Exception
      Throw ex
    End Try

  End Function

  Friend Function _alterar() As Object

    Try

      _validar()

      Dim dal As IComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarComprovanteDeVendaEDIDAL

      ' The update is skipped when the stored row already matches. For example, if only NoCheckSum
      ' changed, _objetoEIgual ignores it and no update is sent.
      If _registroFoiAlterado() Then

        dal._alterar(BDados, Me)

      End If

    Catch ex As Exception
      Throw ex
    End Try

  End Function

  Friend Sub _excluir()

    Try

      Dim dal As IComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarComprovanteDeVendaEDIDAL

      ' Only BDados is passed, so which record is removed depends on the DAL.
      dal._excluir(BDados)

    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  ''' <summary>
  ''' Verifica se algum dado do objeto já foi alterado.
  ''' Cria um outro objeto para verificar os dados.
  ''' </summary>
  Friend Function _registroFoiAlterado() As Boolean

    Dim ComprovanteDeVendaEDIBOAuxiliar As ComprovanteDeVendaEDIBO

    ' The clone starts with this object's values and database, and _consultar then overwrites them
    ' with the stored row. If no row is found, the clone keeps the copied values, the comparison
    ' finds them equal, and _alterar writes nothing.
    ComprovanteDeVendaEDIBOAuxiliar = Me._clonarObjeto()
    ComprovanteDeVendaEDIBOAuxiliar._consultar()

    Return Not (Me._objetoEIgual(ComprovanteDeVendaEDIBOAuxiliar))

  End Function

  ''' <summary>
  ''' Clona a instância do objeto.
  ''' </summary>
  Friend Function _clonarObjeto() As ComprovanteDeVendaEDIBO

    ' Sixteen data properties are copied. NoCheckSum, IcGeradoDaVenda, NoEdicaoObjeto and
    ' IcSincronizando are not copied. Because setters are used, the clone's change flag is raised
    ' by any value that differs from its defaults.
    Dim ComprovanteDeVendaEDIBOAuxiliar As New ComprovanteDeVendaEDIBO(BDados)

    With ComprovanteDeVendaEDIBOAuxiliar
      .DsAutorizacao = DsAutorizacao
      .DsComprovanteVenda = DsComprovanteVenda
      .DsNumeroCartao = DsNumeroCartao
      .DsTerminal = DsTerminal
      .DtComprovanteVenda = DtComprovanteVenda
      .IdAdministradoraCartao = IdAdministradoraCartao
      .IdArquivoEDI = IdArquivoEDI
      .IdComprovanteVenda = IdComprovanteVenda
      .IdMotivoRejeicao = IdMotivoRejeicao
      .IdResumoDeVenda = IdResumoDeVenda
      .IdTipoCaptura = IdTipoCaptura
      .NoEstabelecimento = NoEstabelecimento
      .VlComprovanteVenda = VlComprovanteVenda
      .VlDesconto = VlDesconto
      .VlGorjeta = VlGorjeta
      .VlLiquido = VlLiquido
    End With

    Return ComprovanteDeVendaEDIBOAuxiliar

  End Function

  ''' <summary>
  ''' Testa se o objeto é igual a instância do objeto.
  ''' </summary>
  Friend Function _objetoEIgual(ByVal ComprovanteDeVendaEDIBOAuxiliar As ComprovanteDeVendaEDIBO) As Boolean

    With ComprovanteDeVendaEDIBOAuxiliar

      ' Strings compare under VB rules, so Nothing and String.Empty count as equal. A null column
      ' loaded as String.Empty therefore matches a property that is still Nothing.
      If (.DsAutorizacao <> DsAutorizacao) Then Return False
      If (.DsComprovanteVenda <> DsComprovanteVenda) Then Return False
      If (.DsNumeroCartao <> DsNumeroCartao) Then Return False
      If (.DsTerminal <> DsTerminal) Then Return False
      If (.DtComprovanteVenda <> DtComprovanteVenda) Then Return False
      If (.IdAdministradoraCartao <> IdAdministradoraCartao) Then Return False
      If (.IdArquivoEDI <> IdArquivoEDI) Then Return False
      If (.IdComprovanteVenda <> IdComprovanteVenda) Then Return False
      If (.IdMotivoRejeicao <> IdMotivoRejeicao) Then Return False
      If (.IdResumoDeVenda <> IdResumoDeVenda) Then Return False
      If (.IdTipoCaptura <> IdTipoCaptura) Then Return False
      If (.NoEstabelecimento <> NoEstabelecimento) Then Return False
      If (.VlComprovanteVenda <> VlComprovanteVenda) Then Return False
      If (.VlDesconto <> VlDesconto) Then Return False
      If (.VlGorjeta <> VlGorjeta) Then Return False
      If (.VlLiquido <> VlLiquido) Then Return False

    End With

    ' Reached only when all sixteen fields match. NoCheckSum and IcGeradoDaVenda play no part in
    ' the result.
    Return True

  End Function

#End Region

#Region " Métodos Privados "

  ''' <summary>
  ''' Consulta o identificador do comprovante de venda EDI.
  ''' </summary>
  Private Function _consultarIdentificadorComprovanteDeVendaEDI(ByRef dal As IComprovanteDeVendaEDIDAL) As Integer
    ' The identifier comes entirely from the DAL query on BDados, and no value from this object is
    ' passed in.
    Return dal._consultarIdentificador(BDados)
  End Function

  ''' <summary>
  ''' Valida o objeto antes de ser persistido.
  ''' </summary>
  Private Sub _validar()

    Dim oErros As New List(Of ExceptionValidacaoVO)
    Dim icErro As Boolean = False

    ' When icErro is set, the errors gathered in oErros are raised together as one
    ' ErroValidacaoException whose message includes IdAdministradoraCartao.
    If icErro = True Then
      Throw New ErroValidacaoException( _
      String.Format("Erro na validação da {0}", Me.IdAdministradoraCartao.ToString), _
      Nothing, _
      oErros)
    End If

  End Sub

#End Region

End Class
