' Holds one supplier record keyed by the pair CdFornecedor and CdPessoaUsuaria, loads it from the
' data layer and writes it back through an IFornecedorDAL obtained from FabricaDeDados. _consultar
' fills the properties from a reader and then clears the dirty flag. _salvar picks _incluir or
' _alterar from NoEdicaoObjeto or, failing that, from whether the key pair exists. Both write
' paths call _validar, which gathers every rule failure before throwing, and _alterar first
' compares the stored row with this object through _clonarObjeto and _objetoEIgual so an unchanged
' record is not written. Every data call uses the BDados connection given to the constructor or to
' DefinirBDados, and IcSincronizando switches off validation and the person-table writes in
' _incluir.
Imports BriviLio.Valor.Comum

Public Class FornecedorBO

    ''' <summary>
    ''' Integer fields use 0 for not informed: _consultar writes 0 for a null column, Limpar resets
    ''' them to 0, and _validar rejects a 0 in either key field.
    ''' </summary>
    Private _cdAgencia As Integer
    Private _cdBanco As Integer
    Private _cdConta As Integer
    Private _cdFornecedor As Integer
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' String fields start as Nothing; Limpar sets them to empty, and _consultar writes either
    ''' empty or "0" for a null column depending on the field, which matters to the numeric checks
    ''' in _validar.
    ''' </summary>
    Private _dsEMail As String
    ''' <summary>
    ''' Stored supplier data that is loaded and compared like the other fields; it is separate from
    ''' _icSincronizando, which only steers _validar and _incluir in this class.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _nmObservacao As String
    Private _nmFornecedor As String
    ''' <summary>
    ''' Checked as a CPF when _noTipoPessoa is "1" or "3" and as a CNPJ when it is "2"; with any
    ''' other nonzero type no document check runs.
    ''' </summary>
    Private _cdCgcCpf As String
    ''' <summary>
    ''' The fields ending in Cob are loaded by _consultar but are neither copied by _clonarObjeto
    ''' nor compared in _objetoEIgual.
    ''' </summary>
    Private _cdEpCob As String
    Private _cdEp As String
    Private _cdIEstRg As String
    Private _cdTelefone As String
    ''' <summary>
    ''' Numeric text: _validar converts it to Double, treats 0 as not informed, and chooses the CPF
    ''' or CNPJ rule from its value.
    ''' </summary>
    Private _noTipoPessoa As String
    ''' <summary>
    ''' Dates are kept as the text read from the reader; no parsing or range check happens in this
    ''' class.
    ''' </summary>
    Private _dtFundNasc As String
    Private _nmFantasia As String
    Private _nmFiliacao As String
    Private _flIssRetido As String
    Private _noImovel As String
    Private _dsComplementoCob As String
    Private _noImovelCob As String
    Private _cdBairro As String
    Private _nmLogradouroCob As String
    Private _nmLogradouro As String
    Private _cdBairroCob As String
    Private _cdCidadeCob As String
    Private _cdUfCob As String
    Private _cdUF As String
    Private _cdCidade As String
    Private _dtInclusao As String
    Private _cdIMunicipal As String
    Private _dsComplemento As String
    ''' <summary>
    ''' Text loaded from No_ChecksumPAF; it is unrelated to the Integer _noCheckSum that drives the
    ''' stale-record check, and no validation or comparison here reads it.
    ''' </summary>
    Private _noChecksumPAF As String
    Private _cdTipoLogradouro As String
    Private _cdTipoLogradouroCob As String
    ''' <summary>
    ''' Code text linking the supplier to a person row; _incluir turns it into the supplier key and
    ''' uses it to choose between inserting and updating the person.
    ''' </summary>
    Private _cdPessoa As String
    Private _dsPontoDeReferencia As String
    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' The data connection is required by every load and save; DefinirBDados can replace it later.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' Only the reference is kept; each DAL call receives whatever object BDados holds at the
        ' moment of the call.
        _BDados = BDados
    End Sub

    Public Property CdAgencia() As Integer
        Get
            Return _cdAgencia
        End Get
        Set(ByVal value As Integer)
            ' The dirty flag is raised only on a real change, and it is never cleared by a setter.
            ' VB string <> treats Nothing and "" as equal, so switching between them in the string
            ' properties does not mark the object dirty.
            If _cdAgencia <> value Then
                _cdAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBanco() As Integer
        Get
            Return _cdBanco
        End Get
        Set(ByVal value As Integer)
            If _cdBanco <> value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConta() As Integer
        Get
            Return _cdConta
        End Get
        Set(ByVal value As Integer)
            If _cdConta <> value Then
                _cdConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFornecedor() As Integer
        Get
            Return _cdFornecedor
        End Get
        Set(ByVal value As Integer)
            ' CdFornecedor is half of the record key with CdPessoaUsuaria; _consultar, _salvar,
            ' _validar and _excluir all use the pair, and _incluir overwrites this half from
            ' CdPessoa or the sequence.
            If _cdFornecedor <> value Then
                _cdFornecedor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            ' Second half of the key; unlike CdFornecedor it is never generated here, so it must
            ' be set before _consultar or any save, or those calls fail.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsEMail() As String
        Get
            Return _dsEMail
        End Get
        Set(ByVal value As String)
            If _dsEMail <> value Then
                _dsEMail = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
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

    Public Property NmObservacao() As String
        Get
            Return _nmObservacao
        End Get
        Set(ByVal value As String)
            If _nmObservacao <> value Then
                _nmObservacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFornecedor() As String
        Get
            Return _nmFornecedor
        End Get
        Set(ByVal value As String)
            If _nmFornecedor <> value Then
                _nmFornecedor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCgcCpf() As String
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

    Public Property CdEpCob() As String
        Get
            Return _cdEpCob
        End Get
        Set(ByVal value As String)
            If _cdEpCob <> value Then
                _cdEpCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdEp() As String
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

    Public Property CdIEstRg() As String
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

    Public Property CdTelefone() As String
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

    Public Property NoTipoPessoa() As String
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

    Public Property DtFundNasc() As String
        Get
            Return _dtFundNasc
        End Get
        Set(ByVal value As String)
            If _dtFundNasc <> value Then
                _dtFundNasc = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFantasia() As String
        Get
            Return _nmFantasia
        End Get
        Set(ByVal value As String)
            If _nmFantasia <> value Then
                _nmFantasia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFiliacao() As String
        Get
            Return _nmFiliacao
        End Get
        Set(ByVal value As String)
            If _nmFiliacao <> value Then
                _nmFiliacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlIssRetido() As String
        Get
            Return _flIssRetido
        End Get
        Set(ByVal value As String)
            If _flIssRetido <> value Then
                _flIssRetido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoImovel() As String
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

    Public Property DsComplementoCob() As String
        Get
            Return _dsComplementoCob
        End Get
        Set(ByVal value As String)
            If _dsComplementoCob <> value Then
                _dsComplementoCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoImovelCob() As String
        Get
            Return _noImovelCob
        End Get
        Set(ByVal value As String)
            If _noImovelCob <> value Then
                _noImovelCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBairro() As String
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

    Public Property NmLogradouroCob() As String
        Get
            Return _nmLogradouroCob
        End Get
        Set(ByVal value As String)
            If _nmLogradouroCob <> value Then
                _nmLogradouroCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmLogradouro() As String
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

    Public Property CdBairroCob() As String
        Get
            Return _cdBairroCob
        End Get
        Set(ByVal value As String)
            If _cdBairroCob <> value Then
                _cdBairroCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCidadeCob() As String
        Get
            Return _cdCidadeCob
        End Get
        Set(ByVal value As String)
            If _cdCidadeCob <> value Then
                _cdCidadeCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUfCob() As String
        Get
            Return _cdUfCob
        End Get
        Set(ByVal value As String)
            If _cdUfCob <> value Then
                _cdUfCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUF() As String
        Get
            Return _cdUF
        End Get
        Set(ByVal value As String)
            ' Also the state handed to the IE check in _validar; when CdIEstRg is filled and this
            ' is empty, that check adds an error entry.
            If _cdUF <> value Then
                _cdUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCidade() As String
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

    Public Property DtInclusao() As String
        Get
            Return _dtInclusao
        End Get
        Set(ByVal value As String)
            If _dtInclusao <> value Then
                _dtInclusao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdIMunicipal() As String
        Get
            Return _cdIMunicipal
        End Get
        Set(ByVal value As String)
            If _cdIMunicipal <> value Then
                _cdIMunicipal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsComplemento() As String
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

    Public Property NoChecksumPAF() As String
        Get
            Return _noChecksumPAF
        End Get
        Set(ByVal value As String)
            If _noChecksumPAF <> value Then
                _noChecksumPAF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoLogradouro() As String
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

    Public Property CdTipoLogradouroCob() As String
        Get
            Return _cdTipoLogradouroCob
        End Get
        Set(ByVal value As String)
            If _cdTipoLogradouroCob <> value Then
                _cdTipoLogradouroCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoa() As String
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

    Public Property DsPontoDeReferencia() As String
        Get
            Return _dsPontoDeReferencia
        End Get
        Set(ByVal value As String)
            If _dsPontoDeReferencia <> value Then
                _dsPontoDeReferencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noCheckSum As Integer
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the data properties, this does not raise the dirty flag. It is concurrency
            ' state, not supplier data.
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the operation in _salvar, and Alterando alone turns on the stale-record check in
    ''' _validar; nothing inside this class sets it, so the caller decides it.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' When True, _validar returns at once and _incluir skips the person insert or update; _alterar
    ''' still writes the person row either way.
    ''' </summary>
    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to every DAL call in this class; replaced only through the constructor or
    ''' DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the data fields only. The dirty flag, NmPessoa, DsTipoPessoa, the edit mode and the
    ''' synchronizing flag keep their values.
    ''' </summary>
    Public Sub Limpar()
        ' Integer fields return to 0, the same not-informed value that _consultar writes for nulls
        ' and _validar rejects in the key fields.
        _cdAgencia = 0
        _cdBanco = 0
        _cdConta = 0
        _cdFornecedor = 0
        _cdPessoaUsuaria = 0
        _dsEMail = String.Empty
        _icSincronizado = False
        _nmObservacao = String.Empty
        _nmFornecedor = String.Empty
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
        ' Code fields become empty here, not "0", so _validar and _incluir cannot convert them
        ' until they are set again.
        _cdCidade = String.Empty
        _dtInclusao = String.Empty
        _cdIMunicipal = String.Empty
        _dsComplemento = String.Empty
        _noChecksumPAF = String.Empty
        _cdTipoLogradouro = String.Empty
        _cdTipoLogradouroCob = String.Empty
        _cdPessoa = String.Empty
        _dsPontoDeReferencia = String.Empty
        ' After Limpar, NoCheckSum is 0, so in Alterando mode the stale check passes only if the
        ' stored value is also 0; a stored 5 against 0 fails.
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Raised by every data setter and by NmPessoa on a real change; only the end of _consultar
    ''' lowers it. Because _incluir assigns CdFornecedor through its setter, a newly inserted record
    ''' can still report itself changed.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' True once any data setter has changed a value since the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Swaps the connection for later calls on this object; a copy already made by _clonarObjeto
    ''' keeps the reference it was built with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' Both parts of the key are required; 0 means not informed.
        If CdFornecedor = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Fornecedor, não foi informado o código para pesquisa")
        End If


        ' A new DAL comes from the factory on each call; no method here keeps one between calls.
        Dim dal As IFornecedorDAL = FabricaDeDados.FabricarFornecedorDAL()
        ' Declared outside Try so Finally can close it; it stays Nothing if the DAL call itself
        ' throws.
        Dim dr As Common.DbDataReader = Nothing

        Try

            ' The lookup uses the current key pair, which the row then overwrites through the same
            ' properties.
            dr = dal._consultar(BDados, CdFornecedor, CdPessoaUsuaria, "", "")


            ' When no row matches, every field keeps its previous value and no error is raised.
            If dr.Read Then
                ' Each column goes through its property setter, so a null column resets the
                ' property to its default instead of keeping the earlier value.
                If dr("Cd_Fornecedor") IsNot DBNull.Value Then
                    CdFornecedor = CType(dr("Cd_Fornecedor"), Integer)
                Else
                    CdFornecedor = 0
                End If

                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                Else
                    CdPessoaUsuaria = 0
                End If

                If dr("Cd_Agencia") IsNot DBNull.Value Then
                    CdAgencia = CType(dr("Cd_Agencia"), Integer)
                Else
                    CdAgencia = 0
                End If

                If dr("Cd_Banco") IsNot DBNull.Value Then
                    CdBanco = CType(dr("Cd_Banco"), Integer)
                Else
                    CdBanco = 0
                End If

                If dr("Cd_Conta") IsNot DBNull.Value Then
                    CdConta = CType(dr("Cd_Conta"), Integer)
                Else
                    CdConta = 0
                End If

                If dr("Ds_EMail") IsNot DBNull.Value Then
                    DsEMail = CType(dr("Ds_EMail"), String)
                Else
                    DsEMail = String.Empty
                End If

                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    IcSincronizado = False
                End If

                If dr("Nm_Observacao") IsNot DBNull.Value Then
                    NmObservacao = CType(dr("Nm_Observacao"), String)
                Else
                    NmObservacao = String.Empty
                End If

                If dr("Nm_Fornecedor") IsNot DBNull.Value Then
                    NmFornecedor = CType(dr("Nm_Fornecedor"), String)
                Else
                    NmFornecedor = String.Empty
                End If

                ' NmPessoa is filled here but is neither copied by _clonarObjeto nor compared in
                ' _objetoEIgual.
                If dr("Nm_Pessoa") IsNot DBNull.Value Then
                    NmPessoa = CType(dr("Nm_Pessoa"), String)
                Else
                    NmPessoa = String.Empty
                End If

                ' Code-like text fields default to "0" rather than empty when the column is null.
                ' The numeric comparisons in _validar and _incluir read "0" as missing, while an
                ' empty string would not convert.
                If dr("Cd_Pessoa") IsNot DBNull.Value Then
                    CdPessoa = CType(dr("Cd_Pessoa"), String)
                Else
                    ' For example, a null Cd_Pessoa becomes "0", which _incluir converts to
                    ' CdFornecedor 0 and so replaces with a sequence number.
                    CdPessoa = CType(0, String)
                End If

                If dr("Cd_CgcCpf") IsNot DBNull.Value Then
                    CdCgcCpf = CType(dr("Cd_CgcCpf"), String)
                Else
                    CdCgcCpf = String.Empty
                End If

                If dr("Cd_EpCob") IsNot DBNull.Value Then
                    CdEpCob = CType(dr("Cd_EpCob"), String)
                Else
                    CdEpCob = String.Empty
                End If

                If dr("Cd_Ep") IsNot DBNull.Value Then
                    CdEp = CType(dr("Cd_Ep"), String)
                Else
                    CdEp = String.Empty
                End If

                If dr("Cd_IEstRg") IsNot DBNull.Value Then
                    CdIEstRg = CType(dr("Cd_IEstRg"), String)
                Else
                    CdIEstRg = String.Empty
                End If

                If dr("Cd_Telefone") IsNot DBNull.Value Then
                    CdTelefone = CType(dr("Cd_Telefone"), String)
                Else
                    CdTelefone = String.Empty
                End If

                If dr("No_TipoPessoa") IsNot DBNull.Value Then
                    NoTipoPessoa = CType(dr("No_TipoPessoa"), String)
                Else
                    ' A null No_TipoPessoa becomes "0", which _validar reports as NoTipoPessoa
                    ' Obrigatório.
                    NoTipoPessoa = CType(0, String)
                End If

                If dr("Dt_FundNasc") IsNot DBNull.Value Then
                    DtFundNasc = CType(dr("Dt_FundNasc"), String)
                Else
                    DtFundNasc = String.Empty
                End If

                If dr("Nm_Fantasia") IsNot DBNull.Value Then
                    NmFantasia = CType(dr("Nm_Fantasia"), String)
                Else
                    NmFantasia = String.Empty
                End If

                If dr("Nm_Filiacao") IsNot DBNull.Value Then
                    NmFiliacao = CType(dr("Nm_Filiacao"), String)
                Else
                    NmFiliacao = String.Empty
                End If

                If dr("Fl_IssRetido") IsNot DBNull.Value Then
                    FlIssRetido = CType(dr("Fl_IssRetido"), String)
                Else
                    FlIssRetido = String.Empty
                End If

                If dr("No_Imovel") IsNot DBNull.Value Then
                    NoImovel = CType(dr("No_Imovel"), String)
                Else
                    NoImovel = CType(0, String)
                End If

                If dr("Ds_ComplementoCob") IsNot DBNull.Value Then
                    DsComplementoCob = CType(dr("Ds_ComplementoCob"), String)
                Else
                    DsComplementoCob = String.Empty
                End If

                If dr("No_ImovelCob") IsNot DBNull.Value Then
                    NoImovelCob = CType(dr("No_ImovelCob"), String)
                Else
                    NoImovelCob = CType(0, String)
                End If

                If dr("Cd_Bairro") IsNot DBNull.Value Then
                    CdBairro = CType(dr("Cd_Bairro"), String)
                Else
                    CdBairro = CType(0, String)
                End If

                If dr("Cd_TipoLogradouroCob") IsNot DBNull.Value Then
                    CdTipoLogradouroCob = CType(dr("Cd_TipoLogradouroCob"), String)
                Else
                    CdTipoLogradouroCob = CType(0, String)
                End If

                If dr("Cd_TipoLogradouro") IsNot DBNull.Value Then
                    CdTipoLogradouro = CType(dr("Cd_TipoLogradouro"), String)
                Else
                    CdTipoLogradouro = CType(0, String)
                End If

                If dr("Cd_BairroCob") IsNot DBNull.Value Then
                    CdBairroCob = CType(dr("Cd_BairroCob"), String)
                Else
                    CdBairroCob = CType(0, String)
                End If

                If dr("Cd_CidadeCob") IsNot DBNull.Value Then
                    CdCidadeCob = CType(dr("Cd_CidadeCob"), String)
                Else
                    CdCidadeCob = CType(0, String)
                End If

                If dr("Cd_UfCob") IsNot DBNull.Value Then
                    CdUfCob = CType(dr("Cd_UfCob"), String)
                Else
                    CdUfCob = CType(0, String)
                End If

                If dr("Cd_UF") IsNot DBNull.Value Then
                    CdUF = CType(dr("Cd_UF"), String)
                Else
                    CdUF = CType(0, String)
                End If

                If dr("Cd_Cidade") IsNot DBNull.Value Then
                    CdCidade = CType(dr("Cd_Cidade"), String)
                Else
                    ' A null Cd_Cidade gives "0"; _validar converts it to 0.0 and adds CdCidade
                    ' Obrigatório rather than failing the conversion.
                    CdCidade = CType(0, String)
                End If

                If dr("Dt_Inclusao") IsNot DBNull.Value Then
                    DtInclusao = CType(dr("Dt_Inclusao"), String)
                Else
                    DtInclusao = String.Empty
                End If

                If dr("Cd_IMunicipal") IsNot DBNull.Value Then
                    CdIMunicipal = CType(dr("Cd_IMunicipal"), String)
                Else
                    CdIMunicipal = String.Empty
                End If

                If dr("Ds_Complemento") IsNot DBNull.Value Then
                    DsComplemento = CType(dr("Ds_Complemento"), String)
                Else
                    DsComplemento = String.Empty
                End If

                If dr("No_ChecksumPAF") IsNot DBNull.Value Then
                    NoChecksumPAF = CType(dr("No_ChecksumPAF"), String)
                Else
                    NoChecksumPAF = String.Empty
                End If

                If dr("Nm_Logradouro") IsNot DBNull.Value Then
                    NmLogradouro = CType(dr("Nm_Logradouro"), String)
                Else
                    NmLogradouro = String.Empty
                End If

                If dr("Nm_LogradouroCob") IsNot DBNull.Value Then
                    NmLogradouroCob = CType(dr("Nm_LogradouroCob"), String)
                Else
                    NmLogradouroCob = String.Empty
                End If

                If dr("Ds_PontoDeReferencia") IsNot DBNull.Value Then
                    DsPontoDeReferencia = CType(dr("Ds_PontoDeReferencia"), String)
                Else
                    DsPontoDeReferencia = String.Empty
                End If

                ' Kept for the stale-record check in _validar, which compares it with the value
                ' stored at save time.
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    ' Set through the property, whose setter leaves the dirty flag alone.
                    NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    NoCheckSum = 0
                End If

            End If

            ' Loading goes through the setters, which raise the dirty flag. It is cleared here so
            ' a freshly read object reports no changes, even when no row was found.
            _icFoiAtualizado = False

        Catch ex As Exception

            Throw ex

        Finally
            ' Runs on success and failure, so the reader is closed even if a column is missing or
            ' a cast fails.
            If dr IsNot Nothing Then dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Incluindo and Alterando choose the operation directly. Any other mode asks the data layer
    ''' whether the key pair exists and updates or inserts to match.
    ''' </summary>
    Friend Sub _salvar()

        Try

            ' With Incluindo or Alterando no existence query runs; the DAL receives the insert or
            ' update exactly as the mode chooses.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                ' The value returned by _incluir is not used here; the chosen code stays in
                ' CdFornecedor.
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                _alterar()
            Else
                Dim dal As IFornecedorDAL = FabricaDeDados.FabricarFornecedorDAL()
                ' Example: if the pair (57, 3) is found, _alterar runs; if not, _incluir runs and
                ' may replace 57 with CdPessoa or a sequence value.
                If dal._existe(BDados, CdFornecedor, CdPessoaUsuaria) Then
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
    ''' Returns the supplier code used for the insert, which may come from CdPessoa or from the
    ''' sequence.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try

            ' This one DAL instance serves the sequence lookup, the person writes and the supplier
            ' insert.
            Dim dal As IFornecedorDAL = FabricaDeDados.FabricarFornecedorDAL()

            ' The supplier takes the person's code as its own, so supplier and person share a key;
            ' the text is converted to Integer, and a "0" from a null column gives 0 and falls
            ' through to the sequence below.
            Me.CdFornecedor = CdPessoa

            'Consultar Sequencial
            If CdFornecedor = 0 Then
                ' This has to run before _validar, which rejects a CdFornecedor of 0.
                CdFornecedor = _consultarIdentificadorFornecedor(dal)
            End If

            '-- Validar
            _validar()

            'pessoa física e pessoa fornecedor
            If Not Me.IcSincronizando Then
                ' CDbl converts the text, so CdPessoa must hold numeric text here; an empty string
                ' throws instead of taking the insert branch.
                If CDbl(CdPessoa) = CType(0, Double) Then
                    ' CdPessoa "0" means no person row is linked, so one is inserted; CdFornecedor
                    ' already holds a sequence value at this point.
                    dal._incluirPessoa(BDados, Me)
                Else
                    ' With a nonzero code the person row is inserted or updated depending on
                    ' whether that code is already stored; for example a stored "57" leads to
                    ' _alterarPessoa.
                    If Not dal._existePessoa(BDados, CdPessoa) Then
                        dal._incluirPessoa(BDados, Me)
                    Else
                        dal._alterarPessoa(BDados, Me)
                    End If
                End If
            End If

            ' The supplier row is written last, after any person write, and it still runs when
            ' IcSincronizando skipped validation and the person step.
            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return CdFornecedor

    End Function

    Friend Function _alterar() As Integer

        Try

            ' While IcSincronizando is True, _validar returns at once, so only the change check
            ' below stands before the writes.
            _validar()

            Dim dal As IFornecedorDAL = FabricaDeDados.FabricarFornecedorDAL()

            ' Validation runs before this comparison, so a stale or invalid record still raises an
            ' error even when nothing differs. When the stored row equals this object, neither
            ' table is written and the function returns 0 instead of CdFornecedor.
            If Not _registroFoiAlterado() Then Exit Function

            ' The person row is updated before the supplier row, in the same order as in _incluir.
            dal._alterarPessoa(BDados, Me)
            ' Reached only after the person update returns without an exception.
            dal._alterar(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return CdFornecedor

    End Function

    Friend Sub _excluir()

        Try

            Dim dal As IFornecedorDAL = FabricaDeDados.FabricarFornecedorDAL()
            ' Deletes by the key pair only; no validation or stale-record check runs first.
            dal._excluir(BDados, Me.CdFornecedor, Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reads the stored row into a copy and compares it with this object. The copy is needed
    ''' because _consultar overwrites every field it reads.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' The copy's setters raise its own dirty flag, which _consultar clears again; that flag
        ' plays no part in the result.
        Dim dadosDoBanco As FornecedorBO = _clonarObjeto()
        ' The copy carries the keys, so this throws when CdFornecedor or CdPessoaUsuaria is 0. If
        ' no row is found, the copy keeps the copied values.
        dadosDoBanco._consultar()

        ' Example: a stored CdBanco of 1 against this object's 2 makes _objetoEIgual return False,
        ' so this returns True and _alterar writes both rows.
        Return Not Me._objetoEIgual(dadosDoBanco)

    End Function

    ''' <summary>
    ''' Copies the keys needed by _consultar plus exactly the fields that _objetoEIgual compares.
    ''' The copy shares the same BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As FornecedorBO

        ' Built with the same constructor; the copy's NoEdicaoObjeto and IcSincronizando keep
        ' their defaults, which _consultar does not read.
        Dim _clone As New FornecedorBO(BDados)
        With _clone
            .CdAgencia = Me.CdAgencia
            .CdBanco = Me.CdBanco
            .CdConta = Me.CdConta
            .CdFornecedor = Me.CdFornecedor
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsEMail = Me.DsEMail
            .IcSincronizado = Me.IcSincronizado
            .NmObservacao = Me.NmObservacao
            .CdBairro = Me.CdBairro
            .CdCidade = Me.CdCidade
            .CdEp = Me.CdEp
            .CdIEstRg = Me.CdIEstRg
            .CdTelefone = Me.CdTelefone
            .CdTipoLogradouro = Me.CdTipoLogradouro
            .CdUF = Me.CdUF
            .DsComplemento = Me.DsComplemento
            .DtFundNasc = Me.DtFundNasc
            .NmFantasia = Me.NmFantasia
            .NmFiliacao = Me.NmFiliacao
            .NmLogradouro = Me.NmLogradouro
            .NoImovel = Me.NoImovel
            .DsPontoDeReferencia = Me.DsPontoDeReferencia

        End With

        Return _clone

    End Function

    ''' <summary>
    ''' Used by _registroFoiAlterado with a freshly read copy; its result decides whether _alterar
    ''' writes anything.
    ''' </summary>
    Friend Function _objetoEIgual(FornecedorBO As FornecedorBO) As Boolean

        ' Fields outside this list, including NmFornecedor, CdCgcCpf, NoTipoPessoa, NmPessoa and
        ' those ending in Cob, are not compared, so a change confined to them still returns True.
        ' The string checks treat Nothing and "" as equal, as the setters do.
        With FornecedorBO

            ' Returns at the first difference; the order of the checks does not change the result.
            If .CdAgencia <> Me.CdAgencia Then Return False
            If .CdBanco <> Me.CdBanco Then Return False
            If .CdConta <> Me.CdConta Then Return False
            If .CdFornecedor <> Me.CdFornecedor Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .DsEMail <> Me.DsEMail Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmObservacao <> Me.NmObservacao Then Return False
            If .CdBairro <> Me.CdBairro Then Return False
            If .CdCidade <> Me.CdCidade Then Return False
            If .CdEp <> Me.CdEp Then Return False
            If .CdIEstRg <> Me.CdIEstRg Then Return False
            If .CdTelefone <> Me.CdTelefone Then Return False
            If .CdTipoLogradouro <> Me.CdTipoLogradouro Then Return False
            If .CdUF <> Me.CdUF Then Return False
            If .DsComplemento <> Me.DsComplemento Then Return False
            If .DtFundNasc <> Me.DtFundNasc Then Return False
            If .NmFantasia <> Me.NmFantasia Then Return False
            If .NmFiliacao <> Me.NmFiliacao Then Return False
            If .NmLogradouro <> Me.NmLogradouro Then Return False
            If .NoImovel <> Me.NoImovel Then Return False
            If .DsPontoDeReferencia <> Me.DsPontoDeReferencia Then Return False

        End With

        ' Reached only when all 22 listed fields match.
        Return True

    End Function

    ''' <summary>
    ''' Obtem o próximo identificador para uso do FornecedorBO
    ''' </summary>
    ''' <param name="dal">interface da dal em uso</param>
    ''' <returns>retorna um inteiro com o próximo sequencial</returns>
    Private Function _consultarIdentificadorFornecedor(ByRef dal As IFornecedorDAL) As Integer

        ' Called only from _incluir when CdFornecedor is 0; the DAL's value is returned without
        ' any check here.
        Return dal._consultarIdentificador(BDados)

    End Function


    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal value As String)
            ' NmPessoa raises the dirty flag like the data properties do.
            If _nmPessoa <> value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _nmPessoa As String

    Public Property DsTipoPessoa() As String
        Get
            Return _dsTipoPessoa
        End Get
        Set(ByVal value As String)
            ' Does not raise the dirty flag, and no load, copy or comparison here uses it.
            _dsTipoPessoa = value
        End Set
    End Property
    Private _dsTipoPessoa As String

    Private Sub _validar()

        ' The DAL is used only for the checksum lookup in Alterando mode.
        Dim dal As IFornecedorDAL = FabricaDeDados.FabricarFornecedorDAL()

        ' Collects one entry per failed rule, named after the property, for the exception thrown
        ' at the end.
        Dim erros As New Generic.List(Of ExceptionValidacaoVO)
        ' Set together with every Add, so it is True exactly when erros is not empty.
        Dim icErro As Boolean = False

        ' Synchronization skips every rule below, including the required fields and the
        ' stale-record check.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        '-- validação concorrencia
        Dim noCheckSumBase As Integer
        ' The stale-record check runs only in Alterando mode. NoCheckSum is the value loaded by
        ' _consultar, so an object that was never loaded, or was loaded before someone else saved,
        ' fails here. The existence fallback in _salvar does not set this mode and so skips the
        ' check.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
            ' Example: a loaded NoCheckSum of 7 and a stored value of 8 after another save give 8
            ' <> 7, so the record is reported as stale.
            noCheckSumBase = dal._obterNoCheckSum(BDados, CdFornecedor, CdPessoaUsuaria)

            If noCheckSumBase <> NoCheckSum Then
                ' The stale-record entry is filed under CdFornecedor, and the remaining rules
                ' still run after it.
                erros.Add(New ExceptionValidacaoVO("CdFornecedor", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        '-- Consistencia dos Dados
        If CdPessoaUsuaria = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            icErro = True
        End If

        ' When called from _incluir, 0 here means both CdPessoa and the sequence lookup gave 0.
        If CdFornecedor = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdFornecedor", "Obrigatório"))
            icErro = True
        End If

        ' Nothing compares equal to String.Empty in VB, so a name that was never set fails too.
        If Me.NmFornecedor = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("NmFornecedor", "Obrigatório"))
            icErro = True
        End If


        'Se tem Tipo pessoa informado
        If Not NoTipoPessoa = CType(0, Double) Then

            'Valida CPF ou CNPJ
            If NoTipoPessoa = CType(1, Double) Or NoTipoPessoa = CType(3, Double) Then

                If Not Validador.CPF.Validar(CdCgcCpf) Then
                    erros.Add(New ExceptionValidacaoVO("CdCgcCpf", "CPF Inválido"))
                    icErro = True
                End If

            ElseIf NoTipoPessoa = CType(2, Double) Then

                If Not Validador.CNPJ.Validar(CdCgcCpf) Then
                    erros.Add(New ExceptionValidacaoVO("CdCgcCpf", "CNPJ Inválido"))
                    icErro = True
                End If

            End If

            '--- Valida IE e RG
            If Not CdIEstRg = String.Empty Then
                ' CdUF is tested here as text, so "0" passes this test and is handed to the IE
                ' validator.
                If Not CdUF = String.Empty Then
                    If Not Validador.InscricaoEstadual.ChecaInscrEstadual(CdUF, CdIEstRg) Then
                        erros.Add(New ExceptionValidacaoVO("CdIEstRg", "IE inválido"))
                        icErro = True
                    End If
                Else
                    erros.Add(New ExceptionValidacaoVO("CdIEstRg", "Quando for informado IE tem informar o UF"))
                    icErro = True
                End If
            End If

        Else
            erros.Add(New ExceptionValidacaoVO("NoTipoPessoa", "Obrigatório"))
            icErro = True
        End If

        ' As with NoTipoPessoa, these address codes are text converted to Double for the
        ' comparison. "0" counts as missing, but an empty or non-numeric value throws a cast error
        ' instead of adding a validation entry.
        If CdUF = CType(0, Double) Then
            erros.Add(New ExceptionValidacaoVO("CdUf", "Obrigatório"))
            icErro = True
        End If

        If CdCidade = CType(0, Double) Then
            erros.Add(New ExceptionValidacaoVO("CdCidade", "Obrigatório"))
            icErro = True
        End If

        If CdTipoLogradouro = CType(0, Double) Then
            erros.Add(New ExceptionValidacaoVO("CdTipoLogradouro", "Obrigatório"))
            icErro = True
        End If

        ' NmLogradouro is plain text, checked for emptiness rather than converted.
        If Me.NmLogradouro = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("NmLogradouro", "Obrigatório"))
            icErro = True
        End If

        If CdBairro = CType(0, Double) Then
            erros.Add(New ExceptionValidacaoVO("CdBairro", "Obrigatório"))
            icErro = True
        End If

        If CdEp = CType(0, Double) Then
            erros.Add(New ExceptionValidacaoVO("CdEp", "Obrigatório"))
            icErro = True
        End If

        ' All rules run before anything is thrown, so the caller gets every failing field in one
        ' ErroValidacaoException rather than only the first.
        If icErro Then
            ' Example message for key 57: "Erro na validação da Fornecedor 57"; the collected
            ' entries travel with it as the third argument.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Fornecedor {0}", CdFornecedor.ToString), Nothing, erros)
        End If

    End Sub

End Class
