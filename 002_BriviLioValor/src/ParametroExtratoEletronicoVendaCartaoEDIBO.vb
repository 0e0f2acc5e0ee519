' Holds one row of electronic card-sales statement settings and moves it to and from the database
' through the DAL from FabricaDeDados, using the BancoDeDados in _BDados. The row is located by
' three values together: CdPessoaUsuaria, NmAdministradoraCartao and NmBandeira. _consultar,
' _existe, _excluir and the checksum lookup all receive these three. Data setters raise
' _icFoiAtualizado only on a real change, and _consultar clears it. _salvar chooses insert or
' update from NoEdicaoObjeto or an existence check; updates first compare NoCheckSum with the
' stored value and then write only if a fresh read differs from the object.
Imports BriviLio.Valor.Comum

Public Class ParametroExtratoEletronicoVendaCartaoEDIBO
    
    Private _conexao As Common.DbConnection 
    ''' <summary>
    ''' Compared and copied along with the data fields, but not part of the lookup key.
    ''' </summary>
    Private _cdBandeiraCartao As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dtInicioUtilizacao As Date
    ''' <summary>
    ''' Stored data flag. It marks the object changed and takes part in comparison, unlike
    ''' IcSincronizando, which only skips validation.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _nmAdministradoraCartao As String
    Private _nmBandeira As String
    ''' <summary>
    ''' Version value read with the row. For an update, _validar compares it with the stored value
    ''' for the three-value key.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Change flag. Nothing for a Boolean is False, so a new object starts unchanged. The setters
    ''' set it, _consultar clears it, and Limpar leaves it alone.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing 

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdBandeiraCartao As Integer
        Get
            Return _cdBandeiraCartao
        End Get

        Set(Value As Integer)
            If (Not _cdBandeiraCartao = Value) Then
                _cdBandeiraCartao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
 
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get

        Set(Value As Integer)
            If (Not _cdPessoaUsuaria = Value) Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
 
    Public Property DtInicioUtilizacao As Date
        Get
            Return _dtInicioUtilizacao
        End Get

        Set(Value As Date)
            If (_dtInicioUtilizacao <> Value) Then
                _dtInicioUtilizacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
 
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get

        Set(Value As Boolean)
            If (Not _icSincronizado = Value) Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
 
    ''' <summary>
    ''' First text part of the key. VB's &lt;&gt; treats Nothing and String.Empty as equal, so
    ''' switching between them does not mark the object changed.
    ''' </summary>
    Public Property NmAdministradoraCartao As String
        Get
            Return _nmAdministradoraCartao
        End Get

        Set(Value As String)
            If (_nmAdministradoraCartao <> Value) Then
                _nmAdministradoraCartao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
 
    ''' <summary>
    ''' Second text part of the key, needed by every lookup, delete and checksum call.
    ''' </summary>
    Public Property NmBandeira As String
        Get
            Return _nmBandeira
        End Get

        Set(Value As String)
            If (_nmBandeira <> Value) Then
                _nmBandeira = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
 
    ''' <summary>
    ''' This setter and the next two store the value without marking the object changed.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get

        Set(Value As Integer)
            _noCheckSum = Value
        End Set
    End Property
 
    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get

        Set(Value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property
 
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get

        Set(Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property
 
    Public ReadOnly Property BDados As BancoDeDados
        Get 
            Return _BDados
        End Get 
    End Property

    ''' <summary>
    ''' Resets the data fields, including the three key values, and the checksum. The change flag,
    ''' edit mode, sync flag and database context are kept.
    ''' </summary>
    Public Sub Limpar()
        _cdBandeiraCartao = 0
        _cdPessoaUsuaria = 0
        _dtInicioUtilizacao = Nothing
        _icSincronizado = False
        _nmAdministradoraCartao = String.Empty
        _nmBandeira = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


    ''' <summary>
    ''' Loads the row matching the three key values and maps DBNull to 0, False, an empty string or
    ''' Date.MinValue.
    ''' </summary>
    Friend Sub _consultar()
        ' Throws unless CdPessoaUsuaria is nonzero and NmAdministradoraCartao is non-empty, and
        ' also throws when NmBandeira is empty. For example, 5, "X", "" throws, while 5, "X", "Y"
        ' passes. A Nothing name counts as empty here.
        If Not (CdPessoaUsuaria <> 0 AndAlso NmAdministradoraCartao <> String.Empty) OrElse NmBandeira = String.Empty Then
            Throw New Exception("Erro na consulta da ParametroExtratoEletronicoVendaCartaoEDI, não foi informado o código para pesquisa")
        End If

        Dim parametroExtratoEletronicoVendaCartaoEDIDAL As IParametroExtratoEletronicoVendaCartaoEDIDAL
        parametroExtratoEletronicoVendaCartaoEDIDAL = FabricaDeDados.FabricarParametroExtratoEletronicoVendaCartaoEDIDAL()

        Dim dr As Common.DbDataReader = Nothing
        Try
            dr = parametroExtratoEletronicoVendaCartaoEDIDAL._consultar(BDados, CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira)

            ' Only the first row is read, and the key fields are overwritten with that row's
            ' values. With no row, the fields stay as they were but the flag below is still
            ' cleared.
            If (dr.Read()) Then
                If Not (dr("Cd_BandeiraCartao") Is DBNull.value) Then
                    CdBandeiraCartao = dr("Cd_BandeiraCartao")
                Else
                    CdBandeiraCartao = 0
                End If
                If Not (dr("Cd_PessoaUsuaria") Is DBNull.value) Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If Not (dr("Dt_InicioUtilizacao") Is DBNull.value) Then
                    DtInicioUtilizacao = dr("Dt_InicioUtilizacao")
                Else
                    DtInicioUtilizacao = Nothing
                End If
                If Not (dr("Ic_Sincronizado") Is DBNull.value) Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If Not (dr("Nm_AdministradoraCartao") Is DBNull.value) Then
                    NmAdministradoraCartao = dr("Nm_AdministradoraCartao")
                Else
                    NmAdministradoraCartao = String.Empty
                End If
                If Not (dr("Nm_Bandeira") Is DBNull.value) Then
                    NmBandeira = dr("Nm_Bandeira")
                Else
                    NmBandeira = String.Empty
                End If
                If Not (dr("No_CheckSum") Is DBNull.value) Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            ' Cleared because the setters above raise the flag for each field whose loaded value
            ' differs.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' INCLUSAO always inserts and ALTERACAO always updates. Any other mode asks the DAL whether
    ''' the three-value key exists. In that path _validar does no checksum check.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.INCLUSAO Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.ALTERACAO Then
                _alterar()
            Else
                Dim parametroExtratoEletronicoVendaCartaoEDIDAL As IParametroExtratoEletronicoVendaCartaoEDIDAL = FabricaDeDados.FabricarParametroExtratoEletronicoVendaCartaoEDIDAL()
                If parametroExtratoEletronicoVendaCartaoEDIDAL._existe(BDados, CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira) = True Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
 
    ''' <summary>
    ''' Validates, then passes the whole object to the DAL insert.
    ''' </summary>
    Friend Function _incluir() As Integer 
        Try
            Dim parametroExtratoEletronicoVendaCartaoEDIDAL As IParametroExtratoEletronicoVendaCartaoEDIDAL = FabricaDeDados.FabricarParametroExtratoEletronicoVendaCartaoEDIDAL()
            _validar()
            parametroExtratoEletronicoVendaCartaoEDIDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function 
 
    ''' <summary>
    ''' _validar runs first, so a checksum mismatch throws even when no field differs from the
    ''' database.
    ''' </summary>
    Friend Function _alterar() 
        Try
            _validar()
            Dim parametroExtratoEletronicoVendaCartaoEDIDAL As IParametroExtratoEletronicoVendaCartaoEDIDAL = FabricaDeDados.FabricarParametroExtratoEletronicoVendaCartaoEDIDAL()
            ' The write happens only when the freshly read copy differs in at least one compared
            ' field.
            If (_registroFoiAlterado()) Then
                parametroExtratoEletronicoVendaCartaoEDIDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function 
 
    ''' <summary>
    ''' Deletes by the three key values with no validation or checksum check.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim parametroExtratoEletronicoVendaCartaoEDIDAL As IParametroExtratoEletronicoVendaCartaoEDIDAL = FabricaDeDados.FabricarParametroExtratoEletronicoVendaCartaoEDIDAL()
            parametroExtratoEletronicoVendaCartaoEDIDAL._excluir(BDados, CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
 
    ''' <summary>
    ''' Copies this object, reloads the copy by the same three key values and compares the two. A
    ''' key that fails the guard in _consultar makes this throw. A missing row leaves the copy
    ''' unchanged, so the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim parametroExtratoEletronicoVendaCartaoEDIBO As ParametroExtratoEletronicoVendaCartaoEDIBO = _clonarObjeto()
        parametroExtratoEletronicoVendaCartaoEDIBO._consultar()
        Return (Not (_objetoEIgual(parametroExtratoEletronicoVendaCartaoEDIBO)))
    End Function 

    ''' <summary>
    ''' Copies the six data fields, including IcSincronizado, onto a new object with the same
    ''' BDados. The checksum, edit mode and sync flag are left out.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroExtratoEletronicoVendaCartaoEDIBO
        Dim parametroExtratoEletronicoVendaCartaoEDIBO As New ParametroExtratoEletronicoVendaCartaoEDIBO(BDados)

        With parametroExtratoEletronicoVendaCartaoEDIBO
            .CdBandeiraCartao = Me.CdBandeiraCartao
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtInicioUtilizacao = Me.DtInicioUtilizacao
            .IcSincronizado = Me.IcSincronizado
            .NmAdministradoraCartao = Me.NmAdministradoraCartao
            .NmBandeira = Me.NmBandeira
        End With
        Return (parametroExtratoEletronicoVendaCartaoEDIBO)
    End Function
 
    ''' <summary>
    ''' Returns False at the first of the six data fields that differs. The checksum is not
    ''' compared.
    ''' </summary>
    Friend Function _objetoEIgual(ParametroExtratoEletronicoVendaCartaoEDIBO As ParametroExtratoEletronicoVendaCartaoEDIBO) As Boolean
        With parametroExtratoEletronicoVendaCartaoEDIBO
            If (.CdBandeiraCartao <> Me.CdBandeiraCartao) Then
                Return False
            End If
            If (.CdPessoaUsuaria <> Me.CdPessoaUsuaria) Then
                Return False
            End If
            If (.DtInicioUtilizacao <> Me.DtInicioUtilizacao) Then
                Return False
            End If
            If (.IcSincronizado <> Me.IcSincronizado) Then
                Return False
            End If
            If (.NmAdministradoraCartao <> Me.NmAdministradoraCartao) Then
                Return False
            End If
            If (.NmBandeira <> Me.NmBandeira) Then
                Return False
            End If

        End With
        Return True
    End Function

    Private Function _consultarIdentificadorParametroExtratoEletronicoVendaCartaoEDI(ByRef dal As IParametroExtratoEletronicoVendaCartaoEDIDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Optimistic concurrency check for ALTERACAO. The stored checksum for the key must equal the
    ''' loaded NoCheckSum. For example, 3 loaded against 4 stored adds one ExceptionValidacaoVO and
    ''' throws.
    ''' </summary>
    Private Sub _validar()
        Dim parametroExtratoEletronicoVendaCartaoEDIDAL As IParametroExtratoEletronicoVendaCartaoEDIDAL = FabricaDeDados.FabricarParametroExtratoEletronicoVendaCartaoEDIDAL()
        Dim listaValidacao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)()
        Dim existeErro As Boolean = False
        ' Returns before the checksum query when syncing.
        If IcSincronizando Then Return

        If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.ALTERACAO) Then
            If (parametroExtratoEletronicoVendaCartaoEDIDAL._obterNoCheckSum(BDados, CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira) <> NoCheckSum) Then
                listaValidacao.Add(New ExceptionValidacaoVO("CdParametroExtratoEletronicoVendaCartaoEDI", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        If (existeErro) Then
            ' The exception message carries CdPessoaUsuaria, and the list holds the single
            ' checksum entry.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString()), Nothing, listaValidacao)
        End If
    End Sub


End Class
