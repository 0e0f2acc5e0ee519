''' <summary>
''' Card acquirer with its EDI folders, e-mail domain and import layout, as AdministradoraCartaoEDIBP
''' reads it (joined to the establishment identifications and EDI settings) and saves it through
''' IAdministradoraCartaoEDIDAL. NoCheckSum guards updates against stale data.
''' </summary>
Public Class AdministradoraCartaoEDIBO

#Region "Atributos"
    Private _dsRaizCaminhoArquivosEDI As String
    Private _dsRaizCaminhoHistoricoArquivosEDI As String
    Private _dsDominioEmail As String
    Private _idAdministradoraCartao As Integer
    Private _nmAdministradoraCartao As String
    Private _noLeiauteImportacaoEDI As Integer
    Private _noEstabelecimento As String
    Private _idCliente As String
    Private _nmApelido As String
    Private _dsComplementoCaminhoArquivosEDI As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Starts False and becomes True the first time a data setter receives a value different from
    ''' the stored one; nothing in this class resets it, so it stays True until the object is
    ''' discarded.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

#Region "Construtores"
    ''' <summary>
    ''' Only code in this assembly can create an instance; the handle kept here is what every DAL
    ''' call in this class receives.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"
    Public Property DsRaizCaminhoArquivosEDI() As String
        Get
            Return _dsRaizCaminhoArquivosEDI
        End Get
        Set(value As String)
            ' VB's string <> treats Nothing and "" as equal, so replacing Nothing with
            ' String.Empty does not raise the change flag; all the string setters behave this way.
            If _dsRaizCaminhoArquivosEDI <> value Then
                _dsRaizCaminhoArquivosEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsRaizCaminhoHistoricoArquivosEDI() As String
        Get
            Return _dsRaizCaminhoHistoricoArquivosEDI
        End Get
        Set(value As String)
            If _dsRaizCaminhoHistoricoArquivosEDI <> value Then
                _dsRaizCaminhoHistoricoArquivosEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsDominioEmail() As String
        Get
            Return _dsDominioEmail
        End Get
        Set(value As String)
            If _dsDominioEmail <> value Then
                _dsDominioEmail = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdAdministradoraCartao() As Integer
        Get
            Return _idAdministradoraCartao
        End Get
        Set(value As Integer)
            ' The integer setters follow the same compare-then-flag rule, so assigning the current
            ' value again never counts as a change.
            If _idAdministradoraCartao <> value Then
                _idAdministradoraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmAdministradoraCartao() As String
        Get
            Return _nmAdministradoraCartao
        End Get
        Set(value As String)
            If _nmAdministradoraCartao <> value Then
                _nmAdministradoraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLeiauteImportacaoEDI() As Integer
        Get
            Return _noLeiauteImportacaoEDI
        End Get
        Set(value As Integer)
            If _noLeiauteImportacaoEDI <> value Then
                _noLeiauteImportacaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text, since the BP stores String.Empty here when the establishment code is NULL.
    ''' </summary>
    Public Property NoEstabelecimento() As String
        Get
            Return _noEstabelecimento
        End Get
        Set(value As String)
            If _noEstabelecimento <> value Then
                _noEstabelecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text, since the BP stores String.Empty here when the establishment id is NULL.
    ''' </summary>
    Public Property IdCliente() As String
        Get
            Return _idCliente
        End Get
        Set(value As String)
            If _idCliente <> value Then
                _idCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmApelido() As String
        Get
            Return _nmApelido
        End Get
        Set(value As String)
            If _nmApelido <> value Then
                _nmApelido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsComplementoCaminhoArquivosEDI() As String
        Get
            Return _dsComplementoCaminhoArquivosEDI
        End Get
        Set(value As String)
            If _dsComplementoCaminhoArquivosEDI <> value Then
                _dsComplementoCaminhoArquivosEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The stored version stamp read from No_CheckSum, not user data, so it never raises the
    ''' change flag. _validar compares it with the database.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            ' The edit mode decides in _salvar whether to insert or update, and in _validar
            ' whether the checksum is checked; it never raises the change flag.
            _noEdicaoObjeto = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' _alterar reads this to decide whether an update is sent at all.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Every later _salvar, _incluir, _alterar, _excluir and _validar passes the handle set here to
    ''' the DAL.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Amigáveis"
    Friend Sub _salvar()
        ' An explicit edit mode wins; only when it is neither Inclusao nor Alteracao does the
        ' record's existence in the database decide between update and insert.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
            Me._incluir()
        ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            Me._alterar()
        ElseIf FabricaDeDados.FabricarAdministradoraCartaoEDIDAL()._existe(BDados) Then
            Me._alterar()
        Else
            Me._incluir()
        End If
    End Sub

    ''' <summary>
    ''' Validation runs before the insert. The returned id is read after DAL._incluir, so it is
    ''' whatever value the property holds once the DAL returns.
    ''' </summary>
    Friend Function _incluir() As Integer
        Dim DAL As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL()
        Me._validar()
        DAL._incluir(BDados, Me)
        Return Me.IdAdministradoraCartao
    End Function

    ''' <summary>
    ''' Writes only when a field changed since the object was filled.
    ''' </summary>
    Friend Sub _alterar()
        Dim DAL As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL()
        ' Validation runs even when nothing changed, so a stale checksum throws even for an
        ' unmodified object.
        Me._validar()
        If Me.FoiAtualizado() Then
            DAL._alterar(BDados, Me)
        End If
    End Sub

    ''' <summary>
    ''' Deletion skips validation, and only BDados is passed to the DAL.
    ''' </summary>
    Friend Sub _excluir()
        Dim DAL As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL()
        DAL._excluir(BDados)
    End Sub
#End Region

#Region "Métodos Privados"
    Private Sub _validar()
        Dim dal As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL()
        Dim colecao As New List(Of ExceptionValidacaoVO)

        ' A different stored checksum means the record changed after this object was loaded.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao AndAlso dal._obterNoCheckSum(BDados) <> Me.NoCheckSum Then
            ' The error is attached to the IdAdministradoraCartao field even though the cause is
            ' the checksum.
            colecao.Add(New ExceptionValidacaoVO("IdAdministradoraCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
        End If

        ' Errors are collected so that a single exception carries all of them; in this method only
        ' the checksum rule can add one.
        If colecao.Count > 0 Then
            ' The message ends with the id, e.g. "Erro na validação da 5", and the list goes with
            ' the exception as its third argument.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdAdministradoraCartao.ToString), Nothing, colecao)
        End If
    End Sub
#End Region

End Class
