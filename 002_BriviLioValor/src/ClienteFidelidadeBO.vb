' Holds one client record (person data, tax document, address codes and names, client group,
' encrypted password, image, checksum) and loads and saves it through the IClienteFidelidadeDAL
' returned by FabricaDeDados. Public setters raise an internal "changed" flag whenever a value
' differs; _consultar fills the fields from the reader for CdClienteFidelidade and then clears
' that flag. _salvar picks _incluir or _alterar from NoEdicaoObjeto, or asks the DAL whether the
' key exists when the mode is neither. Both write paths run _validar, which gathers every failed
' rule into one ErroValidacaoException, and _alterar writes only when a freshly reloaded copy
' differs from the current values. The BancoDeDados given to the constructor or DefinirBDados is
' passed to every DAL call.
Imports BriviLio.Valor.Comum

Public Class ClienteFidelidadeBO

#Region "Atributos Privados"
    Private _conexao As Data.Common.DbConnection

    ''' <summary>
    ''' Record key; 0 (the Integer value of Nothing) means "not set", which makes _consultar throw
    ''' and _incluir ask the DAL for a new identifier.
    ''' </summary>
    Private _cdClienteFidelidade As Integer
    Private _cdGrupoCliente As Integer
    Private _dsCriptoSenha As String
    Private _dsEmail As String
    Private _icSincronizado As Boolean
    Private _nmPessoa As String
    Private _cdPessoa As String
    Private _cdCgcCpf As String
    Private _cdIEstRg As String
    Private _dtfundNasc As String
    Private _cdTelefone As String
    Private _cdTipoLogradouro As String
    Private _nmTipoLogradouro As String
    Private _nmLogradouro As String
    Private _noImovel As String
    Private _dsComplemento As String
    Private _cdEp As String
    Private _cdCidade As String
    Private _nmCidade As String
    Private _cdUF As String
    Private _dsSiglaUF As String
    Private _cdBairro As String
    Private _nmBairro As String
    Private _noTipoPessoa As String
    Private _nmGrupoCliente As String

    ''' <summary>
    ''' Image bytes; change detection and equality on this field compare the array reference, not
    ''' its contents.
    ''' </summary>
    Private _imClienteFidelidade As Byte()
    ''' <summary>
    ''' Kept apart from the tracked fields: its setter never raises the changed flag, and it is only
    ''' compared against the database value in _validar.
    ''' </summary>
    Private _noCheckSum As Integer
#End Region

#Region "Construtores"

    ''' <summary>
    ''' Stores the database context in _BDados, the backing field of the read-only auto-property
    ''' BDados; every DAL call in this class receives that value.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Every tracked property follows this pattern: the field and the changed flag are written only
    ''' when the new value differs, so assigning an equal value leaves FoiAtualizado unchanged.
    ''' </summary>
    Public Property CdClienteFidelidade As Integer
        Get
            Return _cdClienteFidelidade
        End Get
        Set(ByVal value As Integer)
            If _cdClienteFidelidade <> value Then
                _cdClienteFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdGrupoCliente As Integer
        Get
            Return _cdGrupoCliente
        End Get
        Set(ByVal value As Integer)
            If _cdGrupoCliente <> value Then
                _cdGrupoCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsCriptoSenha As String
        Get
            Return _dsCriptoSenha
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so replacing Nothing
            ' with "" (or the reverse) does not count as a change.
            If _dsCriptoSenha <> value Then
                _dsCriptoSenha = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsEmail As String
        Get
            Return _dsEmail
        End Get
        Set(ByVal value As String)
            If _dsEmail <> value Then
                _dsEmail = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NmPessoa As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal value As String)
            If _nmPessoa <> value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoa As String
        Get
            Return _cdPessoa
        End Get
        Set(ByVal value As String)
            If _cdPessoa <> value Then
                _cdPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCgcCpf As String
        Get
            Return _cdCgcCpf
        End Get
        Set(ByVal value As String)
            If _cdCgcCpf <> value Then
                _cdCgcCpf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdIEstRg As String
        Get
            Return _cdIEstRg
        End Get
        Set(ByVal value As String)
            If _cdIEstRg <> value Then
                _cdIEstRg = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtfundNasc As String
        Get
            Return _dtfundNasc
        End Get
        Set(ByVal value As String)
            If _dtfundNasc <> value Then
                _dtfundNasc = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property CdTelefone As String
        Get
            Return _cdTelefone
        End Get
        Set(ByVal value As String)
            If _cdTelefone <> value Then
                _cdTelefone = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoLogradouro As String
        Get
            Return _cdTipoLogradouro
        End Get
        Set(ByVal value As String)
            If _cdTipoLogradouro <> value Then
                _cdTipoLogradouro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NmTipoLogradouro As String
        Get
            Return _nmTipoLogradouro
        End Get
        Set(ByVal value As String)
            If _nmTipoLogradouro <> value Then
                _nmTipoLogradouro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NmLogradouro As String
        Get
            Return _nmLogradouro
        End Get
        Set(ByVal value As String)
            If _nmLogradouro <> value Then
                _nmLogradouro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoImovel As String
        Get
            Return _noImovel
        End Get
        Set(ByVal value As String)
            If _noImovel <> value Then
                _noImovel = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsComplemento As String
        Get
            Return _dsComplemento
        End Get
        Set(ByVal value As String)
            If _dsComplemento <> value Then
                _dsComplemento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdEp As String
        Get
            Return _cdEp
        End Get
        Set(ByVal value As String)
            If _cdEp <> value Then
                _cdEp = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCidade As String
        Get
            Return _cdCidade
        End Get
        Set(ByVal value As String)
            If _cdCidade <> value Then
                _cdCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCidade As String
        Get
            Return _nmCidade
        End Get
        Set(ByVal value As String)
            If _nmCidade <> value Then
                _nmCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUF As String
        Get
            Return _cdUF
        End Get
        Set(ByVal value As String)
            If _cdUF <> value Then
                _cdUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSiglaUF As String
        Get
            Return _dsSiglaUF
        End Get
        Set(ByVal value As String)
            If _dsSiglaUF <> value Then
                _dsSiglaUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBairro As String
        Get
            Return _cdBairro
        End Get
        Set(ByVal value As String)
            If _cdBairro <> value Then
                _cdBairro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmBairro As String
        Get
            Return _nmBairro
        End Get
        Set(ByVal value As String)
            If _nmBairro <> value Then
                _nmBairro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoPessoa As String
        Get
            Return _noTipoPessoa
        End Get
        Set(ByVal value As String)
            If _noTipoPessoa <> value Then
                _noTipoPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmGrupoCliente As String
        Get
            Return _nmGrupoCliente
        End Get
        Set(ByVal value As String)
            If _nmGrupoCliente <> value Then
                _nmGrupoCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property ImClienteFidelidade As Byte()
        Get
            Return _imClienteFidelidade
        End Get
        Set(ByVal value As Byte())
            ' Reference test: assigning a different array with identical bytes still sets the
            ' changed flag, while reassigning the same array does not.
            If Not _imClienteFidelidade Is value Then
                _imClienteFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

#End Region

#Region "Propriedades de uso interno do objeto"

    ''' <summary>
    ''' Loaded by _consultar and checked against the stored checksum in _validar when NoEdicaoObjeto
    ''' is Alteracao, so a caller editing a stale copy is refused.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Drives _salvar: Inclusao forces an insert, Alteracao forces an update with the checksum
    ''' check, and any other value lets the DAL decide by key existence.
    ''' </summary>
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao

    ''' <summary>
    ''' When True, _validar returns at once and _incluir skips creating or updating the person row.
    ''' </summary>
    Public Property IcSincronizando As Boolean

    Public ReadOnly Property BDados As BancoDeDados
#End Region

#Region "Metodos"

    ''' <summary>
    ''' Resets the data fields straight through the backing fields, so the changed flag,
    ''' NoEdicaoObjeto, IcSincronizando and BDados keep their values; Nothing becomes 0 for the
    ''' Integers and False for the Boolean.
    ''' </summary>
    Public Sub Limpar()
        _cdClienteFidelidade = Nothing
        _cdGrupoCliente = Nothing
        _dsCriptoSenha = String.Empty
        _dsEmail = String.Empty
        _icSincronizado = Nothing
        _nmPessoa = String.Empty
        _cdPessoa = String.Empty
        _cdCgcCpf = String.Empty
        _cdIEstRg = String.Empty
        _dtfundNasc = String.Empty
        _cdTelefone = String.Empty
        _cdTipoLogradouro = String.Empty
        _nmTipoLogradouro = String.Empty
        _nmLogradouro = String.Empty
        _noImovel = String.Empty
        _dsComplemento = String.Empty
        _cdEp = String.Empty
        _cdCidade = String.Empty
        _nmCidade = String.Empty
        _cdUF = String.Empty
        _dsSiglaUF = String.Empty
        _cdBairro = String.Empty
        _nmBairro = String.Empty
        _noTipoPessoa = String.Empty
        _nmGrupoCliente = String.Empty
        _imClienteFidelidade = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Set by the property setters and cleared only at the end of _consultar; FoiAtualizado exposes
    ''' it.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False

    Public Function FoiAtualizado() As Boolean
        FoiAtualizado = _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the context used by later DAL calls; the record's values and changed flag are left
    ''' as they are.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Metodos de Acesso a dados"

    ''' <summary>
    ''' Loads this instance from the database by its own key. The key must be set beforehand,
    ''' because an Integer compared with Nothing is compared with 0.
    ''' </summary>
    Friend Sub _consultar()
        If CdClienteFidelidade = Nothing Then
            Throw New Exception("Erro na consulta da ClienteFidelidade, não foi informado o código para pesquisa")
        End If

        Dim ClienteFidelidadeDAL As IClienteFidelidadeDAL = FabricaDeDados.FabricarClienteFidelidadeDAL()

        Dim RS As Data.Common.DbDataReader = Nothing

        Try
            ' Only the key is used as a filter here; the remaining arguments are passed as 0 and
            ' empty strings.
            RS = ClienteFidelidadeDAL._consultar(BDados, CdClienteFidelidade, 0, "", "", "")
            ' Only the first row is read; if no row is returned, every field keeps its previous
            ' value.
            If RS.Read() Then
                ' Each column is assigned through its property, so a DBNull becomes 0, False,
                ' String.Empty or Nothing depending on the field type, and the changed flag is
                ' raised along the way.
                If RS("Cd_ClienteFidelidade") Is DBNull.Value = False Then _
                CdClienteFidelidade = CType(RS("Cd_ClienteFidelidade"), Integer) Else CdClienteFidelidade = Nothing
                If RS("Cd_GrupoCliente") Is DBNull.Value = False Then _
                CdGrupoCliente = CType(RS("Cd_GrupoCliente"), Integer) Else CdGrupoCliente = Nothing
                If RS("Ds_CriptoSenha") Is DBNull.Value = False Then _
                DsCriptoSenha = CType(RS("Ds_CriptoSenha"), String) Else DsCriptoSenha = String.Empty
                If RS("Ds_Email") Is DBNull.Value = False Then _
                DsEmail = CType(RS("Ds_Email"), String) Else DsEmail = String.Empty
                If RS("Ic_Sincronizado") Is DBNull.Value = False Then _
                IcSincronizado = CType(RS("Ic_Sincronizado"), Boolean) Else IcSincronizado = Nothing
                If RS("Nm_Pessoa") Is DBNull.Value = False Then _
                NmPessoa = CType(RS("Nm_Pessoa"), String) Else NmPessoa = String.Empty
                If RS("Cd_Pessoa") Is DBNull.Value = False Then _
                CdPessoa = CType(RS("Cd_Pessoa"), String) Else CdPessoa = String.Empty
                If RS("Cd_CgcCpf") Is DBNull.Value = False Then _
                CdCgcCpf = CType(RS("Cd_CgcCpf"), String) Else CdCgcCpf = String.Empty
                If RS("Cd_IEstRg") Is DBNull.Value = False Then _
                CdIEstRg = CType(RS("Cd_IEstRg"), String) Else CdIEstRg = String.Empty
                If RS("Dt_fundNasc") Is DBNull.Value = False Then _
               DtfundNasc = CType(RS("Dt_fundNasc"), String) Else DtfundNasc = String.Empty
                If RS("Cd_Telefone") Is DBNull.Value = False Then _
               CdTelefone = CType(RS("Cd_Telefone"), String) Else CdTelefone = String.Empty
                If RS("Cd_TipoLogradouro") Is DBNull.Value = False Then _
               CdTipoLogradouro = CType(RS("Cd_TipoLogradouro"), String) Else CdTipoLogradouro = String.Empty
                If RS("Nm_TipoLogradouro") Is DBNull.Value = False Then _
               NmTipoLogradouro = CType(RS("Nm_TipoLogradouro"), String) Else NmTipoLogradouro = String.Empty
                If RS("Nm_Logradouro") Is DBNull.Value = False Then _
               NmLogradouro = CType(RS("Nm_Logradouro"), String) Else NmLogradouro = String.Empty
                If RS("No_Imovel") Is DBNull.Value = False Then _
               NoImovel = CType(RS("No_Imovel"), String) Else NoImovel = String.Empty
                If RS("Ds_Complemento") Is DBNull.Value = False Then _
               DsComplemento = CType(RS("Ds_Complemento"), String) Else DsComplemento = String.Empty
                If RS("Cd_Ep") Is DBNull.Value = False Then _
               CdEp = CType(RS("Cd_Ep"), String) Else CdEp = String.Empty
                If RS("Cd_Cidade") Is DBNull.Value = False Then _
               CdCidade = CType(RS("Cd_Cidade"), String) Else CdCidade = String.Empty
                If RS("Nm_Cidade") Is DBNull.Value = False Then _
               NmCidade = CType(RS("Nm_Cidade"), String) Else NmCidade = String.Empty
                If RS("Cd_UF") Is DBNull.Value = False Then _
               CdUF = CType(RS("Cd_UF"), String) Else CdUF = String.Empty
                If RS("Ds_SiglaUF") Is DBNull.Value = False Then _
               DsSiglaUF = CType(RS("Ds_SiglaUF"), String) Else DsSiglaUF = String.Empty
                If RS("Cd_Bairro") Is DBNull.Value = False Then _
               CdBairro = CType(RS("Cd_Bairro"), String) Else CdBairro = String.Empty
                If RS("Nm_Bairro") Is DBNull.Value = False Then _
               NmBairro = CType(RS("Nm_Bairro"), String) Else NmBairro = String.Empty
                If RS("No_TipoPessoa") Is DBNull.Value = False Then _
               NoTipoPessoa = CType(RS("No_TipoPessoa"), String) Else NoTipoPessoa = String.Empty
                If RS("Nm_GrupoCliente") Is DBNull.Value = False Then _
               NmGrupoCliente = CType(RS("Nm_GrupoCliente"), String) Else NmGrupoCliente = String.Empty

                If RS("Im_ClienteFidelidade") Is DBNull.Value = False Then _
                ImClienteFidelidade = CType(RS("Im_ClienteFidelidade"), Byte()) Else ImClienteFidelidade = Nothing

                If RS("No_CheckSum") Is DBNull.Value = False Then _
                NoCheckSum = CType(RS("No_CheckSum"), Integer) Else NoCheckSum = Nothing
            End If
            ' Runs whether or not a row was found, so right after loading the object reports no
            ' changes even though the setters above raised the flag.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on error alike, so the connection in BDados is
            ' free for the next command.
            If Not RS Is Nothing Then RS.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for persisting; every branch ends in _incluir or _alterar, and exceptions from
    ''' them propagate to the caller.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                ' Neither mode is set, so the row's existence decides: with an existing key this
                ' becomes an update without the checksum check, because _validar only checks it in
                ' Alteracao mode.
                Dim ClienteFidelidadeDAL As IClienteFidelidadeDAL = FabricaDeDados.FabricarClienteFidelidadeDAL()
                If ClienteFidelidadeDAL._existe(BDados, CdClienteFidelidade) Then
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
    ''' Inserts the person (unless synchronizing) and then the client row through the DAL, in that
    ''' order.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim ClienteFidelidadeDAL As IClienteFidelidadeDAL = FabricaDeDados.FabricarClienteFidelidadeDAL()

            ' A key of 0 gets a fresh identifier from the DAL before validation, because _validar
            ' rejects a zero key.
            If CdClienteFidelidade = Nothing Then
                CdClienteFidelidade = _consultarIdentificadorClienteFidelidade(ClienteFidelidadeDAL)
            End If

            ' Runs after the key is assigned; any failed rule throws before anything is written.
            _validar()

            If Not Me.IcSincronizando Then
                ' CdPessoa is text compared as a number. An empty value or "0" means no person
                ' exists yet, so a new person row is inserted. Otherwise the person is updated if it
                ' exists and inserted if it does not.
                If String.IsNullOrEmpty(Me.CdPessoa) OrElse Me.CdPessoa = 0 Then
                    ClienteFidelidadeDAL._incluirPessoa(BDados, Me)
                Else
                    If ClienteFidelidadeDAL._existePessoa(BDados, Me.CdPessoa) Then
                        ClienteFidelidadeDAL._alterarPessoa(BDados, Me)
                    Else
                        ClienteFidelidadeDAL._incluirPessoa(BDados, Me)
                    End If
                End If
            End If

            ' The client row is inserted last, after the person row has been created or updated.
            ClienteFidelidadeDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Updates an existing record; validation runs first, then the database is touched only when
    ''' the stored row differs from this instance.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()

            Dim ClienteFidelidadeDAL As IClienteFidelidadeDAL = FabricaDeDados.FabricarClienteFidelidadeDAL()

            ' If nothing differs, neither the person nor the client row is written, even when the
            ' changed flag is set.
            If _registroFoiAlterado() Then
                ClienteFidelidadeDAL._alterarPessoa(BDados, Me)
                ClienteFidelidadeDAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by key only; no validation or existence check is done here.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim ClienteFidelidadeDAL As IClienteFidelidadeDAL = FabricaDeDados.FabricarClienteFidelidadeDAL()

            ClienteFidelidadeDAL._excluir(BDados, CdClienteFidelidade)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a copy with the same context, reloads that copy from the database and compares it
    ''' with this instance; True means the stored row differs.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The copy only needs the key and BDados, since _consultar overwrites its fields with the
        ' stored values when a row exists.
        Dim ClienteFidelidadeBOTemp As ClienteFidelidadeBO = _clonarObjeto()
        ' If no row matches the key, the copy keeps the values copied from this instance, the
        ' comparison finds them equal and _alterar writes nothing.
        ClienteFidelidadeBOTemp._consultar()
        Return Not _objetoEIgual(ClienteFidelidadeBOTemp)
    End Function

    ''' <summary>
    ''' The copy receives values through its setters, so its changed flag ends up True. The lookup
    ''' names (NmTipoLogradouro, NmCidade, DsSiglaUF, NmBairro, NoTipoPessoa, NmGrupoCliente) and
    ''' NoCheckSum are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ClienteFidelidadeBO
        Dim objRetorno As New ClienteFidelidadeBO(BDados)
        With objRetorno
            .CdClienteFidelidade = CdClienteFidelidade
            .CdGrupoCliente = CdGrupoCliente
            .DsCriptoSenha = DsCriptoSenha
            .DsEmail = DsEmail
            .IcSincronizado = IcSincronizado
            .NmPessoa = NmPessoa
            .CdPessoa = CdPessoa
            .CdCgcCpf = CdCgcCpf
            .CdIEstRg = CdIEstRg
            .DtfundNasc = DtfundNasc
            .CdTelefone = CdTelefone
            .CdTipoLogradouro = CdTipoLogradouro
            .NmLogradouro = NmLogradouro
            .NoImovel = NoImovel
            .DsComplemento = DsComplemento
            .CdEp = CdEp
            .CdCidade = CdCidade
            .CdUF = CdUF
            .CdBairro = CdBairro
            .ImClienteFidelidade = ImClienteFidelidade
        End With

        Return objRetorno
    End Function

    ''' <summary>
    ''' Compares the editable codes, texts, flag and image of the given instance with this one. The
    ''' lookup names and NoCheckSum are not compared, so differences only in those fields do not
    ''' count as a change.
    ''' </summary>
    Friend Function _objetoEIgual(ClienteFidelidadeBO As ClienteFidelidadeBO) As Boolean
        With ClienteFidelidadeBO
            If .CdClienteFidelidade <> CdClienteFidelidade Then Return False
            If .CdGrupoCliente <> CdGrupoCliente Then Return False
            If .DsCriptoSenha <> DsCriptoSenha Then Return False
            If .DsEmail <> DsEmail Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False

            ' Reference comparison: the images count as equal only when both refer to the same
            ' array or both are Nothing.
            If Not .ImClienteFidelidade Is ImClienteFidelidade Then Return False
            If .NmPessoa <> NmPessoa Then Return False
            If .CdPessoa <> CdPessoa Then Return False

            If .CdCgcCpf <> CdCgcCpf Then Return False
            If .CdIEstRg <> CdIEstRg Then Return False
            If .DtfundNasc <> DtfundNasc Then Return False
            If .CdTelefone <> CdTelefone Then Return False
            If .CdTipoLogradouro <> CdTipoLogradouro Then Return False
            If .NmLogradouro <> NmLogradouro Then Return False
            If .NoImovel <> NoImovel Then Return False
            If .DsComplemento <> DsComplemento Then Return False
            If .CdEp <> CdEp Then Return False
            If .CdCidade <> CdCidade Then Return False
            If .CdUF <> CdUF Then Return False
            If .CdBairro <> CdBairro Then Return False
        End With

        Return True
    End Function

    ''' <summary>
    ''' Delegates to the DAL to obtain the next record key; used by _incluir only when the key is 0.
    ''' </summary>
    Private Function _consultarIdentificadorClienteFidelidade(ByRef dal As IClienteFidelidadeDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Checks every rule before throwing, so the caller receives the full list of failed fields in
    ''' one ErroValidacaoException rather than only the first failure.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IClienteFidelidadeDAL = FabricaDeDados.FabricarClienteFidelidadeDAL()
        Dim listaExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim erroValidacao As Boolean = False

        ' During synchronization no rule is applied, including the required fields and the
        ' checksum.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' Optimistic concurrency: the checksum loaded by _consultar must still match the database,
        ' e.g. loaded 7 while the stored value is now 8 adds an error, and the write is blocked.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            Dim NoCheckSumDB As Integer = dal._obterNoCheckSum(BDados, CdClienteFidelidade)
            If NoCheckSumDB <> NoCheckSum Then
                listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdClienteFidelidade",
                                                                     "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))

                erroValidacao = True
            End If
        End If

        ' Reached only after _incluir has assigned a key, so in practice this catches updates with
        ' a zero key.
        If CdClienteFidelidade = Nothing Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdClienteFidelidade",
                                                                 "Obrigatório"))
            erroValidacao = True
        End If

        ' The name is reported under the field key "NmClienteFidelidade"; Nothing also matches
        ' String.Empty under VB string comparison.
        If NmPessoa = String.Empty Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NmClienteFidelidade",
                                                                   "Obrigatório"))
            erroValidacao = True
        End If

        ' A masked entry with no digits equals this literal and is reported as missing; any other
        ' text, String.Empty included, goes to the CPF validator.
        If CdCgcCpf = "   .   .   -" Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdCgcCpf",
                                                                   "Obrigatório"))
            erroValidacao = True
        Else
            ' Only CPF validation is applied to this field; a failure adds "CPF Inválido" instead
            ' of "Obrigatório".
            If Not Validador.CPF.Validar(CdCgcCpf) Then
                listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdCgcCpf",
                                                                       "CPF Inválido"))
                erroValidacao = True
            End If
        End If

        ' For a String, comparing with Nothing is the same as comparing with "", so both an unset
        ' and an empty date are reported as missing.
        If DtfundNasc = Nothing Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("DtFundNasc",
                                                                   "Obrigatório"))
            erroValidacao = True
        End If

        ' Code fields are strings compared as numbers, so an empty value or "0" counts as not
        ' filled. The same rule applies to the checks below.
        If String.IsNullOrEmpty(CdUF) OrElse CdUF = 0 Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdUf",
                                                                   "Obrigatório"))
            erroValidacao = True
        End If

        If String.IsNullOrEmpty(CdCidade) OrElse CdCidade = 0 Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdCidade",
                                                                   "Obrigatório"))
            erroValidacao = True
        End If

        If String.IsNullOrEmpty(CdTipoLogradouro) OrElse CdTipoLogradouro = 0 Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdTipoLogradouro",
                                                                   "Obrigatório"))
            erroValidacao = True
        End If


        ' Street name is checked as text, unlike the numeric-code fields around it, so "0" is
        ' accepted here.
        If NmLogradouro = String.Empty Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NmLogradouro",
                                                                   "Obrigatório"))
            erroValidacao = True
        End If

        ' The field must hold numeric text; a value such as "12A" makes the comparison with 0
        ' raise InvalidCastException before any validation entry is added.
        If String.IsNullOrEmpty(NoImovel) OrElse NoImovel = 0 Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoImovel",
                                                                   "Obrigatório"))
            erroValidacao = True
        End If

        If String.IsNullOrEmpty(CdBairro) OrElse CdBairro = 0 Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdBairro",
                                                                   "Obrigatório"))
            erroValidacao = True
        End If

        If String.IsNullOrEmpty(CdEp) OrElse CdEp = 0 Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdEp",
                                                                   "Obrigatório"))
            erroValidacao = True
        End If

        ' CdGrupoCliente is an Integer, so this reports the group as missing when it is 0.
        If CdGrupoCliente = Nothing Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdGrupoCliente",
                                                                   "Obrigatório"))
            erroValidacao = True
        End If

        ' Only presence is checked; the content of the password text is not inspected.
        If DsCriptoSenha = String.Empty Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("DsCriptoSenha",
                                                                   "Obrigatório"))
            erroValidacao = True
        End If


        ' One exception carries all collected entries, with the record key in its message, e.g.
        ' "Erro na validação da 15".
        If erroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdClienteFidelidade.ToString),
                                             Nothing,
                                             listaExceptionValidacaoVO)
        End If

    End Sub

    ''' <summary>
    ''' Looks up a record key from an identifier string using the context passed in, not the
    ''' instance's BDados, and returns the DAL's result unchanged.
    ''' </summary>
    Friend Function _obterClienteFidelidade(ByRef BDados As BancoDeDados,
                                          DsIdentificadorRfidCliente As String) As Integer
        ' Nothing also matches String.Empty here, so both are rejected before the DAL is called.
        If DsIdentificadorRfidCliente = String.Empty Then
            Throw New Exception("Erro ao obter o clienteFidelidade, não foi DsIdentificadorRfidCliente para pesquisa")
        End If

        Dim clienteFidelidadeDAL As IClienteFidelidadeDAL = FabricaDeDados.FabricarClienteFidelidadeDAL()

        Return clienteFidelidadeDAL._obterClienteFidelidade(BDados, DsIdentificadorRfidCliente)

    End Function

#End Region

End Class
