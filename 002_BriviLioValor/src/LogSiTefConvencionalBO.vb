' Keeps one logged SiTef transaction row in memory and moves it to and from the database through a
' DAL interface, passing the object's BancoDeDados context on each call. A caller sets the two key
' fields and calls _consultar, which fills every field from the reader, records the stored
' checksum and clears the changed flag. After property edits, _salvar sends the object to _incluir
' or _alterar, either by the chosen edit mode or by asking the DAL whether the key exists.
' _alterar runs _validar, which compares the loaded checksum with the stored one, then reloads a
' copy made by _clonarObjeto and writes only if _objetoEIgual finds a difference. The shared state
' is _BDados, _icFoiAtualizado, NoCheckSum and the edit mode, so a load must come before an
' Alterar save or the checksum comparison refuses it.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common

''' <summary>
''' Business object for one logged SiTef transaction record, keyed by CdPessoaUsuaria together
''' with NoLogSitefConvencional. Every persisted property setter raises _icFoiAtualizado only
''' when the new value differs from the current one. NoCheckSum, NoEdicaoObjeto and
''' IcSincronizando are control state and never raise it. All database work goes through the DAL
''' produced by FabricaDeDados, always with BDados as the context.
''' </summary>
Public Class LogSiTefConvencionalBO

    Private _conexao As System.Data.Common.DbConnection
    ''' <summary>
    ''' Backing fields for the persisted columns, in the same order that _consultar reads them. The
    ''' numeric prefix matches the column name the reader uses, so _c010Rede comes from C010_Rede.
    ''' Several fields share a prefix, such as C010, C204 and C250, and only the suffix tells them
    ''' apart.
    ''' </summary>
    Private _c000Header As String
    Private _c001Identificacao As Integer
    Private _c002RegistroFiscalVinculado As Integer
    ''' <summary>
    ''' Held as Decimal and compared numerically. _c020ValorParcela below is text, so the two
    ''' amount-like fields follow different equality rules in the setters and in _objetoEIgual.
    ''' </summary>
    Private _c003Valor As Decimal
    Private _c004Moeda As Integer
    Private _c005Cmc7 As String
    Private _c006TipoPessoa As String
    Private _c007DocumentoPessoa As String
    Private _c008DataDoCheque As String
    Private _c009StatusTransacao As String
    Private _c010BinCartao As Integer
    Private _c010CodBandeira As String
    Private _c010CodRedeAutorizadora As String
    Private _c010Rede As String
    Private _c011TipoTransacao As Integer
    Private _c012NumeroTransacao As Integer
    Private _c013CodigoAutorizacao As String
    Private _c015DataTransacaoHost As String
    Private _c017TipoParcelamento As Integer
    Private _c018QuantidadeParcelas As Integer
    Private _c019DataParcelaTransacao As String
    ''' <summary>
    ''' Kept as a string, so "10.5" and "10.50" are different values here and a change between them
    ''' raises the changed flag, unlike the Decimal in _c003Valor.
    ''' </summary>
    Private _c020ValorParcela As String
    Private _c022DataTransacao As String
    Private _c023HoraTransacao As String
    Private _c025NumeroTransacaoCancelada As String
    Private _c026DataHoraTransacaoCancelada As String
    Private _c027Finalizacao As String
    Private _c030TextoEspecialOperador As String
    Private _c032Autenticacao As String
    Private _c033Banco As String
    ''' <summary>
    ''' Each field from _c034Agencia to _c039NumeroDoChequeDC holds a single Char. When the reader
    ''' returns a string for one of these columns, the implicit conversion keeps only its first
    ''' character, so a stored "12" loads as "1".
    ''' </summary>
    Private _c034Agencia As Char
    Private _c035AgenciaDC As Char
    Private _c036ContaCorrente As Char
    Private _c037ContaCorrenteDC As Char
    Private _c038NumeroDoCheque As Char
    Private _c039NumeroDoChequeDC As Char
    Private _c040DataExpiraPreAutorizacao As String
    Private _c042CodCompensacao As String
    Private _c043NumeroTransacaoSitef As Integer
    Private _c047CodResposta As String
    Private _c051CodRespostaExtendido As String
    ''' <summary>
    ''' A single Char like the bank fields above. Limpar and a null column both leave the null
    ''' character here, so a cleared object and a row with a null column look the same.
    ''' </summary>
    Private _c150CodEstabelecimento As Char
    Private _c170NumeroTransacaoHost As Integer
    Private _c171NumeroTransacaoSitef As Integer
    Private _c172CodAutorizacaoHost As String
    Private _c173NomeProdutoRede As String
    Private _c174CodRedeAutorizadora As String
    Private _c204DataEmissaoCupom As String
    Private _c204NumeroCupom As Integer
    Private _c210HoraCupomFiscal As String
    Private _c250CodProduto As Integer
    ''' <summary>
    ''' Stored as one Char despite being loaded from a column that could hold longer text. Only the
    ''' first character of a string value survives the load.
    ''' </summary>
    Private _c250LitrosCombustivel As Char
    Private _c250MatriculaMotorista As Integer
    Private _c250Placa As String
    Private _c250Quilometragem As Integer
    Private _c400ChaveDeAcesso As String
    ''' <summary>
    ''' A one-character indicator. Its cleared value is the null character, not a space or a letter.
    ''' </summary>
    Private _c806IcPermiteParcelamento As Char
    ''' <summary>
    ''' First half of the key. Together with _noLogSitefConvencional it is passed to every keyed DAL
    ''' call, and _consultar refuses to run while it is 0.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Holds -1 after Limpar and when the column is null on load, so -1 rather than 0 is the
    ''' unset value for this field.
    ''' </summary>
    Private _noBDFezAtualizacao As Integer
    ''' <summary>
    ''' Second half of the key. Zero means no identifier is assigned yet, and _incluir replaces it
    ''' with one from the DAL before inserting.
    ''' </summary>
    Private _noLogSitefConvencional As Integer
    ''' <summary>
    ''' Persisted and compared like the other record fields, but it is not part of the key the DAL
    ''' receives.
    ''' </summary>
    Private _noTransacaoTEF As Integer
    ''' <summary>
    ''' Checksum read with the row by the last _consultar. _validar compares it with the stored
    ''' value before an Alterar, so it must come from a recent load or the update is refused.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode chosen by the caller. _salvar dispatches on it, and _validar performs the
    ''' checksum comparison only when it is Alterar.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once, so saves made during synchronization bypass the
    ''' checksum comparison entirely.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' Limpar and a null C000_Header column both leave String.Empty here. A value loaded from the
    ''' row replaces it through the setter below.
    ''' </summary>
    Public Property C000Header() As String
        Get
            Return _c000Header
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and String.Empty as equal, so replacing one
            ' with the other does not mark the object as changed. Every setter below follows
            ' this pattern: assigning the current value again leaves _icFoiAtualizado
            ' untouched.
            If Not _c000Header = value Then
                _c000Header = value
                ' No setter ever clears the flag. Example: a value loaded as "A", changed to "B"
                ' and then set back to "A" still leaves FoiAtualizado True until the next
                ' _consultar.
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Integer properties use 0 for both a cleared object and a null column. After a load, a 0 here
    ''' cannot show whether the column held 0 or null.
    ''' </summary>
    Public Property C001Identificacao() As Integer
        Get
            Return _c001Identificacao
        End Get
        Set(value As Integer)
            ' Integer equality is exact, so only a different number raises the flag. Assigning 0
            ' to a freshly constructed object, whose field is already 0, leaves the flag False.
            If Not _c001Identificacao = value Then
                _c001Identificacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C002RegistroFiscalVinculado() As Integer
        Get
            Return _c002RegistroFiscalVinculado
        End Get
        Set(value As Integer)
            If Not _c002RegistroFiscalVinculado = value Then
                _c002RegistroFiscalVinculado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' _consultar fills this from C003_Valor by implicit conversion of the reader's Object. A null
    ''' column gives Decimal.Zero, the same value Limpar sets.
    ''' </summary>
    Public Property C003Valor() As Decimal
        Get
            Return _c003Valor
        End Get
        Set(value As Decimal)
            ' Decimal equality ignores scale, so assigning 10.50 over 10.5 is not a change and
            ' leaves the flag as it was.
            If Not _c003Valor = value Then
                _c003Valor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C004Moeda() As Integer
        Get
            Return _c004Moeda
        End Get
        Set(value As Integer)
            If Not _c004Moeda = value Then
                _c004Moeda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' One of many string properties that follow the same pattern. Limpar leaves String.Empty
    ''' rather than Nothing, so the getter returns a non-null string after a clear.
    ''' </summary>
    Public Property C005Cmc7() As String
        Get
            Return _c005Cmc7
        End Get
        Set(value As String)
            If Not _c005Cmc7 = value Then
                _c005Cmc7 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C006TipoPessoa() As String
        Get
            Return _c006TipoPessoa
        End Get
        Set(value As String)
            If Not _c006TipoPessoa = value Then
                _c006TipoPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C007DocumentoPessoa() As String
        Get
            Return _c007DocumentoPessoa
        End Get
        Set(value As String)
            If Not _c007DocumentoPessoa = value Then
                _c007DocumentoPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C008DataDoCheque() As String
        Get
            Return _c008DataDoCheque
        End Get
        Set(value As String)
            If Not _c008DataDoCheque = value Then
                _c008DataDoCheque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Text loaded from C009_StatusTransacao. Nothing in this class checks or restricts its
    ''' contents; any string, including an empty one, is accepted and persisted.
    ''' </summary>
    Public Property C009StatusTransacao() As String
        Get
            Return _c009StatusTransacao
        End Get
        Set(value As String)
            If Not _c009StatusTransacao = value Then
                _c009StatusTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Integer despite holding card-related digits. A value loaded from the row must convert to
    ''' Integer, or the load throws at this column and the reader is closed in _consultar's Finally.
    ''' </summary>
    Public Property C010BinCartao() As Integer
        Get
            Return _c010BinCartao
        End Get
        Set(value As Integer)
            If Not _c010BinCartao = value Then
                _c010BinCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C010CodBandeira() As String
        Get
            Return _c010CodBandeira
        End Get
        Set(value As String)
            If Not _c010CodBandeira = value Then
                _c010CodBandeira = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C010CodRedeAutorizadora() As String
        Get
            Return _c010CodRedeAutorizadora
        End Get
        Set(value As String)
            If Not _c010CodRedeAutorizadora = value Then
                _c010CodRedeAutorizadora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C010Rede() As String
        Get
            Return _c010Rede
        End Get
        Set(value As String)
            If Not _c010Rede = value Then
                _c010Rede = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C011TipoTransacao() As Integer
        Get
            Return _c011TipoTransacao
        End Get
        Set(value As Integer)
            If Not _c011TipoTransacao = value Then
                _c011TipoTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Integer transaction number from C012_NumeroTransacao. It is independent of
    ''' C043NumeroTransacaoSitef and C171NumeroTransacaoSitef, which are loaded and compared as
    ''' separate columns.
    ''' </summary>
    Public Property C012NumeroTransacao() As Integer
        Get
            Return _c012NumeroTransacao
        End Get
        Set(value As Integer)
            If Not _c012NumeroTransacao = value Then
                _c012NumeroTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C013CodigoAutorizacao() As String
        Get
            Return _c013CodigoAutorizacao
        End Get
        Set(value As String)
            If Not _c013CodigoAutorizacao = value Then
                _c013CodigoAutorizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C015DataTransacaoHost() As String
        Get
            Return _c015DataTransacaoHost
        End Get
        Set(value As String)
            If Not _c015DataTransacaoHost = value Then
                _c015DataTransacaoHost = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C017TipoParcelamento() As Integer
        Get
            Return _c017TipoParcelamento
        End Get
        Set(value As Integer)
            If Not _c017TipoParcelamento = value Then
                _c017TipoParcelamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C018QuantidadeParcelas() As Integer
        Get
            Return _c018QuantidadeParcelas
        End Get
        Set(value As Integer)
            If Not _c018QuantidadeParcelas = value Then
                _c018QuantidadeParcelas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C019DataParcelaTransacao() As String
        Get
            Return _c019DataParcelaTransacao
        End Get
        Set(value As String)
            If Not _c019DataParcelaTransacao = value Then
                _c019DataParcelaTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C020ValorParcela() As String
        Get
            Return _c020ValorParcela
        End Get
        Set(value As String)
            If Not _c020ValorParcela = value Then
                _c020ValorParcela = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Dates and times in this class, such as this one and C023HoraTransacao, are strings.
    ''' Comparison is textual, so two spellings of the same moment count as different values.
    ''' </summary>
    Public Property C022DataTransacao() As String
        Get
            Return _c022DataTransacao
        End Get
        Set(value As String)
            If Not _c022DataTransacao = value Then
                _c022DataTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C023HoraTransacao() As String
        Get
            Return _c023HoraTransacao
        End Get
        Set(value As String)
            If Not _c023HoraTransacao = value Then
                _c023HoraTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C025NumeroTransacaoCancelada() As String
        Get
            Return _c025NumeroTransacaoCancelada
        End Get
        Set(value As String)
            If Not _c025NumeroTransacaoCancelada = value Then
                _c025NumeroTransacaoCancelada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C026DataHoraTransacaoCancelada() As String
        Get
            Return _c026DataHoraTransacaoCancelada
        End Get
        Set(value As String)
            If Not _c026DataHoraTransacaoCancelada = value Then
                _c026DataHoraTransacaoCancelada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C027Finalizacao() As String
        Get
            Return _c027Finalizacao
        End Get
        Set(value As String)
            If Not _c027Finalizacao = value Then
                _c027Finalizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C030TextoEspecialOperador() As String
        Get
            Return _c030TextoEspecialOperador
        End Get
        Set(value As String)
            If Not _c030TextoEspecialOperador = value Then
                _c030TextoEspecialOperador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C032Autenticacao() As String
        Get
            Return _c032Autenticacao
        End Get
        Set(value As String)
            If Not _c032Autenticacao = value Then
                _c032Autenticacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C033Banco() As String
        Get
            Return _c033Banco
        End Get
        Set(value As String)
            If Not _c033Banco = value Then
                _c033Banco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Char property. The setter compares single characters, so the null character left by Limpar
    ''' differs from any loaded character and the first real value always raises the flag.
    ''' </summary>
    Public Property C034Agencia() As Char
        Get
            Return _c034Agencia
        End Get
        Set(value As Char)
            ' Char equality is one character against one character. Assigning the same first
            ' character from a longer string in _consultar is no change at all.
            If Not _c034Agencia = value Then
                _c034Agencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C035AgenciaDC() As Char
        Get
            Return _c035AgenciaDC
        End Get
        Set(value As Char)
            If Not _c035AgenciaDC = value Then
                _c035AgenciaDC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C036ContaCorrente() As Char
        Get
            Return _c036ContaCorrente
        End Get
        Set(value As Char)
            If Not _c036ContaCorrente = value Then
                _c036ContaCorrente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C037ContaCorrenteDC() As Char
        Get
            Return _c037ContaCorrenteDC
        End Get
        Set(value As Char)
            If Not _c037ContaCorrenteDC = value Then
                _c037ContaCorrenteDC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C038NumeroDoCheque() As Char
        Get
            Return _c038NumeroDoCheque
        End Get
        Set(value As Char)
            If Not _c038NumeroDoCheque = value Then
                _c038NumeroDoCheque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C039NumeroDoChequeDC() As Char
        Get
            Return _c039NumeroDoChequeDC
        End Get
        Set(value As Char)
            If Not _c039NumeroDoChequeDC = value Then
                _c039NumeroDoChequeDC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C040DataExpiraPreAutorizacao() As String
        Get
            Return _c040DataExpiraPreAutorizacao
        End Get
        Set(value As String)
            If Not _c040DataExpiraPreAutorizacao = value Then
                _c040DataExpiraPreAutorizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C042CodCompensacao() As String
        Get
            Return _c042CodCompensacao
        End Get
        Set(value As String)
            If Not _c042CodCompensacao = value Then
                _c042CodCompensacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C043NumeroTransacaoSitef() As Integer
        Get
            Return _c043NumeroTransacaoSitef
        End Get
        Set(value As Integer)
            If Not _c043NumeroTransacaoSitef = value Then
                _c043NumeroTransacaoSitef = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C047CodResposta() As String
        Get
            Return _c047CodResposta
        End Get
        Set(value As String)
            If Not _c047CodResposta = value Then
                _c047CodResposta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C051CodRespostaExtendido() As String
        Get
            Return _c051CodRespostaExtendido
        End Get
        Set(value As String)
            If Not _c051CodRespostaExtendido = value Then
                _c051CodRespostaExtendido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C150CodEstabelecimento() As Char
        Get
            Return _c150CodEstabelecimento
        End Get
        Set(value As Char)
            If Not _c150CodEstabelecimento = value Then
                _c150CodEstabelecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C170NumeroTransacaoHost() As Integer
        Get
            Return _c170NumeroTransacaoHost
        End Get
        Set(value As Integer)
            If Not _c170NumeroTransacaoHost = value Then
                _c170NumeroTransacaoHost = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C171NumeroTransacaoSitef() As Integer
        Get
            Return _c171NumeroTransacaoSitef
        End Get
        Set(value As Integer)
            If Not _c171NumeroTransacaoSitef = value Then
                _c171NumeroTransacaoSitef = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C172CodAutorizacaoHost() As String
        Get
            Return _c172CodAutorizacaoHost
        End Get
        Set(value As String)
            If Not _c172CodAutorizacaoHost = value Then
                _c172CodAutorizacaoHost = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C173NomeProdutoRede() As String
        Get
            Return _c173NomeProdutoRede
        End Get
        Set(value As String)
            If Not _c173NomeProdutoRede = value Then
                _c173NomeProdutoRede = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C174CodRedeAutorizadora() As String
        Get
            Return _c174CodRedeAutorizadora
        End Get
        Set(value As String)
            If Not _c174CodRedeAutorizadora = value Then
                _c174CodRedeAutorizadora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C204DataEmissaoCupom() As String
        Get
            Return _c204DataEmissaoCupom
        End Get
        Set(value As String)
            If Not _c204DataEmissaoCupom = value Then
                _c204DataEmissaoCupom = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Shares the C204 prefix with C204DataEmissaoCupom, but it is an Integer read from its own
    ''' C204_NumeroCupom column.
    ''' </summary>
    Public Property C204NumeroCupom() As Integer
        Get
            Return _c204NumeroCupom
        End Get
        Set(value As Integer)
            If Not _c204NumeroCupom = value Then
                _c204NumeroCupom = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C210HoraCupomFiscal() As String
        Get
            Return _c210HoraCupomFiscal
        End Get
        Set(value As String)
            If Not _c210HoraCupomFiscal = value Then
                _c210HoraCupomFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C250CodProduto() As Integer
        Get
            Return _c250CodProduto
        End Get
        Set(value As Integer)
            If Not _c250CodProduto = value Then
                _c250CodProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Char property, so only one character is ever stored, whatever the column holds.
    ''' </summary>
    Public Property C250LitrosCombustivel() As Char
        Get
            Return _c250LitrosCombustivel
        End Get
        Set(value As Char)
            If Not _c250LitrosCombustivel = value Then
                _c250LitrosCombustivel = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C250MatriculaMotorista() As Integer
        Get
            Return _c250MatriculaMotorista
        End Get
        Set(value As Integer)
            If Not _c250MatriculaMotorista = value Then
                _c250MatriculaMotorista = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C250Placa() As String
        Get
            Return _c250Placa
        End Get
        Set(value As String)
            If Not _c250Placa = value Then
                _c250Placa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C250Quilometragem() As Integer
        Get
            Return _c250Quilometragem
        End Get
        Set(value As Integer)
            If Not _c250Quilometragem = value Then
                _c250Quilometragem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C400ChaveDeAcesso() As String
        Get
            Return _c400ChaveDeAcesso
        End Get
        Set(value As String)
            If Not _c400ChaveDeAcesso = value Then
                _c400ChaveDeAcesso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property C806IcPermiteParcelamento() As Char
        Get
            Return _c806IcPermiteParcelamento
        End Get
        Set(value As Char)
            If Not _c806IcPermiteParcelamento = value Then
                _c806IcPermiteParcelamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Changing the key raises the flag like any data field. A later _consultar then loads the row
    ''' for the new key and clears the flag again.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' Because keys go through the same check, assigning the key a loaded object already
            ' has does not mark it changed.
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the control flags further down, this one is persisted and compared in
    ''' _objetoEIgual, so toggling it counts as a change to the record.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            ' Boolean comparison. Toggling True to False and back still leaves the flag raised,
            ' because no setter ever clears it.
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Raises the changed flag but is not compared in _objetoEIgual. An update that differs
    ''' from the stored row only in this field is therefore skipped by _alterar.
    ''' </summary>
    Public Property NoBDFezAtualizacao() As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(value As Integer)
            If Not _noBDFezAtualizacao = value Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoLogSitefConvencional() As Integer
        Get
            Return _noLogSitefConvencional
        End Get
        Set(value As Integer)
            ' _incluir assigns a fetched identifier through this setter, so an insert that
            ' replaces a zero key with a non-zero identifier leaves FoiAtualizado True.
            If Not _noLogSitefConvencional = value Then
                _noLogSitefConvencional = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTransacaoTEF() As Integer
        Get
            Return _noTransacaoTEF
        End Get
        Set(value As Integer)
            ' Loaded from No_TransacaoTEF and compared in _objetoEIgual, so a difference here
            ' alone is enough for _alterar to write.
            If Not _noTransacaoTEF = value Then
                _noTransacaoTEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' No equality check and no changed flag: the checksum is bookkeeping for the concurrency
    ''' check, not record data.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' Assigning here never touches _icFoiAtualizado, so the checksum can be set without
            ' FoiAtualizado reporting a change.
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
            ' _salvar reads this each time it runs, so the mode must be set before calling it.
            ' Limpar leaves it unchanged, so the mode carries over to the next save of a reused
            ' object.
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            ' Limpar does not reset this flag, so once a caller sets it, every later save from
            ' this object skips validation until it is set back to False.
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Context passed as the first argument of every DAL call made here. It is set by the
    ''' constructor, can be replaced by DefinirBDados, and is handed on to the copy built in
    ''' _clonarObjeto.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set back to False only at the end of _consultar. Limpar does not reset it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public ReadOnly Property BDados As BancoDeDados
        Get
            ' Read-only from outside. The only ways to change the context are the constructor and
            ' DefinirBDados.
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Friend, so instances are created only within this assembly. The parameter is stored and
    ''' never reassigned, so the caller's variable is not affected by ByRef.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' Only the context is stored. Every data field starts at its type default, so strings
        ' start as Nothing, not String.Empty as they would after Limpar, and NoBDFezAtualizacao
        ' starts at 0, not -1.
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Resets fields directly rather than through the properties, so the changed flag,
    ''' NoEdicaoObjeto and IcSincronizando keep their current values. The defaults mirror the
    ''' ones _consultar uses for null columns, including -1 for NoBDFezAtualizacao.
    ''' </summary>
    Public Sub Limpar()
        ' Strings are set to String.Empty rather than Nothing, so every string getter returns a
        ' non-null value after a clear.
        _c000Header = String.Empty
        _c001Identificacao = 0
        _c002RegistroFiscalVinculado = 0
        _c003Valor = 0
        _c004Moeda = 0
        _c005Cmc7 = String.Empty
        _c006TipoPessoa = String.Empty
        _c007DocumentoPessoa = String.Empty
        _c008DataDoCheque = String.Empty
        _c009StatusTransacao = String.Empty
        _c010BinCartao = 0
        _c010CodBandeira = String.Empty
        _c010CodRedeAutorizadora = String.Empty
        _c010Rede = String.Empty
        _c011TipoTransacao = 0
        _c012NumeroTransacao = 0
        _c013CodigoAutorizacao = String.Empty
        _c015DataTransacaoHost = String.Empty
        _c017TipoParcelamento = 0
        _c018QuantidadeParcelas = 0
        _c019DataParcelaTransacao = String.Empty
        _c020ValorParcela = String.Empty
        _c022DataTransacao = String.Empty
        _c023HoraTransacao = String.Empty
        _c025NumeroTransacaoCancelada = String.Empty
        _c026DataHoraTransacaoCancelada = String.Empty
        _c027Finalizacao = String.Empty
        _c030TextoEspecialOperador = String.Empty
        _c032Autenticacao = String.Empty
        _c033Banco = String.Empty
        ' Char fields are given String.Empty. VB converts an empty string to the null
        ' character, and the null-column branches in _consultar do the same.
        _c034Agencia = String.Empty
        _c035AgenciaDC = String.Empty
        _c036ContaCorrente = String.Empty
        _c037ContaCorrenteDC = String.Empty
        _c038NumeroDoCheque = String.Empty
        _c039NumeroDoChequeDC = String.Empty
        _c040DataExpiraPreAutorizacao = String.Empty
        _c042CodCompensacao = String.Empty
        _c043NumeroTransacaoSitef = 0
        _c047CodResposta = String.Empty
        _c051CodRespostaExtendido = String.Empty
        _c150CodEstabelecimento = String.Empty
        _c170NumeroTransacaoHost = 0
        _c171NumeroTransacaoSitef = 0
        _c172CodAutorizacaoHost = String.Empty
        _c173NomeProdutoRede = String.Empty
        _c174CodRedeAutorizadora = String.Empty
        _c204DataEmissaoCupom = String.Empty
        _c204NumeroCupom = 0
        _c210HoraCupomFiscal = String.Empty
        _c250CodProduto = 0
        _c250LitrosCombustivel = String.Empty
        _c250MatriculaMotorista = 0
        _c250Placa = String.Empty
        _c250Quilometragem = 0
        _c400ChaveDeAcesso = String.Empty
        _c806IcPermiteParcelamento = String.Empty
        ' Both key fields go to 0 here, so calling _consultar right after Limpar throws until the
        ' caller sets the keys again.
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _noBDFezAtualizacao = -1
        _noLogSitefConvencional = 0
        _noTransacaoTEF = 0
        ' With the checksum back at 0, an Alterar save passes _validar only if the stored checksum
        ' for the key is also 0. Example: stored 5 against 0 here is refused.
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' True once any persisted property was assigned a different value since construction or
    ''' since the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        ' Reflects setter activity only. Assignments made by Limpar do not count, and a successful
        ' save does not clear the flag.
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the database context used by every later DAL call made from this object.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' The copy made for comparison inside _alterar also receives this context, so changing it
        ' before a save affects both the reload and the write.
        _BDados = BDados
    End Sub

#Region "Metodos DAOs"
    ''' <summary>
    ''' Loads the row identified by CdPessoaUsuaria and NoLogSitefConvencional into this object.
    ''' If either key is zero it throws before the DAL is touched.
    ''' </summary>
    Friend Sub _consultar()
        ' Or evaluates both sides, and either key at 0 is enough to throw. Example:
        ' CdPessoaUsuaria 5 with NoLogSitefConvencional 0 throws before any DAL object is created.
        If (CdPessoaUsuaria = 0 Or NoLogSitefConvencional = 0) Then
            Throw New Exception("Erro na consulta da LogSiTefConvencional, não foi informado o código para pesquisa")
        End If

        ' A new DAL instance is obtained for each call, and nothing from it is kept on the object
        ' after the method ends.
        Dim logSiTefConvencionalDAL As ILogSiTefConvencionalDAL = FabricaDeDados.FabricarLogSiTefConvencionalDAL()
        Dim logSiTefConvencionalDR As DbDataReader = Nothing
        Try
            ' When no row matches, Read returns False and no field is touched, so the object
            ' keeps its previous values. The changed flag is still cleared below.
            logSiTefConvencionalDR = logSiTefConvencionalDAL._consultar(BDados, CdPessoaUsuaria, NoLogSitefConvencional)
            ' Only one Read is made, so if the DAL returned more than one row for the key, only
            ' the first is loaded.
            If logSiTefConvencionalDR.Read Then
                ' Each column is assigned through its property, and null columns get the same
                ' defaults as Limpar. The setters raise the changed flag during this load,
                ' which is why the flag is reset after the last column.
                If Not logSiTefConvencionalDR.Item("C000_Header") Is DBNull.Value Then
                    ' The reader's Object is converted implicitly to the property's type. A value
                    ' that cannot convert throws at that column, leaving the earlier columns
                    ' already assigned and later ones untouched.
                    C000Header = logSiTefConvencionalDR.Item("C000_Header")
                Else
                    C000Header = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C001_Identificacao") Is DBNull.Value Then
                    C001Identificacao = logSiTefConvencionalDR.Item("C001_Identificacao")
                Else
                    C001Identificacao = 0
                End If
                If Not logSiTefConvencionalDR.Item("C002_RegistroFiscalVinculado") Is DBNull.Value Then
                    C002RegistroFiscalVinculado = logSiTefConvencionalDR.Item("C002_RegistroFiscalVinculado")
                Else
                    C002RegistroFiscalVinculado = 0
                End If
                If Not logSiTefConvencionalDR.Item("C003_Valor") Is DBNull.Value Then
                    ' The column value is converted to Decimal on assignment. The setter's numeric
                    ' comparison means a reload of the same amount does not count as a change
                    ' before the flag is reset.
                    C003Valor = logSiTefConvencionalDR.Item("C003_Valor")
                Else
                    C003Valor = Decimal.Zero
                End If
                If Not logSiTefConvencionalDR.Item("C004_Moeda") Is DBNull.Value Then
                    C004Moeda = logSiTefConvencionalDR.Item("C004_Moeda")
                Else
                    C004Moeda = 0
                End If
                If Not logSiTefConvencionalDR.Item("C005_Cmc7") Is DBNull.Value Then
                    C005Cmc7 = logSiTefConvencionalDR.Item("C005_Cmc7")
                Else
                    C005Cmc7 = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C006_TipoPessoa") Is DBNull.Value Then
                    C006TipoPessoa = logSiTefConvencionalDR.Item("C006_TipoPessoa")
                Else
                    C006TipoPessoa = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C007_DocumentoPessoa") Is DBNull.Value Then
                    C007DocumentoPessoa = logSiTefConvencionalDR.Item("C007_DocumentoPessoa")
                Else
                    C007DocumentoPessoa = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C008_DataDoCheque") Is DBNull.Value Then
                    C008DataDoCheque = logSiTefConvencionalDR.Item("C008_DataDoCheque")
                Else
                    C008DataDoCheque = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C009_StatusTransacao") Is DBNull.Value Then
                    C009StatusTransacao = logSiTefConvencionalDR.Item("C009_StatusTransacao")
                Else
                    C009StatusTransacao = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C010_BinCartao") Is DBNull.Value Then
                    ' An Integer target, so the column's value must convert to Integer. Null falls
                    ' back to 0, which looks the same as a stored 0.
                    C010BinCartao = logSiTefConvencionalDR.Item("C010_BinCartao")
                Else
                    C010BinCartao = 0
                End If
                If Not logSiTefConvencionalDR.Item("C010_CodBandeira") Is DBNull.Value Then
                    C010CodBandeira = logSiTefConvencionalDR.Item("C010_CodBandeira")
                Else
                    C010CodBandeira = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C010_CodRedeAutorizadora") Is DBNull.Value Then
                    C010CodRedeAutorizadora = logSiTefConvencionalDR.Item("C010_CodRedeAutorizadora")
                Else
                    C010CodRedeAutorizadora = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C010_Rede") Is DBNull.Value Then
                    C010Rede = logSiTefConvencionalDR.Item("C010_Rede")
                Else
                    C010Rede = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C011_TipoTransacao") Is DBNull.Value Then
                    C011TipoTransacao = logSiTefConvencionalDR.Item("C011_TipoTransacao")
                Else
                    C011TipoTransacao = 0
                End If
                If Not logSiTefConvencionalDR.Item("C012_NumeroTransacao") Is DBNull.Value Then
                    C012NumeroTransacao = logSiTefConvencionalDR.Item("C012_NumeroTransacao")
                Else
                    C012NumeroTransacao = 0
                End If
                If Not logSiTefConvencionalDR.Item("C013_CodigoAutorizacao") Is DBNull.Value Then
                    C013CodigoAutorizacao = logSiTefConvencionalDR.Item("C013_CodigoAutorizacao")
                Else
                    C013CodigoAutorizacao = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C015_DataTransacaoHost") Is DBNull.Value Then
                    C015DataTransacaoHost = logSiTefConvencionalDR.Item("C015_DataTransacaoHost")
                Else
                    C015DataTransacaoHost = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C017_TipoParcelamento") Is DBNull.Value Then
                    C017TipoParcelamento = logSiTefConvencionalDR.Item("C017_TipoParcelamento")
                Else
                    C017TipoParcelamento = 0
                End If
                If Not logSiTefConvencionalDR.Item("C018_QuantidadeParcelas") Is DBNull.Value Then
                    C018QuantidadeParcelas = logSiTefConvencionalDR.Item("C018_QuantidadeParcelas")
                Else
                    C018QuantidadeParcelas = 0
                End If
                If Not logSiTefConvencionalDR.Item("C019_DataParcelaTransacao") Is DBNull.Value Then
                    C019DataParcelaTransacao = logSiTefConvencionalDR.Item("C019_DataParcelaTransacao")
                Else
                    C019DataParcelaTransacao = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C020_ValorParcela") Is DBNull.Value Then
                    C020ValorParcela = logSiTefConvencionalDR.Item("C020_ValorParcela")
                Else
                    C020ValorParcela = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C022_DataTransacao") Is DBNull.Value Then
                    C022DataTransacao = logSiTefConvencionalDR.Item("C022_DataTransacao")
                Else
                    C022DataTransacao = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C023_HoraTransacao") Is DBNull.Value Then
                    C023HoraTransacao = logSiTefConvencionalDR.Item("C023_HoraTransacao")
                Else
                    C023HoraTransacao = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C025_NumeroTransacaoCancelada") Is DBNull.Value Then
                    C025NumeroTransacaoCancelada = logSiTefConvencionalDR.Item("C025_NumeroTransacaoCancelada")
                Else
                    C025NumeroTransacaoCancelada = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C026_DataHoraTransacaoCancelada") Is DBNull.Value Then
                    C026DataHoraTransacaoCancelada = logSiTefConvencionalDR.Item("C026_DataHoraTransacaoCancelada")
                Else
                    C026DataHoraTransacaoCancelada = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C027_Finalizacao") Is DBNull.Value Then
                    C027Finalizacao = logSiTefConvencionalDR.Item("C027_Finalizacao")
                Else
                    C027Finalizacao = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C030_TextoEspecialOperador") Is DBNull.Value Then
                    C030TextoEspecialOperador = logSiTefConvencionalDR.Item("C030_TextoEspecialOperador")
                Else
                    C030TextoEspecialOperador = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C032_Autenticacao") Is DBNull.Value Then
                    C032Autenticacao = logSiTefConvencionalDR.Item("C032_Autenticacao")
                Else
                    C032Autenticacao = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C033_Banco") Is DBNull.Value Then
                    C033Banco = logSiTefConvencionalDR.Item("C033_Banco")
                Else
                    C033Banco = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C034_Agencia") Is DBNull.Value Then
                    ' When the column arrives as a string, conversion to Char keeps its first
                    ' character and an empty string becomes the null character, the same result as
                    ' the null branch below.
                    C034Agencia = logSiTefConvencionalDR.Item("C034_Agencia")
                Else
                    C034Agencia = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C035_AgenciaDC") Is DBNull.Value Then
                    C035AgenciaDC = logSiTefConvencionalDR.Item("C035_AgenciaDC")
                Else
                    C035AgenciaDC = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C036_ContaCorrente") Is DBNull.Value Then
                    C036ContaCorrente = logSiTefConvencionalDR.Item("C036_ContaCorrente")
                Else
                    C036ContaCorrente = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C037_ContaCorrenteDC") Is DBNull.Value Then
                    C037ContaCorrenteDC = logSiTefConvencionalDR.Item("C037_ContaCorrenteDC")
                Else
                    C037ContaCorrenteDC = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C038_NumeroDoCheque") Is DBNull.Value Then
                    C038NumeroDoCheque = logSiTefConvencionalDR.Item("C038_NumeroDoCheque")
                Else
                    C038NumeroDoCheque = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C039_NumeroDoChequeDC") Is DBNull.Value Then
                    C039NumeroDoChequeDC = logSiTefConvencionalDR.Item("C039_NumeroDoChequeDC")
                Else
                    C039NumeroDoChequeDC = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C040_DataExpiraPreAutorizacao") Is DBNull.Value Then
                    C040DataExpiraPreAutorizacao = logSiTefConvencionalDR.Item("C040_DataExpiraPreAutorizacao")
                Else
                    C040DataExpiraPreAutorizacao = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C042_CodCompensacao") Is DBNull.Value Then
                    C042CodCompensacao = logSiTefConvencionalDR.Item("C042_CodCompensacao")
                Else
                    C042CodCompensacao = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C043_NumeroTransacaoSitef") Is DBNull.Value Then
                    C043NumeroTransacaoSitef = logSiTefConvencionalDR.Item("C043_NumeroTransacaoSitef")
                Else
                    C043NumeroTransacaoSitef = 0
                End If
                If Not logSiTefConvencionalDR.Item("C047_CodResposta") Is DBNull.Value Then
                    C047CodResposta = logSiTefConvencionalDR.Item("C047_CodResposta")
                Else
                    C047CodResposta = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C051_CodRespostaExtendido") Is DBNull.Value Then
                    C051CodRespostaExtendido = logSiTefConvencionalDR.Item("C051_CodRespostaExtendido")
                Else
                    C051CodRespostaExtendido = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C150_CodEstabelecimento") Is DBNull.Value Then
                    ' Same Char conversion as the bank fields: only the first character of a
                    ' string value is kept.
                    C150CodEstabelecimento = logSiTefConvencionalDR.Item("C150_CodEstabelecimento")
                Else
                    C150CodEstabelecimento = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C170_NumeroTransacaoHost") Is DBNull.Value Then
                    C170NumeroTransacaoHost = logSiTefConvencionalDR.Item("C170_NumeroTransacaoHost")
                Else
                    C170NumeroTransacaoHost = 0
                End If
                If Not logSiTefConvencionalDR.Item("C171_NumeroTransacaoSitef") Is DBNull.Value Then
                    C171NumeroTransacaoSitef = logSiTefConvencionalDR.Item("C171_NumeroTransacaoSitef")
                Else
                    C171NumeroTransacaoSitef = 0
                End If
                If Not logSiTefConvencionalDR.Item("C172_CodAutorizacaoHost") Is DBNull.Value Then
                    C172CodAutorizacaoHost = logSiTefConvencionalDR.Item("C172_CodAutorizacaoHost")
                Else
                    C172CodAutorizacaoHost = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C173_NomeProdutoRede") Is DBNull.Value Then
                    C173NomeProdutoRede = logSiTefConvencionalDR.Item("C173_NomeProdutoRede")
                Else
                    C173NomeProdutoRede = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C174_CodRedeAutorizadora") Is DBNull.Value Then
                    C174CodRedeAutorizadora = logSiTefConvencionalDR.Item("C174_CodRedeAutorizadora")
                Else
                    C174CodRedeAutorizadora = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C204_DataEmissaoCupom") Is DBNull.Value Then
                    C204DataEmissaoCupom = logSiTefConvencionalDR.Item("C204_DataEmissaoCupom")
                Else
                    C204DataEmissaoCupom = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C204_NumeroCupom") Is DBNull.Value Then
                    C204NumeroCupom = logSiTefConvencionalDR.Item("C204_NumeroCupom")
                Else
                    C204NumeroCupom = 0
                End If
                If Not logSiTefConvencionalDR.Item("C210_HoraCupomFiscal") Is DBNull.Value Then
                    C210HoraCupomFiscal = logSiTefConvencionalDR.Item("C210_HoraCupomFiscal")
                Else
                    C210HoraCupomFiscal = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C250_CodProduto") Is DBNull.Value Then
                    C250CodProduto = logSiTefConvencionalDR.Item("C250_CodProduto")
                Else
                    C250CodProduto = 0
                End If
                If Not logSiTefConvencionalDR.Item("C250_LitrosCombustivel") Is DBNull.Value Then
                    ' Char target again, so a multi-character value in C250_LitrosCombustivel
                    ' loads as its first character only.
                    C250LitrosCombustivel = logSiTefConvencionalDR.Item("C250_LitrosCombustivel")
                Else
                    C250LitrosCombustivel = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C250_MatriculaMotorista") Is DBNull.Value Then
                    C250MatriculaMotorista = logSiTefConvencionalDR.Item("C250_MatriculaMotorista")
                Else
                    C250MatriculaMotorista = 0
                End If
                If Not logSiTefConvencionalDR.Item("C250_Placa") Is DBNull.Value Then
                    C250Placa = logSiTefConvencionalDR.Item("C250_Placa")
                Else
                    C250Placa = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C250_Quilometragem") Is DBNull.Value Then
                    C250Quilometragem = logSiTefConvencionalDR.Item("C250_Quilometragem")
                Else
                    C250Quilometragem = 0
                End If
                If Not logSiTefConvencionalDR.Item("C400_ChaveDeAcesso") Is DBNull.Value Then
                    C400ChaveDeAcesso = logSiTefConvencionalDR.Item("C400_ChaveDeAcesso")
                Else
                    C400ChaveDeAcesso = String.Empty
                End If
                If Not logSiTefConvencionalDR.Item("C806_IcPermiteParcelamento") Is DBNull.Value Then
                    C806IcPermiteParcelamento = logSiTefConvencionalDR.Item("C806_IcPermiteParcelamento")
                Else
                    C806IcPermiteParcelamento = String.Empty
                End If
                ' The key columns are overwritten from the row as well, so after the load they
                ' hold the stored values.
                If Not logSiTefConvencionalDR.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = logSiTefConvencionalDR.Item("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If Not logSiTefConvencionalDR.Item("Ic_Sincronizado") Is DBNull.Value Then
                    ' Converted to Boolean on assignment. A null column gives False, the same
                    ' value Limpar sets.
                    IcSincronizado = logSiTefConvencionalDR.Item("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If Not logSiTefConvencionalDR.Item("No_BDFezAtualizacao") Is DBNull.Value Then
                    ' Loaded although _objetoEIgual ignores it, so a stored value that differs
                    ' from the pending one does not by itself trigger an update.
                    NoBDFezAtualizacao = logSiTefConvencionalDR.Item("No_BDFezAtualizacao")
                Else
                    NoBDFezAtualizacao = -1
                End If
                If Not logSiTefConvencionalDR.Item("No_LogSitefConvencional") Is DBNull.Value Then
                    ' After a successful read this holds the stored key. If the column were null,
                    ' the key would drop to 0 and a later _consultar on this object would throw.
                    NoLogSitefConvencional = logSiTefConvencionalDR.Item("No_LogSitefConvencional")
                Else
                    NoLogSitefConvencional = 0
                End If
                If Not logSiTefConvencionalDR.Item("No_TransacaoTEF") Is DBNull.Value Then
                    NoTransacaoTEF = logSiTefConvencionalDR.Item("No_TransacaoTEF")
                Else
                    NoTransacaoTEF = 0
                End If
                ' Loaded through the property that does not raise the changed flag. This is
                ' the value _validar later compares with the stored checksum.
                If Not logSiTefConvencionalDR.Item("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = logSiTefConvencionalDR.Item("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If

            ' Must stay after all the assignments above. The setters flag the object as
            ' changed while loading, and this line marks the freshly loaded state as
            ' unchanged.
            _icFoiAtualizado = False
        Catch ex As Exception
            ' The exception leaves the method after the Finally block below has closed the reader.
            Throw ex
        Finally
            ' Runs on success and on failure, so the reader is closed even when a column read
            ' or conversion throws. If the DAL call itself throws, the reader is still Nothing
            ' and there is nothing to close.
            If Not logSiTefConvencionalDR Is Nothing Then
                logSiTefConvencionalDR.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Persists the object according to NoEdicaoObjeto. For any mode other than Incluir or
    ''' Alterar, it asks the DAL whether the key already exists and then updates or inserts.
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Incluir calls _incluir without asking _existe, so the insert is sent whatever is
            ' already stored under the key.
            If NoEdicaoObjeto = TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
                ' Alterar calls _alterar directly. Because the mode is Alterar, _validar compares
                ' checksums and refuses the update if the object was loaded before the stored row
                ' last changed.
                _alterar()
            Else
                ' This branch makes one extra trip to the store with _existe before choosing. The
                ' key must be set, because a zero NoLogSitefConvencional is only replaced inside
                ' _incluir.
                Dim logSiTefConvencionalDAL As ILogSiTefConvencionalDAL = FabricaDeDados.FabricarLogSiTefConvencionalDAL()
                ' Updates reached through this branch run with NoEdicaoObjeto not equal to
                ' Alterar, so _validar skips the checksum comparison for them.
                If (logSiTefConvencionalDAL._existe(BDados, CdPessoaUsuaria, NoLogSitefConvencional)) Then
                    ' The update path still reloads a copy and skips the write when no compared
                    ' field differs from the stored row.
                    _alterar()
                Else
                    ' Reached when _existe reports no row. A zero NoLogSitefConvencional is then
                    ' replaced by a fresh identifier inside _incluir.
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Inserts the record and returns its NoLogSitefConvencional.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            ' The DAL instance is created first and passed on to the identifier lookup, so the
            ' same instance serves the lookup and the insert.
            Dim LogSiTefConvencionalDAL As ILogSiTefConvencionalDAL = FabricaDeDados.FabricarLogSiTefConvencionalDAL()

            ' A zero key means none has been assigned yet, so the DAL supplies the next
            ' identifier. The key is set on the object before validation and insert, so it
            ' stays set even if the insert fails. A non-zero key is inserted as given.
            If NoLogSitefConvencional = 0 Then
                ' Example: a new object with CdPessoaUsuaria 3 and NoLogSitefConvencional 0 takes
                ' whatever _consultarIdentificador returns, say 41, and is inserted under 3 and
                ' 41. The setter also raises the changed flag.
                NoLogSitefConvencional = _consultarIdentificadorLogSiTefConvencional(LogSiTefConvencionalDAL)
            End If

            ' Unless NoEdicaoObjeto is Alterar, _validar performs no check, so it never
            ' rejects an insert.
            _validar()
            ' Me is passed, so the insert sees the key assigned just above together with every
            ' pending field value.
            LogSiTefConvencionalDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns the key used for the insert, whether supplied by the caller or fetched above. On
        ' failure the exception leaves before this line.
        Return NoLogSitefConvencional
    End Function
    ''' <summary>
    ''' Updates the stored row. Validation runs first, so a stale checksum is rejected before
    ''' any comparison with the store.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            ' Created after validation, so a refused update never reaches the factory.
            Dim LogSiTefConvencionalDAL As ILogSiTefConvencionalDAL = FabricaDeDados.FabricarLogSiTefConvencionalDAL()
            ' Reloads the row into a separate copy and compares it field by field, and issues
            ' no update if nothing differs. In that case the function leaves before its
            ' Return. Because it is declared without a type, it then returns Nothing instead
            ' of the key.
            If Not _registroFoiAlterado() Then
                Exit Function
            End If
            ' Me is passed with its pending values. The reloaded copy used for the comparison is
            ' discarded.
            LogSiTefConvencionalDAL._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns the key only when an update was actually sent.
        Return NoLogSitefConvencional
    End Function
    ''' <summary>
    ''' Deletes by the two key fields only. Neither the checksum nor the in-memory values are
    ''' consulted.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim LogSiTefConvencionalDAL As ILogSiTefConvencionalDAL = FabricaDeDados.FabricarLogSiTefConvencionalDAL()
            ' No zero-key check is made here, unlike _consultar, so a key of 0 is passed to the
            ' DAL as it is. The object's fields and flags are left as they were after the delete.
            LogSiTefConvencionalDAL._excluir(BDados, CdPessoaUsuaria, NoLogSitefConvencional)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Metodos Auxiliares"
    ''' <summary>
    ''' Works on a copy because _consultar overwrites every field. Reloading this object instead
    ''' would discard the pending values before they could be compared.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The copy carries the same context and key, so the reload reads the row this object would
        ' overwrite.
        Dim logSiTefConvencionalBD As LogSiTefConvencionalBO = _clonarObjeto()
        ' If either key is 0 this throws the _consultar error. If no row matches, the copy keeps
        ' the cloned pending values, compares equal, and _alterar sends no update.
        logSiTefConvencionalBD._consultar()
        ' True when any compared field differs from the stored row, meaning there is something
        ' to write.
        Return Not _objetoEIgual(logSiTefConvencionalBD)
    End Function
    ''' <summary>
    ''' Copies the persisted fields through the properties, so the copy starts out flagged as
    ''' changed. NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied and keep their
    ''' defaults in the copy.
    ''' </summary>
    Friend Function _clonarObjeto() As LogSiTefConvencionalBO
        ' The copy is built with this object's context, so its reload goes to the same database as
        ' the save.
        Dim logSiTefConvencional As LogSiTefConvencionalBO = New LogSiTefConvencionalBO(BDados)
        With logSiTefConvencional
            ' Assigning through the setters marks the copy changed, but the reload that follows
            ' resets that flag, so it has no effect on the comparison.
            .C000Header = C000Header
            .C001Identificacao = C001Identificacao
            .C002RegistroFiscalVinculado = C002RegistroFiscalVinculado
            .C003Valor = C003Valor
            .C004Moeda = C004Moeda
            .C005Cmc7 = C005Cmc7
            .C006TipoPessoa = C006TipoPessoa
            .C007DocumentoPessoa = C007DocumentoPessoa
            .C008DataDoCheque = C008DataDoCheque
            .C009StatusTransacao = C009StatusTransacao
            .C010BinCartao = C010BinCartao
            .C010CodBandeira = C010CodBandeira
            .C010CodRedeAutorizadora = C010CodRedeAutorizadora
            .C010Rede = C010Rede
            .C011TipoTransacao = C011TipoTransacao
            .C012NumeroTransacao = C012NumeroTransacao
            .C013CodigoAutorizacao = C013CodigoAutorizacao
            .C015DataTransacaoHost = C015DataTransacaoHost
            .C017TipoParcelamento = C017TipoParcelamento
            .C018QuantidadeParcelas = C018QuantidadeParcelas
            .C019DataParcelaTransacao = C019DataParcelaTransacao
            .C020ValorParcela = C020ValorParcela
            .C022DataTransacao = C022DataTransacao
            .C023HoraTransacao = C023HoraTransacao
            .C025NumeroTransacaoCancelada = C025NumeroTransacaoCancelada
            .C026DataHoraTransacaoCancelada = C026DataHoraTransacaoCancelada
            .C027Finalizacao = C027Finalizacao
            .C030TextoEspecialOperador = C030TextoEspecialOperador
            .C032Autenticacao = C032Autenticacao
            .C033Banco = C033Banco
            ' Char fields copy as single characters, with no conversion, so the copy starts
            ' identical to this object.
            .C034Agencia = C034Agencia
            .C035AgenciaDC = C035AgenciaDC
            .C036ContaCorrente = C036ContaCorrente
            .C037ContaCorrenteDC = C037ContaCorrenteDC
            .C038NumeroDoCheque = C038NumeroDoCheque
            .C039NumeroDoChequeDC = C039NumeroDoChequeDC
            .C040DataExpiraPreAutorizacao = C040DataExpiraPreAutorizacao
            .C042CodCompensacao = C042CodCompensacao
            .C043NumeroTransacaoSitef = C043NumeroTransacaoSitef
            .C047CodResposta = C047CodResposta
            .C051CodRespostaExtendido = C051CodRespostaExtendido
            .C150CodEstabelecimento = C150CodEstabelecimento
            .C170NumeroTransacaoHost = C170NumeroTransacaoHost
            .C171NumeroTransacaoSitef = C171NumeroTransacaoSitef
            .C172CodAutorizacaoHost = C172CodAutorizacaoHost
            .C173NomeProdutoRede = C173NomeProdutoRede
            .C174CodRedeAutorizadora = C174CodRedeAutorizadora
            .C204DataEmissaoCupom = C204DataEmissaoCupom
            .C204NumeroCupom = C204NumeroCupom
            .C210HoraCupomFiscal = C210HoraCupomFiscal
            .C250CodProduto = C250CodProduto
            .C250LitrosCombustivel = C250LitrosCombustivel
            .C250MatriculaMotorista = C250MatriculaMotorista
            .C250Placa = C250Placa
            .C250Quilometragem = C250Quilometragem
            .C400ChaveDeAcesso = C400ChaveDeAcesso
            .C806IcPermiteParcelamento = C806IcPermiteParcelamento
            ' The key fields are copied so that the reload in _registroFoiAlterado looks up the
            ' same row.
            .CdPessoaUsuaria = CdPessoaUsuaria
            .IcSincronizado = IcSincronizado
            ' Copied even though _objetoEIgual ignores it. The reload overwrites it with the
            ' stored value anyway.
            .NoBDFezAtualizacao = NoBDFezAtualizacao
            .NoLogSitefConvencional = NoLogSitefConvencional
            .NoTransacaoTEF = NoTransacaoTEF
        End With
        Return logSiTefConvencional
    End Function
    ''' <summary>
    ''' Compares every persisted field except NoBDFezAtualizacao and NoCheckSum. The first
    ''' difference found returns False.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LogSiTefConvencionalBO As LogSiTefConvencionalBO) As Boolean
        ' The argument is the freshly reloaded copy. Inside With, a leading dot reads from it and
        ' a bare name reads from this object.
        With LogSiTefConvencionalBO
            ' String fields use VB equality, so Nothing on one side and an empty string on the
            ' other count as equal.
            If Not .C000Header = C000Header Then
                Return False
            End If
            If Not .C001Identificacao = C001Identificacao Then
                Return False
            End If
            If Not .C002RegistroFiscalVinculado = C002RegistroFiscalVinculado Then
                Return False
            End If
            ' Decimal comparison ignores scale, so a stored 10.5 and a pending 10.50 compare equal
            ' and cause no update.
            If Not .C003Valor = C003Valor Then
                Return False
            End If
            If Not .C004Moeda = C004Moeda Then
                Return False
            End If
            If Not .C005Cmc7 = C005Cmc7 Then
                Return False
            End If
            If Not .C006TipoPessoa = C006TipoPessoa Then
                Return False
            End If
            If Not .C007DocumentoPessoa = C007DocumentoPessoa Then
                Return False
            End If
            If Not .C008DataDoCheque = C008DataDoCheque Then
                Return False
            End If
            If Not .C009StatusTransacao = C009StatusTransacao Then
                Return False
            End If
            If Not .C010BinCartao = C010BinCartao Then
                Return False
            End If
            If Not .C010CodBandeira = C010CodBandeira Then
                Return False
            End If
            If Not .C010CodRedeAutorizadora = C010CodRedeAutorizadora Then
                Return False
            End If
            If Not .C010Rede = C010Rede Then
                Return False
            End If
            If Not .C011TipoTransacao = C011TipoTransacao Then
                Return False
            End If
            If Not .C012NumeroTransacao = C012NumeroTransacao Then
                Return False
            End If
            If Not .C013CodigoAutorizacao = C013CodigoAutorizacao Then
                Return False
            End If
            If Not .C015DataTransacaoHost = C015DataTransacaoHost Then
                Return False
            End If
            If Not .C017TipoParcelamento = C017TipoParcelamento Then
                Return False
            End If
            If Not .C018QuantidadeParcelas = C018QuantidadeParcelas Then
                Return False
            End If
            If Not .C019DataParcelaTransacao = C019DataParcelaTransacao Then
                Return False
            End If
            If Not .C020ValorParcela = C020ValorParcela Then
                Return False
            End If
            If Not .C022DataTransacao = C022DataTransacao Then
                Return False
            End If
            If Not .C023HoraTransacao = C023HoraTransacao Then
                Return False
            End If
            If Not .C025NumeroTransacaoCancelada = C025NumeroTransacaoCancelada Then
                Return False
            End If
            If Not .C026DataHoraTransacaoCancelada = C026DataHoraTransacaoCancelada Then
                Return False
            End If
            If Not .C027Finalizacao = C027Finalizacao Then
                Return False
            End If
            If Not .C030TextoEspecialOperador = C030TextoEspecialOperador Then
                Return False
            End If
            If Not .C032Autenticacao = C032Autenticacao Then
                Return False
            End If
            If Not .C033Banco = C033Banco Then
                Return False
            End If
            ' Char comparison of one character each. Because only first characters were kept on
            ' load, differences after the first character of the stored text never show up here.
            If Not .C034Agencia = C034Agencia Then
                Return False
            End If
            If Not .C035AgenciaDC = C035AgenciaDC Then
                Return False
            End If
            If Not .C036ContaCorrente = C036ContaCorrente Then
                Return False
            End If
            If Not .C037ContaCorrenteDC = C037ContaCorrenteDC Then
                Return False
            End If
            If Not .C038NumeroDoCheque = C038NumeroDoCheque Then
                Return False
            End If
            If Not .C039NumeroDoChequeDC = C039NumeroDoChequeDC Then
                Return False
            End If
            If Not .C040DataExpiraPreAutorizacao = C040DataExpiraPreAutorizacao Then
                Return False
            End If
            If Not .C042CodCompensacao = C042CodCompensacao Then
                Return False
            End If
            If Not .C043NumeroTransacaoSitef = C043NumeroTransacaoSitef Then
                Return False
            End If
            If Not .C047CodResposta = C047CodResposta Then
                Return False
            End If
            If Not .C051CodRespostaExtendido = C051CodRespostaExtendido Then
                Return False
            End If
            If Not .C150CodEstabelecimento = C150CodEstabelecimento Then
                Return False
            End If
            If Not .C170NumeroTransacaoHost = C170NumeroTransacaoHost Then
                Return False
            End If
            If Not .C171NumeroTransacaoSitef = C171NumeroTransacaoSitef Then
                Return False
            End If
            If Not .C172CodAutorizacaoHost = C172CodAutorizacaoHost Then
                Return False
            End If
            If Not .C173NomeProdutoRede = C173NomeProdutoRede Then
                Return False
            End If
            If Not .C174CodRedeAutorizadora = C174CodRedeAutorizadora Then
                Return False
            End If
            If Not .C204DataEmissaoCupom = C204DataEmissaoCupom Then
                Return False
            End If
            If Not .C204NumeroCupom = C204NumeroCupom Then
                Return False
            End If
            If Not .C210HoraCupomFiscal = C210HoraCupomFiscal Then
                Return False
            End If
            If Not .C250CodProduto = C250CodProduto Then
                Return False
            End If
            If Not .C250LitrosCombustivel = C250LitrosCombustivel Then
                Return False
            End If
            If Not .C250MatriculaMotorista = C250MatriculaMotorista Then
                Return False
            End If
            If Not .C250Placa = C250Placa Then
                Return False
            End If
            If Not .C250Quilometragem = C250Quilometragem Then
                Return False
            End If
            If Not .C400ChaveDeAcesso = C400ChaveDeAcesso Then
                Return False
            End If
            If Not .C806IcPermiteParcelamento = C806IcPermiteParcelamento Then
                Return False
            End If
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            End If
            If Not .IcSincronizado = IcSincronizado Then
                Return False
            End If
            If Not .NoLogSitefConvencional = NoLogSitefConvencional Then
                Return False
            End If
            If Not .NoTransacaoTEF = NoTransacaoTEF Then
                Return False
            End If
            ' Reached only when every compared field matched. NoBDFezAtualizacao and NoCheckSum
            ' may still differ.
            Return True
        End With
    End Function
    ''' <summary>
    ''' Asks the DAL for the identifier given to a new record that has no key yet.
    ''' </summary>
    Private Function _consultarIdentificadorLogSiTefConvencional(ByRef dal As ILogSiTefConvencionalDAL) As Integer
        ' The value comes from the DAL. Nothing here checks it against keys already in use or
        ' against 0.
        Return dal._consultarIdentificador(BDados)
    End Function
    ''' <summary>
    ''' Throws ErroValidacaoException carrying every collected problem. Returns silently when
    ''' all checks pass or while synchronizing.
    ''' </summary>
    Private Sub _validar()
        ' The DAL is created before the synchronization check, so it is obtained even when the
        ' method returns at once.
        Dim dal As ILogSiTefConvencionalDAL = FabricaDeDados.FabricarLogSiTefConvencionalDAL()
        Dim listaExceptionValidacaoVO As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)()
        ' Becomes True when any check adds an entry, and decides at the end whether the collected
        ' list is thrown.
        Dim ehErroDeValidacao As Boolean = False

        ' During synchronization every check is skipped, including the stale-record check
        ' below.
        If IcSincronizando Then
            Exit Sub
        End If

        ' Declared outside the If and assigned only in the Alterar branch, so it stays 0 for every
        ' other mode.
        Dim noCheckSumBD As Integer
        ' Optimistic concurrency: the stored checksum must equal the one loaded with this
        ' object. Example: if the object was loaded with NoCheckSum 7 and the stored value is
        ' now 8, the update is refused and the caller must reload before changing the record.
        If NoEdicaoObjeto = TipoEdicao.Alterar Then
            ' One extra read per validated Alterar, fetching only the stored checksum for the key.
            noCheckSumBD = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, NoLogSitefConvencional)
            If Not noCheckSumBD = NoCheckSum Then
                listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdLogSiTefConvencional", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ' Each failed check adds one ExceptionValidacaoVO with a field name and a message,
                ' then sets the flag that causes the single throw below.
                ehErroDeValidacao = True
            End If
        End If

        ' Problems are collected first and thrown together, so further checks can add entries
        ' to the list without changing how callers receive them.
        If ehErroDeValidacao Then
            ' The message carries CdPessoaUsuaria, while the list entry is keyed as
            ' "CdLogSiTefConvencional".
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString()), Nothing, listaExceptionValidacaoVO)
        End If
    End Sub
#End Region

End Class
