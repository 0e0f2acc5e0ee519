' Holds one employee record with its person and address data, loads it through a data-access
' object from FabricaDeDados, validates it and writes it back. Each tracked setter that really
' changes a value raises _icFoiAtualizado, which FoiAtualizado reports and _consultar clears after
' loading. _salvar chooses _incluir or _alterar from NoEdicaoObjeto, or asks the data layer
' whether the key pair CdFuncionario and CdPessoaUsuaria already exists. Both write paths call
' _validar before any write; it gathers every broken rule into one ErroValidacaoException.
' _alterar writes only when a reloaded copy made by _clonarObjeto differs from this object, and
' IcSincronizando turns off validation and the person writes in _incluir.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' The constructor is Friend, so only code in this assembly can create instances. It must supply
''' the BancoDeDados that every later query and write in the class passes to the data layer.
''' </summary>
Public Class FuncionarioBO
#Region "Atributos"

    ''' <summary>
    ''' These backing fields start at their type defaults: 0, False, Nothing for strings and
    ''' DateTime.MinValue for dates. They keep those values until a setter, Limpar or _consultar
    ''' fills them.
    ''' </summary>
    Private _cdBanco As Integer
    Private _cdAgencia As String
    Private _dvAgencia As Integer
    Private _cdConta As String
    Private _dvConta As Integer
    Private _cdCidadeNaturalidade As Integer
    Private _cdFuncao As Integer
    Private _cdFuncionario As Integer
    Private _cdPessoa As Integer
    Private _cdHorarioTrabalho As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoEstadoCivil As Byte
    Private _cdUFNaturalidade As String
    ''' <summary>
    ''' DateTime.MinValue stands for "no date" in this field and in _dtDemissao, because Limpar and
    ''' _consultar both store it when there is no value or the column is null.
    ''' </summary>
    Private _dtAdmissao As DateTime
    Private _dtDemissao As DateTime
    Private _flPermitirDigNumCracha As Byte
    Private _icSincronizado As Boolean
    Private _nmCatCNH As String
    Private _nmCategoriaCertAlistamento As String
    Private _nmCertAlistamento As String
    Private _nmCNH As String
    Private _nmConjuge As String
    Private _nmCTPS As String
    Private _nmSerieCertAlistamento As String
    Private _nmSerieCTPS As String
    Private _noPisPasep As String
    Private _noSecaoEleitoral As String
    Private _noTituloEleitor As String
    Private _noZonaEleitoral As String
    Private _qtDepMenor14Anos As Byte
    Private _qtHorasBancoHoras As Integer
    Private _tpGrauInstrucao As Byte
    Private _tpNacionalidade As Byte
    Private _tpOptanteValeTransporte As Byte
    Private _tpSexo As Byte

    ''' <summary>
    ''' These person and address fields are loaded from the same row as the employee columns.
    ''' _incluir and _alterar pass the whole object to the person writes, so they travel with the
    ''' employee data.
    ''' </summary>
    Private _nmFuncao As String
    Private _nmFuncionario As String
    Private _cdCgcCpf As String
    Private _cdEpCob As String
    Private _cdEp As String
    Private _cdIEstRg As String
    Private _cdTelefone As String
    Private _noTipoPessoa As String
    Private _noCor As Integer
    ''' <summary>
    ''' This is held as a String, not a DateTime, so _validar can only test it for being empty. No
    ''' date parsing or range check happens in this class.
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
    Private _noChecksumPAF As String
    Private _nmGrupoCliente As String
    Private _dsSiglaUF As String
    Private _dsSiglaUFCob As String
    Private _nmCidade As String
    Private _nmCidadeCob As String
    Private _nmBairro As String
    Private _nmBairroCob As String
    Private _cdTipoLogradouro As String
    Private _cdTipoLogradouroCob As String
    Private _dsPontoDeReferencia As String

    ''' <summary>
    ''' _consultar reads this from No_CheckSum. When editing, _validar compares it with the value
    ''' the data layer reports now, so it must come from the most recent load of the record.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' This keeps the enum default until a caller sets NoEdicaoObjeto. Any value other than
    ''' Incluindo or Editando makes _salvar look the record up before choosing insert or update.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' This is passed to every data-access call. Copies built by _clonarObjeto receive this same
    ''' reference, so a reload of a copy uses the same database context.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag. Tracked setters set it only on a real change, and only _consultar clears it.
    ''' Limpar writes fields directly and leaves it as it was.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer
    Private _nmPessoa As String
    Private _dsTipoPessoa As String

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Only the BancoDeDados reference is stored here. String fields therefore remain Nothing
    ''' rather than String.Empty until Limpar, a setter or _consultar assigns them.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Every tracked property in this region follows one pattern: the setter compares the new value
    ''' with the stored one, and only on a difference stores it and raises _icFoiAtualizado.
    ''' </summary>
    Public Property CdBanco() As Integer
        Get
            Return _cdBanco
        End Get
        Set(ByVal NewValue As Integer)
            ' Example: setting 341 when 341 is already stored does nothing, and FoiAtualizado
            ' stays as it was; setting 341 over 0 stores it and sets the flag.
            If _cdBanco <> NewValue Then
                _cdBanco = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdAgencia() As String
        Get
            Return _cdAgencia
        End Get
        Set(ByVal NewValue As String)
            ' VB string comparison treats Nothing and String.Empty as equal. Assigning "" to a
            ' field that holds Nothing neither stores "" nor marks the object changed, so the
            ' field stays Nothing.
            If _cdAgencia <> NewValue Then
                _cdAgencia = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DvAgencia() As Integer
        Get
            Return _dvAgencia
        End Get
        Set(ByVal NewValue As Integer)
            If _dvAgencia <> NewValue Then
                _dvAgencia = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConta() As String
        Get
            Return _cdConta
        End Get
        Set(ByVal NewValue As String)
            If _cdConta <> NewValue Then
                _cdConta = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DvConta() As Integer
        Get
            Return _dvConta
        End Get
        Set(ByVal NewValue As Integer)
            If _dvConta <> NewValue Then
                _dvConta = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCidadeNaturalidade() As Integer
        Get
            Return _cdCidadeNaturalidade
        End Get
        Set(ByVal NewValue As Integer)
            If _cdCidadeNaturalidade <> NewValue Then
                _cdCidadeNaturalidade = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFuncao() As Integer
        Get
            Return _cdFuncao
        End Get
        Set(ByVal NewValue As Integer)
            If _cdFuncao <> NewValue Then
                _cdFuncao = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFuncionario() As Integer
        Get
            Return _cdFuncionario
        End Get
        Set(ByVal NewValue As Integer)
            If _cdFuncionario <> NewValue Then
                _cdFuncionario = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoa() As Integer
        Get
            Return _cdPessoa
        End Get
        Set(ByVal NewValue As Integer)
            If _cdPessoa <> NewValue Then
                _cdPessoa = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdHorarioTrabalho() As Integer
        Get
            Return _cdHorarioTrabalho
        End Get
        Set(ByVal NewValue As Integer)
            If _cdHorarioTrabalho <> NewValue Then
                _cdHorarioTrabalho = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal NewValue As Integer)
            If _cdPessoaUsuaria <> NewValue Then
                _cdPessoaUsuaria = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Byte range is 0 to 255. _consultar assigns the column value by implicit conversion, so a
    ''' stored value outside that range raises an OverflowException during the load.
    ''' </summary>
    Public Property CdTipoEstadoCivil() As Byte
        Get
            Return _cdTipoEstadoCivil
        End Get
        Set(ByVal NewValue As Byte)
            If _cdTipoEstadoCivil <> NewValue Then
                _cdTipoEstadoCivil = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is kept as a String, but _validar tests it with Val. Text whose numeric reading is 0,
    ''' such as "", "0" or "abc", counts as missing.
    ''' </summary>
    Public Property CdUFNaturalidade() As String
        Get
            Return _cdUFNaturalidade
        End Get
        Set(ByVal NewValue As String)
            If _cdUFNaturalidade <> NewValue Then
                _cdUFNaturalidade = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' DateTime inequality is exact to the tick, so a value that differs only in its time part
    ''' still counts as a change and raises the flag.
    ''' </summary>
    Public Property DtAdmissao() As DateTime
        Get
            Return _dtAdmissao
        End Get
        Set(ByVal NewValue As DateTime)
            If _dtAdmissao <> NewValue Then
                _dtAdmissao = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtDemissao() As DateTime
        Get
            Return _dtDemissao
        End Get
        Set(ByVal NewValue As DateTime)
            If _dtDemissao <> NewValue Then
                _dtDemissao = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlPermitirDigNumCracha() As Byte
        Get
            Return _flPermitirDigNumCracha
        End Get
        Set(ByVal NewValue As Byte)
            If _flPermitirDigNumCracha <> NewValue Then
                _flPermitirDigNumCracha = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This differs from IcSincronizando. It is data loaded from Ic_Sincronizado and is tracked,
    ''' copied and compared like any other column, while IcSincronizando only steers validation and
    ''' the person writes.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal NewValue As Boolean)
            If _icSincronizado <> NewValue Then
                _icSincronizado = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCatCNH() As String
        Get
            Return _nmCatCNH
        End Get
        Set(ByVal NewValue As String)
            If _nmCatCNH <> NewValue Then
                _nmCatCNH = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCategoriaCertAlistamento() As String
        Get
            Return _nmCategoriaCertAlistamento
        End Get
        Set(ByVal NewValue As String)
            If _nmCategoriaCertAlistamento <> NewValue Then
                _nmCategoriaCertAlistamento = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCertAlistamento() As String
        Get
            Return _nmCertAlistamento
        End Get
        Set(ByVal NewValue As String)
            If _nmCertAlistamento <> NewValue Then
                _nmCertAlistamento = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCNH() As String
        Get
            Return _nmCNH
        End Get
        Set(ByVal NewValue As String)
            If _nmCNH <> NewValue Then
                _nmCNH = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmConjuge() As String
        Get
            Return _nmConjuge
        End Get
        Set(ByVal NewValue As String)
            If _nmConjuge <> NewValue Then
                _nmConjuge = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCTPS() As String
        Get
            Return _nmCTPS
        End Get
        Set(ByVal NewValue As String)
            If _nmCTPS <> NewValue Then
                _nmCTPS = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmSerieCertAlistamento() As String
        Get
            Return _nmSerieCertAlistamento
        End Get
        Set(ByVal NewValue As String)
            If _nmSerieCertAlistamento <> NewValue Then
                _nmSerieCertAlistamento = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmSerieCTPS() As String
        Get
            Return _nmSerieCTPS
        End Get
        Set(ByVal NewValue As String)
            If _nmSerieCTPS <> NewValue Then
                _nmSerieCTPS = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoPisPasep() As String
        Get
            Return _noPisPasep
        End Get
        Set(ByVal NewValue As String)
            If _noPisPasep <> NewValue Then
                _noPisPasep = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSecaoEleitoral() As String
        Get
            Return _noSecaoEleitoral
        End Get
        Set(ByVal NewValue As String)
            If _noSecaoEleitoral <> NewValue Then
                _noSecaoEleitoral = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTituloEleitor() As String
        Get
            Return _noTituloEleitor
        End Get
        Set(ByVal NewValue As String)
            If _noTituloEleitor <> NewValue Then
                _noTituloEleitor = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoZonaEleitoral() As String
        Get
            Return _noZonaEleitoral
        End Get
        Set(ByVal NewValue As String)
            If _noZonaEleitoral <> NewValue Then
                _noZonaEleitoral = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is a Byte like the other Tp and Cd Byte properties. The same overflow rule applies when
    ''' _consultar converts a database value into it.
    ''' </summary>
    Public Property QtDepMenor14Anos() As Byte
        Get
            Return _qtDepMenor14Anos
        End Get
        Set(ByVal NewValue As Byte)
            If _qtDepMenor14Anos <> NewValue Then
                _qtDepMenor14Anos = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtHorasBancoHoras() As Integer
        Get
            Return _qtHorasBancoHoras
        End Get
        Set(ByVal NewValue As Integer)
            If _qtHorasBancoHoras <> NewValue Then
                _qtHorasBancoHoras = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TpGrauInstrucao() As Byte
        Get
            Return _tpGrauInstrucao
        End Get
        Set(ByVal NewValue As Byte)
            If _tpGrauInstrucao <> NewValue Then
                _tpGrauInstrucao = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TpNacionalidade() As Byte
        Get
            Return _tpNacionalidade
        End Get
        Set(ByVal NewValue As Byte)
            If _tpNacionalidade <> NewValue Then
                _tpNacionalidade = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TpOptanteValeTransporte() As Byte
        Get
            Return _tpOptanteValeTransporte
        End Get
        Set(ByVal NewValue As Byte)
            If _tpOptanteValeTransporte <> NewValue Then
                _tpOptanteValeTransporte = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' _validar rejects 0, which is also what Limpar and a null Tp_Sexo leave here. An unset value
    ''' therefore cannot be saved unless IcSincronizando skips validation.
    ''' </summary>
    Public Property TpSexo() As Byte
        Get
            Return _tpSexo
        End Get
        Set(ByVal NewValue As Byte)
            If _tpSexo <> NewValue Then
                _tpSexo = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFuncao() As String
        Get
            Return _nmFuncao
        End Get
        Set(ByVal NewValue As String)
            If _nmFuncao <> NewValue Then
                _nmFuncao = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFuncionario() As String
        Get
            Return _nmFuncionario
        End Get
        Set(ByVal NewValue As String)
            If _nmFuncionario <> NewValue Then
                _nmFuncionario = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' _validar first checks this against a fixed blank pattern and otherwise passes it to
    ''' Comum.Validador.CPF.Validar. The text stored here must be in a form that validator accepts,
    ''' or saving fails.
    ''' </summary>
    Public Property CdCgcCpf() As String
        Get
            Return _cdCgcCpf
        End Get
        Set(ByVal NewValue As String)
            If _cdCgcCpf <> NewValue Then
                _cdCgcCpf = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdEpCob() As String
        Get
            Return _cdEpCob
        End Get
        Set(ByVal NewValue As String)
            If _cdEpCob <> NewValue Then
                _cdEpCob = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdEp() As String
        Get
            Return _cdEp
        End Get
        Set(ByVal NewValue As String)
            If _cdEp <> NewValue Then
                _cdEp = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdIEstRg() As String
        Get
            Return _cdIEstRg
        End Get
        Set(ByVal NewValue As String)
            If _cdIEstRg <> NewValue Then
                _cdIEstRg = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTelefone() As String
        Get
            Return _cdTelefone
        End Get
        Set(ByVal NewValue As String)
            If _cdTelefone <> NewValue Then
                _cdTelefone = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoPessoa() As String
        Get
            Return _noTipoPessoa
        End Get
        Set(ByVal NewValue As String)
            If _noTipoPessoa <> NewValue Then
                _noTipoPessoa = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCor() As Integer
        Get
            Return _noCor
        End Get
        Set(ByVal NewValue As Integer)
            If _noCor <> NewValue Then
                _noCor = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtFundNasc() As String
        Get
            Return _dtFundNasc
        End Get
        Set(ByVal NewValue As String)
            If _dtFundNasc <> NewValue Then
                _dtFundNasc = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFantasia() As String
        Get
            Return _nmFantasia
        End Get
        Set(ByVal NewValue As String)
            If _nmFantasia <> NewValue Then
                _nmFantasia = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFiliacao() As String
        Get
            Return _nmFiliacao
        End Get
        Set(ByVal NewValue As String)
            If _nmFiliacao <> NewValue Then
                _nmFiliacao = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlIssRetido() As String
        Get
            Return _flIssRetido
        End Get
        Set(ByVal NewValue As String)
            If _flIssRetido <> NewValue Then
                _flIssRetido = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' This address field is both copied by _clonarObjeto and compared by _objetoEIgual. A change
    ''' to it alone is enough for _alterar to write.
    ''' </summary>
    Public Property NoImovel() As String
        Get
            Return _noImovel
        End Get
        Set(ByVal NewValue As String)
            If _noImovel <> NewValue Then
                _noImovel = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The fields ending in Cob are loaded by _consultar but are neither copied by _clonarObjeto
    ''' nor compared by _objetoEIgual. If only they change, _registroFoiAlterado returns False and
    ''' _alterar writes nothing.
    ''' </summary>
    Public Property DsComplementoCob() As String
        Get
            Return _dsComplementoCob
        End Get
        Set(ByVal NewValue As String)
            If _dsComplementoCob <> NewValue Then
                _dsComplementoCob = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoImovelCob() As String
        Get
            Return _noImovelCob
        End Get
        Set(ByVal NewValue As String)
            If _noImovelCob <> NewValue Then
                _noImovelCob = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBairro() As String
        Get
            Return _cdBairro
        End Get
        Set(ByVal NewValue As String)
            If _cdBairro <> NewValue Then
                _cdBairro = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmLogradouroCob() As String
        Get
            Return _nmLogradouroCob
        End Get
        Set(ByVal NewValue As String)
            If _nmLogradouroCob <> NewValue Then
                _nmLogradouroCob = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmLogradouro() As String
        Get
            Return _nmLogradouro
        End Get
        Set(ByVal NewValue As String)
            If _nmLogradouro <> NewValue Then
                _nmLogradouro = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBairroCob() As String
        Get
            Return _cdBairroCob
        End Get
        Set(ByVal NewValue As String)
            If _cdBairroCob <> NewValue Then
                _cdBairroCob = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCidadeCob() As String
        Get
            Return _cdCidadeCob
        End Get
        Set(ByVal NewValue As String)
            If _cdCidadeCob <> NewValue Then
                _cdCidadeCob = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUfCob() As String
        Get
            Return _cdUfCob
        End Get
        Set(ByVal NewValue As String)
            If _cdUfCob <> NewValue Then
                _cdUfCob = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUF() As String
        Get
            Return _cdUF
        End Get
        Set(ByVal NewValue As String)
            If _cdUF <> NewValue Then
                _cdUF = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCidade() As String
        Get
            Return _cdCidade
        End Get
        Set(ByVal NewValue As String)
            If _cdCidade <> NewValue Then
                _cdCidade = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like DtFundNasc, this date is kept as a String. It is loaded by _consultar but is outside
    ''' the copy and the comparison used by _alterar.
    ''' </summary>
    Public Property DtInclusao() As String
        Get
            Return _dtInclusao
        End Get
        Set(ByVal NewValue As String)
            If _dtInclusao <> NewValue Then
                _dtInclusao = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdIMunicipal() As String
        Get
            Return _cdIMunicipal
        End Get
        Set(ByVal NewValue As String)
            If _cdIMunicipal <> NewValue Then
                _cdIMunicipal = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsComplemento() As String
        Get
            Return _dsComplemento
        End Get
        Set(ByVal NewValue As String)
            If _dsComplemento <> NewValue Then
                _dsComplemento = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is separate from NoCheckSum. In this class it is only loaded and stored, and the
    ''' stale-record check in _validar uses NoCheckSum instead.
    ''' </summary>
    Public Property NoChecksumPAF() As String
        Get
            Return _noChecksumPAF
        End Get
        Set(ByVal NewValue As String)
            If _noChecksumPAF <> NewValue Then
                _noChecksumPAF = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' _consultar never assigns this, so it keeps whatever a caller set, or String.Empty after
    ''' Limpar, across loads.
    ''' </summary>
    Public Property NmGrupoCliente() As String
        Get
            Return _nmGrupoCliente
        End Get
        Set(ByVal NewValue As String)
            If _nmGrupoCliente <> NewValue Then
                _nmGrupoCliente = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The sigla and city or district name fields are loaded for display alongside their codes.
    ''' Only the code fields such as CdUF and CdCidade take part in validation and comparison.
    ''' </summary>
    Public Property DsSiglaUF() As String
        Get
            Return _dsSiglaUF
        End Get
        Set(ByVal NewValue As String)
            If _dsSiglaUF <> NewValue Then
                _dsSiglaUF = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSiglaUFCob() As String
        Get
            Return _dsSiglaUFCob
        End Get
        Set(ByVal NewValue As String)
            If _dsSiglaUFCob <> NewValue Then
                _dsSiglaUFCob = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCidade() As String
        Get
            Return _nmCidade
        End Get
        Set(ByVal NewValue As String)
            If _nmCidade <> NewValue Then
                _nmCidade = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCidadeCob() As String
        Get
            Return _nmCidadeCob
        End Get
        Set(ByVal NewValue As String)
            If _nmCidadeCob <> NewValue Then
                _nmCidadeCob = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmBairro() As String
        Get
            Return _nmBairro
        End Get
        Set(ByVal NewValue As String)
            If _nmBairro <> NewValue Then
                _nmBairro = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmBairroCob() As String
        Get
            Return _nmBairroCob
        End Get
        Set(ByVal NewValue As String)
            If _nmBairroCob <> NewValue Then
                _nmBairroCob = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoLogradouro() As String
        Get
            Return _cdTipoLogradouro
        End Get
        Set(ByVal NewValue As String)
            If _cdTipoLogradouro <> NewValue Then
                _cdTipoLogradouro = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoLogradouroCob() As String
        Get
            Return _cdTipoLogradouroCob
        End Get
        Set(ByVal NewValue As String)
            If _cdTipoLogradouroCob <> NewValue Then
                _cdTipoLogradouroCob = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is copied by _clonarObjeto and compared by _objetoEIgual, so editing it alone makes
    ''' _alterar write.
    ''' </summary>
    Public Property DsPontoDeReferencia() As String
        Get
            Return _dsPontoDeReferencia
        End Get
        Set(ByVal NewValue As String)
            If _dsPontoDeReferencia <> NewValue Then
                _dsPontoDeReferencia = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Este campo é utilizado para validar se a alteração é permitido
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal NewValue As Integer)
            ' This setter is not tracked: it stores the value without touching _icFoiAtualizado,
            ' so loading or replacing the checksum never counts as an edit.
            _noCheckSum = NewValue
        End Set
    End Property

    ''' <summary>
    ''' Utilizado para indicar para o objeto poder gerenciar o processo de edição do objeto
    ''' </summary>
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal NewValue As TipoEdicao)
            ' This setter is also not tracked. Switching between Incluindo and Editando changes
            ' which path _salvar takes without marking the data changed.
            _noEdicaoObjeto = NewValue
        End Set
    End Property

    ''' <summary>
    ''' Utilizado para informar para o objeto não fazer a validação necessário
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal NewValue As Boolean)
            ' Setting this to True makes _validar return at once and makes _incluir skip every
            ' person write. It does not raise the dirty flag.
            _icSincronizando = NewValue
        End Set
    End Property

    ''' <summary>
    ''' The reference can be replaced only through DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Resets each column field to String.Empty, 0, False or DateTime.MinValue by writing the
    ''' fields directly. The dirty flag, NmPessoa, DsTipoPessoa, NoEdicaoObjeto, IcSincronizando and
    ''' BDados keep their current values.
    ''' </summary>
    Sub Limpar()
        _cdBanco = 0
        _cdAgencia = String.Empty
        _dvAgencia = 0
        _cdConta = String.Empty
        _dvConta = 0
        _cdCidadeNaturalidade = 0
        _cdFuncao = 0
        _cdFuncionario = 0
        _cdPessoa = 0
        _cdHorarioTrabalho = 0
        _cdPessoaUsuaria = 0
        _cdTipoEstadoCivil = 0
        _cdUFNaturalidade = String.Empty
        ' DateTime.MinValue is the same marker _consultar stores for a null Dt_Admissao or
        ' Dt_Demissao, so cleared and null-loaded objects compare equal on these fields.
        _dtAdmissao = DateTime.MinValue
        _dtDemissao = DateTime.MinValue
        _flPermitirDigNumCracha = 0
        _icSincronizado = False
        _nmCatCNH = String.Empty
        _nmCategoriaCertAlistamento = String.Empty
        _nmCertAlistamento = String.Empty
        _nmCNH = String.Empty
        _nmConjuge = String.Empty
        _nmCTPS = String.Empty
        _nmSerieCertAlistamento = String.Empty
        _nmSerieCTPS = String.Empty
        _noPisPasep = String.Empty
        _noSecaoEleitoral = String.Empty
        _noTituloEleitor = String.Empty
        _noZonaEleitoral = String.Empty
        _qtDepMenor14Anos = 0
        _qtHorasBancoHoras = 0
        _tpGrauInstrucao = 0
        _tpNacionalidade = 0
        _tpOptanteValeTransporte = 0
        _tpSexo = 0
        _nmFuncao = String.Empty
        _nmFuncionario = String.Empty
        _cdCgcCpf = String.Empty
        _cdEpCob = String.Empty
        _cdEp = String.Empty
        _cdIEstRg = String.Empty
        _cdTelefone = String.Empty
        _noTipoPessoa = String.Empty
        _noCor = 0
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
        _dsPontoDeReferencia = String.Empty
        ' After this reset an Editando save passes the checksum test only if the data layer also
        ' reports 0. Otherwise the object has to be reloaded through _consultar first.
        _noCheckSum = 0
    End Sub

#Region "Métodos Públicos"

    ''' <summary>
    ''' Returns True once any tracked setter has changed a value since construction or since the
    ''' last _consultar. Untracked properties and Limpar have no effect on it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the BancoDeDados used by all later loads and writes, including copies made
    ''' afterwards by _clonarObjeto.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Internos"

    ''' <summary>
    ''' Loads the record for the pair CdFuncionario and CdPessoaUsuaria and copies each column into
    ''' its property, mapping DBNull to 0, String.Empty, False or DateTime.MinValue. Only the first
    ''' row read is used. When no row comes back, every property keeps its prior value and the call
    ''' still ends normally.
    ''' </summary>
    Friend Sub _consultar()
        ' Both keys must be set before any database access. If either is 0, the call stops with a
        ' plain Exception rather than an ErroValidacaoException.
        If CdFuncionario = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Funcionario, não foi informado o código para pesquisa")
        End If

        ' A fresh DAL instance is built from the factory on each call. None is cached on the
        ' object.
        Dim vDAL As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL()
        Dim vReader As Common.DbDataReader = Nothing
        Try
            ' The key pair is taken from the current properties. The row read then overwrites this
            ' object's values, including the two keys themselves.
            vReader = vDAL._consultar(BDados, CdFuncionario, CdPessoaUsuaria, "", "", "")
            ' When Read returns False, the whole copy block is skipped. A missing record leaves
            ' the object unchanged rather than cleared.
            If (vReader.Read) Then
                If Not vReader("Cd_Funcionario") Is DBNull.Value Then
                    ' The Object from the reader reaches a typed property by implicit conversion.
                    ' Because it goes through the tracked setter, each changed value raises the
                    ' dirty flag until the reset after the row.
                    CdFuncionario = vReader("Cd_Funcionario")
                Else
                    CdFuncionario = 0
                End If
                If Not vReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = vReader("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If Not vReader("Cd_Banco") Is DBNull.Value Then
                    CdBanco = vReader("Cd_Banco")
                Else
                    CdBanco = 0
                End If
                If Not vReader("Cd_Agencia") Is DBNull.Value Then
                    CdAgencia = vReader("Cd_Agencia")
                Else
                    CdAgencia = String.Empty
                End If
                If Not vReader("Dv_Agencia") Is DBNull.Value Then
                    DvAgencia = vReader("Dv_Agencia")
                Else
                    DvAgencia = 0
                End If
                If Not vReader("Cd_Conta") Is DBNull.Value Then
                    CdConta = vReader("Cd_Conta")
                Else
                    CdConta = String.Empty
                End If
                If Not vReader("Dv_Conta") Is DBNull.Value Then
                    DvConta = vReader("Dv_Conta")
                Else
                    DvConta = 0
                End If
                If Not vReader("Cd_CidadeNaturalidade") Is DBNull.Value Then
                    CdCidadeNaturalidade = vReader("Cd_CidadeNaturalidade")
                Else
                    CdCidadeNaturalidade = 0
                End If
                If Not vReader("Cd_Funcao") Is DBNull.Value Then
                    CdFuncao = vReader("Cd_Funcao")
                Else
                    CdFuncao = 0
                End If
                If Not vReader("Cd_HorarioTrabalho") Is DBNull.Value Then
                    CdHorarioTrabalho = vReader("Cd_HorarioTrabalho")
                Else
                    CdHorarioTrabalho = 0
                End If
                If Not vReader("Cd_TipoEstadoCivil") Is DBNull.Value Then
                    CdTipoEstadoCivil = vReader("Cd_TipoEstadoCivil")
                Else
                    CdTipoEstadoCivil = 0
                End If
                If Not vReader("Cd_UFNaturalidade") Is DBNull.Value Then
                    CdUFNaturalidade = vReader("Cd_UFNaturalidade")
                Else
                    CdUFNaturalidade = String.Empty
                End If
                ' A null admission date becomes DateTime.MinValue, the same marker Limpar uses, so
                ' callers test for MinValue rather than Nothing.
                If Not vReader("Dt_Admissao") Is DBNull.Value Then
                    DtAdmissao = vReader("Dt_Admissao")
                Else
                    DtAdmissao = DateTime.MinValue
                End If
                If Not vReader("Dt_Demissao") Is DBNull.Value Then
                    DtDemissao = vReader("Dt_Demissao")
                Else
                    DtDemissao = DateTime.MinValue
                End If
                If Not vReader("Fl_PermitirDigNumCracha") Is DBNull.Value Then
                    FlPermitirDigNumCracha = vReader("Fl_PermitirDigNumCracha")
                Else
                    FlPermitirDigNumCracha = 0
                End If
                ' The column value is converted to Boolean. A null becomes False, which is the
                ' same as an explicit False.
                If Not vReader("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = vReader("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If Not vReader("Nm_CatCNH") Is DBNull.Value Then
                    NmCatCNH = vReader("Nm_CatCNH")
                Else
                    NmCatCNH = String.Empty
                End If
                If Not vReader("Nm_CategoriaCertAlistamento") Is DBNull.Value Then
                    NmCategoriaCertAlistamento = vReader("Nm_CategoriaCertAlistamento")
                Else
                    NmCategoriaCertAlistamento = String.Empty
                End If
                If Not vReader("Nm_CertAlistamento") Is DBNull.Value Then
                    NmCertAlistamento = vReader("Nm_CertAlistamento")
                Else
                    NmCertAlistamento = String.Empty
                End If
                If Not vReader("Nm_CNH") Is DBNull.Value Then
                    NmCNH = vReader("Nm_CNH")
                Else
                    NmCNH = String.Empty
                End If
                If Not vReader("Nm_Conjuge") Is DBNull.Value Then
                    NmConjuge = vReader("Nm_Conjuge")
                Else
                    NmConjuge = String.Empty
                End If
                If Not vReader("Nm_CTPS") Is DBNull.Value Then
                    NmCTPS = vReader("Nm_CTPS")
                Else
                    NmCTPS = String.Empty
                End If
                If Not vReader("Nm_SerieCertAlistamento") Is DBNull.Value Then
                    NmSerieCertAlistamento = vReader("Nm_SerieCertAlistamento")
                Else
                    NmSerieCertAlistamento = String.Empty
                End If
                If Not vReader("Nm_SerieCTPS") Is DBNull.Value Then
                    NmSerieCTPS = vReader("Nm_SerieCTPS")
                Else
                    NmSerieCTPS = String.Empty
                End If
                If Not vReader("No_PisPasep") Is DBNull.Value Then
                    NoPisPasep = vReader("No_PisPasep")
                Else
                    NoPisPasep = String.Empty
                End If
                If Not vReader("No_SecaoEleitoral") Is DBNull.Value Then
                    NoSecaoEleitoral = vReader("No_SecaoEleitoral")
                Else
                    NoSecaoEleitoral = String.Empty
                End If
                If Not vReader("No_TituloEleitor") Is DBNull.Value Then
                    NoTituloEleitor = vReader("No_TituloEleitor")
                Else
                    NoTituloEleitor = String.Empty
                End If
                If Not vReader("No_ZonaEleitoral") Is DBNull.Value Then
                    NoZonaEleitoral = vReader("No_ZonaEleitoral")
                Else
                    NoZonaEleitoral = String.Empty
                End If
                ' The column value is narrowed to Byte here. A value above 255 throws, and the
                ' Finally block then closes the reader.
                If Not vReader("Qt_DepMenor14Anos") Is DBNull.Value Then
                    QtDepMenor14Anos = vReader("Qt_DepMenor14Anos")
                Else
                    QtDepMenor14Anos = 0
                End If
                If Not vReader("Qt_HorasBancoHoras") Is DBNull.Value Then
                    QtHorasBancoHoras = vReader("Qt_HorasBancoHoras")
                Else
                    QtHorasBancoHoras = 0
                End If
                If Not vReader("Tp_GrauInstrucao") Is DBNull.Value Then
                    TpGrauInstrucao = vReader("Tp_GrauInstrucao")
                Else
                    TpGrauInstrucao = 0
                End If
                If Not vReader("Tp_Nacionalidade") Is DBNull.Value Then
                    TpNacionalidade = vReader("Tp_Nacionalidade")
                Else
                    TpNacionalidade = 0
                End If
                If Not vReader("Tp_OptanteValeTransporte") Is DBNull.Value Then
                    TpOptanteValeTransporte = vReader("Tp_OptanteValeTransporte")
                Else
                    TpOptanteValeTransporte = 0
                End If
                If Not vReader("Tp_Sexo") Is DBNull.Value Then
                    TpSexo = vReader("Tp_Sexo")
                Else
                    TpSexo = 0
                End If

                If Not vReader("Nm_Funcao") Is DBNull.Value Then
                    NmFuncao = vReader("Nm_Funcao")
                Else
                    NmFuncao = String.Empty
                End If

                If Not vReader("Nm_Funcionario") Is DBNull.Value Then
                    NmFuncionario = vReader("Nm_Funcionario")
                Else
                    NmFuncionario = String.Empty
                End If

                ' NmPessoa is loaded here even though its property sits in the Similares Heranca
                ' region. It is part of the copy and the comparison used by _alterar.
                If Not vReader("Nm_Pessoa") Is DBNull.Value Then
                    NmPessoa = vReader("Nm_Pessoa")
                Else
                    NmPessoa = String.Empty
                End If

                ' CdPessoa must be loaded because _incluir copies it into CdFuncionario and uses
                ' it to decide between updating and inserting the person.
                If Not vReader("Cd_Pessoa") Is DBNull.Value Then
                    CdPessoa = vReader("Cd_Pessoa")
                Else
                    CdPessoa = 0
                End If

                If Not vReader("Cd_CgcCpf") Is DBNull.Value Then
                    CdCgcCpf = vReader("Cd_CgcCpf")
                Else
                    CdCgcCpf = String.Empty
                End If

                If Not vReader("Cd_EpCob") Is DBNull.Value Then
                    CdEpCob = vReader("Cd_EpCob")
                Else
                    CdEpCob = String.Empty
                End If

                If Not vReader("Cd_Ep") Is DBNull.Value Then
                    CdEp = vReader("Cd_Ep")
                Else
                    CdEp = String.Empty
                End If

                If Not vReader("Cd_IEstRg") Is DBNull.Value Then
                    CdIEstRg = vReader("Cd_IEstRg")
                Else
                    CdIEstRg = String.Empty
                End If

                If Not vReader("Cd_Telefone") Is DBNull.Value Then
                    CdTelefone = vReader("Cd_Telefone")
                Else
                    CdTelefone = String.Empty
                End If

                If Not vReader("No_TipoPessoa") Is DBNull.Value Then
                    NoTipoPessoa = vReader("No_TipoPessoa")
                Else
                    NoTipoPessoa = String.Empty
                End If

                If Not vReader("No_Cor") Is DBNull.Value Then
                    NoCor = vReader("No_Cor")
                Else
                    NoCor = 0
                End If

                ' Whatever type the Dt_FundNasc column holds is converted to String here. The text
                ' form is what _objetoEIgual later compares.
                If Not vReader("Dt_FundNasc") Is DBNull.Value Then
                    DtFundNasc = vReader("Dt_FundNasc")
                Else
                    DtFundNasc = String.Empty
                End If

                If Not vReader("Nm_Fantasia") Is DBNull.Value Then
                    NmFantasia = vReader("Nm_Fantasia")
                Else
                    NmFantasia = String.Empty
                End If

                If Not vReader("Nm_Filiacao") Is DBNull.Value Then
                    NmFiliacao = vReader("Nm_Filiacao")
                Else
                    NmFiliacao = String.Empty
                End If

                If Not vReader("Fl_IssRetido") Is DBNull.Value Then
                    FlIssRetido = vReader("Fl_IssRetido")
                Else
                    FlIssRetido = String.Empty
                End If

                If Not vReader("No_Imovel") Is DBNull.Value Then
                    NoImovel = vReader("No_Imovel")
                Else
                    NoImovel = String.Empty
                End If

                If Not vReader("Ds_ComplementoCob") Is DBNull.Value Then
                    DsComplementoCob = vReader("Ds_ComplementoCob")
                Else
                    DsComplementoCob = String.Empty
                End If

                If Not vReader("No_ImovelCob") Is DBNull.Value Then
                    NoImovelCob = vReader("No_ImovelCob")
                Else
                    NoImovelCob = String.Empty
                End If

                If Not vReader("Cd_Bairro") Is DBNull.Value Then
                    CdBairro = vReader("Cd_Bairro")
                Else
                    CdBairro = String.Empty
                End If

                If Not vReader("Cd_TipoLogradouroCob") Is DBNull.Value Then
                    CdTipoLogradouroCob = vReader("Cd_TipoLogradouroCob")
                Else
                    CdTipoLogradouroCob = String.Empty
                End If

                If Not vReader("Cd_TipoLogradouro") Is DBNull.Value Then
                    CdTipoLogradouro = vReader("Cd_TipoLogradouro")
                Else
                    CdTipoLogradouro = String.Empty
                End If

                If Not vReader("Cd_BairroCob") Is DBNull.Value Then
                    CdBairroCob = vReader("Cd_BairroCob")
                Else
                    CdBairroCob = String.Empty
                End If

                If Not vReader("Cd_CidadeCob") Is DBNull.Value Then
                    CdCidadeCob = vReader("Cd_CidadeCob")
                Else
                    CdCidadeCob = String.Empty
                End If

                If Not vReader("Cd_UfCob") Is DBNull.Value Then
                    CdUfCob = vReader("Cd_UfCob")
                Else
                    CdUfCob = String.Empty
                End If

                If Not vReader("Cd_UF") Is DBNull.Value Then
                    CdUF = vReader("Cd_UF")
                Else
                    CdUF = String.Empty
                End If

                If Not vReader("Cd_Cidade") Is DBNull.Value Then
                    CdCidade = vReader("Cd_Cidade")
                Else
                    CdCidade = String.Empty
                End If

                If Not vReader("Dt_Inclusao") Is DBNull.Value Then
                    DtInclusao = vReader("Dt_Inclusao")
                Else
                    DtInclusao = String.Empty
                End If

                If Not vReader("Cd_IMunicipal") Is DBNull.Value Then
                    CdIMunicipal = vReader("Cd_IMunicipal")
                Else
                    CdIMunicipal = String.Empty
                End If

                If Not vReader("Ds_Complemento") Is DBNull.Value Then
                    DsComplemento = vReader("Ds_Complemento")
                Else
                    DsComplemento = String.Empty
                End If

                If Not vReader("No_ChecksumPAF") Is DBNull.Value Then
                    NoChecksumPAF = vReader("No_ChecksumPAF")
                Else
                    NoChecksumPAF = String.Empty
                End If

                If Not vReader("Ds_SiglaUF") Is DBNull.Value Then
                    DsSiglaUF = vReader("Ds_SiglaUF")
                Else
                    DsSiglaUF = String.Empty
                End If

                If Not vReader("Ds_SiglaUFCob") Is DBNull.Value Then
                    DsSiglaUFCob = vReader("Ds_SiglaUFCob")
                Else
                    DsSiglaUFCob = String.Empty
                End If

                If Not vReader("Nm_Cidade") Is DBNull.Value Then
                    NmCidade = vReader("Nm_Cidade")
                Else
                    NmCidade = String.Empty
                End If

                If Not vReader("Nm_CidadeCob") Is DBNull.Value Then
                    NmCidadeCob = vReader("Nm_CidadeCob")
                Else
                    NmCidadeCob = String.Empty
                End If

                If Not vReader("Nm_Logradouro") Is DBNull.Value Then
                    NmLogradouro = vReader("Nm_Logradouro")
                Else
                    NmLogradouro = String.Empty
                End If

                If Not vReader("Nm_LogradouroCob") Is DBNull.Value Then
                    NmLogradouroCob = vReader("Nm_LogradouroCob")
                Else
                    NmLogradouroCob = String.Empty
                End If

                If Not vReader("Nm_Bairro") Is DBNull.Value Then
                    NmBairro = vReader("Nm_Bairro")
                Else
                    NmBairro = String.Empty
                End If

                If Not vReader("Nm_BairroCob") Is DBNull.Value Then
                    NmBairroCob = vReader("Nm_BairroCob")
                Else
                    NmBairroCob = String.Empty
                End If

                If Not vReader("Ds_PontoDeReferencia") Is DBNull.Value Then
                    DsPontoDeReferencia = vReader("Ds_PontoDeReferencia")
                Else
                    DsPontoDeReferencia = String.Empty
                End If

                ' The loaded checksum is the value _validar compares against when editing. It ties
                ' a later save to this particular load.
                If Not vReader("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = vReader("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            ' The flag is cleared after copying because each setter above raised it on a change.
            ' Without this reset a freshly loaded object would report FoiAtualizado as True. It
            ' also runs when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            ' The exception goes back to the caller, and the Finally block still closes the reader
            ' as it leaves.
            Throw ex
        Finally
            ' The reader is closed on success and failure alike. The Nothing test covers a failure
            ' inside the DAL call before vReader was assigned.
            If Not vReader Is Nothing Then vReader.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Incluindo always inserts and Editando always updates, with no existence check in either
    ''' case. Any other mode asks the data layer whether the key pair exists, then updates if it
    ''' does and inserts if it does not.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = TipoEdicao.Incluindo Then
                Call _incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Editando Then
                Call _alterar()
            Else
                Dim vDAL As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL()
                ' The lookup uses the current CdFuncionario and CdPessoaUsuaria. When it reports
                ' no record, _incluir then derives CdFuncionario itself before inserting.
                If vDAL._existe(BDados, CdFuncionario, CdPessoaUsuaria) Then
                    Call _alterar()
                Else
                    Call _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Inserts the employee and makes sure the person record exists first. The employee key comes
    ''' from CdPessoa, or from the DAL's identifier query when CdPessoa is 0. Validation runs before
    ''' any write, so a broken rule leaves the database untouched.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim vBDAL As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL()

            ' CdFuncionario always starts as a copy of CdPessoa, overwriting any value the caller
            ' set. Example: CdPessoa 57 gives CdFuncionario 57, while CdPessoa 0 gives 0 and
            ' triggers the identifier query.
            CdFuncionario = CdPessoa
            If CdFuncionario = 0 Then
                ' Only this branch requests an identifier from the data layer. The result is not
                ' copied back into CdPessoa, so the two keys differ when the person is new.
                CdFuncionario = _consultarIdentificadorFuncionario(vBDAL)
            End If

            ' This must follow the key assignment, because _validar rejects a CdFuncionario of 0.
            ' In Incluindo mode the checksum test inside it does not run.
            _validar()

            ' During synchronization no person row is written at all, and _validar has already
            ' returned without checks. Only the employee insert below runs.
            If Not IcSincronizando Then
                ' A CdPessoa of 0 inserts a new person. A nonzero code is checked with
                ' _existePessoa, and the person is updated if found and inserted otherwise.
                If CdPessoa = 0 Then
                    vBDAL._incluirPessoa(BDados, Me)
                Else
                    If vBDAL._existePessoa(BDados, CdPessoa) Then
                        vBDAL._alterarPessoa(BDados, Me)
                    Else
                        vBDAL._incluirPessoa(BDados, Me)
                    End If
                End If
            End If
            ' The employee insert runs on every path and always after any person write, so the
            ' person data is stored before the employee row is added.
            vBDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex

        End Try
    End Function


    ''' <summary>
    ''' Updates an existing employee. It validates first, including the stale-checksum test when
    ''' NoEdicaoObjeto is Editando, then writes only if the stored record differs from this object
    ''' in the compared fields.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim vBDAL As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL()
            ' This test reads the database again through a copy of the object. One call therefore
            ' costs an optional checksum read, a full row read and then the two writes.
            If _registroFoiAlterado() Then
                ' The person is written before the employee, matching the order used by _incluir.
                ' Both writes receive the whole object.
                vBDAL._alterarPessoa(BDados, Me)
                vBDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Deletes by CdFuncionario and CdPessoaUsuaria without running _validar, the checksum test or
    ''' a check that either key is nonzero.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim vDAL As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL()
            vDAL._excluir(BDados, CdFuncionario, CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Reports True when the stored record differs from this object in any field _objetoEIgual
    ''' checks. If the keys find no row, _consultar keeps the copied values, the copy compares equal
    ''' and the result is False. A zero key makes _consultar throw instead.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim vFuncionarioBO As FuncionarioBO

        ' The copy is reloaded rather than this object, so the caller's pending edits stay intact
        ' and can be compared against the stored values.
        vFuncionarioBO = _clonarObjeto()
        vFuncionarioBO._consultar()

        Return Not _objetoEIgual(vFuncionarioBO)
    End Function

    ''' <summary>
    ''' Copies through the public setters the same fields that _objetoEIgual compares, including the
    ''' two keys _consultar needs. CdPessoa, the Cob fields, NmFuncao, NmFuncionario, NoCheckSum and
    ''' the edit mode are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As FuncionarioBO
        ' The copy shares this object's BDados and starts from type defaults. Uncopied strings
        ' stay Nothing, which VB string comparison still treats as equal to String.Empty.
        Dim vObjeto As FuncionarioBO = New FuncionarioBO(BDados)

        With vObjeto

            .CdAgencia = CdAgencia
            .DvAgencia = DvAgencia
            .CdBanco = CdBanco
            .CdCidadeNaturalidade = CdCidadeNaturalidade
            .CdConta = CdConta
            .DvConta = DvConta
            .CdFuncao = CdFuncao
            ' Copying both keys lets _consultar on the copy read the same record this object
            ' represents.
            .CdFuncionario = CdFuncionario
            .CdHorarioTrabalho = CdHorarioTrabalho
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoEstadoCivil = CdTipoEstadoCivil
            .CdUFNaturalidade = CdUFNaturalidade
            .DtAdmissao = DtAdmissao
            .DtDemissao = DtDemissao
            .FlPermitirDigNumCracha = FlPermitirDigNumCracha
            .IcSincronizado = IcSincronizado
            .NmCatCNH = NmCatCNH
            .NmCategoriaCertAlistamento = NmCategoriaCertAlistamento
            .NmCertAlistamento = NmCertAlistamento
            .NmCNH = NmCNH
            .NmConjuge = NmConjuge
            .NmCTPS = NmCTPS
            .NmSerieCertAlistamento = NmSerieCertAlistamento
            .NmSerieCTPS = NmSerieCTPS
            .NoPisPasep = NoPisPasep
            .NoSecaoEleitoral = NoSecaoEleitoral
            .NoTituloEleitor = NoTituloEleitor
            .NoZonaEleitoral = NoZonaEleitoral
            .QtDepMenor14Anos = QtDepMenor14Anos
            .QtHorasBancoHoras = QtHorasBancoHoras
            .TpGrauInstrucao = TpGrauInstrucao
            .TpNacionalidade = TpNacionalidade
            .TpOptanteValeTransporte = TpOptanteValeTransporte
            .TpSexo = TpSexo
            .NoCor = NoCor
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

            .NmPessoa = NmPessoa

            .NoImovel = NoImovel

            .DsPontoDeReferencia = DsPontoDeReferencia

        End With

        Return vObjeto
    End Function

    ''' <summary>
    ''' Compares this object with one loaded from the database. It returns False as soon as one of
    ''' the bank, document, job, personal or address fields differs. Fields not listed here
    ''' never affect the result.
    ''' </summary>
    Friend Function _objetoEIgual(FuncionarioBO As FuncionarioBO) As Boolean
        With FuncionarioBO
            ' String tests use VB's = semantics, so Nothing on one side and String.Empty on the
            ' other count as equal and do not make the objects differ.
            If .CdAgencia <> CdAgencia Then Return False
            If .DvAgencia <> DvAgencia Then Return False
            If .CdBanco <> CdBanco Then Return False
            If .CdCidadeNaturalidade <> CdCidadeNaturalidade Then Return False
            If .CdConta <> CdConta Then Return False
            If .DvConta <> DvConta Then Return False
            If .CdFuncao <> CdFuncao Then Return False
            If .CdFuncionario <> CdFuncionario Then Return False
            If .CdHorarioTrabalho <> CdHorarioTrabalho Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdTipoEstadoCivil <> CdTipoEstadoCivil Then Return False
            If .CdUFNaturalidade <> CdUFNaturalidade Then Return False
            ' DateTime values must match to the tick. A stored value with a time part differs from
            ' a date-only value set in memory.
            If .DtAdmissao <> DtAdmissao Then Return False
            If .DtDemissao <> DtDemissao Then Return False
            If .FlPermitirDigNumCracha <> FlPermitirDigNumCracha Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmCatCNH <> NmCatCNH Then Return False
            If .NmCategoriaCertAlistamento <> NmCategoriaCertAlistamento Then Return False
            If .NmCertAlistamento <> NmCertAlistamento Then Return False
            If .NmCNH <> NmCNH Then Return False
            If .NmConjuge <> NmConjuge Then Return False
            If .NmCTPS <> NmCTPS Then Return False
            If .NmSerieCertAlistamento <> NmSerieCertAlistamento Then Return False
            If .NmSerieCTPS <> NmSerieCTPS Then Return False
            If .NoPisPasep <> NoPisPasep Then Return False
            If .NoSecaoEleitoral <> NoSecaoEleitoral Then Return False
            If .NoTituloEleitor <> NoTituloEleitor Then Return False
            If .NoZonaEleitoral <> NoZonaEleitoral Then Return False
            If .QtDepMenor14Anos <> QtDepMenor14Anos Then Return False
            If .QtHorasBancoHoras <> QtHorasBancoHoras Then Return False
            If .TpGrauInstrucao <> TpGrauInstrucao Then Return False
            If .TpNacionalidade <> TpNacionalidade Then Return False
            If .TpOptanteValeTransporte <> TpOptanteValeTransporte Then Return False
            If .TpSexo <> TpSexo Then Return False
            If .CdBairro <> CdBairro Then Return False
            If .NoCor <> NoCor Then Return False

            ' The person and address checks from here on cover exactly the fields the copy
            ' received. The Cob fields, NmFuncionario, NmFuncao and CdPessoa cannot make the
            ' result False.
            If .CdCgcCpf <> CdCgcCpf Then Return False
            If .CdCidade <> CdCidade Then Return False
            If .CdEp <> CdEp Then Return False
            If .CdIEstRg <> CdIEstRg Then Return False
            If .CdTelefone <> CdTelefone Then Return False
            If .CdTipoLogradouro <> CdTipoLogradouro Then Return False
            If .CdUF <> CdUF Then Return False
            If .DsComplemento <> DsComplemento Then Return False
            If .DtFundNasc <> DtFundNasc Then Return False
            If .NmLogradouro <> NmLogradouro Then Return False
            If .NmPessoa <> NmPessoa Then Return False
            If .NoImovel <> NoImovel Then Return False
            If .DsPontoDeReferencia <> DsPontoDeReferencia Then Return False

            ' This is reached only when every listed field matched. _registroFoiAlterado then
            ' reports no change and _alterar skips both writes.
            Return True

        End With
    End Function

    ''' <summary>
    ''' Returns whatever _consultarIdentificador yields for the current BDados. _incluir uses it as
    ''' CdFuncionario when CdPessoa is 0.
    ''' </summary>
    Private Function _consultarIdentificadorFuncionario(ByRef dal As IFuncionarioDAL) As Integer
        With dal
            Return ._consultarIdentificador(BDados)
        End With
    End Function

#End Region

#Region "Similares Heranca"

    ''' <summary>
    ''' This is tracked like the column properties and loaded from Nm_Pessoa, and it is part of the
    ''' copy and comparison. Limpar does not clear it, so it survives a reset.
    ''' </summary>
    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal NewValue As String)
            If _nmPessoa <> NewValue Then
                _nmPessoa = NewValue
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter is not tracked, and in this class the property is never loaded, copied or
    ''' compared, so it holds only what a caller puts in it.
    ''' </summary>
    Public Property DsTipoPessoa() As String
        Get
            Return _dsTipoPessoa
        End Get
        Set(ByVal NewValue As String)
            _dsTipoPessoa = NewValue
        End Set
    End Property


#End Region

#Region "Métodos"

    ''' <summary>
    ''' Validação do objeto funcionário, que sera utilizada no processo de inclusão e alteração
    ''' </summary>
    Private Sub _validar()
        ' The DAL is created even when validation is skipped below. It is used only for the
        ' checksum read in Editando mode.
        Dim vDAL As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL
        ' Failures are collected here so that one exception reports every broken rule at once
        ' rather than stopping at the first.
        Dim vListaDeErros As New List(Of ExceptionValidacaoVO)
        Dim vTemErro As Boolean = False
        Dim vNoCheckSum As Integer

        ' Synchronization bypasses every rule, including the stale check and the required keys, so
        ' synchronized data reaches the writes as received.
        If Me.IcSincronizando Then Return

        ' The stale check runs only in Editando mode, so an _alterar reached through _salvar's
        ' existence lookup skips it. Example: loaded with checksum 4, another save moved the
        ' stored one to 5; 5 <> 4 adds the error and the save is refused until the object is
        ' reloaded.
        If NoEdicaoObjeto = TipoEdicao.Editando Then
            vNoCheckSum = vDAL._obterNoCheckSum(BDados, CdFuncionario, CdPessoaUsuaria)
            If (vNoCheckSum <> NoCheckSum) Then
                ' This error is keyed to CdFuncionario, so a caller mapping errors to fields will
                ' show the stale-record message there.
                vListaDeErros.Add(New ExceptionValidacaoVO("CdFuncionario", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                vTemErro = True
            End If
        End If

        ' The key rules run even when the object was just loaded. A caller must set
        ' CdPessoaUsuaria before any insert or update.
        If CdPessoaUsuaria = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            vTemErro = True
        End If

        If CdFuncionario = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdFuncionario", "Obrigatório"))
            vTemErro = True
        End If

        ' Comparing a String with String.Empty is also True for Nothing, so an unset name fails
        ' this rule just like an empty one.
        If NmFuncionario = String.Empty Then
            vListaDeErros.Add(New ExceptionValidacaoVO("NmFuncionario", "Obrigatório"))
            vTemErro = True
        End If

        ' The exact blank pattern of spaces, two dots and a dash counts as missing. Any other
        ' text, empty included, goes to the CPF validator, whose result decides the second
        ' message.
        If CdCgcCpf = "   .   .   -" Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdCgcCpf", "Obrigatório"))
            vTemErro = True
        Else
            If Not Comum.Validador.CPF.Validar(CdCgcCpf) Then
                vListaDeErros.Add(New ExceptionValidacaoVO("CdCgcCpf", "CPF Inválido"))
                vTemErro = True
            End If
        End If

        ' Only an empty RG fails here. Its content is not checked further.
        If CdIEstRg = String.Empty Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdIestRg", "Obrigatório, RG"))
            vTemErro = True
        End If

        If TpSexo = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("TpSexo", "Obrigatório"))
            vTemErro = True
        End If

        If NmFiliacao = String.Empty Then
            vListaDeErros.Add(New ExceptionValidacaoVO("NmFiliacao", "Obrigatório"))
            vTemErro = True
        End If

        ' For a String, = Nothing compares as text against an empty string, so both Nothing and ""
        ' fail. Any non-empty text passes, whether or not it reads as a date.
        If DtFundNasc = Nothing Then
            vListaDeErros.Add(New ExceptionValidacaoVO("DtFundNasc", "Obrigatório"))
            vTemErro = True
        End If

        If TpNacionalidade = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("TpNacionalidade", "Obrigatório"))
            vTemErro = True
        End If

        ' Val reads the leading number and ignores the rest. "35" gives 35 and passes, while "",
        ' "0" and "abc" give 0 and fail.
        If Val(CdUFNaturalidade) = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdUfNaturalidade", "Obrigatório"))
            vTemErro = True
        End If

        ' This is an Integer code, so only 0 fails. Nothing here checks that the city belongs to
        ' CdUFNaturalidade.
        If CdCidadeNaturalidade = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdCidadeNaturalidade", "Obrigatório"))
            vTemErro = True
        End If

        If CdTipoEstadoCivil = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdTipoEstadoCivil", "Obrigatório"))
            vTemErro = True
        End If

        ' The same Val rule applies to the address codes that follow: CdUF, CdCidade,
        ' CdTipoLogradouro, CdBairro and CdEp.
        If Val(CdUF) = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdUf", "Obrigatório"))
            vTemErro = True
        End If

        If Val(CdCidade) = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdCidade", "Obrigatório"))
            vTemErro = True
        End If

        If Val(CdTipoLogradouro) = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdTipoLogradouro", "Obrigatório"))
            vTemErro = True
        End If

        ' The street name is checked for emptiness only. Nothing or "" fails and any other text
        ' passes.
        If NmLogradouro = String.Empty Then
            vListaDeErros.Add(New ExceptionValidacaoVO("NmLogradouro", "Obrigatório"))
            vTemErro = True
        End If

        If Val(CdBairro) = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdBairro", "Obrigatório"))
            vTemErro = True
        End If

        ' Val stops at the first character it cannot read as part of a number. "12-34" gives 12
        ' and passes, while "-" alone gives 0 and fails.
        If Val(CdEp) = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdEp", "Obrigatório"))
            vTemErro = True
        End If

        ' A CdFuncao of 0 fails. Note that _consultar stores 0 for a null Cd_Funcao, so such a
        ' record cannot be saved back unchanged.
        If CdFuncao = 0 Then
            vListaDeErros.Add(New ExceptionValidacaoVO("CdFuncao", "Obrigatório, Função"))
            vTemErro = True
        End If

        ' Thrown only after all rules have run. The message carries CdFuncionario, and the list
        ' holds one ExceptionValidacaoVO per failure, keyed by the field strings used above.
        If vTemErro Then Throw New ErroValidacaoException(String.Format("Erro na validação da Funcionário {0}", CdFuncionario.ToString), Nothing, vListaDeErros)


    End Sub
#End Region


End Class
