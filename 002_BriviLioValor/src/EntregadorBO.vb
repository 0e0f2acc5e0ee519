' Holds one Entregador record, keyed by CdEntregador and CdPessoaUsuaria, with its Pessoa data,
' its main address and its ...Cob address fields, and moves it to and from the database through an
' IEntregadorDAL obtained from FabricaDeDados. The change-checking property setters raise a dirty
' flag only when a value really differs, and _consultar fills the object from one row and then
' clears that flag. _salvar picks _incluir or _alterar from NoEdicaoObjeto; when neither mode is
' set, it asks the DAL whether the keys already exist. Both write paths call _validar, which in
' EmAlteracao mode compares the stored checksum with the one loaded earlier, so _consultar must
' run before an edit is saved. _alterar also reloads a clone from the database and skips the
' writes when the compared fields match.
Imports BriviLio.Valor.DAL

''' <summary>
''' Classe EntregadorBO
''' </summary>

Public Class EntregadorBO
    Private _conexao As System.Data.Common.DbConnection

#Region "Atributos"
    Private _cdEntregador As System.Int32
    Private _cdPessoaUsuaria As System.Int32
    Private _cdPessoa As System.Int32
    Private _icSincronizado As System.Boolean
    Private _nmEntregador As System.String
    Private _cdCgcCpf As System.String
    Private _cdEpCob As System.String
    Private _cdEp As System.String
    Private _cdIEstRg As System.String
    Private _cdTelefone As System.String
    Private _noTipoPessoa As System.String
    Private _dtFundNasc As System.String
    Private _nmFantasia As System.String
    Private _nmFiliacao As System.String
    Private _flIssRetido As System.String
    Private _noImovel As System.String
    Private _dsComplementoCob As System.String
    Private _noImovelCob As System.String
    Private _cdBairro As System.String
    Private _nmLogradouroCob As System.String
    Private _nmLogradouro As System.String
    Private _cdBairroCob As System.String
    Private _cdCidadeCob As System.String
    Private _cdUfCob As System.String
    Private _cdUF As System.String
    Private _cdCidade As System.String
    Private _dtInclusao As System.String
    Private _cdIMunicipal As System.String
    Private _dsComplemento As System.String
    Private _noChecksumPAF As System.String
    Private _nmGrupoCliente As System.String
    Private _dsSiglaUF As System.String
    Private _dsSiglaUFCob As System.String
    Private _nmCidade As System.String
    Private _nmCidadeCob As System.String
    Private _nmBairro As System.String
    Private _nmBairroCob As System.String
    Private _cdTipoLogradouro As System.String
    Private _cdTipoLogradouroCob As System.String
	''' <summary>
	''' Holds the No_CheckSum value read by _consultar; before an alteration, _validar compares it
	''' with the database's current value.
	''' </summary>
	Private _noCheckSum As Int32
	''' <summary>
	''' Chooses the save path in _salvar and decides whether _validar runs its checksum check; its
	''' setter does not mark the object as changed.
	''' </summary>
	Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	''' <summary>
	''' While True, _validar returns at once and _incluir skips the Pessoa writes; _alterar still
	''' writes both the Pessoa data and the Entregador row when the record differs.
	''' </summary>
	Private _icSincronizando As Boolean
	''' <summary>
	''' Database handle passed to every DAL call; clones made by _clonarObjeto receive the same
	''' handle.
	''' </summary>
	Private _BDados As BancoDeDados

	''' <summary>
	''' Dirty flag: set by the change-checking setters and cleared only at the end of _consultar;
	''' Limpar leaves it as it is.
	''' </summary>
	Private _icFoiAtualizado as Boolean = false
#End Region

#Region "Construtor"
	''' <summary>
	''' Declared Friend, so instances can only be created inside this assembly; the handle can be
	''' replaced later with DefinirBDados.
	''' </summary>
	Friend Sub New(ByRef BDados as BancoDeDados)
		_BDados = BDados
	End Sub
#End Region

    #Region "Propriedades"
	''' <summary>
	''' This setter and each change-checking setter below assign the value and set _icFoiAtualizado
	''' only when the new value differs, so assigning the same value again leaves FoiAtualizado
	''' False. For String properties, VB's &lt;&gt; treats Nothing and an empty string as equal, so
	''' replacing one with the other does not count as a change.
	''' </summary>
	Public Property CdEntregador() As System.Int32
		Get
			Return _cdEntregador
		End Get
		Set (value As System.Int32)
			If _cdEntregador <> value then
			    _cdEntregador = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdPessoaUsuaria() As System.Int32
		Get
			Return _cdPessoaUsuaria
		End Get
		Set (value As System.Int32)
			If _cdPessoaUsuaria <> value then
			    _cdPessoaUsuaria = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdPessoa() As System.Int32
		Get
			Return _cdPessoa
		End Get
		Set (value As System.Int32)
			If _cdPessoa <> value then
			    _cdPessoa = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property IcSincronizado() As System.Boolean
		Get
			Return _icSincronizado
		End Get
		Set (value As System.Boolean)
			If _icSincronizado <> value then
			    _icSincronizado = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NmEntregador() As System.String
		Get
			Return _nmEntregador
		End Get
		Set (value As System.String)
			If _nmEntregador <> value then
			    _nmEntregador = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdCgcCpf() As System.String
		Get
			Return _cdCgcCpf
		End Get
		Set (value As System.String)
			If _cdCgcCpf <> value then
			    _cdCgcCpf = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdEpCob() As System.String
		Get
			Return _cdEpCob
		End Get
		Set (value As System.String)
			If _cdEpCob <> value then
			    _cdEpCob = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdEp() As System.String
		Get
			Return _cdEp
		End Get
		Set (value As System.String)
			If _cdEp <> value then
			    _cdEp = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdIEstRg() As System.String
		Get
			Return _cdIEstRg
		End Get
		Set (value As System.String)
			If _cdIEstRg <> value then
			    _cdIEstRg = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdTelefone() As System.String
		Get
			Return _cdTelefone
		End Get
		Set (value As System.String)
			If _cdTelefone <> value then
			    _cdTelefone = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NoTipoPessoa() As System.String
		Get
			Return _noTipoPessoa
		End Get
		Set (value As System.String)
			If _noTipoPessoa <> value then
			    _noTipoPessoa = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property DtFundNasc() As System.String
		Get
			Return _dtFundNasc
		End Get
		Set (value As System.String)
			If _dtFundNasc <> value then
			    _dtFundNasc = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NmFantasia() As System.String
		Get
			Return _nmFantasia
		End Get
		Set (value As System.String)
			If _nmFantasia <> value then
			    _nmFantasia = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NmFiliacao() As System.String
		Get
			Return _nmFiliacao
		End Get
		Set (value As System.String)
			If _nmFiliacao <> value then
			    _nmFiliacao = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property FlIssRetido() As System.String
		Get
			Return _flIssRetido
		End Get
		Set (value As System.String)
			If _flIssRetido <> value then
			    _flIssRetido = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NoImovel() As System.String
		Get
			Return _noImovel
		End Get
		Set (value As System.String)
			If _noImovel <> value then
			    _noImovel = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property DsComplementoCob() As System.String
		Get
			Return _dsComplementoCob
		End Get
		Set (value As System.String)
			If _dsComplementoCob <> value then
			    _dsComplementoCob = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NoImovelCob() As System.String
		Get
			Return _noImovelCob
		End Get
		Set (value As System.String)
			If _noImovelCob <> value then
			    _noImovelCob = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdBairro() As System.String
		Get
			Return _cdBairro
		End Get
		Set (value As System.String)
			If _cdBairro <> value then
			    _cdBairro = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NmLogradouroCob() As System.String
		Get
			Return _nmLogradouroCob
		End Get
		Set (value As System.String)
			If _nmLogradouroCob <> value then
			    _nmLogradouroCob = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NmLogradouro() As System.String
		Get
			Return _nmLogradouro
		End Get
		Set (value As System.String)
			If _nmLogradouro <> value then
			    _nmLogradouro = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdBairroCob() As System.String
		Get
			Return _cdBairroCob
		End Get
		Set (value As System.String)
			If _cdBairroCob <> value then
			    _cdBairroCob = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdCidadeCob() As System.String
		Get
			Return _cdCidadeCob
		End Get
		Set (value As System.String)
			If _cdCidadeCob <> value then
			    _cdCidadeCob = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdUfCob() As System.String
		Get
			Return _cdUfCob
		End Get
		Set (value As System.String)
			If _cdUfCob <> value then
			    _cdUfCob = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdUF() As System.String
		Get
			Return _cdUF
		End Get
		Set (value As System.String)
			If _cdUF <> value then
			    _cdUF = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdCidade() As System.String
		Get
			Return _cdCidade
		End Get
		Set (value As System.String)
			If _cdCidade <> value then
			    _cdCidade = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property DtInclusao() As System.String
		Get
			Return _dtInclusao
		End Get
		Set (value As System.String)
			If _dtInclusao <> value then
			    _dtInclusao = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdIMunicipal() As System.String
		Get
			Return _cdIMunicipal
		End Get
		Set (value As System.String)
			If _cdIMunicipal <> value then
			    _cdIMunicipal = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property DsComplemento() As System.String
		Get
			Return _dsComplemento
		End Get
		Set (value As System.String)
			If _dsComplemento <> value then
			    _dsComplemento = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NoChecksumPAF() As System.String
		Get
			Return _noChecksumPAF
		End Get
		Set (value As System.String)
			If _noChecksumPAF <> value then
			    _noChecksumPAF = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NmGrupoCliente() As System.String
		Get
			Return _nmGrupoCliente
		End Get
		Set (value As System.String)
			If _nmGrupoCliente <> value then
			    _nmGrupoCliente = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property DsSiglaUF() As System.String
		Get
			Return _dsSiglaUF
		End Get
		Set (value As System.String)
			If _dsSiglaUF <> value then
			    _dsSiglaUF = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property DsSiglaUFCob() As System.String
		Get
			Return _dsSiglaUFCob
		End Get
		Set (value As System.String)
			If _dsSiglaUFCob <> value then
			    _dsSiglaUFCob = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NmCidade() As System.String
		Get
			Return _nmCidade
		End Get
		Set (value As System.String)
			If _nmCidade <> value then
			    _nmCidade = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NmCidadeCob() As System.String
		Get
			Return _nmCidadeCob
		End Get
		Set (value As System.String)
			If _nmCidadeCob <> value then
			    _nmCidadeCob = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NmBairro() As System.String
		Get
			Return _nmBairro
		End Get
		Set (value As System.String)
			If _nmBairro <> value then
			    _nmBairro = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property NmBairroCob() As System.String
		Get
			Return _nmBairroCob
		End Get
		Set (value As System.String)
			If _nmBairroCob <> value then
			    _nmBairroCob = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdTipoLogradouro() As System.String
		Get
			Return _cdTipoLogradouro
		End Get
		Set (value As System.String)
			If _cdTipoLogradouro <> value then
			    _cdTipoLogradouro = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	Public Property CdTipoLogradouroCob() As System.String
		Get
			Return _cdTipoLogradouroCob
		End Get
		Set (value As System.String)
			If _cdTipoLogradouroCob <> value then
			    _cdTipoLogradouroCob = value
			    _icFoiAtualizado = True		
			End If	
        End Set
	End Property
	''' <summary>
	''' This setter and the next two do not touch _icFoiAtualizado, so loading or changing the
	''' checksum, the edit mode or the sync flag never marks the record as edited.
	''' </summary>
	Public Property NoCheckSum() As Int32
		Get
			Return _noCheckSum
		End Get
		Set (value As Int32 )
             _noCheckSum = value
		End Set
	End Property
	Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set (value As BriviLio.Valor.Comum.Enumerador.TipoEdicao )
             _noEdicaoObjeto = value
		End Set
	End Property
	Public Property IcSincronizando() As Boolean
		Get
			Return _icSincronizando
		End Get
		Set (value As Boolean )
             _icSincronizando = value
		End Set
	End Property
	''' <summary>
	''' Read-only here; DefinirBDados is the way to replace the handle.
	''' </summary>
	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

#End Region

    ''' <summary>
    ''' Writes the fields directly rather than through the properties, so clearing never raises the
    ''' dirty flag. NoEdicaoObjeto, IcSincronizando, BDados and _icFoiAtualizado keep their current
    ''' values.
    ''' </summary>
    Public Sub Limpar()
        _cdEntregador = 0
        _cdPessoaUsuaria = 0
        _cdPessoa = 0
        ' Assigning Nothing gives False for this Boolean, and 0 for _noCheckSum at the end of the
        ' method.
        _icSincronizado = Nothing
        _nmEntregador = String.Empty
        _cdCgcCpf = String.Empty
        _cdEpCob = String.Empty
        _cdEp = String.Empty
        _cdIEstRg = String.Empty
        _cdTelefone = String.Empty
        _noTipoPessoa = String.Empty
        _dtFundNasc = String.Empty
        _nmFantasia = String.Empty
        _nmFiliacao = String.Empty
        _flIssRetido = String.Empty
        _noImovel = String.Empty
        _dsComplementoCob = String.Empty
        _noImovelCob = String.Empty
        _cdBairro = String.Empty
        _nmLogradouroCob = String.Empty
        _nmLogradouro = String.Empty
        _cdBairroCob = String.Empty
        _cdCidadeCob = String.Empty
        _cdUfCob = String.Empty
        _cdUF = String.Empty
        _cdCidade = String.Empty
        _dtInclusao = String.Empty
        _cdIMunicipal = String.Empty
        _dsComplemento = String.Empty
        _noChecksumPAF = String.Empty
        _nmGrupoCliente = String.Empty
        _dsSiglaUF = String.Empty
        _dsSiglaUFCob = String.Empty
        _nmCidade = String.Empty
        _nmCidadeCob = String.Empty
        _nmBairro = String.Empty
        _nmBairroCob = String.Empty
        _cdTipoLogradouro = String.Empty
        _cdTipoLogradouroCob = String.Empty
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True once any change-checking setter has changed a value since construction or since the
    ''' last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle used by later DAL calls on this object; clones made earlier keep the
    ''' handle they were given.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
	    _BDados = BDados
    End Sub

#Region "Metodos Internos"

    ''' <summary>
    ''' Loads the row for CdEntregador and CdPessoaUsuaria into this object. Both keys must be
    ''' non-zero, or it throws before any DAL call is made; for example, CdEntregador 12 with
    ''' CdPessoaUsuaria 0 throws.
    ''' </summary>
    Friend Sub _consultar()
        If CdEntregador = 0 OrElse _
            CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Entregador, não foi informado o código para pesquisa")
        End If

        Dim iDAL As IEntregadorDAL = FabricaDeDados.FabricarEntregadorDAL()

        ' Declared outside the Try so the Finally block can reach it, whether or not the query
        ' throws.
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try

            dr = iDAL._consultar(BDados, CdEntregador, CdPessoaUsuaria, "", "")

            ' Only the first row is read. If no row comes back, every field keeps its previous
            ' value, yet the dirty flag is still cleared below.
            If dr.Read() Then
                ' Each column is copied through its property. A NULL column becomes 0, False or an
                ' empty string, and the keys themselves are overwritten with the values the row
                ' holds.
                If Not dr("Cd_Entregador") Is DBNull.Value Then
                    CdEntregador = dr("Cd_Entregador")
                Else
                    CdEntregador = 0
                End If
                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If Not dr("Cd_Pessoa") Is dbnull.value then
                    CdPessoa = dr("Cd_Pessoa")
                Else
                    CdPessoa = 0
                End If
                ' A NULL flag is stored as Nothing, which VB turns into False.
                If Not dr("Ic_Sincronizado") Is dbnull.value then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing        
                End If                     
                If Not dr("Nm_Entregador") Is dbnull.value then
                    NmEntregador = dr("Nm_Entregador")
                Else
                    NmEntregador = string.empty
                End If
                If Not dr("Cd_CgcCpf") Is dbnull.value then
                    CdCgcCpf = dr("Cd_CgcCpf")
                Else
                    CdCgcCpf = string.empty
                End If
                If Not dr("Cd_EpCob") Is dbnull.value then
                    CdEpCob = dr("Cd_EpCob")
                Else
                    CdEpCob = string.empty
                End If
                If Not dr("Cd_Ep") Is dbnull.value then
                    CdEp = dr("Cd_Ep")
                Else
                    CdEp = string.empty
                End If
                If Not dr("Cd_IEstRg") Is dbnull.value then
                    CdIEstRg = dr("Cd_IEstRg")
                Else
                    CdIEstRg = string.empty
                End If
                If Not dr("Cd_Telefone") Is dbnull.value then
                    CdTelefone = dr("Cd_Telefone")
                Else
                    CdTelefone = string.empty
                End If
                If Not dr("No_TipoPessoa") Is dbnull.value then
                    NoTipoPessoa = dr("No_TipoPessoa")
                Else
                    NoTipoPessoa = string.empty
                End If
                If Not dr("Dt_FundNasc") Is dbnull.value then
                    DtFundNasc = dr("Dt_FundNasc")
                Else
                    DtFundNasc = string.empty
                End If
                If Not dr("Nm_Fantasia") Is dbnull.value then
                    NmFantasia = dr("Nm_Fantasia")
                Else
                    NmFantasia = string.empty
                End If
                If Not dr("Nm_Filiacao") Is dbnull.value then
                    NmFiliacao = dr("Nm_Filiacao")
                Else
                    NmFiliacao = string.empty
                End If
                If Not dr("Fl_IssRetido") Is dbnull.value then
                    FlIssRetido = dr("Fl_IssRetido")
                Else
                    FlIssRetido = string.empty
                End If
                If Not dr("No_Imovel") Is dbnull.value then
                    NoImovel = dr("No_Imovel")
                Else
                    NoImovel = string.empty
                End If
                If Not dr("Ds_ComplementoCob") Is dbnull.value then
                    DsComplementoCob = dr("Ds_ComplementoCob")
                Else
                    DsComplementoCob = string.empty
                End If
                If Not dr("No_ImovelCob") Is dbnull.value then
                    NoImovelCob = dr("No_ImovelCob")
                Else
                    NoImovelCob = string.empty
                End If
                If Not dr("Cd_Bairro") Is dbnull.value then
                    CdBairro = dr("Cd_Bairro")
                Else
                    CdBairro = string.empty
                End If
                If Not dr("Nm_LogradouroCob") Is dbnull.value then
                    NmLogradouroCob = dr("Nm_LogradouroCob")
                Else
                    NmLogradouroCob = string.empty
                End If
                If Not dr("Nm_Logradouro") Is dbnull.value then
                    NmLogradouro = dr("Nm_Logradouro")
                Else
                    NmLogradouro = string.empty
                End If
                If Not dr("Cd_BairroCob") Is dbnull.value then
                    CdBairroCob = dr("Cd_BairroCob")
                Else
                    CdBairroCob = string.empty
                End If
                If Not dr("Cd_CidadeCob") Is dbnull.value then
                    CdCidadeCob = dr("Cd_CidadeCob")
                Else
                    CdCidadeCob = string.empty
                End If
                If Not dr("Cd_UfCob") Is dbnull.value then
                    CdUfCob = dr("Cd_UfCob")
                Else
                    CdUfCob = string.empty
                End If
                If Not dr("Cd_UF") Is dbnull.value then
                    CdUF = dr("Cd_UF")
                Else
                    CdUF = string.empty
                End If
                If Not dr("Cd_Cidade") Is dbnull.value then
                    CdCidade = dr("Cd_Cidade")
                Else
                    CdCidade = string.empty
                End If
                If Not dr("Dt_Inclusao") Is dbnull.value then
                    DtInclusao = dr("Dt_Inclusao")
                Else
                    DtInclusao = string.empty
                End If
                If Not dr("Cd_IMunicipal") Is dbnull.value then
                    CdIMunicipal = dr("Cd_IMunicipal")
                Else
                    CdIMunicipal = string.empty
                End If
                If Not dr("Ds_Complemento") Is dbnull.value then
                    DsComplemento = dr("Ds_Complemento")
                Else
                    DsComplemento = string.empty
                End If
                If Not dr("No_ChecksumPAF") Is dbnull.value then
                    NoChecksumPAF = dr("No_ChecksumPAF")
                Else
                    NoChecksumPAF = string.empty
                End If
                If Not dr("Nm_GrupoCliente") Is dbnull.value then
                    NmGrupoCliente = dr("Nm_GrupoCliente")
                Else
                    NmGrupoCliente = string.empty
                End If
                If Not dr("Ds_SiglaUF") Is dbnull.value then
                    DsSiglaUF = dr("Ds_SiglaUF")
                Else
                    DsSiglaUF = string.empty
                End If
                If Not dr("Ds_SiglaUFCob") Is dbnull.value then
                    DsSiglaUFCob = dr("Ds_SiglaUFCob")
                Else
                    DsSiglaUFCob = string.empty
                End If
                If Not dr("Nm_Cidade") Is dbnull.value then
                    NmCidade = dr("Nm_Cidade")
                Else
                    NmCidade = string.empty
                End If
                If Not dr("Nm_CidadeCob") Is dbnull.value then
                    NmCidadeCob = dr("Nm_CidadeCob")
                Else
                    NmCidadeCob = string.empty
                End If
                If Not dr("Nm_Bairro") Is dbnull.value then
                    NmBairro = dr("Nm_Bairro")
                Else
                    NmBairro = string.empty
                End If
                If Not dr("Nm_BairroCob") Is dbnull.value then
                    NmBairroCob = dr("Nm_BairroCob")
                Else
                    NmBairroCob = string.empty
                End If
                If Not dr("Cd_TipoLogradouro") Is dbnull.value then
                    CdTipoLogradouro = dr("Cd_TipoLogradouro")
                Else
                    CdTipoLogradouro = string.empty
                End If
                If Not dr("Cd_TipoLogradouroCob") Is dbnull.value then
                    CdTipoLogradouroCob = dr("Cd_TipoLogradouroCob")
                Else
                    CdTipoLogradouroCob = string.empty
                End If
                ' Stored so that _validar can later tell whether the row has changed in the
                ' database since this load.
                If Not dr("No_CheckSum") Is dbnull.value then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = 0        
                End If                     
            End If

            ' Cleared after the copying because the setters above raise the flag for every value
            ' that differed from what the object held before. Clearing it makes a freshly loaded
            ' object count as unedited.
            _icFoiAtualizado = false

        Catch ex As Exception
            Throw ex
        Finally
            ' dr stays Nothing when the DAL call itself throws, so closing it is guarded.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the write path. EmInclusao always inserts and EmAlteracao always updates, with no
    ''' check against the database. Any other mode asks the DAL whether a row with the two keys
    ''' exists, then updates if it does and inserts if it does not.
    ''' </summary>
    Friend Sub _salvar()
        Try

            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.EmInclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.EmAlteracao Then
                 _alterar()        
            Else            
                Dim iDAL As IEntregadorDAL = FabricaDeDados.FabricarEntregadorDAL()        
                If iDAL._existe(BDados, CdEntregador, CdPessoaUsuaria) Then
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
    ''' Inserts this object in four steps: it sets CdEntregador, validates, writes the Pessoa data
    ''' unless synchronizing, and then inserts the Entregador row.
    ''' </summary>
    Friend Function _incluir() As System.Int32

        Try

            Dim iDAL As IEntregadorDAL = FabricaDeDados.FabricarEntregadorDAL()

            ' The Entregador key is taken from CdPessoa, so CdPessoa 57 gives CdEntregador 57.
            ' Only when CdPessoa is 0 does the DAL supply a new identifier.
            CdEntregador = CdPessoa
            If CdEntregador = 0 Then
                CdEntregador = _consultarIdentificadorEntregador(iDAL)
            End If

            ' Runs after the key is set. When reached from _salvar, the mode is never EmAlteracao,
            ' so the checksum check does not fire here.
            _validar()

	        ' Synchronizing callers skip the Pessoa step entirely and only insert the Entregador
	        ' row.
	        If Not IcSincronizando then
                 ' CdPessoa 0 leads to a Pessoa insert. Otherwise, the Pessoa is updated when the
                 ' DAL reports that it exists and inserted when it does not.
                 If CdPessoa = 0 Then
                    iDAL._incluirPessoa(BDados, Me)
                 Else
                    If iDAL._existePessoa(BDados, CdPessoa) then
                        iDAL._alterarPessoa(BDados, Me)
                    Else
                        iDAL._incluirPessoa(BDados, Me)
                    End If
                 End If                
            End If

	        ' Runs in every case, after the Pessoa step has finished.
	        iDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validation runs first, so a stale checksum throws before any read or write takes place.
    ''' </summary>
    Friend Function _alterar()

        Try

            _validar()

            Dim iDAL As IEntregadorDAL = FabricaDeDados.FabricarEntregadorDAL()

            ' Skips both updates when the compared fields match the database. Otherwise the Pessoa
            ' data is updated before the Entregador row, even while IcSincronizando is True.
            If _registroFoiAlterado() Then
                iDAL._alterarPessoa(BDados, Me)
                iDAL._alterar(BDados, Me)
            End If        

        Catch ex As Exception
             Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the two keys only; the object's other fields are not used, and no Pessoa call is
    ''' made here.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim iDAL As IEntregadorDAL = FabricaDeDados.FabricarEntregadorDAL()

            iDAL._excluir(BDados, CdEntregador , CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Builds a clone that has the same keys and BDados, reloads it from the database through
    ''' _consultar, and returns True when any compared field differs. Because _consultar runs on the
    ''' clone, this throws if either key is 0. If no row exists, the clone keeps the copied values,
    ''' so the record counts as unchanged and _alterar writes nothing.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim oObjetoAlterado As EntregadorBO = _clonarObjeto()

	    oObjetoAlterado._consultar()

	    Return Not _objetoEIgual(oObjetoAlterado)
    End Function

	''' <summary>
	''' Copies the two keys and fourteen other fields. CdPessoa, NoCheckSum, the edit mode and the
	''' ...Cob fields stay at their defaults. The copied values matter only when _consultar finds no
	''' row, because a found row overwrites all of them.
	''' </summary>
	Friend Function _clonarObjeto() As EntregadorBO
	Dim oClone As New EntregadorBO(BDados)
	With oClone
                .CdEntregador = CdEntregador
                .CdPessoaUsuaria = CdPessoaUsuaria
                .IcSincronizado = IcSincronizado
                .CdBairro = CdBairro
                .CdCgcCpf = CdCgcCpf
                .CdCidade = CdCidade
                .CdEp = CdEp
                .CdIEstRg = CdIEstRg
                .CdTelefone = CdTelefone
                .CdTipoLogradouro = CdTipoLogradouro
                .CdUF = CdUF
                .DsComplemento = DsComplemento
                .DtFundNasc = DtFundNasc
                .NmLogradouro = NmLogradouro
                .NmEntregador = NmEntregador
                .NoImovel = NoImovel
       	End With
	Return oClone
	End Function

	''' <summary>
	''' Compares the given object with this one field by field and returns False at the first
	''' difference. Only the two keys, IcSincronizado and twelve other fields are checked, so a
	''' change limited to any other field, such as CdBairro or a ...Cob field, still gives True.
	''' </summary>
	Friend Function _objetoEIgual(ByVal EntregadorBO As EntregadorBO) As Boolean
		With EntregadorBO
		    If .CdEntregador <> CdEntregador then
			    Return False
		    ElseIf .CdPessoaUsuaria <> CdPessoaUsuaria then
			    Return False
		    ElseIf .IcSincronizado <> IcSincronizado then
			    Return False
                        ElseIf .CdCgcCpf <> CdCgcCpf then
			        Return False
                        ElseIf .CdCidade <> CdCidade then
			        Return False
                        ElseIf .CdEp <> CdEp then
			        Return False
                        ElseIf .CdIEstRg <> CdIEstRg then
			        Return False
                        ElseIf .CdTelefone <> CdTelefone then
			        Return False
                        ElseIf .CdTipoLogradouro <> CdTipoLogradouro then
			        Return False
                        ElseIf .CdUF <> CdUF then
			        Return False
                        ElseIf .DsComplemento <> DsComplemento then
			        Return False
                        ElseIf .DtFundNasc <> DtFundNasc then
			        Return False
                        ElseIf .NmLogradouro <> NmLogradouro then
			        Return False
                        ElseIf .NmEntregador <> NmEntregador then
			        Return False
                        ElseIf .NoImovel <> NoImovel then
			        Return False
            Else
                Return True
		    End If
       	End With
    End Function

    ''' <summary>
    ''' Asks the DAL for a new CdEntregador; _incluir calls it only when CdPessoa is 0.
    ''' </summary>
    Private Function _consultarIdentificadorEntregador(ByRef dal As IEntregadorDAL) As System.Int32
	    Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects validation errors into a list and throws ErroValidacaoException carrying that list
    ''' when any exist. Its only rule is a checksum check in EmAlteracao mode, which refuses to save
    ''' over a row that changed after it was loaded.
    ''' </summary>
    Private Sub _validar()

	    Dim iDAL As IEntregadorDAL = FabricaDeDados.FabricarEntregadorDAL()

	    Dim Erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
	    Dim TeveErro As Boolean = False

	    ' Synchronization skips every check, including the checksum comparison.
	    If IcSincronizando Then Exit Sub        

        Dim noCheckSumAtual As Int32

	    ' Example: _consultar loaded No_CheckSum 4. If the stored value has since become 5, the
	    ' values differ and the save is refused until the object is loaded again.
	    If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.EmAlteracao Then
            noCheckSumAtual = iDAL._obterNoCheckSum(BDados, CdEntregador , CdPessoaUsuaria)
		    If noCheckSumAtual <> NoCheckSum Then
			    Erros.Add(New ExceptionValidacaoVO("CdEntregador", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    TeveErro = True
            End If
 	    End If

	    If TeveErro Then
            ' The message includes the CdEntregador value; for key 12 it reads "Erro na validação
            ' da 12".
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdEntregador.ToString), Nothing, Erros)
        End If

    End Sub

#End Region

End Class
