' Holds one person-history record in memory and moves it to and from the database through an
' IHistoricoPessoaDAL built by FabricaDeDados. Every DAL call receives the BancoDeDados object
' given to the constructor or to DefinirBDados. The data property setters share a changed flag and
' raise it only when the new value differs, and _consultar fills the properties from the DAL
' reader and then clears that flag. _salvar chooses insert or update from NoEdicaoObjeto, and asks
' the DAL whether the record exists when the mode is neither. Inserts and updates both pass
' through _validar, and an update is written only when _registroFoiAlterado finds that a reloaded
' copy differs from this object.
Imports BriviLio.Valor.Comum

Public Class HistoricoPessoaBO
#Region "Campos Privados"
    ''' <summary>
    ''' Backing fields, one for each column read in _consultar; normally they change only through
    ''' their property setters, but Limpar writes them directly.
    ''' </summary>
    Private _cdBairro As Integer
    Private _cdBairroCob As Integer
    Private _cdCgcCpf As String
    Private _cdCidade As Integer
    Private _cdCidadeCob As Integer
    Private _cdEp As String
    Private _cdEpCob As String
    Private _cdIEstRg As String
    Private _cdIMunicipal As String
    Private _cdPessoa As Integer
    Private _cdTelefone As String
    Private _cdTipoLogradouro As Integer
    Private _cdUF As Integer
    Private _cdUfCob As Integer
    Private _dsComplemento As String
    Private _dsComplementoCob As String
    Private _dtAlteracao As DateTime
    Private _dtFundNasc As DateTime
    Private _dtInclusao As DateTime
    Private _flIssRetido As Boolean
    Private _icSincronizado As Boolean
    Private _nmFantasia As String
    Private _nmFiliacao As String
    Private _nmLogradouro As String
    Private _noImovel As Integer
    Private _noImovelCob As Integer
    Private _noTipoPessoa As Byte
	Private _nmPessoa As String
	Private _nmBairro As String
	Private _nmBairroCob As String
	Private _dsSiglaUF As String
	Private _dsSiglaUFCod As String
	Private _nmCidade As String
	Private _nmCidadeCob As String
    ''' <summary>
    ''' Checksum of the row as last loaded; before an Alterar save, _validar compares it with the
    ''' value stored in the database.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Requested edit mode; _salvar and _validar branch on it, and neither Limpar nor _consultar
    ''' resets it.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check, so the checksum comparison is skipped.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database object passed to every DAL call; a copy made by _clonarObjeto shares the same
    ''' instance.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Changed flag shared by all data setters: set True by the first assignment that differs,
    ''' cleared only at the end of _consultar, and read through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

#Region "Construtor"
    ''' <summary>
    ''' Friend, so only code in the same assembly can create instances; the database object can be
    ''' replaced later with DefinirBDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"
    Public Property CdBairro As Integer
        Get
            Return _cdBairro
        End Get
        Set(value As Integer)
            ' An equal value leaves the flag untouched, so reassigning the loaded value does not
            ' mark the record as changed; every data property below follows this compare-then-flag
            ' pattern.
            If _cdBairro <> value Then
                _cdBairro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBairroCob As Integer
        Get
            Return _cdBairroCob
        End Get
        Set(value As Integer)
            If _cdBairroCob <> value Then
                _cdBairroCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCgcCpf As String
        Get
            Return _cdCgcCpf
        End Get
        Set(value As String)
            ' The Visual Basic string <> treats Nothing and an empty string as equal, so assigning
            ' String.Empty to a field that is still Nothing does not raise the flag.
            If _cdCgcCpf <> value Then
                _cdCgcCpf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCidade As Integer
        Get
            Return _cdCidade
        End Get
        Set(value As Integer)
            If _cdCidade <> value Then
                _cdCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCidadeCob As Integer
        Get
            Return _cdCidadeCob
        End Get
        Set(value As Integer)
            If _cdCidadeCob <> value Then
                _cdCidadeCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdEp As String
        Get
            Return _cdEp
        End Get
        Set(value As String)
            If _cdEp <> value Then
                _cdEp = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdEpCob As String
        Get
            Return _cdEpCob
        End Get
        Set(value As String)
            If _cdEpCob <> value Then
                _cdEpCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdIEstRg As String
        Get
            Return _cdIEstRg
        End Get
        Set(value As String)
            If _cdIEstRg <> value Then
                _cdIEstRg = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdIMunicipal As String
        Get
            Return _cdIMunicipal
        End Get
        Set(value As String)
            If _cdIMunicipal <> value Then
                _cdIMunicipal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoa As Integer
        Get
            Return _cdPessoa
        End Get
        Set(value As Integer)
            If _cdPessoa <> value Then
                _cdPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTelefone As String
        Get
            Return _cdTelefone
        End Get
        Set(value As String)
            If _cdTelefone <> value Then
                _cdTelefone = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoLogradouro As Integer
        Get
            Return _cdTipoLogradouro
        End Get
        Set(value As Integer)
            If _cdTipoLogradouro <> value Then
                _cdTipoLogradouro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUF As Integer
        Get
            Return _cdUF
        End Get
        Set(value As Integer)
            If _cdUF <> value Then
                _cdUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUfCob As Integer
        Get
            Return _cdUfCob
        End Get
        Set(value As Integer)
            If _cdUfCob <> value Then
                _cdUfCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsComplemento As String
        Get
            Return _dsComplemento
        End Get
        Set(value As String)
            If _dsComplemento <> value Then
                _dsComplemento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsComplementoCob As String
        Get
            Return _dsComplementoCob
        End Get
        Set(value As String)
            If _dsComplementoCob <> value Then
                _dsComplementoCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Date inequality compares ticks, so a value that differs only by a fraction of a second still
    ''' counts as a change.
    ''' </summary>
    Public Property DtAlteracao As Date
        Get
            Return _dtAlteracao
        End Get
        Set(value As Date)
            If _dtAlteracao <> value Then
                _dtAlteracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtFundNasc As Date
        Get
            Return _dtFundNasc
        End Get
        Set(value As Date)
            If _dtFundNasc <> value Then
                _dtFundNasc = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtInclusao As Date
        Get
            Return _dtInclusao
        End Get
        Set(value As Date)
            If _dtInclusao <> value Then
                _dtInclusao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlIssRetido As Boolean
        Get
            Return _flIssRetido
        End Get
        Set(value As Boolean)
            If _flIssRetido <> value Then
                _flIssRetido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFantasia As String
        Get
            Return _nmFantasia
        End Get
        Set(value As String)
            If _nmFantasia <> value Then
                _nmFantasia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFiliacao As String
        Get
            Return _nmFiliacao
        End Get
        Set(value As String)
            If _nmFiliacao <> value Then
                _nmFiliacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmLogradouro As String
        Get
            Return _nmLogradouro
        End Get
        Set(value As String)
            If _nmLogradouro <> value Then
                _nmLogradouro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoImovel As Integer
        Get
            Return _noImovel
        End Get
        Set(value As Integer)
            If _noImovel <> value Then
                _noImovel = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoImovelCob As Integer
        Get
            Return _noImovelCob
        End Get
        Set(value As Integer)
            If _noImovelCob <> value Then
                _noImovelCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoPessoa As Byte
        Get
            Return _noTipoPessoa
        End Get
        Set(value As Byte)
            If _noTipoPessoa <> value Then
                _noTipoPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

	Public Property NmPessoa As String
		Get
			Return _nmPessoa
		End Get
		Set(value As String)
			If _nmPessoa <> value Then
				_nmPessoa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmBairro As String
		Get
			Return _nmBairro
		End Get
		Set(value As String)
			If _nmBairro <> value Then
				_nmBairro = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmBairroCob As String
		Get
			Return _nmBairroCob
		End Get
		Set(value As String)
			If _nmBairroCob <> value Then
				_nmBairroCob = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsSiglaUF As String
		Get
			Return _dsSiglaUF
		End Get
		Set(value As String)
			If _dsSiglaUF <> value Then
				_dsSiglaUF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsSiglaUFCod As String
		Get
			Return _dsSiglaUFCod
		End Get
		Set(value As String)
			If _dsSiglaUFCod <> value Then
				_dsSiglaUFCod = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmCidade As String
		Get
			Return _nmCidade
		End Get
		Set(value As String)
			If _nmCidade <> value Then
				_nmCidade = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmCidadeCob As String
		Get
			Return _nmCidadeCob
		End Get
		Set(value As String)
			If _nmCidadeCob <> value Then
				_nmCidadeCob = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Unlike the data properties, this setter and the next two never raise the changed flag, so
	''' setting only the checksum, the edit mode or the sync state leaves FoiAtualizado as it was.
	''' </summary>
	Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Metodos Publicos"

    ''' <summary>
    ''' Resets the data fields to 0, String.Empty, False or the DateTime default by writing the
    ''' fields directly, so the changed flag keeps its current value; NoEdicaoObjeto,
    ''' IcSincronizando and the database object are left as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdBairro = 0
        _cdBairroCob = 0
        _cdCgcCpf = String.Empty
        _cdCidade = 0
        _cdCidadeCob = 0
        _cdEp = String.Empty
        _cdEpCob = String.Empty
        _cdIEstRg = String.Empty
        _cdIMunicipal = String.Empty
        _cdPessoa = 0
        _cdTelefone = String.Empty
        _cdTipoLogradouro = 0
        _cdUF = 0
        _cdUfCob = 0
        _dsComplemento = String.Empty
        _dsComplementoCob = String.Empty
        _dtAlteracao = Nothing
        _dtFundNasc = Nothing
        _dtInclusao = Nothing
        _flIssRetido = False
        _icSincronizado = False
        _nmFantasia = String.Empty
        _nmFiliacao = String.Empty
        _nmLogradouro = String.Empty
        _nmPessoa = String.Empty
        _noImovel = 0
        _noImovelCob = 0
        _noTipoPessoa = 0
	  _nmPessoa = String.Empty
		_nmBairro = String.Empty
		_nmBairroCob = String.Empty
		_dsSiglaUF = String.Empty
		_dsSiglaUFCod = String.Empty
		_nmCidade = String.Empty
		_nmCidadeCob = String.Empty
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Reports whether any data setter changed a value since construction or since the last
    ''' _consultar; neither Limpar nor saving clears it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database object used by all later DAL calls on this instance; copies made
    ''' earlier by _clonarObjeto keep the object they were given.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Metodos Friend"
    ''' <summary>
    ''' The DAL receives only the database object, so which row comes back depends on that object
    ''' and the DAL. Only the first row is read; if there is none, every field keeps its current
    ''' value.
    ''' </summary>
    Friend Sub _consultar()
        Dim comando As IHistoricoPessoaDAL = FabricaDeDados.FabricarHistoricoPessoaDAL()
        ' Declared outside the Try so the Finally block can close it; if the DAL call throws, it
        ' stays Nothing and Close is skipped.
        Dim reader As Common.DbDataReader = Nothing
        Try
            reader = comando._consultar(BDados)
            If reader.Read() Then
                ' Each column is checked for DBNull, and a null becomes the type's default (0,
                ' String.Empty, Nothing for dates, False). A non-null value is assigned from
                ' Object by implicit conversion, so a column that does not convert raises a cast
                ' exception, which the Catch rethrows.
                If Not reader("Cd_Bairro") Is DBNull.Value Then
                    CdBairro = reader("Cd_Bairro")
                Else
                    CdBairro = 0
                End If
                If Not reader("Cd_BairroCob") Is DBNull.Value Then
                    CdBairroCob = reader("Cd_BairroCob")
                Else
                    CdBairroCob = 0
                End If
                If Not reader("Cd_CgcCpf") Is DBNull.Value Then
                    CdCgcCpf = reader("Cd_CgcCpf")
                Else
                    CdCgcCpf = String.Empty
                End If
                If Not reader("Cd_Cidade") Is DBNull.Value Then
                    CdCidade = reader("Cd_Cidade")
                Else
                    CdCidade = 0
                End If
                If Not reader("Cd_CidadeCob") Is DBNull.Value Then
                    CdCidadeCob = reader("Cd_CidadeCob")
                Else
                    CdCidadeCob = 0
                End If
                If Not reader("Cd_Ep") Is DBNull.Value Then
                    CdEp = reader("Cd_Ep")
                Else
                    CdEp = String.Empty
                End If
                If Not reader("Cd_EpCob") Is DBNull.Value Then
                    CdEpCob = reader("Cd_EpCob")
                Else
                    CdEpCob = String.Empty
                End If
                If Not reader("Cd_IEstRg") Is DBNull.Value Then
                    CdIEstRg = reader("Cd_IEstRg")
                Else
                    CdIEstRg = String.Empty
                End If
                If Not reader("Cd_IMunicipal") Is DBNull.Value Then
                    CdIMunicipal = reader("Cd_IMunicipal")
                Else
                    CdIMunicipal = String.Empty
                End If
                If Not reader("Cd_Pessoa") Is DBNull.Value Then
                    CdPessoa = reader("Cd_Pessoa")
                Else
                    CdPessoa = 0
                End If
                If Not reader("Cd_Telefone") Is DBNull.Value Then
                    CdTelefone = reader("Cd_Telefone")
                Else
                    CdTelefone = String.Empty
                End If
                If Not reader("Cd_TipoLogradouro") Is DBNull.Value Then
                    CdTipoLogradouro = reader("Cd_TipoLogradouro")
                Else
                    CdTipoLogradouro = 0
                End If
                If Not reader("Cd_UF") Is DBNull.Value Then
                    CdUF = reader("Cd_UF")
                Else
                    CdUF = 0
                End If
                If Not reader("Cd_UfCob") Is DBNull.Value Then
                    CdUfCob = reader("Cd_UfCob")
                Else
                    CdUfCob = 0
                End If
                If Not reader("Ds_Complemento") Is DBNull.Value Then
                    DsComplemento = reader("Ds_Complemento")
                Else
                    DsComplemento = String.Empty
                End If
                If Not reader("Ds_ComplementoCob") Is DBNull.Value Then
                    DsComplementoCob = reader("Ds_ComplementoCob")
                Else
                    DsComplementoCob = String.Empty
                End If
                If Not reader("Dt_Alteracao") Is DBNull.Value Then
                    DtAlteracao = reader("Dt_Alteracao")
                Else
                    DtAlteracao = Nothing
                End If
                ' A null date becomes Nothing, which for a Date is DateTime.MinValue, so
                ' afterwards a null column cannot be told apart from a stored minimum date.
                If Not reader("Dt_FundNasc") Is DBNull.Value Then
                    DtFundNasc = reader("Dt_FundNasc")
                Else
                    DtFundNasc = Nothing
                End If
                If Not reader("Dt_Inclusao") Is DBNull.Value Then
                    DtInclusao = reader("Dt_Inclusao")
                Else
                    DtInclusao = Nothing
                End If
                If Not reader("Fl_IssRetido") Is DBNull.Value Then
                    FlIssRetido = reader("Fl_IssRetido")
                Else
                    FlIssRetido = False
                End If
                If Not reader("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = reader("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If Not reader("Nm_Fantasia") Is DBNull.Value Then
                    NmFantasia = reader("Nm_Fantasia")
                Else
                    NmFantasia = String.Empty
                End If
                If Not reader("Nm_Filiacao") Is DBNull.Value Then
                    NmFiliacao = reader("Nm_Filiacao")
                Else
                    NmFiliacao = String.Empty
                End If
                If Not reader("Nm_Logradouro") Is DBNull.Value Then
                    NmLogradouro = reader("Nm_Logradouro")
                Else
                    NmLogradouro = String.Empty
                End If
                If Not reader("Nm_Pessoa") Is DBNull.Value Then
                    NmPessoa = reader("Nm_Pessoa")
                Else
                    NmPessoa = String.Empty
                End If
                If Not reader("No_Imovel") Is DBNull.Value Then
                    NoImovel = reader("No_Imovel")
                Else
                    NoImovel = 0
                End If
                If Not reader("No_ImovelCob") Is DBNull.Value Then
                    NoImovelCob = reader("No_ImovelCob")
                Else
                    NoImovelCob = 0
                End If
                ' The target property is a Byte, so a stored value outside 0 to 255 throws an
                ' overflow during conversion.
                If Not reader("No_TipoPessoa") Is DBNull.Value Then
                    NoTipoPessoa = reader("No_TipoPessoa")
                Else
                    NoTipoPessoa = 0
                End If
				If Not reader("Nm_Pessoa") Is DBNull.Value Then
					NmPessoa = reader("Nm_Pessoa")
				Else
					NmPessoa = String.Empty
				End If
				If Not reader("Nm_Bairro") Is DBNull.Value Then
					NmBairro = reader("Nm_Bairro")
				Else
					NmBairro = String.Empty
				End If
				If Not reader("Nm_BairroCob") Is DBNull.Value Then
					NmBairroCob = reader("Nm_BairroCob")
				Else
					NmBairroCob = String.Empty
				End If
				If Not reader("Ds_SiglaUF") Is DBNull.Value Then
					DsSiglaUF = reader("Ds_SiglaUF")
				Else
					DsSiglaUF = String.Empty
				End If
				If Not reader("Ds_SiglaUFCod") Is DBNull.Value Then
					DsSiglaUFCod = reader("Ds_SiglaUFCod")
				Else
					DsSiglaUFCod = String.Empty
				End If
				If Not reader("Nm_Cidade") Is DBNull.Value Then
					NmCidade = reader("Nm_Cidade")
				Else
					NmCidade = String.Empty
				End If
				If Not reader("Nm_CidadeCob") Is DBNull.Value Then
					NmCidadeCob = reader("Nm_CidadeCob")
				Else
					NmCidadeCob = String.Empty
				End If
                ' The checksum loaded here is the value that _validar later compares with the
                ' database before an Alterar save.
                If Not reader("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = reader("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Runs after the row is copied, because the setters above raised the flag; clearing it
            ' marks the freshly loaded state as unchanged, and it also runs when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            ' Rethrows the caught exception to the caller; the Finally block below still runs
            ' first.
            Throw ex
        Finally
            ' Runs on success and on error, so the reader is closed whatever happened in the Try.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Incluir always inserts and Alterar always updates; any other mode asks the DAL whether the
    ''' record exists and then updates or inserts.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' A new DAL object is built for the existence test; each method here builds its
                ' own instead of sharing one.
                Dim comando As IHistoricoPessoaDAL = FabricaDeDados.FabricarHistoricoPessoaDAL()

                ' On this path NoEdicaoObjeto is not Alterar, so the _alterar call below skips the
                ' checksum test in _validar and relies only on the field comparison.
                If comando._existe(BDados) Then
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
    ''' Validates, then inserts without reading the database first; for any mode other than Alterar,
    ''' _validar has no check to run and raises nothing.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim comando As IHistoricoPessoaDAL = FabricaDeDados.FabricarHistoricoPessoaDAL()
            _validar()
            comando._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' _validar runs first, so a stale checksum throws before the extra read in
    ''' _registroFoiAlterado; the update is sent only when that read differs from this object.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim comando As IHistoricoPessoaDAL = FabricaDeDados.FabricarHistoricoPessoaDAL()
            If _registroFoiAlterado() Then
                comando._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes through the DAL without validation, checksum test or change check; the DAL finds the
    ''' target from the database object alone.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim comando As IHistoricoPessoaDAL = FabricaDeDados.FabricarHistoricoPessoaDAL()
            comando._excluir(BDados)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Works on a copy so the reload does not overwrite this object's pending values. For example,
    ''' if only NmFantasia differs from the stored row, _objetoEIgual returns False at that field
    ''' and this method returns True.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim Objeto As HistoricoPessoaBO = _clonarObjeto()
        Objeto._consultar()
        Return Not _objetoEIgual(Objeto)
    End Function

    ''' <summary>
    ''' Copies 28 data properties through their setters into a new object that shares this database
    ''' object. NmBairro, NmBairroCob, DsSiglaUF, DsSiglaUFCod, NmCidade, NmCidadeCob, NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As HistoricoPessoaBO
		Dim Objeto As New HistoricoPessoaBO(BDados)
		With Objeto
			.CdBairro = CdBairro
			.CdBairroCob = CdBairroCob
			.CdCgcCpf = CdCgcCpf
			.CdCidade = CdCidade
			.CdCidadeCob = CdCidadeCob
			.CdEp = CdEp
			.CdEpCob = CdEpCob
			.CdIEstRg = CdIEstRg
			.CdIMunicipal = CdIMunicipal
			.CdPessoa = CdPessoa
			.CdTelefone = CdTelefone
			.CdTipoLogradouro = CdTipoLogradouro
			.CdUF = CdUF
			.CdUfCob = CdUfCob
			.DsComplemento = DsComplemento
			.DsComplementoCob = DsComplementoCob
			.DtAlteracao = DtAlteracao
			.DtFundNasc = DtFundNasc
			.DtInclusao = DtInclusao
			.FlIssRetido = FlIssRetido
			.IcSincronizado = IcSincronizado
			.NmFantasia = NmFantasia
			.NmFiliacao = NmFiliacao
			.NmLogradouro = NmLogradouro
			.NmPessoa = NmPessoa
			.NoImovel = NoImovel
			.NoImovelCob = NoImovelCob
			.NoTipoPessoa = NoTipoPessoa
		End With
		Return Objeto
	End Function

    ''' <summary>
    ''' Compares the same 28 properties that the copy receives and returns False at the first
    ''' difference. The name and state-code fields and the checksum are not compared, so a
    ''' difference only there counts as equal, and string comparison treats Nothing as equal to
    ''' String.Empty.
    ''' </summary>
    Friend Function _objetoEIgual(HistoricoPessoaBO As HistoricoPessoaBO) As Boolean
        With HistoricoPessoaBO
            If .CdBairro <> CdBairro Then Return False
            If .CdBairroCob <> CdBairroCob Then Return False
            If .CdCgcCpf <> CdCgcCpf Then Return False
            If .CdCidade <> CdCidade Then Return False
            If .CdCidadeCob <> CdCidadeCob Then Return False
            If .CdEp <> CdEp Then Return False
            If .CdEpCob <> CdEpCob Then Return False
            If .CdIEstRg <> CdIEstRg Then Return False
            If .CdIMunicipal <> CdIMunicipal Then Return False
            If .CdPessoa <> CdPessoa Then Return False
            If .CdTelefone <> CdTelefone Then Return False
            If .CdTipoLogradouro <> CdTipoLogradouro Then Return False
            If .CdUF <> CdUF Then Return False
            If .CdUfCob <> CdUfCob Then Return False
            If .DsComplemento <> DsComplemento Then Return False
            If .DsComplementoCob <> DsComplementoCob Then Return False
            If .DtAlteracao <> DtAlteracao Then Return False
            If .DtFundNasc <> DtFundNasc Then Return False
            If .DtInclusao <> DtInclusao Then Return False
            If .FlIssRetido <> FlIssRetido Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmFantasia <> NmFantasia Then Return False
            If .NmFiliacao <> NmFiliacao Then Return False
            If .NmLogradouro <> NmLogradouro Then Return False
            If .NmPessoa <> NmPessoa Then Return False
            If .NoImovel <> NoImovel Then Return False
            If .NoImovelCob <> NoImovelCob Then Return False
            If .NoTipoPessoa <> NoTipoPessoa Then Return False
        End With
        ' Reached only when all 28 comparisons match.
        Return True
    End Function

#End Region

#Region "Metodos Privados"


    ''' <summary>
    ''' Returns the identifier that the given DAL reports for the current database object.
    ''' </summary>
    Private Function _consultarIdentificadorHistoricoPessoa(ByRef dal As IHistoricoPessoaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects failures in camposCriticados and throws one ErroValidacaoException that carries
    ''' them all; the only check made is the checksum test for the Alterar mode.
    ''' </summary>
    Private Sub _validar()
        ' The DAL is built before the sync check, so it is created even when validation returns
        ' early.
        Dim comando As IHistoricoPessoaDAL = FabricaDeDados.FabricarHistoricoPessoaDAL()
        Dim camposCriticados As New List(Of ExceptionValidacaoVO)
        Dim icErroValidacao As Boolean = False
        ' While IcSincronizando is True, validation is skipped entirely, so a stale checksum is
        ' accepted.
        If IcSincronizando Then
            Return
        End If
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' Concurrency test: if the row was loaded with checksum 5 and the stored value is now
            ' 6, the values differ, an entry is added and the save is refused; equal values let
            ' the update go ahead.
            If comando._obterNoCheckSum(BDados) <> NoCheckSum Then
                camposCriticados.Add(New ExceptionValidacaoVO("CdHistoricoPessoa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErroValidacao = True
            End If
        End If

        ' The message includes CdPessoa, so a person code of 42 gives "Erro na validação da
        ' Historico Pessoa 42"; the omitted second argument takes its default.
        If icErroValidacao Then
            Throw New ErroValidacaoException( _
                    String.Format("Erro na validação da Historico Pessoa {0}", CdPessoa), , camposCriticados)
        End If
    End Sub
#End Region

End Class
