' Represents one bank payment slip (boleto) record, with its database round trip and its output as
' bank remittance files, PDFs and e-mails. Property setters mark the object as changed. _consultar
' fills the object from the DAL and clears that mark, while _salvar chooses between insert and
' update, and an update is written only when a fresh database copy differs. Generation is batched
' across calls: _gerar routes by bank code to a per-bank builder, which appends each slip to
' shared lists. Only when the running count reaches the caller's total does a builder write the
' CNAB remittance to the given stream and one PDF per slip.
Imports System.Runtime.CompilerServices
Imports System.IO
Imports System.Text
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador.Interfaces
Imports System.Net.Mail
Public Class BoletoBO
#Region "Variáveis Privadas"
    Private _conexao As DbConnection
    Private _cdAgencia As Integer
    Private _noDigitoAgencia As Integer
    Private _cdBanco As Integer
    Private _cdCarteiraBoleto As Integer
    Private _cdConta As Integer
    Private _noDigitoConta As Integer
    Private _cdContaAReceber As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dsDocumento As String
    Private _dsNossoNumero As String
    ''' <summary>
    ''' Date fields hold Date.MinValue when cleared or when the database column is null, because
    ''' assigning Nothing to a Date gives its default value.
    ''' </summary>
    Private _dtGeracaoBoleto As Date
    Private _dtVencimento As Date
    Private _dtGeracaoRemessa As Date
    Private _icAceite As Boolean
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Limpar resets this to -1 instead of 0, so a cleared object can be told apart from one whose
    ''' stored value is 0.
    ''' </summary>
    Private _noBDFezAtualizacao As Integer
    Private _noSituacao As Integer
    Private _noAndamentoBoleto As Integer
    Private _vlMoraDia As Decimal
    Private _vlMulta As Decimal
    Private _nmPessoa As String
    Private _cdCgcCpf As String
    Private _cdIEstRg As String
    Private _dsStatus As String
    Private _dsAndamentoBoleto As String
    Private _nmCarteiraBoleto As String
    ''' <summary>
    ''' The debit amount is kept as text and turned into a Decimal with CDec in every slip builder.
    ''' It must therefore parse as a number in the current culture, or the builder throws before any
    ''' slip is added.
    ''' </summary>
    Private _vlDebito As String
    ''' <summary>
    ''' Used as the agreement code when writing the remittance file. The CNAB240 path strips dashes
    ''' from it, and the builder selected by _gerar for bank code 756 requires it in the form
    ''' digits-dash-digit.
    ''' </summary>
    Private _dsNumeroConvenio As String
    Private _dsPrimeiraInstrucaoBoleto As String
    Private _dsSegundaInstrucaoBoleto As String
    Private _dsLocalPagamento As String
    Private _icGerarMensagemVariavelRemessa As Boolean
    Private _txDeJurosAposVencimento As Decimal
    Private _txDeMultaAposVencimento As Decimal
    Private _idCodigoMovimento As Integer
    Private _nmCodigoMovimento As String
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Tells _salvar whether to insert, update or look the record up first. Unlike the data
    ''' properties, changing it does not mark the object as changed.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so a new object starts as unchanged. Every data
    ''' setter sets this flag to True, and only _consultar puts it back to False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    ''' <summary>
    ''' A single connection id is shared by both the cached person and the cached receivable.
    ''' Loading either one stamps the current id, so the other cache can look valid even though it
    ''' was loaded under an earlier connection.
    ''' </summary>
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' Batch state kept across calls to _gerar. BoletosBancario holds the renderable slips for the
    ''' PDFs, Boletos holds the slips for the remittance file, and QtBoletoFeito counts how many
    ''' have been added since the batch began.
    ''' </summary>
    Private BoletosBancario As New List(Of BoletoNet.BoletoBancario)
    Private Boletos As New BoletoNet.Boletos
    Private QtBoletoFeito As Integer = 0
#End Region

#Region "Construtores"

    ''' <summary>
    ''' Objects are created with the database context they will use for every DAL call and for the
    ''' cached related objects. The reference is stored as given.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Every data property below follows the same pattern: the setter changes the field and raises
    ''' the changed flag only when the new value differs, so assigning an equal value leaves
    ''' FoiAtualizado untouched.
    ''' </summary>
    Public Property CdAgencia() As Integer
        Get
            Return _cdAgencia
        End Get
        Set(ByVal Value As Integer)
            If _cdAgencia <> Value Then
                _cdAgencia = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoDigitoAgencia() As Integer
        Get
            Return _noDigitoAgencia
        End Get
        Set(ByVal Value As Integer)
            If _noDigitoAgencia <> Value Then
                _noDigitoAgencia = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdBanco() As Integer
        Get
            Return _cdBanco
        End Get
        Set(ByVal Value As Integer)
            If _cdBanco <> Value Then
                _cdBanco = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCarteiraBoleto() As Integer
        Get
            Return _cdCarteiraBoleto
        End Get
        Set(ByVal Value As Integer)
            If _cdCarteiraBoleto <> Value Then
                _cdCarteiraBoleto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdConta() As Integer
        Get
            Return _cdConta
        End Get
        Set(ByVal Value As Integer)
            If _cdConta <> Value Then
                _cdConta = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoDigitoConta() As Integer
        Get
            Return _noDigitoConta
        End Get
        Set(ByVal Value As Integer)
            If _noDigitoConta <> Value Then
                _noDigitoConta = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdContaAReceber() As Integer
        Get
            Return _cdContaAReceber
        End Get
        Set(ByVal Value As Integer)
            If _cdContaAReceber <> Value Then
                _cdContaAReceber = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' In Visual Basic, comparing a string with &lt;&gt; treats Nothing and the empty string as
    ''' equal. Replacing Nothing with "" therefore does not count as a change.
    ''' </summary>
    Public Property DsDocumento() As String
        Get
            Return _dsDocumento
        End Get
        Set(ByVal Value As String)
            If _dsDocumento <> Value Then
                _dsDocumento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsNossoNumero() As String
        Get
            Return _dsNossoNumero
        End Get
        Set(ByVal Value As String)
            If _dsNossoNumero <> Value Then
                _dsNossoNumero = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtGeracaoBoleto() As Date
        Get
            Return _dtGeracaoBoleto
        End Get
        Set(ByVal Value As Date)
            If _dtGeracaoBoleto <> Value Then
                _dtGeracaoBoleto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtVencimento() As Date
        Get
            Return _dtVencimento
        End Get
        Set(ByVal Value As Date)
            If _dtVencimento <> Value Then
                _dtVencimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtGeracaoRemessa() As Date
        Get
            Return _dtGeracaoRemessa
        End Get
        Set(ByVal Value As Date)
            If _dtGeracaoRemessa <> Value Then
                _dtGeracaoRemessa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loaded from the Ic_Aceite column. A null column becomes False.
    ''' </summary>
    Public Property IcAceite() As Boolean
        Get
            Return _icAceite
        End Get
        Set(ByVal Value As Boolean)
            If _icAceite <> Value Then
                _icAceite = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoBDFezAtualizacao() As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(ByVal Value As Integer)
            If _noBDFezAtualizacao <> Value Then
                _noBDFezAtualizacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSituacao() As Integer
        Get
            Return _noSituacao
        End Get
        Set(ByVal Value As Integer)
            If _noSituacao <> Value Then
                _noSituacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored and compared as an integer code. The matching text is held separately in
    ''' DsAndamentoBoleto and is not part of the comparison in _objetoEIgual.
    ''' </summary>
    Public Property NoAndamentoBoleto As Integer
        Get
            Return _noAndamentoBoleto
        End Get
        Set(value As Integer)
            If _noAndamentoBoleto <> value Then
                _noAndamentoBoleto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlMoraDia() As Decimal
        Get
            Return _vlMoraDia
        End Get
        Set(ByVal Value As Decimal)
            If _vlMoraDia <> Value Then
                _vlMoraDia = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlMulta() As Decimal
        Get
            Return _vlMulta
        End Get
        Set(ByVal Value As Decimal)
            If _vlMulta <> Value Then
                _vlMulta = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

#Region " Campos Externos "

    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal Value As String)
            If _nmPessoa <> Value Then
                _nmPessoa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCgcCpf() As String
        Get
            Return _cdCgcCpf
        End Get
        Set(ByVal Value As String)
            If _cdCgcCpf <> Value Then
                _cdCgcCpf = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdIEstRg() As String
        Get
            Return _cdIEstRg
        End Get
        Set(ByVal Value As String)
            If _cdIEstRg <> Value Then
                _cdIEstRg = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsSituacao() As String
        Get
            Return _dsStatus
        End Get
        Set(ByVal Value As String)
            If _dsStatus <> Value Then
                _dsStatus = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsAndamentoBoleto() As String
        Get
            Return _dsAndamentoBoleto
        End Get
        Set(ByVal Value As String)
            If _dsAndamentoBoleto <> Value Then
                _dsAndamentoBoleto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmCarteiraBoleto() As String
        Get
            Return _nmCarteiraBoleto
        End Get
        Set(ByVal Value As String)
            If _nmCarteiraBoleto <> Value Then
                _nmCarteiraBoleto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Example: VlDebito "1000" gives CDec 1000, which is the face value passed to the
    ''' BoletoNet.Boleto constructor in each builder.
    ''' </summary>
    Public Property VlDebito() As String
        Get
            Return _vlDebito
        End Get
        Set(ByVal Value As String)
            If _vlDebito <> Value Then
                _vlDebito = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsNumeroConvenio() As String
        Get
            Return _dsNumeroConvenio
        End Get
        Set(ByVal Value As String)
            If _dsNumeroConvenio <> Value Then

                _dsNumeroConvenio = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsPrimeiraInstrucaoBoleto() As String
        Get
            Return _dsPrimeiraInstrucaoBoleto
        End Get
        Set(ByVal Value As String)
            If _dsPrimeiraInstrucaoBoleto <> Value Then
                _dsPrimeiraInstrucaoBoleto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsSegundaInstrucaoBoleto() As String
        Get
            Return _dsSegundaInstrucaoBoleto
        End Get
        Set(ByVal Value As String)
            If _dsSegundaInstrucaoBoleto <> Value Then
                _dsSegundaInstrucaoBoleto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsLocalPagamento() As String
        Get
            Return _dsLocalPagamento
        End Get
        Set(ByVal Value As String)
            If _dsLocalPagamento <> Value Then
                _dsLocalPagamento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copied onto each generated slip so the remittance writer can decide on including variable
    ''' messages. The value is read from the instance that runs the builder.
    ''' </summary>
    Public Property IcGerarMensagemVariavelRemessa As Boolean
        Get
            Return _icGerarMensagemVariavelRemessa
        End Get
        Set(value As Boolean)
            If _icGerarMensagemVariavelRemessa <> value Then
                _icGerarMensagemVariavelRemessa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Both rates are percentages. With VlDebito 1000 and a rate of 3, the builders derive
    ''' 1000*3/100/30 = 1.000 per day of interest. With a fine rate of 2, the fine is 1000*2/100 =
    ''' 20.000.
    ''' </summary>
    Public Property TxDeJurosAposVencimento As Decimal
        Get
            Return _txDeJurosAposVencimento
        End Get
        Set(value As Decimal)
            If _txDeJurosAposVencimento <> value Then
                _txDeJurosAposVencimento = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property
    Public Property TxDeMultaAposVencimento As Decimal
        Get
            Return _txDeMultaAposVencimento
        End Get
        Set(value As Decimal)
            If _txDeMultaAposVencimento <> value Then
                _txDeMultaAposVencimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IdCodigoMovimento As Integer
        Get
            Return _idCodigoMovimento
        End Get
        Set(value As Integer)
            If _idCodigoMovimento <> value Then
                _idCodigoMovimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmCodigoMovimento As String
        Get
            Return _nmCodigoMovimento
        End Get
        Set(value As String)
            If _nmCodigoMovimento <> value Then
                _nmCodigoMovimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The checksum, edit mode and syncing setters assign directly without raising the changed
    ''' flag. Setting them never makes FoiAtualizado return True.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    ''' <summary>
    ''' While True, _validar returns at once, so records can be saved during synchronisation without
    ''' the required-field checks.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the context passed to the constructor or to DefinirBDados. Every DAL call in this
    ''' class receives it.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the backing fields directly instead of going through the properties, so the changed
    ''' flag keeps whatever value it had before. Integers, Booleans and Decimals assigned Nothing
    ''' become 0, False and 0.
    ''' </summary>
    Public Sub Limpar()
        _cdAgencia = 0
        _noDigitoAgencia = 0
        _cdBanco = 0
        _cdCarteiraBoleto = 0
        _cdConta = 0
        _noDigitoConta = 0
        _cdContaAReceber = 0
        _cdPessoaUsuaria = 0
        _dsDocumento = String.Empty
        _dsNossoNumero = String.Empty
        _dtGeracaoBoleto = Nothing
        _dtGeracaoRemessa = Nothing
        _dtVencimento = Nothing
        _icAceite = Nothing
        _icSincronizado = Nothing
        _noBDFezAtualizacao = -1
        _noSituacao = Nothing
        _noAndamentoBoleto = Nothing
        _vlMoraDia = Nothing
        _vlMulta = Nothing
        _nmPessoa = String.Empty
        _cdCgcCpf = String.Empty
        _cdIEstRg = String.Empty
        _dsStatus = String.Empty
        _nmCarteiraBoleto = String.Empty
        _vlDebito = String.Empty
        _dsNumeroConvenio = String.Empty
        _dsPrimeiraInstrucaoBoleto = String.Empty
        _dsSegundaInstrucaoBoleto = String.Empty
        _dsLocalPagamento = String.Empty
        _icGerarMensagemVariavelRemessa = Nothing
        _txDeJurosAposVencimento = Nothing
        _txDeMultaAposVencimento = Nothing
        _idCodigoMovimento = Nothing
        _nmCodigoMovimento = String.Empty
        _noCheckSum = Nothing
    End Sub
    ''' <summary>
    ''' True after any data setter changed a value since construction or since the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Swaps the database context for later DAL calls. Cached related objects already built keep
    ''' the context they were created with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Friends"
    ''' <summary>
    ''' Loads the record by its two keys. At most one row is read. If no row matches, the properties
    ''' keep their current values and the changed flag is still cleared.
    ''' </summary>
    Friend Sub _consultar()
        ' Both keys are required, because the DAL lookup is driven only by receivable and person
        ' codes. A zero in either stops the method before any query.
        If Me.CdContaAReceber = 0 OrElse Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Boleto, não foi informado o código para pesquisa")
        End If
        Dim dal As IBoletoDAL = FabricaDeDados.FabricarBoletoDAL()
        Dim dr As DbDataReader = Nothing

        Try
            ' Only the receivable and person codes filter the query. The other arguments are
            ' neutral values (0, -1, empty strings, Nothing) passed for the DAL's remaining filter
            ' parameters.
            dr = dal._consultar(BDados, 0, 0, 0, Me.CdContaAReceber, Me.CdPessoaUsuaria, -1, "", "", "", Nothing, Nothing, Nothing, Nothing, 0, -1, -1, "")
            ' Each column is copied through the property setters, so a null column falls back to
            ' 0, False, Decimal.Zero, an empty string or Date.MinValue rather than failing the
            ' cast.
            If dr.Read() Then
                If dr("Cd_Agencia") IsNot System.DBNull.Value Then Me.CdAgencia = CType(dr("Cd_Agencia"), Integer) Else Me.CdAgencia = 0

                If dr("Cd_Banco") IsNot System.DBNull.Value Then Me.CdBanco = CType(dr("Cd_Banco"), Integer) Else Me.CdBanco = 0

                If dr("Cd_CarteiraBoleto") IsNot System.DBNull.Value Then Me.CdCarteiraBoleto = CType(dr("Cd_CarteiraBoleto"), Integer) Else Me.CdCarteiraBoleto = 0

                If dr("Cd_Conta") IsNot System.DBNull.Value Then Me.CdConta = CType(dr("Cd_Conta"), Integer) Else Me.CdConta = 0

                If dr("Cd_ContaAReceber") IsNot System.DBNull.Value Then Me.CdContaAReceber = CType(dr("Cd_ContaAReceber"), Integer) Else Me.CdContaAReceber = 0

                If dr("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then Me.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer) Else Me.CdPessoaUsuaria = 0

                If dr("Ds_Documento") IsNot System.DBNull.Value Then Me.DsDocumento = CType(dr("Ds_Documento"), String) Else Me.DsDocumento = String.Empty

                If dr("Ds_NossoNumero") IsNot System.DBNull.Value Then Me.DsNossoNumero = CType(dr("Ds_NossoNumero"), String) Else Me.DsNossoNumero = String.Empty

                If dr("Dt_GeracaoBoleto") IsNot System.DBNull.Value Then Me.DtGeracaoBoleto = CType(dr("Dt_GeracaoBoleto"), DateTime) Else Me.DtGeracaoBoleto = Nothing

                If dr("Dt_GeracaoRemessa") IsNot System.DBNull.Value Then Me.DtGeracaoRemessa = CType(dr("Dt_GeracaoRemessa"), DateTime) Else Me.DtGeracaoRemessa = Nothing

                If dr("Dt_Vencimento") IsNot System.DBNull.Value Then Me.DtVencimento = CType(dr("Dt_Vencimento"), DateTime) Else Me.DtVencimento = Nothing

                If dr("Ic_Aceite") IsNot System.DBNull.Value Then Me.IcAceite = CType(dr("Ic_Aceite"), Boolean) Else Me.IcAceite = False

                If dr("Ic_Sincronizado") IsNot System.DBNull.Value Then Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else Me.IcSincronizado = False

                If dr("No_Situacao") IsNot System.DBNull.Value Then Me.NoSituacao = CType(dr("No_Situacao"), Integer) Else Me.NoSituacao = 0

                If dr("No_AndamentoBoleto") IsNot System.DBNull.Value Then Me.NoAndamentoBoleto = CType(dr("No_AndamentoBoleto"), Integer) Else Me.NoAndamentoBoleto = 0

                If dr("Vl_MoraDia") IsNot System.DBNull.Value Then Me.VlMoraDia = CType(dr("Vl_MoraDia"), Decimal) Else Me.VlMoraDia = Decimal.Zero

                If dr("Vl_Multa") IsNot System.DBNull.Value Then Me.VlMulta = CType(dr("Vl_Multa"), Decimal) Else Me.VlMulta = Decimal.Zero

                If dr("Nm_Pessoa") IsNot System.DBNull.Value Then Me.NmPessoa = CType(dr("Nm_Pessoa"), String) Else Me.NmPessoa = String.Empty

                If dr("Cd_CgcCpf") IsNot System.DBNull.Value Then Me.CdCgcCpf = CType(dr("Cd_CgcCpf"), String) Else Me.CdCgcCpf = String.Empty

                If dr("Cd_IEstRg") IsNot System.DBNull.Value Then Me.CdIEstRg = CType(dr("Cd_IEstRg"), String) Else Me.CdIEstRg = String.Empty

                If dr("Ds_Situacao") IsNot System.DBNull.Value Then Me.DsSituacao = CType(dr("Ds_Situacao"), String) Else Me.DsSituacao = String.Empty

                If dr("Ds_AndamentoBoleto") IsNot System.DBNull.Value Then Me.DsAndamentoBoleto = CType(dr("Ds_AndamentoBoleto"), String) Else Me.DsAndamentoBoleto = String.Empty

                If dr("Vl_Debito") IsNot System.DBNull.Value Then Me.VlDebito = CType(dr("Vl_Debito"), String) Else Me.VlDebito = String.Empty

                If dr("Nm_CarteiraBoleto") IsNot System.DBNull.Value Then Me.NmCarteiraBoleto = CType(dr("Nm_CarteiraBoleto"), String) Else Me.NmCarteiraBoleto = String.Empty

                If dr("Ds_NumeroConvenio") IsNot System.DBNull.Value Then Me.DsNumeroConvenio = CType(dr("Ds_NumeroConvenio"), String) Else Me.DsNumeroConvenio = String.Empty

                If dr("Ds_PrimeiraInstrucaoBoleto") IsNot System.DBNull.Value Then Me.DsPrimeiraInstrucaoBoleto = CType(dr("Ds_PrimeiraInstrucaoBoleto"), String) Else Me.DsPrimeiraInstrucaoBoleto = String.Empty

                If dr("Ds_SegundaInstrucaoBoleto") IsNot System.DBNull.Value Then Me.DsSegundaInstrucaoBoleto = CType(dr("Ds_SegundaInstrucaoBoleto"), String) Else Me.DsSegundaInstrucaoBoleto = String.Empty

                If dr("Ds_LocalPagamento") IsNot System.DBNull.Value Then Me.DsLocalPagamento = CType(dr("Ds_LocalPagamento"), String) Else Me.DsLocalPagamento = String.Empty

                If dr("Tx_DeJurosAposVencimento") IsNot System.DBNull.Value Then Me.TxDeJurosAposVencimento = CType(dr("Tx_DeJurosAposVencimento"), Decimal) Else Me.TxDeJurosAposVencimento = Decimal.Zero

                If dr("Tx_DeMultaAposVencimento") IsNot System.DBNull.Value Then Me.TxDeMultaAposVencimento = CType(dr("Tx_DeMultaAposVencimento"), Decimal) Else Me.TxDeMultaAposVencimento = Decimal.Zero

                ' The digit columns use different names from the properties. A null becomes 0
                ' because Nothing is the default for Integer.
                If dr("Dv_Agencia") IsNot System.DBNull.Value Then Me.NoDigitoAgencia = CType(dr("Dv_Agencia"), Integer) Else Me.NoDigitoAgencia = Nothing

                If dr("Dv_Conta") IsNot System.DBNull.Value Then Me.NoDigitoConta = CType(dr("Dv_Conta"), Integer) Else Me.NoDigitoConta = Nothing

                If dr("No_CheckSum") IsNot System.DBNull.Value Then Me.NoCheckSum = CType(dr("No_CheckSum"), Integer) Else Me.NoCheckSum = 0
            End If
            ' Cleared after loading because the setters above raised the flag for every value that
            ' differed. A freshly loaded object must report that it is unchanged.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally so the connection is freed even when a cast fails
            ' partway through the row.
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the write path from NoEdicaoObjeto. For any mode other than Novo or Alterando, it
    ''' asks the DAL whether a row with these keys exists and updates or inserts to match.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If (NoEdicaoObjeto = Enumerador.TipoEdicao.Novo) Then
                _incluir()
            ElseIf (NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando) Then
                _alterar()
            Else
                Dim dal As IBoletoDAL = FabricaDeDados.FabricarBoletoDAL()
                If dal._existe(BDados, CdContaAReceber, CdPessoaUsuaria) Then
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
    ''' Validation runs before anything is sent to the DAL, so a record missing required codes never
    ''' reaches the insert.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IBoletoDAL = FabricaDeDados.FabricarBoletoDAL()

            ' Valida o objeto
            _validar()

            ' The DAL is asked for a boleto identifier on the same context before the insert call.
            _consultarIdentificadorBoleto(dal)

            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Validates and then writes only when the stored row differs from this object in the fields
    ''' compared by _objetoEIgual. If nothing compared differs, the database is not touched.
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Valida o objeto
            _validar()

            ' Realiza a alteração do objeto
            Dim dal As IBoletoDAL = FabricaDeDados.FabricarBoletoDAL()
            ' This costs one extra database read per update, since a clone is reloaded to compare
            ' against.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Deletes by the two keys alone. No other property is consulted.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IBoletoDAL = FabricaDeDados.FabricarBoletoDAL()
            dal._excluir(BDados, CdContaAReceber, CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Builds a copy that carries the same keys and context, reloads that copy from the database,
    ''' and compares it with this object. _consultar overwrites the copied values, so the copy is
    ''' mainly a way to query without disturbing this instance.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objOriginal As BoletoBO = Me._clonarObjeto
        objOriginal._consultar()
        Return Not (Me._objetoEIgual(objOriginal))
    End Function
    ''' <summary>
    ''' Only the core stored fields and both keys are copied. The keys are what _consultar needs on
    ''' the copy, and the other copied fields are overwritten when it reloads.
    ''' </summary>
    Friend Function _clonarObjeto() As BoletoBO
        Dim obj As New BoletoBO(BDados)
        ' Insere todos os valores das propriedades no novo objeto
        With obj
            .CdAgencia = Me.CdAgencia
            .CdBanco = Me.CdBanco
            .CdCarteiraBoleto = Me.CdCarteiraBoleto
            .CdConta = Me.CdConta
            .CdContaAReceber = Me.CdContaAReceber
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsDocumento = Me.DsDocumento
            .DsNossoNumero = Me.DsNossoNumero
            .DtGeracaoBoleto = Me.DtGeracaoBoleto
            .DtGeracaoRemessa = Me.DtGeracaoRemessa
            .DtVencimento = Me.DtVencimento
            .IcAceite = Me.IcAceite
            .IcSincronizado = Me.IcSincronizado
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
            .NoSituacao = Me.NoSituacao
            .NoAndamentoBoleto = Me.NoAndamentoBoleto
            .VlMoraDia = Me.VlMoraDia
            .VlMulta = Me.VlMulta

        End With
        ' Retorna o objeto clonado. 
        Return obj
    End Function
    ''' <summary>
    ''' Compares 17 stored fields in turn and returns False at the first difference.
    ''' NoBDFezAtualizacao, the instruction texts, rates, digits and display-only fields are not
    ''' compared, so a change confined to them does not trigger an update.
    ''' </summary>
    Friend Function _objetoEIgual(BoletoBO As BoletoBO) As Boolean
        With BoletoBO
            If .CdAgencia <> Me.CdAgencia Then
                Return False
            ElseIf .CdBanco <> Me.CdBanco Then
                Return False
            ElseIf .CdCarteiraBoleto <> Me.CdCarteiraBoleto Then
                Return False
            ElseIf .CdConta <> Me.CdConta Then
                Return False
            ElseIf .CdContaAReceber <> Me.CdContaAReceber Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .DsDocumento <> Me.DsDocumento Then
                Return False
            ElseIf .DsNossoNumero <> Me.DsNossoNumero Then
                Return False
            ElseIf .DtGeracaoBoleto <> Me.DtGeracaoBoleto Then
                Return False
            ElseIf .DtVencimento <> Me.DtVencimento Then
                Return False
            ElseIf .DtGeracaoRemessa <> Me.DtGeracaoRemessa Then
                Return False
            ElseIf .IcAceite <> Me.IcAceite Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NoSituacao <> Me.NoSituacao Then
                Return False
            ElseIf .NoAndamentoBoleto <> Me.NoAndamentoBoleto Then
                Return False
            ElseIf .VlMoraDia <> Me.VlMoraDia Then
                Return False
            ElseIf .VlMulta <> Me.VlMulta Then
                Return False
            Else
                Return True
            End If
        End With
    End Function
    ''' <summary>
    ''' Thin wrapper that forwards to the DAL with this object's database context.
    ''' </summary>
    Private Function _consultarIdentificadorBoleto(ByRef dal As IBoletoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
#End Region

#Region "Métodos de Objetos"
    ' Evento para informar do processo do Boleta
    Public Event ProcessandoBoleto(DsAndamento As String)

    ''' <summary>
    ''' Public entry point that opens the connection around the lookup and always closes it in
    ''' Finally, even when the lookup throws.
    ''' </summary>
    Public Function Pessoa(Optional IcRefresh As Boolean = False) As PessoaBO
        Try
            Me.BDados.AbrirConexao()
            Return _obterPessoa(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the person for CdPessoaUsuaria from a cache. Without IcRefresh, a cached object
    ''' whose CdPessoa already matches is returned with no database call.
    ''' </summary>
    Friend Function _obterPessoa(Optional IcRefresh As Boolean = False) As PessoaBO
        ' The cache is rebuilt when nothing is cached yet or when the ambient connection id
        ' changed since it was last loaded.
        If (_pessoaBO Is Nothing) Or (_idConexaoCarregada <> Contexto.IdConexao) Then
            _pessoaBO = New PessoaBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If
        ' For an Integer, comparing with Nothing means comparing with 0, so an unset person code
        ' stops the lookup with an error naming the missing field.
        If Me.CdPessoaUsuaria = Nothing Then
            Dim DsErro As String = String.Empty
            If Me.CdPessoaUsuaria = Nothing Then DsErro = "CdPessoaUsuaria"
            Throw New Exception(" 'Na Boleta' quando foi pesquisar pessoa não foi informado o código " & DsErro)
        End If
        If Not IcRefresh Then
            If Me.CdPessoaUsuaria = _pessoaBO.CdPessoa Then Return _pessoaBO
        End If
        Try
            With _pessoaBO
                .CdPessoa = Me.CdPessoaUsuaria
                ._consultar()
            End With
        Catch ex As Exception
            ' A failed load drops the cache, so the next call builds a fresh object instead of
            ' returning a half-filled one.
            _pessoaBO = Nothing
            Throw ex
        End Try
        Return _pessoaBO
    End Function
    ''' <summary>
    ''' Same caching scheme as _obterPessoa, keyed on both receivable and person codes. The cached
    ''' object is reused only when both codes still match.
    ''' </summary>
    Friend Function _obtercontaAReceber(Optional IcRefresh As Boolean = False) As ContaAReceberBO
        If _contaAReceberBO Is Nothing Or Not (_idConexaoCarregada = Contexto.IdConexao) Then
            _contaAReceberBO = New ContaAReceberBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If
        ' The error is raised only when the person code is 0. When it is raised, the text also
        ' names CdContaAReceber if that code is 0 as well.
        If Me.CdPessoaUsuaria = Nothing Then
            Dim DsErro As String = String.Empty
            If Me.CdPessoaUsuaria = Nothing Then DsErro = "CdcontaAReceberUsuaria"
            If Me.CdContaAReceber = Nothing Then If DsErro = String.Empty Then DsErro = " CdContaAReceber" Else DsErro &= " ;CdContaAReceber"
            Throw New Exception(" 'Na Boleta' quando foi pesquisar contaAReceber não foi informado o código " & DsErro)
        End If
        If Not IcRefresh Then
            If Me.CdPessoaUsuaria = _contaAReceberBO.CdPessoaUsuaria AndAlso Me.CdContaAReceber = _contaAReceberBO.CdContaAReceber Then Return _contaAReceberBO
        End If
        Try
            With _contaAReceberBO
                .CdContaAReceber = Me.CdContaAReceber
                .CdPessoaUsuaria = Me.CdPessoaUsuaria
                ._consultar()
            End With
        Catch ex As Exception

            ' As with the person cache, a failed load empties the cache before the error is passed
            ' on.
            _contaAReceberBO = Nothing
            Throw ex
        End Try
        Return _contaAReceberBO
    End Function

    ''' <summary>
    ''' Collects every missing required code, meaning any of person, receivable, bank, agency or
    ''' account equal to 0, before failing once. For example, CdBanco 0 and CdConta 0 give one
    ''' ErroValidacaoException carrying two entries.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IBoletoDAL = FabricaDeDados.FabricarBoletoDAL()
        Dim listaExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim icValidacaoCampos As Boolean = False
        ' The early return for synchronisation comes after the DAL is created, but before any
        ' check, so nothing is reported.
        If Me.IcSincronizando Then Return
        If Me.CdPessoaUsuaria = Nothing Then

            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório o CdPessoaUsuaria"))

            icValidacaoCampos = True
        End If
        If Me.CdContaAReceber = Nothing Then

            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdContaAReceber", "Obrigatório o CdContaAReceber"))

            icValidacaoCampos = True
        End If
        If Me.CdBanco = Nothing Then

            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdBanco", "Obrigatório o CdBanco"))

            icValidacaoCampos = True
        End If
        If Me.CdAgencia = Nothing Then

            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdAgencia", "Obrigatório o CdAgencia"))

            icValidacaoCampos = True
        End If
        If Me.CdConta = Nothing Then

            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdConta", "Obrigatório o CdConta"))

            icValidacaoCampos = True
        End If
        If icValidacaoCampos Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdContaAReceber.ToString), Nothing, listaExceptionValidacaoVO)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Caches filled by _obterPessoa and _obtercontaAReceber. They are Friend so that builders
    ''' working on a BoletoBO argument can reach the same cache on that object.
    ''' </summary>
    Friend _pessoaBO As PessoaBO
    Friend _contaAReceberBO As ContaAReceberBO

#Region "Geração do Boleto"
    ''' <summary>
    ''' Adds one slip to the running batch and finishes the batch when it is full. Callers are
    ''' expected to call this once per slip, on the same instance, with the same total and stream.
    ''' Only the call that completes the count writes the remittance and the PDFs.
    ''' </summary>
    Friend Function _gerar(BoletoBO As BoletoBO, ArquivoStream As Stream,
                           QtTotalBoletoAFazer As Integer) As Boolean
        Dim icTudoCertou As Boolean = False
        ' A zero counter marks the start of a batch, so the remittance collection is replaced
        ' here. Slips from the previous batch are never written twice.
        If QtBoletoFeito = 0 Then Boletos = New BoletoNet.Boletos
        ' Bank codes 341, 422 and 756 each have their own builder. Any other code returns False
        ' and adds nothing to the batch.
        Select Case BoletoBO.CdBanco
            Case 341
                _geraBoletoItau(BoletoBO, ArquivoStream, QtTotalBoletoAFazer)
                icTudoCertou = True
            Case 422
                _geraBoletoSafra(BoletoBO, ArquivoStream, QtTotalBoletoAFazer)
                icTudoCertou = True
            Case 756
                _geraBoletoSicoob(BoletoBO, ArquivoStream, QtTotalBoletoAFazer)
                icTudoCertou = True
            Case Else
                ' Shows a blocking system-modal message box, so this path needs an interactive
                ' desktop session.
                MsgBox("Não foi implementado boleta para o banco : " & BoletoBO.CdBanco.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, "AVISO")

        End Select

        Return icTudoCertou
    End Function

#Region "Itau"
    ''' <summary>
    ''' Builds the slip for bank code 341 with the issuer from the slip's person and the payer from
    ''' the receivable's person, then adds it to the batch. The final call of the batch writes a
    ''' CNAB400 file and the PDFs.
    ''' </summary>
    Private Sub _geraBoletoItau(BoletaBO As BoletoBO, ArquivoStream As Stream, QtTotalBoletoAFazer As Integer)
        Try

            RaiseEvent ProcessandoBoleto("Inicio a criação do boleto")
            ' Cria Banco para geração dos boletos
            Dim bancoDoBoleto As New BoletoNet.Banco(BoletaBO.CdBanco)


            ' Busca pessoa de quem esta gerando a nota
            Dim PessoaVO As PessoaBO = BoletaBO._obterPessoa()
            ' The payer is the person attached to the receivable, which is loaded through the
            ' receivable cache and then that object's own person cache.
            Dim PessoaClienteBO As PessoaBO = BoletaBO._obtercontaAReceber()._obterPessoa()

            ' Cria um cedente
            Dim cedente = New BoletoNet.Cedente(PessoaVO.CdCgcCpf, PessoaVO.NmPessoa, BoletaBO.CdAgencia, BoletaBO.CdConta.ToString.PadLeft(5, "0"), "7")

            ' The account is left-padded to five digits. For example, account 123 becomes "00123",
            ' both for the issuer code and for the account passed to the constructor.
            cedente.Codigo = BoletaBO.CdConta.ToString.PadLeft(5, "0")
            cedente.Endereco = New BoletoNet.Endereco()
            cedente.Endereco.End = PessoaVO.NmLogradouro.Trim
            cedente.Endereco.Bairro = PessoaVO.NmBairro.Trim
            cedente.Endereco.Cidade = PessoaVO.NmCidade.Trim
            cedente.Endereco.CEP = PessoaVO.CdEp
            cedente.Endereco.UF = PessoaVO.DsSiglaUF
            cedente.Endereco.Numero = PessoaVO.NoImovel

            Dim boletoBancario As New BoletoNet.BoletoBancario()
            boletoBancario.CodigoBanco = BoletaBO.CdBanco
            boletoBancario.MostrarEnderecoCedente = True
            Dim DtVencimento As Date = BoletaBO.DtVencimento
            ' The wallet code is padded to three digits. For example, 9 becomes "009". The
            ' document kind is built for this bank with the code "1".
            Dim Boleto1 As New BoletoNet.Boleto(DtVencimento, CDec(BoletaBO.VlDebito), BoletaBO.CdCarteiraBoleto.ToString.PadLeft(3, "0"), BoletaBO.DsNossoNumero, cedente, New BoletoNet.EspecieDocumento(BoletaBO.CdBanco, "1"))
            ' The document number is read from the instance running the builder (Me), while most
            ' other values come from BoletaBO. The two are the same object when the call is
            ' X._gerar(X, ...).
            Boleto1.NumeroDocumento = Me.DsDocumento
            Boleto1.Cedente.Endereco.End = PessoaVO.NmLogradouro.Trim
            Boleto1.Cedente.Endereco.Bairro = PessoaVO.NmBairro.Trim
            Boleto1.Cedente.Endereco.Cidade = PessoaVO.NmCidade.Trim
            Boleto1.Cedente.Endereco.CEP = PessoaVO.CdEp
            Boleto1.Cedente.Endereco.UF = PessoaVO.DsSiglaUF
            Boleto1.Cedente.Endereco.Numero = PessoaVO.NoImovel
            Boleto1.IcGerarMensagemVariavelRemessa = Me.IcGerarMensagemVariavelRemessa

            ' Insere Sacado
            Boleto1.Sacado = New BoletoNet.Sacado(PessoaClienteBO.CdCgcCpf, PessoaClienteBO.NmPessoa)
            Boleto1.Sacado.Endereco.End = PessoaClienteBO.NmLogradouro.Trim
            Boleto1.Sacado.Endereco.Bairro = PessoaClienteBO.NmBairro.Trim
            Boleto1.Sacado.Endereco.Cidade = PessoaClienteBO.NmCidade.Trim
            Boleto1.Sacado.Endereco.CEP = PessoaClienteBO.CdEp
            Boleto1.Sacado.Endereco.UF = PessoaClienteBO.DsSiglaUF
            Boleto1.Sacado.Endereco.Numero = PessoaClienteBO.NoImovel

            Boleto1.LocalPagamento = DsLocalPagamento

            Boleto1.PercMulta = BoletaBO.TxDeMultaAposVencimento
            ' The fine amount is rounded to three decimals. VlDebito "250" at 2% gives 5.000.
            Boleto1.ValorMulta = Math.Round(CDec(BoletaBO.VlDebito) * BoletaBO.TxDeMultaAposVencimento / 100, 3)

            Boleto1.PercJurosMora = BoletaBO.TxDeJurosAposVencimento

            ' Three bank-specific instructions are added in order. Only the second and third have
            ' text appended to the description that the library already gives them.
            Dim Instrucao_Itau1 As New BoletoNet.Instrucao_Itau(10, 5)
            Dim Instrucao_Itau2 As New BoletoNet.Instrucao_Itau(1, 0)
            Dim Instrucao_Itau3 As New BoletoNet.Instrucao_Itau(1, 0)

            ' Daily interest spreads the monthly rate over 30 days. VlDebito "900" at 1% gives
            ' 900*1/100/30 = 0.3, which is then appended to the first instruction text followed by
            ' " AO DIA".
            Dim DsJuros As Decimal = Math.Round(((CDec(BoletaBO.VlDebito) * BoletaBO.TxDeJurosAposVencimento / 100) / 30), 3)
            Dim DsMulta As Decimal = Math.Round(((CDec(BoletaBO.VlDebito) * BoletaBO.TxDeMultaAposVencimento / 100)), 3)
            Instrucao_Itau2.Descricao = Instrucao_Itau2.Descricao & BoletaBO.DsPrimeiraInstrucaoBoleto & " " & DsJuros.ToString & " AO DIA"
            Instrucao_Itau3.Descricao = Instrucao_Itau3.Descricao & BoletaBO.DsSegundaInstrucaoBoleto & " " & DsMulta.ToString

            Boleto1.Instrucoes.Add(Instrucao_Itau1)
            Boleto1.Instrucoes.Add(Instrucao_Itau2)
            Boleto1.Instrucoes.Add(Instrucao_Itau3)

            boletoBancario.Boleto = Boleto1
            ' BoletoNet validates the slip before it joins the batch. If validation throws, the
            ' Catch block discards the whole batch.
            boletoBancario.Boleto.Valida()
            BoletosBancario.Add(boletoBancario)
            Boletos.Add(Boleto1)
            QtBoletoFeito += 1
            ' Only the call whose count equals the requested total writes output. The issuer and
            ' bank objects built on that last call are the ones used for the whole remittance
            ' file.
            If QtTotalBoletoAFazer = QtBoletoFeito Then

                RaiseEvent ProcessandoBoleto("Inicio a criaçao do arquivo de remessa")
                ' _gerarArquivoRemessa returns True for each layout it handles and throws
                ' otherwise, so the PDF loop runs whenever no exception occurred.
                If _gerarArquivoRemessa(bancoDoBoleto, cedente, Boletos, Enumerador.TipoArquivoRemessaERetorno.CNAB400, ArquivoStream) Then

                    For Each BoletoBancario In BoletosBancario
                        RaiseEvent ProcessandoBoleto("Inicio a criaçao do arquivo em PDF do boleto :   " & BoletoBancario.Boleto.NumeroDocumento)
                        _gerarPDFBoleta(BoletoBancario)
                        RaiseEvent ProcessandoBoleto("Fim da criaçao do arquivo em PDF do boleto : " & BoletoBancario.Boleto.NumeroDocumento)
                    Next

                End If
                ' Resetting the counter and the PDF list after output lets the same instance start
                ' a new batch. Boletos is replaced at the start of the next batch by _gerar.
                QtBoletoFeito = 0
                BoletosBancario.Clear()

                RaiseEvent ProcessandoBoleto("Fim da criação do boleto")
            End If
        Catch ex As Exception
            ' Any failure throws away the whole pending batch, and the next _gerar call starts
            ' counting again from zero.
            QtBoletoFeito = 0
            BoletosBancario.Clear()
            Throw ex
        End Try
    End Sub
#End Region
#Region "Safra"
    ''' <summary>
    ''' Builder for bank code 422. It follows the same batch flow as the 341 builder, with a
    ''' different issuer code layout, a document date, an explicit daily interest value and CNPJ
    ''' display.
    ''' </summary>
    Private Sub _geraBoletoSafra(BoletaBO As BoletoBO, ArquivoStream As Stream, QtTotalBoletoAFazer As Integer)
        Try
            RaiseEvent ProcessandoBoleto("Inicio a criação do boleto")
            ' Cria Banco para geração dos boletos
            Dim bancoDoBoleto As New BoletoNet.Banco(BoletaBO.CdBanco)
            Dim CodigoCedente As String

            ' Busca pessoa de quem esta gerando a nota
            Dim PessoaVO As PessoaBO = BoletaBO._obterPessoa()
            Dim PessoaClienteBO As PessoaBO = BoletaBO._obtercontaAReceber()._obterPessoa()


            'Cria um cedente
            CodigoCedente = BoletaBO.CdConta.ToString & "6"
            ' The issuer account is the account followed by the digit "6", padded to nine
            ' characters. Account 123 becomes "1236", which is sent as "000001236". The issuer
            ' code is the bare account padded to nine, giving "000000123".
            Dim cedente = New BoletoNet.Cedente(PessoaVO.CdCgcCpf, PessoaVO.NmPessoa, BoletaBO.CdAgencia, CodigoCedente.PadLeft(9, "0"), "6")
            cedente.Codigo = BoletaBO.CdConta.ToString.PadLeft(9, "0")

            cedente.Endereco = New BoletoNet.Endereco()
            cedente.Endereco.End = PessoaVO.NmLogradouro.Trim
            cedente.Endereco.Bairro = PessoaVO.NmBairro.Trim
            cedente.Endereco.Cidade = PessoaVO.NmCidade.Trim
            cedente.Endereco.CEP = PessoaVO.CdEp
            cedente.Endereco.UF = PessoaVO.DsSiglaUF
            cedente.Endereco.Numero = PessoaVO.NoImovel

            Dim boletoBancario As New BoletoNet.BoletoBancario()
            boletoBancario.CodigoBanco = BoletaBO.CdBanco
            boletoBancario.MostrarEnderecoCedente = True
            Dim DtVencimento As Date = BoletaBO.DtVencimento
            Dim Boleto1 As New BoletoNet.Boleto(DtVencimento, CDec(BoletaBO.VlDebito), BoletaBO.CdCarteiraBoleto.ToString.PadLeft(3, "0"), BoletaBO.DsNossoNumero, cedente, New BoletoNet.EspecieDocumento(BoletaBO.CdBanco, "1"))
            ' The document date is the receivable's issue date, loaded through the receivable
            ' cache.
            Boleto1.DataDocumento = BoletaBO._obtercontaAReceber().DtEmissao
            Boleto1.NumeroDocumento = Me.DsDocumento
            Boleto1.Cedente.Endereco.End = PessoaVO.NmLogradouro.Trim
            Boleto1.Cedente.Endereco.Bairro = PessoaVO.NmBairro.Trim
            Boleto1.Cedente.Endereco.Cidade = PessoaVO.NmCidade.Trim
            Boleto1.Cedente.Endereco.CEP = PessoaVO.CdEp
            Boleto1.Cedente.Endereco.UF = PessoaVO.DsSiglaUF
            Boleto1.Cedente.Endereco.Numero = PessoaVO.NoImovel
            Boleto1.IcGerarMensagemVariavelRemessa = Me.IcGerarMensagemVariavelRemessa

            ' Insere Sacado
            Boleto1.Sacado = New BoletoNet.Sacado(PessoaClienteBO.CdCgcCpf, PessoaClienteBO.NmPessoa)
            Boleto1.Sacado.Endereco.End = PessoaClienteBO.NmLogradouro.Trim
            Boleto1.Sacado.Endereco.Bairro = PessoaClienteBO.NmBairro.Trim
            Boleto1.Sacado.Endereco.Cidade = PessoaClienteBO.NmCidade.Trim
            Boleto1.Sacado.Endereco.CEP = PessoaClienteBO.CdEp
            Boleto1.Sacado.Endereco.UF = PessoaClienteBO.DsSiglaUF
            Boleto1.Sacado.Endereco.Numero = PessoaClienteBO.NoImovel

            Boleto1.LocalPagamento = DsLocalPagamento

            ' Interest and fine are computed before they are assigned. Unlike the 341 builder, the
            ' daily interest value is also set on the slip as JurosMora, in addition to being
            ' printed in the instruction text.
            Dim DsJuros As Decimal = Math.Round(((CDec(BoletaBO.VlDebito) * BoletaBO.TxDeJurosAposVencimento / 100) / 30), 3)
            Dim DsMulta As Decimal = Math.Round(((CDec(BoletaBO.VlDebito) * BoletaBO.TxDeMultaAposVencimento / 100)), 3)
            Boleto1.PercMulta = BoletaBO.TxDeMultaAposVencimento
            Boleto1.ValorMulta = DsMulta
            Boleto1.JurosMora = DsJuros
            Boleto1.PercJurosMora = BoletaBO.TxDeJurosAposVencimento


            ' Three instructions with library-defined codes. The second and third receive the
            ' custom texts together with the computed daily interest and the fine.
            Dim Instrucao_Safra1 As New BoletoNet.Instrucao_Safra(1, 15)
            Dim Instrucao_Safra2 As New BoletoNet.Instrucao_Safra(16, 15)
            Dim Instrucao_Safra3 As New BoletoNet.Instrucao_Safra(1, 0)
            Instrucao_Safra2.Descricao = Instrucao_Safra2.Descricao & BoletaBO.DsPrimeiraInstrucaoBoleto & " " & DsJuros.ToString & " AO DIA"
            Instrucao_Safra3.Descricao = Instrucao_Safra3.Descricao & BoletaBO.DsSegundaInstrucaoBoleto & " " & DsMulta.ToString

            Boleto1.Instrucoes.Add(Instrucao_Safra1)

            Boleto1.Instrucoes.Add(Instrucao_Safra2)
            Boleto1.Instrucoes.Add(Instrucao_Safra3)

            boletoBancario.Boleto = Boleto1
            ' Set through boletoBancario.Cedente after Boleto is assigned, so the issuer's tax
            ' number is printed on the rendered slip.
            boletoBancario.Cedente.MostrarCNPJnoBoleto = True
            boletoBancario.Boleto.Valida()

            BoletosBancario.Add(boletoBancario)
            Boletos.Add(Boleto1)
            QtBoletoFeito += 1
            If QtTotalBoletoAFazer = QtBoletoFeito Then
                RaiseEvent ProcessandoBoleto("Inicio a criaçao do arquivo de remessa")
                If _gerarArquivoRemessa(bancoDoBoleto, cedente, Boletos, Enumerador.TipoArquivoRemessaERetorno.CNAB400, ArquivoStream) Then

                    For Each BoletoBancario In BoletosBancario
                        RaiseEvent ProcessandoBoleto("Inicio a criaçao do arquivo em PDF do boleto : " & BoletoBancario.Boleto.NumeroDocumento)
                        _gerarPDFBoleta(BoletoBancario)
                        RaiseEvent ProcessandoBoleto("Fim da criaçao do arquivo em PDF do boleto : " & BoletoBancario.Boleto.NumeroDocumento)
                    Next
                End If
                QtBoletoFeito = 0
                BoletosBancario.Clear()
                RaiseEvent ProcessandoBoleto("Fim da criação do boleto")
            End If
        Catch ex As Exception
            QtBoletoFeito = 0
            BoletosBancario.Clear()
            Throw ex
        End Try
    End Sub
#End Region
#Region "Sicoob Folha de Pagamento"
    ''' <summary>
    ''' Builds slips for the payroll variant of bank 756 with the CNAB400 layout. _gerar does not
    ''' route to it, so it runs only if called directly.
    ''' </summary>
    Private Sub _geraArquivoFolhaDePagamentoSICOOB(BoletaBO As BoletoBO, ArquivoStream As Stream, QtTotalBoletoAFazer As Integer)
        Try
            RaiseEvent ProcessandoBoleto("Inicio a criação do boleto")
            ' Cria Banco para geração dos boletos
            Dim bancoDoBoleto As New BoletoNet.Banco(BoletaBO.CdBanco)

            ' Busca pessoa de quem esta gerando a nota
            Dim PessoaVO As PessoaBO = BoletaBO._obterPessoa()
            Dim PessoaClienteBO As PessoaBO = BoletaBO._obtercontaAReceber()._obterPessoa()


            ' Cria um cedente
            Dim cedente = New BoletoNet.Cedente(PessoaVO.CdCgcCpf, PessoaVO.NmPessoa, BoletaBO.CdAgencia, BoletaBO.CdConta.ToString.PadLeft(5, "0"), "7")
            cedente.Codigo = BoletaBO.CdConta.ToString.PadLeft(5, "0")
            cedente.Endereco = New BoletoNet.Endereco()
            cedente.Endereco.End = PessoaVO.NmLogradouro.Trim
            cedente.Endereco.Bairro = PessoaVO.NmBairro.Trim
            cedente.Endereco.Cidade = PessoaVO.NmCidade.Trim
            cedente.Endereco.CEP = PessoaVO.CdEp
            cedente.Endereco.UF = PessoaVO.DsSiglaUF
            cedente.Endereco.Numero = PessoaVO.NoImovel

            Dim boletoBancario As New BoletoNet.BoletoBancario()
            boletoBancario.CodigoBanco = BoletaBO.CdBanco
            boletoBancario.MostrarEnderecoCedente = True
            Dim DtVencimento As Date = BoletaBO.DtVencimento
            Dim Boleto1 As New BoletoNet.Boleto(DtVencimento, CDec(BoletaBO.VlDebito), BoletaBO.CdCarteiraBoleto.ToString.PadLeft(3, "0"), BoletaBO.DsNossoNumero, cedente, New BoletoNet.EspecieDocumento(BoletaBO.CdBanco, "1"))
            Boleto1.NumeroDocumento = Me.DsDocumento

            Boleto1.Cedente.Endereco.End = PessoaVO.NmLogradouro.Trim
            Boleto1.Cedente.Endereco.Bairro = PessoaVO.NmBairro.Trim
            Boleto1.Cedente.Endereco.Cidade = PessoaVO.NmCidade.Trim
            Boleto1.Cedente.Endereco.CEP = PessoaVO.CdEp
            Boleto1.Cedente.Endereco.UF = PessoaVO.DsSiglaUF
            Boleto1.Cedente.Endereco.Numero = PessoaVO.NoImovel
            Boleto1.IcGerarMensagemVariavelRemessa = Me.IcGerarMensagemVariavelRemessa

            ' Insere Sacado
            Boleto1.Sacado = New BoletoNet.Sacado(PessoaClienteBO.CdCgcCpf, PessoaClienteBO.NmPessoa)
            Boleto1.Sacado.Endereco.End = PessoaClienteBO.NmLogradouro.Trim
            Boleto1.Sacado.Endereco.Bairro = PessoaClienteBO.NmBairro.Trim
            Boleto1.Sacado.Endereco.Cidade = PessoaClienteBO.NmCidade.Trim
            Boleto1.Sacado.Endereco.CEP = PessoaClienteBO.CdEp
            Boleto1.Sacado.Endereco.UF = PessoaClienteBO.DsSiglaUF
            Boleto1.Sacado.Endereco.Numero = PessoaClienteBO.NoImovel

            Boleto1.LocalPagamento = DsLocalPagamento

            Boleto1.PercMulta = BoletaBO.TxDeMultaAposVencimento
            Boleto1.ValorMulta = Math.Round(CDec(BoletaBO.VlDebito) * BoletaBO.TxDeMultaAposVencimento / 100, 3)

            Boleto1.PercJurosMora = BoletaBO.TxDeJurosAposVencimento

            Dim Instrucao_Sicoob1 As New BoletoNet.Instrucao_Sicoob(10, 5)
            Dim Instrucao_Sicoob2 As New BoletoNet.Instrucao_Sicoob(1, 0)
            Dim Instrucao_Sicoob3 As New BoletoNet.Instrucao_Sicoob(1, 0)

            Dim DsJuros As Decimal = Math.Round(((CDec(BoletaBO.VlDebito) * BoletaBO.TxDeJurosAposVencimento / 100) / 30), 3)
            Dim DsMulta As Decimal = Math.Round(((CDec(BoletaBO.VlDebito) * BoletaBO.TxDeMultaAposVencimento / 100)), 3)
            Instrucao_Sicoob2.Descricao = Instrucao_Sicoob2.Descricao & BoletaBO.DsPrimeiraInstrucaoBoleto & " " & DsJuros.ToString & " AO DIA"
            Instrucao_Sicoob3.Descricao = Instrucao_Sicoob3.Descricao & BoletaBO.DsSegundaInstrucaoBoleto & " " & DsMulta.ToString

            Boleto1.Instrucoes.Add(Instrucao_Sicoob1)
            Boleto1.Instrucoes.Add(Instrucao_Sicoob2)
            Boleto1.Instrucoes.Add(Instrucao_Sicoob3)

            boletoBancario.Boleto = Boleto1

            boletoBancario.Boleto.Valida()

            BoletosBancario.Add(boletoBancario)
            Boletos.Add(Boleto1)
            QtBoletoFeito += 1
            ' When the count is reached, output is written and the state reset, without the
            ' closing progress event that the other builders raise.
            If QtTotalBoletoAFazer = QtBoletoFeito Then
                RaiseEvent ProcessandoBoleto("Inicio a criaçao do arquivo de remessa")
                If _gerarArquivoRemessa(bancoDoBoleto, cedente, Boletos, Enumerador.TipoArquivoRemessaERetorno.CNAB400, ArquivoStream) Then

                    For Each BoletoBancario In BoletosBancario
                        RaiseEvent ProcessandoBoleto("Inicio a criaçao do arquivo em PDF do boleto : " & BoletoBancario.Boleto.NumeroDocumento)
                        _gerarPDFBoleta(BoletoBancario)
                        RaiseEvent ProcessandoBoleto("Fim da criaçao do arquivo em PDF do boleto : " & BoletoBancario.Boleto.NumeroDocumento)
                    Next

                End If
                QtBoletoFeito = 0
                BoletosBancario.Clear()
            Else
                ' Unlike the other builders, a call that does not complete the batch also resets
                ' the counter and clears the list, so every call here starts a new batch.
                QtBoletoFeito = 0
                BoletosBancario.Clear()
                RaiseEvent ProcessandoBoleto("Fim da criação do boleto")
            End If
        Catch ex As Exception
            QtBoletoFeito = 0
            BoletosBancario.Clear()
            Throw ex
        End Try
    End Sub
#End Region
#Region "Sicoob"
    ''' <summary>
    ''' Builder for bank code 756. It needs the agreement number with a check digit, chooses the
    ''' homologation or production environment from the machine name, and writes a CNAB240 file when
    ''' the batch completes.
    ''' </summary>
    Private Sub _geraBoletoSicoob(BoletaBO As BoletoBO, ArquivoStream As Stream, QtTotalBoletoAFazer As Integer)
        Try
            RaiseEvent ProcessandoBoleto("Inicio a criação do boleto")
            ' Cria Banco para geração dos boletos
            Dim bancoDoBoleto As New BoletoNet.Banco(BoletaBO.CdBanco)

            ' Busca pessoa de quem esta gerando a nota
            Dim PessoaVO As PessoaBO = BoletaBO._obterPessoa()
            Dim PessoaClienteBO As PessoaBO = BoletaBO._obtercontaAReceber()._obterPessoa()


            ' Cria um cedente
            Dim cedente = New BoletoNet.Cedente(PessoaVO.CdCgcCpf, PessoaVO.NmPessoa, BoletaBO.CdAgencia, "0", BoletaBO.CdConta.ToString.PadLeft(5, "0"), BoletaBO.NoDigitoConta)
            ' The agreement number must contain a dash. "123456-7" gives issuer code "123456" and
            ' issuer digit "7". A number without a dash stops the builder before any slip is
            ' added.
            If Me.DsNumeroConvenio.IndexOf("-") > -1 Then
                cedente.Codigo = Me.DsNumeroConvenio.Split("-")(0)
                cedente.DigitoCedente = Me.DsNumeroConvenio.Split("-")(1)
                ' The issuer's wallet is fixed at 1, and the slip below also receives 1 as its
                ' wallet instead of CdCarteiraBoleto.
                cedente.Carteira = 1
            Else
                Throw New Exception("O numero do convênio tem que conter o Digito Cedente '000000-0' ")
            End If

            cedente.Endereco = New BoletoNet.Endereco()
            cedente.Endereco.End = PessoaVO.NmLogradouro.Trim
            cedente.Endereco.Bairro = PessoaVO.NmBairro.Trim
            cedente.Endereco.Cidade = PessoaVO.NmCidade.Trim
            cedente.Endereco.CEP = PessoaVO.CdEp
            cedente.Endereco.UF = PessoaVO.DsSiglaUF
            cedente.Endereco.Numero = PessoaVO.NoImovel

            Dim boletoBancario As New BoletoNet.BoletoBancario()
            boletoBancario.CodigoBanco = BoletaBO.CdBanco
            boletoBancario.MostrarEnderecoCedente = True
            Dim DtVencimento As Date = BoletaBO.DtVencimento
            ' The wallet argument is the literal 1, so CdCarteiraBoleto has no effect on slips for
            ' this bank.
            Dim Boleto1 As New BoletoNet.Boleto(DtVencimento, CDec(BoletaBO.VlDebito), 1, BoletaBO.DsNossoNumero, cedente, New BoletoNet.EspecieDocumento(BoletaBO.CdBanco, "1"))

            Boleto1.NumeroDocumento = Me.DsDocumento
            ' Modality "01" and installment 1 are fixed for every slip from this builder.
            Boleto1.TipoModalidade = "01"
            Boleto1.NumeroParcela = 1
            Dim remessaSicoob As New BoletoNet.Remessa

            ' A fixed set of workstation names, plus any name starting with the listed prefix,
            ' selects the homologation environment. Every other machine produces production
            ' remittances.
            If My.Computer.Name = "NBDEV-01" OrElse
               My.Computer.Name = "DESKTOP-DEV02" OrElse
               My.Computer.Name.StartsWith("NBTESTER", StringComparison.Ordinal) OrElse
               My.Computer.Name = "DESKTOP-DEV03" OrElse
               My.Computer.Name = "TEST-HOMOLOG" Then
                remessaSicoob.Ambiente = BoletoNet.Remessa.TipoAmbiemte.Homologação
            Else
                remessaSicoob.Ambiente = BoletoNet.Remessa.TipoAmbiemte.Produção

            End If

            ' Each slip is sent with occurrence code "1" through the Remessa attached to it.
            remessaSicoob.CodigoOcorrencia = "1"
            Boleto1.Remessa = remessaSicoob

            Boleto1.Cedente.Endereco.End = PessoaVO.NmLogradouro.Trim
            Boleto1.Cedente.Endereco.Bairro = PessoaVO.NmBairro.Trim
            Boleto1.Cedente.Endereco.Cidade = PessoaVO.NmCidade.Trim
            Boleto1.Cedente.Endereco.CEP = PessoaVO.CdEp
            Boleto1.Cedente.Endereco.UF = PessoaVO.DsSiglaUF
            Boleto1.Cedente.Endereco.Numero = PessoaVO.NoImovel
            Boleto1.IcGerarMensagemVariavelRemessa = Me.IcGerarMensagemVariavelRemessa

            ' Insere Sacado
            Boleto1.Sacado = New BoletoNet.Sacado(PessoaClienteBO.CdCgcCpf, PessoaClienteBO.NmPessoa)
            Boleto1.Sacado.Endereco.End = PessoaClienteBO.NmLogradouro.Trim
            Boleto1.Sacado.Endereco.Bairro = PessoaClienteBO.NmBairro.Trim
            Boleto1.Sacado.Endereco.Cidade = PessoaClienteBO.NmCidade.Trim
            Boleto1.Sacado.Endereco.CEP = PessoaClienteBO.CdEp
            Boleto1.Sacado.Endereco.UF = PessoaClienteBO.DsSiglaUF
            Boleto1.Sacado.Endereco.Numero = PessoaClienteBO.NoImovel

            Boleto1.LocalPagamento = DsLocalPagamento

            ' The collection modality is fixed at 1 for every slip from this builder.
            Boleto1.ModalidadeCobranca = 1

            ' Interest starts the day after the due date. A slip due on the 10th starts accruing
            ' on the 11th.
            Boleto1.DataJurosMora = BoletaBO.DtVencimento.AddDays(1)
            Boleto1.PercMulta = BoletaBO.TxDeMultaAposVencimento
            Boleto1.ValorMulta = Math.Round(CDec(BoletaBO.VlDebito) * BoletaBO.TxDeMultaAposVencimento / 100, 3)

            Boleto1.PercJurosMora = BoletaBO.TxDeJurosAposVencimento

            Dim Instrucao_Sicoob1 As New BoletoNet.Instrucao_Sicoob(10, 5)
            Dim Instrucao_Sicoob2 As New BoletoNet.Instrucao_Sicoob(1, 0)
            Dim Instrucao_Sicoob3 As New BoletoNet.Instrucao_Sicoob(1, 0)

            Dim DsJuros As Decimal = Math.Round(((CDec(BoletaBO.VlDebito) * BoletaBO.TxDeJurosAposVencimento / 100) / 30), 3)
            Dim DsMulta As Decimal = Math.Round(((CDec(BoletaBO.VlDebito) * BoletaBO.TxDeMultaAposVencimento / 100)), 3)
            Instrucao_Sicoob2.Descricao = Instrucao_Sicoob2.Descricao & BoletaBO.DsPrimeiraInstrucaoBoleto & " " & DsJuros.ToString & " AO DIA"
            Instrucao_Sicoob3.Descricao = Instrucao_Sicoob3.Descricao & BoletaBO.DsSegundaInstrucaoBoleto & " " & DsMulta.ToString

            Boleto1.Instrucoes.Add(Instrucao_Sicoob1)
            Boleto1.Instrucoes.Add(Instrucao_Sicoob2)
            Boleto1.Instrucoes.Add(Instrucao_Sicoob3)

            boletoBancario.Boleto = Boleto1

            boletoBancario.Boleto.Valida()

            BoletosBancario.Add(boletoBancario)
            Boletos.Add(Boleto1)
            QtBoletoFeito += 1
            If QtTotalBoletoAFazer = QtBoletoFeito Then
                RaiseEvent ProcessandoBoleto("Inicio a criaçao do arquivo de remessa")
                ' This bank uses the CNAB240 layout. GeraArquivoCNAB240 strips the dash from the
                ' agreement number before writing.
                If _gerarArquivoRemessa(bancoDoBoleto, cedente, Boletos, Enumerador.TipoArquivoRemessaERetorno.CNAB240, ArquivoStream) Then

                    For Each BoletoBancario In BoletosBancario
                        RaiseEvent ProcessandoBoleto("Inicio a criaçao do arquivo em PDF do boleto : " & BoletoBancario.Boleto.NumeroDocumento)
                        _gerarPDFBoleta(BoletoBancario)
                        RaiseEvent ProcessandoBoleto("Fim da criaçao do arquivo em PDF do boleto : " & BoletoBancario.Boleto.NumeroDocumento)
                    Next

                End If
                QtBoletoFeito = 0
                BoletosBancario.Clear()
                RaiseEvent ProcessandoBoleto("Fim a criaçao do arquivo de remessa")
            End If
        Catch ex As Exception
            QtBoletoFeito = 0
            BoletosBancario.Clear()
            Throw ex
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Renders one slip to HTML with BoletoNet, strips accents, converts the result to an A4 PDF
    ''' and saves it under the shared files folder, named by the slip's document number.
    ''' </summary>
    Private Sub _gerarPDFBoleta(BoletoBancario As BoletoNet.BoletoBancario)
        'renderizando um boleto bancario como pdf
        Dim html As String = Comum.ValidarCampo.RemoveAcentos(BoletoBancario.MontaHtml())
        Dim pdfGenerator As New NReco.PdfGenerator.HtmlToPdfConverter()

        ' Booklet (carnê) format is rendered at zoom 1.5 and the normal format at zoom 2. Both use
        ' portrait orientation and a top margin of 1.
        If BoletoBancario.FormatoCarne = False Then
            pdfGenerator.Orientation = NReco.PdfGenerator.PageOrientation.Portrait
            pdfGenerator.Zoom = 2
            pdfGenerator.Margins.Top = 1
        Else
            pdfGenerator.Orientation = NReco.PdfGenerator.PageOrientation.Portrait
            pdfGenerator.Zoom = 1.5
            pdfGenerator.Margins.Top = 1
        End If

        pdfGenerator.Size = NReco.PdfGenerator.PageSize.A4
        pdfGenerator.Margins.Bottom = 1
        pdfGenerator.Margins.Left = 5
        pdfGenerator.Margins.Right = 5
        Dim NrCodigo As String = BoletoBancario.Boleto.CodigoBarra.LinhaDigitavel.ToString
        Dim pdfBytes As Byte() = pdfGenerator.GeneratePdf(html)
        ' File.WriteAllBytes overwrites an existing file, so generating the same document number
        ' again replaces its earlier PDF. The Boleto subfolder must already exist.
        File.WriteAllBytes(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Boleto\" & BoletoBancario.Boleto.NumeroDocumento & ".pdf", pdfBytes)

    End Sub

    ''' <summary>
    ''' Routes to the writer for the requested layout. GNRE returns True without writing anything,
    ''' and any other layout throws, so callers never receive False.
    ''' </summary>
    Private Function _gerarArquivoRemessa(banco As BoletoNet.IBanco, cedente As BoletoNet.Cedente, boletos As BoletoNet.Boletos, NoTipoArquivo As Enumerador.TipoArquivoRemessaERetorno, ArquivoStream As Stream) As Boolean
        Select Case NoTipoArquivo
            Case Enumerador.TipoArquivoRemessaERetorno.CNAB240
                GeraArquivoCNAB240(banco, cedente, boletos, ArquivoStream)
                Return True
            Case Enumerador.TipoArquivoRemessaERetorno.CNAB400
                GeraArquivoCNAB400(banco, cedente, boletos, ArquivoStream)
                Return True
            Case Enumerador.TipoArquivoRemessaERetorno.GNRE
                Return True
            Case Else
                Throw New Exception("Não foi implementado para gerar arquivo de remessa para o tipo de arquivo : " & NoTipoArquivo.ToString)
        End Select
    End Function

    ''' <summary>
    ''' Writes a CNAB240 remittance for the batch straight to the caller's stream, with the
    ''' agreement number stripped of dashes. No separate validation step is run first.
    ''' </summary>
    Public Sub GeraArquivoCNAB240(ByVal banco As BoletoNet.IBanco, ByVal cedente As BoletoNet.Cedente, ByVal boletos As BoletoNet.Boletos, ByVal ArquivoStream As Stream)
        Dim arquivoRemessa As New BoletoNet.ArquivoRemessa(BoletoNet.TipoArquivo.CNAB240)
        ' "123456-7" is passed as "1234567". The trailing 1 is the sequence argument passed to the
        ' library writer, and it is the same for every file.
        arquivoRemessa.GerarArquivoRemessa(Me.DsNumeroConvenio.Replace("-", ""), banco, cedente, boletos, ArquivoStream, 1)
    End Sub


    ''' <summary>
    ''' Validates the batch with BoletoNet first and throws the library's message if validation
    ''' fails, so nothing is written to the stream for a rejected batch.
    ''' </summary>
    Public Sub GeraArquivoCNAB400(ByVal banco As BoletoNet.IBanco, ByVal cedente As BoletoNet.Cedente, ByVal boletos As BoletoNet.Boletos, ByVal ArquivoStream As Stream)
        Dim arquivoRemessa As New BoletoNet.ArquivoRemessa(BoletoNet.TipoArquivo.CNAB400)
        Dim DsMensagemValidacao As String = ""
        If Not arquivoRemessa.ValidarArquivoRemessa(Me.DsNumeroConvenio, banco, cedente, boletos, 1, DsMensagemValidacao) Then
            Throw New Exception(DsMensagemValidacao)
        End If
        ' The agreement number is passed exactly as stored, dashes included, unlike the CNAB240
        ' path.
        arquivoRemessa.GerarArquivoRemessa(Me.DsNumeroConvenio, banco, cedente, boletos, ArquivoStream, 1)
    End Sub
#End Region

#Region "Métodos Externos"

    ''' <summary>
    ''' E-mails the slip's PDF to the payer of the receivable. The recipient comes from the stored
    ''' addresses or from a prompt, and the attachment name follows the same rules as the files
    ''' written by _gerarPDFBoleta.
    ''' </summary>
    Friend Function _enviarEmail() As Boolean
        Dim PessoaVO As PessoaBO = _obtercontaAReceber()._obterPessoa()
        If PessoaVO Is Nothing Then Throw New Exception("Não possivel obter a Pessoa na Nota de Saida")
        Dim DsEmail As String

        ' When both addresses are missing, the user is asked for one. Cancelling or leaving the
        ' box empty returns False without sending anything.
        If PessoaVO.DsEMailCliente Is Nothing AndAlso PessoaVO.NmEMailContasPagar = Nothing Then
            DsEmail = InputBox("Não exite email cadastrado  Boleta :" & Me.CdContaAReceber.ToString & ", informe ou clique em <cancelar> para desistir.", "Enviar Email", "")
            If DsEmail = String.Empty Then Return False
        Else
            ' When both addresses exist they are joined with ";". For example, the payables and
            ' customer addresses become "a;b", so both receive the message.
            If PessoaVO.NmEMailContasPagar <> Nothing AndAlso PessoaVO.DsEMailCliente <> Nothing Then
                DsEmail = PessoaVO.NmEMailContasPagar & ";" & PessoaVO.DsEMailCliente
            ElseIf PessoaVO.DsEMailCliente <> Nothing Then
                DsEmail = PessoaVO.DsEMailCliente
            ElseIf PessoaVO.NmEMailContasPagar <> Nothing Then
                DsEmail = PessoaVO.NmEMailContasPagar

            End If
        End If

        ' The subject carries the client's trade name from the shared context.
        Dim DsAssunto As String = "Boleto ; " & Contexto.NmFantasiaCliente
        Dim DsCorpoEMail As New StringBuilder

        ' For wallet 109 the receivable code is padded to ten digits in the body text. For
        ' example, 4521 becomes "0000004521". Other wallets use the code as is.
        If Me.CdCarteiraBoleto = 109 Then
            DsCorpoEMail.AppendLine("Anexo os arquivos PDF referente o Boleto : " & Me.CdContaAReceber.ToString.PadLeft(10, "0"))
        Else
            DsCorpoEMail.AppendLine("Anexo os arquivos PDF referente o Boleto : " & Me.CdContaAReceber.ToString)

        End If


        DsCorpoEMail.AppendLine("")
        DsCorpoEMail.AppendLine(", Esse é um e-mail automatico")

        Dim DsArquivo As String
        ' The same wallet rule picks the attachment name, so the file for wallet 109 must have
        ' been saved under the ten-digit padded code.
        If Me.CdCarteiraBoleto = 109 Then
            DsArquivo = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Boleto\" & Me.CdContaAReceber.ToString.PadLeft(10, "0") & ".pdf"
        Else
            DsArquivo = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Boleto\" & Me.CdContaAReceber & ".pdf"

        End If

        ' Sends the message through the shared mailer with the SMTP settings from Constante,
        ' attaching the single PDF chosen above.
        Comum.GerarEMail.EMail.EnviarEMailPeloGenerico(Constante.SERVIDORSMTP, Constante.PORTA, Constante.SSL, Constante.USUARIO, Constante.SENHA, Constante.EMAILREMETENTE, DsEmail, DsAssunto, DsArquivo, DsCorpoEMail.ToString)
        Return True
    End Function
    ''' <summary>
    ''' Opens the slip's PDF with the program associated with PDFs. The file name is DsDocumento
    ''' left-padded to seven characters, for example "123" becomes "0000123.pdf", and a missing file
    ''' raises an error naming the full path.
    ''' </summary>
    Friend Function _imprimirPDF() As Boolean
        If File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Boleto\" & Me.DsDocumento.PadLeft(7, "0") & ".pdf") Then
            Process.Start(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Boleto\" & Me.DsDocumento.PadLeft(7, "0") & ".pdf")
        Else
            Throw New Exception("Não foi possivel encontrar o PDF do Boleto : " & Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Boleto\" & Me.DsDocumento.PadLeft(7, "0") & ".pdf")
        End If
        Return True
    End Function
    ''' <summary>
    ''' Opens the PDF named after the receivable code with the associated program. Unlike
    ''' _imprimirPDF, it does not check first whether the file exists.
    ''' </summary>
    Friend Function _visualizarPDF() As Boolean
        Process.Start(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Boleto\" & Me.CdContaAReceber & ".pdf")
        Return True
    End Function

#End Region
End Class
