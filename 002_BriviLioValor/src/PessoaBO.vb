' Holds one person record in memory, loads it from the database through an IPessoaDAL built by
' FabricaDeDados, and writes it back. Every guarded setter raises _icFoiAtualizado when a value
' actually changes, and _consultar clears that flag after loading, so FoiAtualizado reports edits
' made since the last load. _salvar chooses between _incluir and _alterar from NoEdicaoObjeto, or
' asks the DAL whether CdPessoa exists. Both writes pass through _validar; _alterar also reloads
' the stored row into a clone and skips the write when the compared fields match. The related city
' is loaded lazily and cached per Contexto.IdConexao, on the same shared BancoDeDados used by
' every DAL call.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common
Imports BriviLio.Valor.Controlador

''' <summary>
''' Each instance stands for one person row keyed by CdPessoa. A new IPessoaDAL is built on every
''' operation, while the BancoDeDados in _BDados is kept for the object's whole life.
''' </summary>
Public Class PessoaBO

    #Region " Construtores "
    

    ''' <summary>
    ''' Friend, so only code in this assembly creates instances. _clonarObjeto uses the same
    ''' constructor to build a sibling bound to the same BancoDeDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        MyBase.New()

        ' Only the reference is kept. Every DAL call and the lazily built CidadeBO use this object
        ' until DefinirBDados replaces it.
        _BDados = BDados

    End Sub

    #End Region    
    
    #Region " Atributos "
    
    ''' <summary>
    ''' Integer codes start at 0. In CdPessoa and CdCidade a 0 means no code was informed, and it
    ''' makes _consultar, Consultar, _validar and _obterCidade throw.
    ''' </summary>
    Private _cdBairro As Int32
    Private _cdBairroCob As Int32
    ''' <summary>
    ''' String fields stay Nothing until Limpar or a load sets them. VB's string &lt;&gt; treats
    ''' Nothing and String.Empty as equal, so a setter moving between the two does not mark the
    ''' object as changed.
    ''' </summary>
    Private _cdCgcCpf As String
    ''' <summary>
    ''' Loaded by neither load method and kept out of the clone and the comparison; only callers of
    ''' CdCidadeIBGE set it.
    ''' </summary>
    Private _cdCidade As Int32
    Private _cdCidadeIBGE As Int32
    Private _cdCidadeCob As Int32
    Private _cdEp As String
    Private _cdEpCob As String
    Private _cdIEstRg As String
    Private _cdIMunicipal As String
    ''' <summary>
    ''' Primary key: it drives every query, the existence check in _salvar, the checksum lookup in
    ''' _validar and the deletion.
    ''' </summary>
    Private _cdPessoa As Int32
    Private _cdTelefone As String
    Private _cdTipoLogradouro As Int32
    Private _cdTipoLogradouroCob As Int32
    Private _cdUF As Int32
    Private _cdUfCob As Int32
    Private _dsComplemento As String
    Private _dsComplementoCob As String
    ''' <summary>
    ''' Dates use Date.MinValue (VB Nothing) both when never set and when the column is null, so the
    ''' two cases cannot be told apart after a load.
    ''' </summary>
    Private _dtFundNasc As Date
    Private _dtInclusao As Date
    Private _flIssRetido As Boolean
    ''' <summary>
    ''' Persisted flag, read from Ic_Sincronizado and compared on update. _icSincronizando, in
    ''' contrast, is never loaded, saved or compared.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _nmFantasia As String
    Private _nmFiliacao As String
    Private _nmPessoa As String
    ''' <summary>
    ''' Compared by _objetoEIgual, so it takes part in change detection. It is separate from
    ''' _noCheckSum, which guards against concurrent edits.
    ''' </summary>
    Private _noChecksumPAF As Int32
    Private _noImovel As Int32
    Private _noImovelCob As Int32
    ''' <summary>
    ''' Byte range is 0 to 255. A column value outside it raises an overflow during the implicit
    ''' conversion in the load methods.
    ''' </summary>
    Private _noTipoPessoa As Byte
    Private _dsTipoPessoa As String
    ''' <summary>
    ''' The sigla and name fields for UF, city and bairro are filled from the query result. They are
    ''' neither copied by _clonarObjeto nor compared by _objetoEIgual, so editing only them does not
    ''' make _alterar write.
    ''' </summary>
    Private _dsSiglaUF As String
    Private _dsSiglaUFCob As String
    Private _nmCidade As String
    Private _nmCidadeCob As String
    Private _nmBairro As String
    Private _nmBairroCob As String
    Private _dsEMailCliente As String
    Private _dsEmailFornecedor As String
    Private _nmTipoLogradouro As String
    Private _nmLogradouro As String
    Private _nmTipoLogradouroCob As String
    Private _nmLogradouroCob As String
    Private _dsPontoDeReferencia As String
    Private _nmEMail As String
    ''' <summary>
    ''' Binary content from the Im_Pessoa column. This class compares it by reference everywhere,
    ''' never by content.
    ''' </summary>
    Private _imPessoa As Byte()
    ''' <summary>
    ''' Uso interno, este campo não é verificado nas alterações, pois pode ser alterado em outras classes, 
    ''' porém garante que ele foi atualizado
    ''' Caso queira que ele também seja atualizado não deve ser ultilizado o Incluir / Alterar 
    ''' e sim o Excluir e Incluir novamente
    ''' </summary>
    ''' <remarks></remarks>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Tells _salvar which DAL operation to run and tells _validar whether to check the checksum.
    ''' Limpar and the load methods do not touch it.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and skips both the checksum check and the required-key
    ''' check.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Nothing for a Boolean is False, so a new instance reports FoiAtualizado as False until a
    ''' setter changes a value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    ''' <summary>
    ''' Holds the Contexto.IdConexao value recorded when _cidadeBO was built. It starts at 0, and
    ''' any mismatch makes _obterCidade build a new CidadeBO.
    ''' </summary>
    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' Variavel do tipo CidadeBO, que ao invocar a propriedade "Cidade", tera
    ''' o carregamento dos atributos de acordo com o identificador setado.
    ''' <seealso cref="CidadeBO"/>
    ''' </summary>
    ''' <remarks></remarks>
    Friend _cidadeBO As CidadeBO
    ''' <summary>
    ''' Loaded only by _consultar, and kept out of the clone and the comparison.
    ''' </summary>
    Private _nmEMailContasPagar As String
    
    #End Region
        
    #Region " Propriedades "
    ''' <summary>
    ''' Campo identificador do Bairro
    ''' </summary>
    ''' <value>CdBairro</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdBairro() As Int32        
        Get
            Return _cdBairro
        End Get
        Set(ByVal value As Int32)
            ' The value is compared before it is assigned, so setting the current value again
            ' leaves the dirty flag alone. For example, with CdBairro already 10, assigning 10
            ' keeps FoiAtualizado False, while assigning 11 sets it True. Every guarded setter in
            ' this class follows the same pattern.
            If Not _cdBairro = value Then
                _cdBairro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do BairroCob
    ''' </summary>
    ''' <value>CdBairroCob</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdBairroCob() As Int32        
        Get
            Return _cdBairroCob
        End Get
        Set(ByVal value As Int32)
            If Not _cdBairroCob = value Then
                _cdBairroCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do CgcCpf
    ''' </summary>
    ''' <value>CdCgcCpf</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdCgcCpf() As String        
        Get
            Return _cdCgcCpf
        End Get
        Set(ByVal value As String)
            ' String form of the guard. VB's <> treats Nothing as "", so changing Nothing to "" is
            ' not counted, but under Option Compare Binary changing "abc" to "ABC" is.
            If _cdCgcCpf <> value Then
                _cdCgcCpf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do Cidade
    ''' </summary>
    ''' <value>CdCidade</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdCidade() As Int32        
        Get
            Return _cdCidade
        End Get
        Set(ByVal value As Int32)
            If Not _cdCidade = value Then
                _cdCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do CidadeIBGE
    ''' </summary>
    ''' <value>CdCidadeIBGE</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdCidadeIBGE() As Int32        
        Get
            Return _cdCidadeIBGE
        End Get
        Set(ByVal value As Int32)
            ' Guarded like the other codes, but it is outside the clone and the comparison, so
            ' changing only this value does not make _alterar write.
            If Not _cdCidadeIBGE = value Then
                _cdCidadeIBGE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do CidadeCob
    ''' </summary>
    ''' <value>CdCidadeCob</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdCidadeCob() As Int32        
        Get
            Return _cdCidadeCob
        End Get
        Set(ByVal value As Int32)
            If Not _cdCidadeCob = value Then
                _cdCidadeCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do Ep
    ''' </summary>
    ''' <value>CdEp</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdEp() As String        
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
    ''' <summary>
    ''' Campo identificador do EpCob
    ''' </summary>
    ''' <value>CdEpCob</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdEpCob() As String        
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
    ''' <summary>
    ''' Campo identificador do IEstRg
    ''' </summary>
    ''' <value>CdIEstRg</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdIEstRg() As String        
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
    ''' <summary>
    ''' Campo identificador do IMunicipal
    ''' </summary>
    ''' <value>CdIMunicipal</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdIMunicipal() As String        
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
    ''' <summary>
    ''' Campo identificador do Pessoa
    ''' </summary>
    ''' <value>CdPessoa</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdPessoa() As Int32        
        Get
            Return _cdPessoa
        End Get
        Set(ByVal value As Int32)
            ' Changing the key here only marks the object dirty. The next query, update or delete
            ' then targets the new code.
            If Not _cdPessoa = value Then
                _cdPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do Telefone
    ''' </summary>
    ''' <value>CdTelefone</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdTelefone() As String        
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
    ''' <summary>
    ''' Campo identificador do TipoLogradouro
    ''' </summary>
    ''' <value>CdTipoLogradouro</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdTipoLogradouro() As Int32        
        Get
            Return _cdTipoLogradouro
        End Get
        Set(ByVal value As Int32)
            If Not _cdTipoLogradouro = value Then
                _cdTipoLogradouro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do TipoLogradouroCob
    ''' </summary>
    ''' <value>CdTipoLogradouroCob</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdTipoLogradouroCob() As Int32        
        Get
            Return _cdTipoLogradouroCob
        End Get
        Set(ByVal value As Int32)
            If Not _cdTipoLogradouroCob = value Then
                _cdTipoLogradouroCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do UF
    ''' </summary>
    ''' <value>CdUF</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdUF() As Int32        
        Get
            Return _cdUF
        End Get
        Set(ByVal value As Int32)
            If Not _cdUF = value Then
                _cdUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do UfCob
    ''' </summary>
    ''' <value>CdUfCob</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property CdUfCob() As Int32        
        Get
            Return _cdUfCob
        End Get
        Set(ByVal value As Int32)
            If Not _cdUfCob = value Then
                _cdUfCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do Complemento
    ''' </summary>
    ''' <value>DsComplemento</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property DsComplemento() As String        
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
    ''' <summary>
    ''' Campo identificador do ComplementoCob
    ''' </summary>
    ''' <value>DsComplementoCob</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property DsComplementoCob() As String        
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
    ''' <summary>
    ''' Campo identificador do FundNasc
    ''' </summary>
    ''' <value>DtFundNasc</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property DtFundNasc() As Date        
        Get
            Return _dtFundNasc
        End Get
        Set(ByVal value As Date)
            ' Dates compare by their full value including time. A date-only value therefore
            ' differs from a date-time on the same day.
            If _dtFundNasc <> value Then
                _dtFundNasc = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do Inclusao
    ''' </summary>
    ''' <value>DtInclusao</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property DtInclusao() As Date        
        Get
            Return _dtInclusao
        End Get
        Set(ByVal value As Date)
            If _dtInclusao <> value Then
                _dtInclusao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do IssRetido
    ''' </summary>
    ''' <value>FlIssRetido</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property FlIssRetido() As Boolean        
        Get
            Return _flIssRetido
        End Get
        Set(ByVal value As Boolean)
            ' The Boolean setters use the same guard. Assigning Nothing means assigning False.
            If Not _flIssRetido = value Then
                _flIssRetido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do Sincronizado
    ''' </summary>
    ''' <value>IcSincronizado</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property IcSincronizado() As Boolean        
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do Fantasia
    ''' </summary>
    ''' <value>NmFantasia</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NmFantasia() As String        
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
    ''' <summary>
    ''' Campo identificador do Filiacao
    ''' </summary>
    ''' <value>NmFiliacao</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NmFiliacao() As String        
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
    ''' <summary>
    ''' Campo identificador do Pessoa
    ''' </summary>
    ''' <value>NmPessoa</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NmPessoa() As String        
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
    ''' <summary>
    ''' Campo identificador do ChecksumPAF
    ''' </summary>
    ''' <value>NoChecksumPAF</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NoChecksumPAF() As Int32        
        Get
            Return _noChecksumPAF
        End Get
        Set(ByVal value As Int32)
            If Not _noChecksumPAF = value Then
                _noChecksumPAF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do Imovel
    ''' </summary>
    ''' <value>NoImovel</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NoImovel() As Int32        
        Get
            Return _noImovel
        End Get
        Set(ByVal value As Int32)
            If Not _noImovel = value Then
                _noImovel = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do ImovelCob
    ''' </summary>
    ''' <value>NoImovelCob</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NoImovelCob() As Int32        
        Get
            Return _noImovelCob
        End Get
        Set(ByVal value As Int32)
            If Not _noImovelCob = value Then
                _noImovelCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do TipoPessoa
    ''' </summary>
    ''' <value>NoTipoPessoa</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NoTipoPessoa() As Byte        
        Get
            Return _noTipoPessoa
        End Get
        Set(ByVal value As Byte)
            ' Only a real change of the byte value sets the flag. The numeric code and
            ' DsTipoPessoa are set independently of each other.
            If Not _noTipoPessoa = value Then
                _noTipoPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do TipoPessoa
    ''' </summary>
    ''' <value>DsTipoPessoa</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property DsTipoPessoa() As String
        Get
            Return _dsTipoPessoa
        End Get
        Set(ByVal value As String)
            If _dsTipoPessoa <> value Then
                _dsTipoPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do SiglaUF
    ''' </summary>
    ''' <value>DsSiglaUF</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property DsSiglaUF() As String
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
    ''' <summary>
    ''' Campo identificador do SiglaUFCob
    ''' </summary>
    ''' <value>DsSiglaUFCob</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property DsSiglaUFCob() As String
        Get
            Return _dsSiglaUFCob
        End Get
        Set(ByVal value As String)
            If _dsSiglaUFCob <> value Then
                _dsSiglaUFCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do Cidade
    ''' </summary>
    ''' <value>NmCidade</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NmCidade() As String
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
    ''' <summary>
    ''' Campo identificador do Cidade
    ''' </summary>
    ''' <value>NmCidadeCob</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NmCidadeCob() As String
        Get
            Return _nmCidadeCob
        End Get
        Set(ByVal value As String)
            If _nmCidadeCob <> value Then
                _nmCidadeCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do Bairro
    ''' </summary>
    ''' <value>NmBairro</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NmBairro() As String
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
    ''' <summary>
    ''' Campo identificador do Bairro
    ''' </summary>
    ''' <value>NmBairroCob</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NmBairroCob() As String
        Get
            Return _nmBairroCob
        End Get
        Set(ByVal value As String)
            If _nmBairroCob <> value Then
                _nmBairroCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do EMailCliente
    ''' </summary>
    ''' <value>DsEMailCliente</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property DsEMailCliente() As String
        Get
            Return _dsEMailCliente
        End Get
        Set(ByVal value As String)
            If _dsEMailCliente <> value Then
                _dsEMailCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do EmailFornecedor
    ''' </summary>
    ''' <value>DsEmailFornecedor</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property DsEmailFornecedor() As String
        Get
            Return _dsEmailFornecedor
        End Get
        Set(ByVal value As String)
            If _dsEmailFornecedor <> value Then
                _dsEmailFornecedor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do TipoLogradouro
    ''' </summary>
    ''' <value>NmTipoLogradouro</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NmTipoLogradouro() As String
        Get
            Return _nmTipoLogradouro
        End Get
        Set(ByVal value As String)
            If _nmTipoLogradouro <> value Then
                _nmTipoLogradouro = value
                _icFoiAtualizado = True
            End If
            _nmTipoLogradouro = value
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do TipoLogradouro
    ''' </summary>
    ''' <value>NmLogradouro</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NmLogradouro() As String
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
    ''' <summary>
    ''' Campo identificador do TipoLogradouroCob
    ''' </summary>
    ''' <value>NmTipoLogradouroCob</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NmTipoLogradouroCob() As String
        Get
            Return _nmTipoLogradouroCob
        End Get
        Set(ByVal value As String)
            If _nmTipoLogradouroCob <> value Then
                _nmTipoLogradouroCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do LogradouroCob
    ''' </summary>
    ''' <value>NmLogradouroCob</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NmLogradouroCob() As String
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
    ''' <summary>
    ''' Campo identificador do PontoDeReferencia
    ''' </summary>
    ''' <value>DsPontoDeReferencia</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property DsPontoDeReferencia() As String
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
    ''' <summary>
    ''' Campo identificador do EMail
    ''' </summary>
    ''' <value>NmEMail</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NmEMail() As String        
        Get
            Return _nmEMail
        End Get
        Set(ByVal value As String)
            If _nmEMail <> value Then
                _nmEMail = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Campo identificador do Pessoa
    ''' </summary>
    ''' <value>ImPessoa</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property ImPessoa() As Byte()        
        Get
            Return _imPessoa
        End Get
        Set(ByVal value As Byte())
            ' Reference check: passing the same array instance is not a change. A new array with
            ' identical bytes is a change, and so is replacing an array with Nothing.
            If Not ReferenceEquals(_imPessoa, value) Then
                _imPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Uso interno, este campo não é verificado nas alterações, pois pode ser alterado em outras classes,
    ''' porém garante que ele foi atualizado
    ''' Caso queira que ele também seja atualizado não deve ser ultilizado o Incluir / Alterar
    ''' e sim o Excluir e Incluir novamente
    ''' </summary>
    ''' <value>CdPessoa</value>
    ''' <returns></returns>
    ''' <remarks>BriviLio.Valor</remarks>
    Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)            
            ' No guard and no dirty flag. This value is the concurrency token that _validar
            ' compares with the stored checksum, and it is set by _consultar or by the caller.
            _noCheckSum = value            
        End Set
    End Property    
    ''' <summary>
    ''' Tipo de operacao que o objeto esta sendo usado para incluir ou alterar na tabela
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As TipoEdicao)
            ' Plain assignment without the dirty flag, because it describes the pending operation
            ' rather than row data.
            _noEdicaoObjeto = Value
        End Set
    End Property
    
    Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            ' Transient switch read only by _validar. It is never loaded, saved, cloned or
            ' compared.
            _icSincronizando = Value
        End Set
    End Property

    ReadOnly Property BDados() As BancoDeDados
        Get
            ' Exposes the shared BancoDeDados to the DAL calls and to clones. DefinirBDados is the
            ' way to replace it.
            Return _BDados
        End Get
    End Property

    #End Region

    #Region " Metodos "
    
    ''' <summary>
    ''' Resets the row values to empty defaults by writing the fields directly, which bypasses the
    ''' setters. The dirty flag, NoEdicaoObjeto, IcSincronizando, the database reference and the
    ''' cached CidadeBO keep their state.
    ''' </summary>
    Public Sub Limpar()

        '+ Atributos 
        _cdBairro = 0
        _cdBairroCob = 0
        ' Strings become String.Empty here rather than Nothing. For the <> comparisons used in the
        ' setters and in _objetoEIgual the two are equivalent.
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
        _cdTipoLogradouroCob = 0
        _cdUF = 0
        _cdUfCob = 0
        _dsComplemento = String.Empty
        _dsComplementoCob = String.Empty
        ' Nothing for a Date gives Date.MinValue, the same value a null Dt_FundNasc column loads
        ' as.
        _dtFundNasc = Nothing
        _dtInclusao = Nothing
        ' Nothing for a Boolean is False, the same value a null Fl_IssRetido loads as.
        _flIssRetido = Nothing
        _icSincronizado = Nothing
        _nmFantasia = String.Empty
        _nmFiliacao = String.Empty
        _nmLogradouro = String.Empty
        _nmLogradouroCob = String.Empty

        _nmPessoa = String.Empty
        _noChecksumPAF = 0
        _noImovel = 0
        _noImovelCob = 0
        _noTipoPessoa = 0
        _dsTipoPessoa = String.Empty
        _dsSiglaUF = String.Empty
        _dsSiglaUFCob = String.Empty
        _nmCidade = String.Empty
        _nmCidadeCob = String.Empty
        _nmBairro = String.Empty
        _nmBairroCob = String.Empty
        _dsEMailCliente = String.Empty

        _nmLogradouro = String.Empty
        _nmLogradouroCob = String.Empty
        _dsPontoDeReferencia = String.Empty
        _nmTipoLogradouro = String.Empty
        _nmTipoLogradouroCob = String.Empty
        _dsEmailFornecedor = String.Empty

        ' Drops this object's reference only. A clone that shares the array keeps it.
        _imPessoa = Nothing
        ' Nothing for an Int32 is 0, matching what _consultar stores for a null No_CheckSum.
        _noCheckSum = Nothing

    End Sub


    ''' <summary>
    ''' True once any guarded setter has changed a value since construction or since _consultar
    ''' finished. Limpar and Consultar do not reset it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean

        '+ Retorno 
        Return _icFoiAtualizado

    End Function
    
    ''' <summary>
    ''' Later DAL calls and clones use the new object. An already cached _cidadeBO keeps the one it
    ''' was built with until the connection id changes or the cache is dropped.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados) 

        '+ Definição da base de dados 
        _BDados = BDados

    End Sub
    ''' <summary>
    ''' Responsável pela consulta da tabela de pessoas, com os atributos da classe já setados.
    ''' </summary>
    ''' <remarks>Preencherá os atributos de acordo com os Ds nos registros de saida.</remarks>    
    Friend Sub _consultar()

        '+ Validação 
        If Me.CdPessoa = 0 Then
            ' Zero is the no-key value, so it is rejected before any database work.
            Throw New Exception("Erro na consulta da Pessoa, não foi informado o código para pesquisa")
        End If

        '+ Declaração de variaveis e objetos 
        Dim DAL As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
        ' Starts as Nothing so the Finally block can tell whether the DAL returned a reader before
        ' something failed.
        Dim dbDataReader As DbDataReader = Nothing

        Try
            '+ Consulta 
            dbDataReader = DAL._consultar(Me.BDados, Me.CdPessoa, "", "", "", "", "", "")

            ' Only the first row is used. If no row matches, every field keeps its current value
            ' and only the dirty flag is cleared below.
            If dbDataReader.Read() Then
                If Not dbDataReader("Cd_Pessoa") Is DBNull.Value Then
                    ' Each column is tested for DBNull first, because assigning DBNull.Value to a
                    ' typed property would fail. Present values are converted implicitly from
                    ' Object, so a column of an incompatible type raises a cast error here.
                    Me.CdPessoa = dbDataReader("Cd_Pessoa")
                Else : Me.CdPessoa = Nothing
                End If

                If Not dbDataReader("Cd_Bairro") Is DBNull.Value Then
                    ' A null integer column becomes Nothing, which is 0 and cannot be told apart
                    ' from a stored 0.
                    Me.CdBairro = dbDataReader("Cd_Bairro")
                Else : Me.CdBairro = Nothing
                End If

                If Not dbDataReader("Cd_BairroCob") Is DBNull.Value Then
                    Me.CdBairroCob = dbDataReader("Cd_BairroCob")
                Else : Me.CdBairroCob = Nothing
                End If

                If Not dbDataReader("Cd_CgcCpf") Is DBNull.Value Then
                    ' A null text column becomes String.Empty.
                    Me.CdCgcCpf = dbDataReader("Cd_CgcCpf")
                Else : Me.CdCgcCpf = String.Empty
                End If

                If Not dbDataReader("Cd_Cidade") Is DBNull.Value Then
                    Me.CdCidade = dbDataReader("Cd_Cidade")
                Else : Me.CdCidade = Nothing
                End If

                If Not dbDataReader("Cd_CidadeCob") Is DBNull.Value Then
                    Me.CdCidadeCob = dbDataReader("Cd_CidadeCob")
                Else : Me.CdCidadeCob = Nothing
                End If

                If Not dbDataReader("Cd_Ep") Is DBNull.Value Then
                    Me.CdEp = dbDataReader("Cd_Ep")
                Else : Me.CdEp = String.Empty
                End If

                If Not dbDataReader("Cd_EpCob") Is DBNull.Value Then
                    Me.CdEpCob = dbDataReader("Cd_EpCob")
                Else : Me.CdEpCob = String.Empty
                End If

                If Not dbDataReader("Cd_IEstRg") Is DBNull.Value Then
                    Me.CdIEstRg = dbDataReader("Cd_IEstRg")
                Else : Me.CdIEstRg = String.Empty
                End If

                If Not dbDataReader("Cd_IMunicipal") Is DBNull.Value Then
                    Me.CdIMunicipal = dbDataReader("Cd_IMunicipal")
                Else : Me.CdIMunicipal = String.Empty
                End If

                If Not dbDataReader("Cd_TipoLogradouro") Is DBNull.Value Then
                    Me.CdTipoLogradouro = dbDataReader("Cd_TipoLogradouro")
                Else : Me.CdTipoLogradouro = Nothing
                End If

                If Not dbDataReader("Nm_TipoLogradouro") Is DBNull.Value Then
                    ' The street type name is loaded here together with its code. Consultar reads
                    ' the code but not this name.
                    Me.NmTipoLogradouro = dbDataReader("Nm_TipoLogradouro")
                Else : Me.NmTipoLogradouro = String.Empty
                End If

                If Not dbDataReader("Cd_TipoLogradouroCob") Is DBNull.Value Then
                    Me.CdTipoLogradouroCob = dbDataReader("Cd_TipoLogradouroCob")
                Else : Me.CdTipoLogradouroCob = Nothing
                End If

                If Not dbDataReader("Nm_TipoLogradouroCob") Is DBNull.Value Then
                    Me.NmTipoLogradouroCob = dbDataReader("Nm_TipoLogradouroCob")
                Else : Me.NmTipoLogradouroCob = String.Empty
                End If

                If Not dbDataReader("Cd_Telefone") Is DBNull.Value Then
                    Me.CdTelefone = dbDataReader("Cd_Telefone")
                Else : Me.CdTelefone = String.Empty
                End If

                If Not dbDataReader("Cd_UF") Is DBNull.Value Then
                    Me.CdUF = dbDataReader("Cd_UF")
                Else : Me.CdUF = Nothing
                End If

                If Not dbDataReader("Cd_UfCob") Is DBNull.Value Then
                    Me.CdUfCob = dbDataReader("Cd_UfCob")
                Else : Me.CdUfCob = Nothing
                End If

                If Not dbDataReader("Ds_Complemento") Is DBNull.Value Then
                    Me.DsComplemento = dbDataReader("Ds_Complemento")
                Else : Me.DsComplemento = String.Empty
                End If

                If Not dbDataReader("Ds_ComplementoCob") Is DBNull.Value Then
                    Me.DsComplementoCob = dbDataReader("Ds_ComplementoCob")
                Else : Me.DsComplementoCob = String.Empty
                End If

                If Not dbDataReader("Ds_EMailCliente") Is DBNull.Value Then
                    Me.DsEMailCliente = dbDataReader("Ds_EMailCliente")
                Else : Me.DsEMailCliente = String.Empty
                End If

                If Not dbDataReader("Ds_EMailFornecedor") Is DBNull.Value Then
                    Me.DsEmailFornecedor = dbDataReader("Ds_EMailFornecedor")
                Else : Me.DsEmailFornecedor = String.Empty
                End If

                ' The only place the Nm_EMailContasPagar column is read.
                If Not dbDataReader("Nm_EMailContasPagar") Is DBNull.Value Then
                    Me.NmEMailContasPagar = dbDataReader("Nm_EMailContasPagar")
                Else : Me.NmEMailContasPagar = String.Empty
                End If


                If Not dbDataReader("Dt_FundNasc") Is DBNull.Value Then
                    ' A null date loads as Date.MinValue.
                    Me.DtFundNasc = dbDataReader("Dt_FundNasc")
                Else : Me.DtFundNasc = Nothing
                End If

                If Not dbDataReader("Dt_Inclusao") Is DBNull.Value Then
                    Me.DtInclusao = dbDataReader("Dt_Inclusao")
                Else : Me.DtInclusao = Nothing
                End If

                If Not dbDataReader("Fl_IssRetido") Is DBNull.Value Then
                    ' A null flag loads as False.
                    Me.FlIssRetido = dbDataReader("Fl_IssRetido")
                Else : Me.FlIssRetido = Nothing
                End If

                If Not dbDataReader("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = dbDataReader("Ic_Sincronizado")
                Else : Me.IcSincronizado = Nothing
                End If

                If Not dbDataReader("Nm_Fantasia") Is DBNull.Value Then
                    Me.NmFantasia = dbDataReader("Nm_Fantasia")
                Else : Me.NmFantasia = String.Empty
                End If

                If Not dbDataReader("Nm_Filiacao") Is DBNull.Value Then
                    Me.NmFiliacao = dbDataReader("Nm_Filiacao")
                Else : Me.NmFiliacao = String.Empty
                End If

                If Not dbDataReader("Nm_Pessoa") Is DBNull.Value Then
                    Me.NmPessoa = dbDataReader("Nm_Pessoa")
                Else : Me.NmPessoa = String.Empty
                End If

                If Not dbDataReader("No_ChecksumPAF") Is DBNull.Value Then
                    ' Loaded because _objetoEIgual compares it. Without it, _registroFoiAlterado
                    ' would see a difference whenever the in-memory value is nonzero.
                    Me.NoChecksumPAF = dbDataReader("No_ChecksumPAF")
                Else : Me.NoChecksumPAF = Nothing
                End If

                If Not dbDataReader("No_Imovel") Is DBNull.Value Then
                    Me.NoImovel = dbDataReader("No_Imovel")
                Else : Me.NoImovel = Nothing
                End If

                If Not dbDataReader("No_ImovelCob") Is DBNull.Value Then
                    Me.NoImovelCob = dbDataReader("No_ImovelCob")
                Else : Me.NoImovelCob = Nothing
                End If

                If Not dbDataReader("No_TipoPessoa") Is DBNull.Value Then
                    ' Implicit narrowing to Byte: a stored value above 255 throws
                    ' OverflowException.
                    Me.NoTipoPessoa = dbDataReader("No_TipoPessoa")
                Else : Me.NoTipoPessoa = Nothing
                End If

                If Not dbDataReader("Ds_TipoPessoa") Is DBNull.Value Then
                    Me.DsTipoPessoa = dbDataReader("Ds_TipoPessoa")
                Else : Me.DsTipoPessoa = String.Empty
                End If

                If Not dbDataReader("Ds_SiglaUF") Is DBNull.Value Then
                    Me.DsSiglaUF = dbDataReader("Ds_SiglaUF")
                Else : Me.DsSiglaUF = String.Empty
                End If

                If Not dbDataReader("Ds_SiglaUFCob") Is DBNull.Value Then
                    Me.DsSiglaUFCob = dbDataReader("Ds_SiglaUFCob")
                Else : Me.DsSiglaUFCob = String.Empty
                End If

                If Not dbDataReader("Nm_Cidade") Is DBNull.Value Then
                    Me.NmCidade = dbDataReader("Nm_Cidade")
                Else : Me.NmCidade = String.Empty
                End If

                If Not dbDataReader("Nm_CidadeCob") Is DBNull.Value Then
                    Me.NmCidadeCob = dbDataReader("Nm_CidadeCob")
                Else : Me.NmCidadeCob = String.Empty
                End If

                If Not dbDataReader("Nm_Logradouro") Is DBNull.Value Then
                    Me.NmLogradouro = dbDataReader("Nm_Logradouro")
                Else : Me.NmLogradouro = String.Empty
                End If

                If Not dbDataReader("Nm_LogradouroCob") Is DBNull.Value Then
                    Me.NmLogradouroCob = dbDataReader("Nm_LogradouroCob")
                Else : Me.NmLogradouroCob = String.Empty
                End If

                If Not dbDataReader("Nm_Bairro") Is DBNull.Value Then
                    Me.NmBairro = dbDataReader("Nm_Bairro")
                Else : Me.NmBairro = String.Empty
                End If

                If Not dbDataReader("Nm_BairroCob") Is DBNull.Value Then
                    Me.NmBairroCob = dbDataReader("Nm_BairroCob")
                Else : Me.NmBairroCob = String.Empty
                End If

                If Not dbDataReader("Ds_PontoDeReferencia") Is DBNull.Value Then
                    Me.DsPontoDeReferencia = dbDataReader("Ds_PontoDeReferencia")
                Else : Me.DsPontoDeReferencia = String.Empty
                End If

                If Not dbDataReader("Nm_EMail") Is DBNull.Value Then
                    Me.NmEMail = dbDataReader("Nm_EMail")
                Else : Me.NmEMail = String.Empty
                End If

                If Not dbDataReader("Im_Pessoa") Is DBNull.Value Then
                    ' CType to Byte() expects the provider to return binary columns as byte
                    ' arrays. Each load produces a new array instance, and the reference check in
                    ' ImPessoa counts that as a change.
                    Me.ImPessoa = CType(dbDataReader("Im_Pessoa"), Byte())
                Else : Me.ImPessoa = Nothing
                End If


                If Not dbDataReader("No_CheckSum") Is DBNull.Value Then
                    ' Loaded so that a later update can show, through _validar, that the stored
                    ' row still carries the same checksum. A null column gives 0.
                    Me.NoCheckSum = dbDataReader("No_CheckSum")
                Else : Me.NoCheckSum = 0
                End If

            End If

            ' The setters used during the load raised the flag, and clearing it afterwards makes
            ' FoiAtualizado mean edited since loaded. It runs even when no row was read.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error. The reader is Nothing only when the DAL call itself
            ' threw.
            If Not dbDataReader Is Nothing Then
                dbDataReader.Close()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Picks the write operation. Incluir inserts, Alterar updates, and any other NoEdicaoObjeto
    ''' asks the DAL whether CdPessoa exists, then updates or inserts to match.
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' The explicit modes skip the existence query. Alterar is also the only mode in which
            ' _validar checks the checksum.
            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim DAL As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
                ' Example: NoEdicaoObjeto is neither Incluir nor Alterar and CdPessoa 42 is
                ' already stored, so _alterar runs; if 42 is absent, _incluir runs. On this path
                ' _validar does not see Alterar, so no checksum check happens before the update.
                If DAL._existe(Me.BDados, Me.CdPessoa) Then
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
    ''' Validates first so a rejected object never reaches the insert. The DAL receives this whole
    ''' instance and reads its properties itself.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim DAL As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
            ' In Incluir mode validation only requires a nonzero CdPessoa, unless IcSincronizando
            ' is set, so the caller must assign the key before inserting.
            _validar()
            DAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Order matters: validation, including the checksum check in Alterar mode, runs before the
    ''' comparison, and the comparison runs before the write.
    ''' </summary>
    Friend Function _alterar() As Object
        Try
            _validar()
            Dim DAL As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
            ' Reads the stored row through a clone. When every compared field matches, the
            ' function leaves without calling the DAL, so no update is sent.
            If Not _registroFoiAlterado() Then Exit Function
            DAL._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by key alone. No validation, checksum or change check is done first.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim DAL As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
            DAL._excluir(Me.BDados, Me.CdPessoa)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' True when the stored row differs from this object in any field _objetoEIgual checks.
    ''' Example: in memory CdBairro is 12 and the stored value is 10, so the clone reloads 10, the
    ''' comparison fails at CdBairro and the result is True.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' A clone is used so the reload does not overwrite this object's pending values, its dirty
        ' flag or its NoCheckSum.
        Dim Objeto As PessoaBO = _clonarObjeto()
        ' Throws if CdPessoa is 0, just as a direct load does.
        Objeto._consultar()
        Return Not _objetoEIgual(Objeto)
    End Function

    ''' <summary>
    ''' Builds a new instance on the same BancoDeDados and copies, through the setters, the same
    ''' fields _objetoEIgual compares. The clone therefore starts with its dirty flag True and with
    ''' its own default NoEdicaoObjeto, NoCheckSum and IcSincronizando.
    ''' </summary>
    Friend Function _clonarObjeto() As PessoaBO
        Dim Objeto As PessoaBO
        Objeto = New PessoaBO(Me.BDados)
        With Objeto
            .CdBairro = Me.CdBairro
            .CdBairroCob = Me.CdBairroCob
            .CdCgcCpf = Me.CdCgcCpf
            .CdCidade = Me.CdCidade
            .CdCidadeCob = Me.CdCidadeCob
            .CdEp = Me.CdEp
            .CdEpCob = Me.CdEpCob
            .CdIEstRg = Me.CdIEstRg
            .CdIMunicipal = Me.CdIMunicipal
            ' The key must be copied because the clone's _consultar queries by it.
            .CdPessoa = Me.CdPessoa
            .CdTelefone = Me.CdTelefone
            .CdTipoLogradouro = Me.CdTipoLogradouro
            .CdTipoLogradouroCob = Me.CdTipoLogradouroCob
            .CdUF = Me.CdUF
            .CdUfCob = Me.CdUfCob
            .DsComplemento = Me.DsComplemento
            .DsComplementoCob = Me.DsComplementoCob
            .DtFundNasc = Me.DtFundNasc
            .DtInclusao = Me.DtInclusao
            .FlIssRetido = Me.FlIssRetido
            .IcSincronizado = Me.IcSincronizado
            .NmFantasia = Me.NmFantasia
            .NmFiliacao = Me.NmFiliacao
            .NmLogradouro = Me.NmLogradouro
            .NmLogradouroCob = Me.NmLogradouroCob
            .NmPessoa = Me.NmPessoa
            .NoChecksumPAF = Me.NoChecksumPAF
            .NoImovel = Me.NoImovel
            .NoImovelCob = Me.NoImovelCob
            .NoTipoPessoa = Me.NoTipoPessoa
            .DsPontoDeReferencia = Me.DsPontoDeReferencia
            .NmEMail = Me.NmEMail
            ' The array is shared rather than copied, so both objects point to the same bytes.
            .ImPessoa = Me.ImPessoa
        End With
        Return Objeto
    End Function

    ''' <summary>
    '''  Funcao que verifica se o objeto serializado e igual ao objeto que esta sendo instanciado.
    ''' </summary>
    ''' <param name="PessoaBO">Objeto da classe que esta sendo comparada</param>
    ''' <returns>True quando o objeto e igual e false quando e diferente</returns>
    ''' <remarks></remarks>    
    Friend Function _objetoEIgual(ByVal PessoaBO As PessoaBO) As Boolean

        ' Checks one field at a time and returns False at the first difference. The order affects
        ' only how soon it stops, not the result.
        With PessoaBO            
            If Not .CdBairro = Me.CdBairro Then
                Return False
            ElseIf Not .CdBairroCob = Me.CdBairroCob Then
                Return False
            ' String fields use <>, where Nothing and "" are equal. A stored null that loaded as
            ' "" therefore matches an in-memory Nothing.
            ElseIf .CdCgcCpf <> Me.CdCgcCpf Then
                Return False
            ElseIf Not .CdCidade = Me.CdCidade Then
                Return False
            ElseIf Not .CdCidadeCob = Me.CdCidadeCob Then
                Return False
            ElseIf .CdEp <> Me.CdEp Then
                Return False
            ElseIf .CdEpCob <> Me.CdEpCob Then
                Return False
            ElseIf .CdIEstRg <> Me.CdIEstRg Then
                Return False
            ElseIf .CdIMunicipal <> Me.CdIMunicipal Then
                Return False
            ElseIf Not .CdPessoa = Me.CdPessoa Then
                Return False
            ElseIf .CdTelefone <> Me.CdTelefone Then
                Return False
            ElseIf Not .CdTipoLogradouro = Me.CdTipoLogradouro Then
                Return False
            ElseIf Not .CdTipoLogradouroCob = Me.CdTipoLogradouroCob Then
                Return False
            ElseIf Not .CdUF = Me.CdUF Then
                Return False
            ElseIf Not .CdUfCob = Me.CdUfCob Then
                Return False
            ElseIf .DsComplemento <> Me.DsComplemento Then
                Return False
            ElseIf .DsComplementoCob <> Me.DsComplementoCob Then
                Return False
            ' Dates compare by exact value. A null date loaded as Date.MinValue equals one that
            ' was never set.
            ElseIf .DtFundNasc <> Me.DtFundNasc Then
                Return False
            ElseIf .DtInclusao <> Me.DtInclusao Then
                Return False
            ElseIf Not .FlIssRetido = Me.FlIssRetido Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf .NmFantasia <> Me.NmFantasia Then
                Return False
            ElseIf .NmFiliacao <> Me.NmFiliacao Then
                Return False
            ElseIf .NmLogradouro <> Me.NmLogradouro Then
                Return False
            ElseIf .NmLogradouroCob <> Me.NmLogradouroCob Then
                Return False
            ElseIf .NmPessoa <> Me.NmPessoa Then
                Return False
            ElseIf Not .NoChecksumPAF = Me.NoChecksumPAF Then
                Return False
            ElseIf Not .NoImovel = Me.NoImovel Then
                Return False
            ElseIf Not .NoImovelCob = Me.NoImovelCob Then
                Return False
            ElseIf Not .NoTipoPessoa = Me.NoTipoPessoa Then
                Return False            
            ElseIf .DsPontoDeReferencia <> Me.DsPontoDeReferencia Then
                Return False
            ElseIf .NmEMail <> Me.NmEMail Then
                Return False
            ElseIf Not ReferenceEquals(.ImPessoa, Me.ImPessoa) Then
                Return False
            Else
                ' Reached only when every listed field matched.
                Return True
            End If        
        End With

    End Function

    ''' <summary>
    ''' Returns whatever identifier the DAL computes for the current BancoDeDados. It changes
    ''' nothing on this object.
    ''' </summary>
    Private Function _consultarIdentificadorPessoa(ByRef dal As IPessoaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function


    ''' <summary>
    ''' Wraps _obterCidade in an open/close pair on the shared BancoDeDados. Passing IcRefresh as
    ''' True forces a new query even when the cached city already matches.
    ''' </summary>
    Friend Function Cidade(Optional IcRefresh As Boolean = False) As BriviLio.Valor.CidadeBO
        Try
            _BDados.AbrirConexao()
            Return _obterCidade(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection even when the cached CidadeBO is returned without a query, and
            ' also when the lookup throws.
            _BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Como o sql server não permite duas querys com mesma conexão, ao invocar um objeto
    ''' que trabalha com outra conexao, ela sera criada como um objeto privado referente
    ''' aquela conexao para ser ultilizada como variavel em todas as transações. (ESTE COMENTARIO VALE PARA QUALQUER LINGUAGEM)
    ''' </summary>
    ''' <param name="IcRefresh"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _obterCidade(Optional IcRefresh As Boolean = False) As BriviLio.Valor.CidadeBO
        ' The cache is rebuilt when it is empty or when Contexto.IdConexao has changed. Example: a
        ' city built while IdConexao was 3 is replaced by a new CidadeBO on a later call under 4,
        ' and 4 is recorded.
        If _cidadeBO Is Nothing Or Not _idConexaoCarregada = Contexto.IdConexao Then
            _cidadeBO = New BriviLio.Valor.CidadeBO(Me.BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        ' Runs after the cache setup, so an empty CidadeBO may be created even though this call
        ' then throws because CdCidade is 0.
        If Me.CdCidade = 0 Then
            Dim ncd As String = String.Empty
            ' The message names the CdCidade property as the missing code.
            ncd = "CdCidade"
            Throw New Exception(" 'Na PessoaBO' quando foi pesquisar cidade não foi informado o código " & ncd)
        End If

        ' Cache hit: with CdCidade 7 and the cached city already 7, no query runs. After CdCidade
        ' becomes 8, the same instance is queried again with 8.
        If Not IcRefresh Then
            If Me.CdCidade = _cidadeBO.CdCidade Then
                Return _cidadeBO
            End If
        End If

        Try
            With _cidadeBO                
                ' Writes the code into the cached instance before loading it. The field and the
                ' CdCidade property hold the same value.
                .CdCidade = _cdCidade
                ._consultar()
            End With
        Catch ex As Exception
            ' Drops a possibly half-filled instance so the next call starts with a new one.
            _cidadeBO = Nothing
            Throw ex
        End Try

        Return _cidadeBO
    End Function

    #End Region

    ''' <summary>
    ''' Same guarded setter as the others. _consultar loads this value, and it stays outside the
    ''' clone and the comparison.
    ''' </summary>
    Property NmEMailContasPagar() As String
        Get
            Return _nmEMailContasPagar
        End Get
        Set(ByVal value As String)
            If _nmEMailContasPagar <> value Then
                _nmEMailContasPagar = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Valida as propriedades character e numerica, caso exista algum erro sera disparado uma exception
    ''' com os dados de qual objeto esta com erro.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _validar()
        ' Failures are collected in Lista first, so one ErroValidacaoException can report the
        ' checksum and the key problem together.
        Dim DAL As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
        Dim Lista As New List(Of ExceptionValidacaoVO)
        Dim FlNotificarUsuario As Boolean = False

        ' Este campo não é verificado nas alterações, pois pode ser alterado em outras classes, 
        ' porém garante que ele foi atualizado e é ultilizado dentro da classe.
        ' Caso queira que ele também seja atualizado não deve ser ultilizado o Incluir / Alterar
        ' e sim o Excluir e Incluir novamente
        If Me.IcSincronizando Then Exit Sub

        '+ Checksum        
        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then

            ' Optimistic concurrency check: the checksum stored now must equal the one loaded with
            ' the record. Example: NoCheckSum was loaded as 5 and the stored value is now 6, so
            ' validation fails and the update is refused.
            If DAL._obterNoCheckSum(Me.BDados, Me.CdPessoa) <> Me.NoCheckSum Then
                Lista.Add(New ExceptionValidacaoVO("CdPessoa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                FlNotificarUsuario = True
            End If

        End If


        '+ Verifica CONSTRAINT NOT NULL 
        If CdPessoa = 0 Then
            ' Required in every mode. This check runs after the checksum query, so both errors can
            ' appear in the list.
            Lista.Add(New ExceptionValidacaoVO("CdPessoa", "Obrigatório"))
            FlNotificarUsuario = True
        End If

        ' Thrown only after both checks have run, carrying the collected field errors. The message
        ' includes CdPessoa.
        If FlNotificarUsuario Then Throw New ErroValidacaoException(String.Format("Erro na validação da cidade {0}", Me.CdPessoa.ToString), Nothing, Lista)

    End Sub


    ''' <summary>
    ''' Consulta a pessoa e carrega os dados retornados do banco para os atributos do objeto.
    ''' </summary>
    Friend Sub Consultar()
        '+ Validação 
        If Me.CdPessoa = 0 Then
            ' Same key rule as _consultar: zero is rejected before any query.
            Throw New Exception("Erro na consulta da Pessoa, não foi informado o código para pesquisa")
        End If

        '+ Declaração de variaveis e objetos 
        Dim DAL As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
        ' Has no explicit initializer, but a VB local reference starts as Nothing, and the Finally
        ' block relies on that.
        Dim dbDataReader As DbDataReader


        Try
            ' Same query as _consultar, but fewer columns are copied. The street type names, all
            ' e-mail fields, NoChecksumPAF, DsPontoDeReferencia, ImPessoa and NoCheckSum keep
            ' their previous values, so a later update is checked against the checksum from the
            ' last _consultar or from the caller.
            dbDataReader = DAL._consultar(Me.BDados, Me.CdPessoa, "", "", "", "", "", "")

            dbDataReader.Read()
            ' Values go through the guarded setters and the flag is not cleared at the end.
            ' FoiAtualizado is therefore True after this load whenever any loaded value differed
            ' from the previous one.
            If Not dbDataReader("Cd_Pessoa") Is DBNull.Value Then
                Me.CdPessoa = dbDataReader("Cd_Pessoa")
            Else : Me.CdPessoa = Nothing
            End If

            If Not dbDataReader("Cd_Bairro") Is DBNull.Value Then
                Me.CdBairro = dbDataReader("Cd_Bairro")
            Else : Me.CdBairro = Nothing
            End If

            If Not dbDataReader("Cd_BairroCob") Is DBNull.Value Then
                Me.CdBairroCob = dbDataReader("Cd_BairroCob")
            Else : Me.CdBairroCob = Nothing
            End If

            If Not dbDataReader("Cd_CgcCpf") Is DBNull.Value Then
                Me.CdCgcCpf = dbDataReader("Cd_CgcCpf")
            Else : Me.CdCgcCpf = String.Empty
            End If

            If Not dbDataReader("Cd_Cidade") Is DBNull.Value Then
                Me.CdCidade = dbDataReader("Cd_Cidade")
            Else : Me.CdCidade = Nothing
            End If

            If Not dbDataReader("Cd_CidadeCob") Is DBNull.Value Then
                Me.CdCidadeCob = dbDataReader("Cd_CidadeCob")
            Else : Me.CdCidadeCob = Nothing
            End If

            If Not dbDataReader("Cd_Ep") Is DBNull.Value Then
                Me.CdEp = dbDataReader("Cd_Ep")
            Else : Me.CdEp = String.Empty
            End If

            If Not dbDataReader("Cd_EpCob") Is DBNull.Value Then
                Me.CdEpCob = dbDataReader("Cd_EpCob")
            Else : Me.CdEpCob = String.Empty
            End If

            If Not dbDataReader("Cd_IEstRg") Is DBNull.Value Then
                Me.CdIEstRg = dbDataReader("Cd_IEstRg")
            Else : Me.CdIEstRg = String.Empty
            End If

            If Not dbDataReader("Cd_IMunicipal") Is DBNull.Value Then
                Me.CdIMunicipal = dbDataReader("Cd_IMunicipal")
            Else : Me.CdIMunicipal = String.Empty
            End If



            If Not dbDataReader("Cd_TipoLogradouro") Is DBNull.Value Then
                Me.CdTipoLogradouro = dbDataReader("Cd_TipoLogradouro")
            Else : Me.CdTipoLogradouro = Nothing
            End If

            If Not dbDataReader("Cd_TipoLogradouroCob") Is DBNull.Value Then
                Me.CdTipoLogradouroCob = dbDataReader("Cd_TipoLogradouroCob")
            Else : Me.CdTipoLogradouroCob = Nothing
            End If

            If Not dbDataReader("Cd_Telefone") Is DBNull.Value Then
                Me.CdTelefone = dbDataReader("Cd_Telefone")
            Else : Me.CdTelefone = String.Empty
            End If

            If Not dbDataReader("Cd_UF") Is DBNull.Value Then
                Me.CdUF = dbDataReader("Cd_UF")
            Else : Me.CdUF = Nothing
            End If

            If Not dbDataReader("Cd_UfCob") Is DBNull.Value Then
                Me.CdUfCob = dbDataReader("Cd_UfCob")
            Else : Me.CdUfCob = Nothing
            End If

            If Not dbDataReader("Ds_Complemento") Is DBNull.Value Then
                Me.DsComplemento = dbDataReader("Ds_Complemento")
            Else : Me.DsComplemento = String.Empty
            End If

            If Not dbDataReader("Ds_ComplementoCob") Is DBNull.Value Then
                Me.DsComplementoCob = dbDataReader("Ds_ComplementoCob")
            Else : Me.DsComplementoCob = String.Empty
            End If

            If Not dbDataReader("Dt_FundNasc") Is DBNull.Value Then
                ' A null date loads as Date.MinValue, the same as in _consultar.
                Me.DtFundNasc = dbDataReader("Dt_FundNasc")
            Else : Me.DtFundNasc = Nothing
            End If

            If Not dbDataReader("Dt_Inclusao") Is DBNull.Value Then
                Me.DtInclusao = dbDataReader("Dt_Inclusao")
            Else : Me.DtInclusao = Nothing
            End If

            If Not dbDataReader("Fl_IssRetido") Is DBNull.Value Then
                Me.FlIssRetido = dbDataReader("Fl_IssRetido")
            Else : Me.FlIssRetido = Nothing
            End If

            If Not dbDataReader("Ic_Sincronizado") Is DBNull.Value Then
                Me.IcSincronizado = dbDataReader("Ic_Sincronizado")
            Else : Me.IcSincronizado = Nothing
            End If

            If Not dbDataReader("Nm_Fantasia") Is DBNull.Value Then
                Me.NmFantasia = dbDataReader("Nm_Fantasia")
            Else : Me.NmFantasia = String.Empty
            End If

            If Not dbDataReader("Nm_Filiacao") Is DBNull.Value Then
                Me.NmFiliacao = dbDataReader("Nm_Filiacao")
            Else : Me.NmFiliacao = String.Empty
            End If

            If Not dbDataReader("Nm_Pessoa") Is DBNull.Value Then
                Me.NmPessoa = dbDataReader("Nm_Pessoa")
            Else : Me.NmPessoa = String.Empty
            End If


            If Not dbDataReader("No_Imovel") Is DBNull.Value Then
                Me.NoImovel = dbDataReader("No_Imovel")
            Else : Me.NoImovel = Nothing
            End If

            If Not dbDataReader("No_ImovelCob") Is DBNull.Value Then
                Me.NoImovelCob = dbDataReader("No_ImovelCob")
            Else : Me.NoImovelCob = Nothing
            End If

            If Not dbDataReader("No_TipoPessoa") Is DBNull.Value Then
                Me.NoTipoPessoa = dbDataReader("No_TipoPessoa")
            Else : Me.NoTipoPessoa = Nothing
            End If

            If Not dbDataReader("Ds_TipoPessoa") Is DBNull.Value Then
                ' A null Ds_TipoPessoa becomes String.Empty, as in _consultar.
                Me.DsTipoPessoa = dbDataReader("Ds_TipoPessoa")
            Else : Me.DsTipoPessoa = String.Empty
            End If

            If Not dbDataReader("Ds_SiglaUF") Is DBNull.Value Then
                Me.DsSiglaUF = dbDataReader("Ds_SiglaUF")
            Else : Me.DsSiglaUF = String.Empty
            End If

            If Not dbDataReader("Ds_SiglaUFCob") Is DBNull.Value Then
                Me.DsSiglaUFCob = dbDataReader("Ds_SiglaUFCob")
            Else : Me.DsSiglaUFCob = String.Empty
            End If

            ' The city names are read in a different order from _consultar. Each column goes to
            ' its own property, so the order does not change the result.
            If Not dbDataReader("Nm_CidadeCob") Is DBNull.Value Then
                Me.NmCidadeCob = dbDataReader("Nm_CidadeCob")
            Else : Me.NmCidadeCob = String.Empty
            End If

            If Not dbDataReader("Nm_Cidade") Is DBNull.Value Then
                Me.NmCidade = dbDataReader("Nm_Cidade")
            Else : Me.NmCidade = String.Empty
            End If

            If Not dbDataReader("Nm_Bairro") Is DBNull.Value Then
                Me.NmBairro = dbDataReader("Nm_Bairro")
            Else : Me.NmBairro = String.Empty
            End If

            If Not dbDataReader("Nm_BairroCob") Is DBNull.Value Then
                Me.NmBairroCob = dbDataReader("Nm_BairroCob")
            Else : Me.NmBairroCob = String.Empty
            End If

            If Not dbDataReader("Nm_Logradouro") Is DBNull.Value Then
                Me.NmLogradouro = dbDataReader("Nm_Logradouro")
            Else : Me.NmLogradouro = String.Empty
            End If

            If Not dbDataReader("Nm_LogradouroCob") Is DBNull.Value Then
                Me.NmLogradouroCob = dbDataReader("Nm_LogradouroCob")
            Else : Me.NmLogradouroCob = String.Empty
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on every exit once the DAL has returned one.
            If Not dbDataReader Is Nothing Then
                dbDataReader.Close()
            End If
        End Try

    End Sub

End Class
