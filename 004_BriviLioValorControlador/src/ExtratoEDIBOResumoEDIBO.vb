' Models one sales summary from an EDI file: dates, bank details, card brand, counts, amounts and
' rates, plus its own lists of vouchers, adjustments and installments. The file object appends
' detail records to whichever summary was added last, so a summary fills up while the records
' after its header are read. Scalar setters raise the change flag only on a real difference, while
' the three list setters raise it on every assignment. ClonarObjeto makes an independent copy of
' the whole summary, details included, by round-tripping it through binary serialization in
' memory.
#Region " Option(s) "

Option Explicit On
Option Strict On

#End Region

#Region " Import(s) "

Imports System
Imports System.IO
Imports System.Collections.Generic
Imports System.Runtime.Serialization.Formatters.Binary


#End Region

''' <summary>
''' Serializable so ClonarObjeto can serialize it; every object reachable through the three lists
''' must be serializable as well, or cloning throws.
''' </summary>
<Serializable()> _
Public Class ExtratoEDIBOResumoEDIBO
#Region " Atributo(s) "

#Region " Membro(s) de Instância "

    ''' <summary>
    ''' Change flag: explicitly False after construction and raised by any setter that stores a new
    ''' value; nothing here lowers it, and a clone carries its current value over.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _dsTipoNaAdministradoraEDI As String
    Private _dtCredito As Date
    Private _dtCapturaTransacao As Date
    Private _dtResumoVenda As Date
    Private _idAdministradoraCartao As Int32
    Private _idArquivoEDI As Int32
    Private _idBandeira As Int32
    ''' <summary>
    ''' The summary's identifiers and account numbers use Int64, while the file object holds its
    ''' establishment number as Int32, so moving values between the two needs a narrowing conversion
    ''' when it is above Int32 range.
    ''' </summary>
    Private _idResumoDeVenda As Int64
    Private _noAgencia As Int32
    Private _noBanco As Int64
    Private _noConta As Int64
    Private _noEstabelecimento As Int64
    Private _noResumoDeVenda As Int64
    Private _noTipoResumoVenda As Int64
    Private _qtComprovanteVendaAceito As Int32
    Private _qtComprovanteVendaRejeitado As Int32
    Private _vlBruto As Decimal
    Private _vlDesconto As Decimal
    Private _vlLiquido As Decimal
    Private _vlRejeitado As Decimal
    Private _txComissao As Decimal
    Private _txGarantia As Decimal
    Private _noParcela As Int32
    Private _qtParcela As Int32
    Private _dsIdentificadorUnico As String
    Private _icVendaGeradaPeloRecebimento As Boolean
    ''' <summary>
    ''' Filled through the file object's AdicionaComprovante while this is its last summary;
    ''' ClonarObjeto copies its contents too.
    ''' </summary>
    Private _lstComprovanteEDIBO As List(Of ExtratoEDIBOComprovanteEDIBO)
    ''' <summary>
    ''' Filled through AdicionaAjuste while this summary is the last one appended.
    ''' </summary>
    Private _lstAjusteEDIBO As List(Of ExtratoEDIBOAjusteEDIBO)
    ''' <summary>
    ''' Filled through AdicionaParcela while this summary is the last one appended.
    ''' </summary>
    Private _lstParcelaEDIBO As List(Of ExtratoEDIBOParcelaEDIBO)

#End Region

#End Region

#Region " Construtor(es) "

    Public Sub New()
        MyBase.New()

        ' The lists are created here so the file object can call Add on them right after appending
        ' this summary, without a null check.
        _lstComprovanteEDIBO = New List(Of ExtratoEDIBOComprovanteEDIBO)()
        _lstAjusteEDIBO = New List(Of ExtratoEDIBOAjusteEDIBO)()
        _lstParcelaEDIBO = New List(Of ExtratoEDIBOParcelaEDIBO)()
        ' Set explicitly even though a Boolean field already starts False, so a new summary starts
        ' as unchanged.
        _icFoiAtualizado = False
    End Sub

#End Region

#Region " Propriedade(s) "

#Region " Membro(s) de Instância "

    ''' <summary>
    ''' Read-only: reports whether any setter stored a different value or any list was reassigned.
    ''' </summary>
    Public ReadOnly Property IcFoiAtualizado() As Boolean
        Get
            Return _icFoiAtualizado
        End Get
    End Property

    Public Property DsTipoNaAdministradoraEDI() As String
        Get
            Return _dsTipoNaAdministradoraEDI
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and "" as equal, so assigning "" to a fresh
            ' summary neither stores it nor raises the flag.
            If _dsTipoNaAdministradoraEDI <> value Then
                _dsTipoNaAdministradoraEDI = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DtCredito() As Date
        Get
            Return _dtCredito
        End Get
        Set(ByVal value As Date)
            ' Compares the full date and time; with 05/02 stored, assigning 05/02 at 08:00 counts
            ' as a change.
            If _dtCredito <> value Then
                _dtCredito = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DtCapturaTransacao() As Date
        Get
            Return _dtCapturaTransacao
        End Get
        Set(ByVal value As Date)
            If _dtCapturaTransacao <> value Then
                _dtCapturaTransacao = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DtResumoVenda() As Date
        Get
            Return _dtResumoVenda
        End Get
        Set(ByVal value As Date)
            If _dtResumoVenda <> value Then
                _dtResumoVenda = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property IdAdministradoraCartao() As Int32
        Get
            Return _idAdministradoraCartao
        End Get
        Set(ByVal value As Int32)
            If _idAdministradoraCartao <> value Then
                _idAdministradoraCartao = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property IdArquivoEDI() As Int32
        Get
            Return _idArquivoEDI
        End Get
        Set(ByVal value As Int32)
            If _idArquivoEDI <> value Then
                _idArquivoEDI = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property IdBandeira() As Int32
        Get
            Return _idBandeira
        End Get
        Set(ByVal value As Int32)
            If _idBandeira <> value Then
                _idBandeira = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property IdResumoDeVenda() As Int64
        Get
            Return _idResumoDeVenda
        End Get
        Set(ByVal value As Int64)
            ' A fresh summary holds 0, so assigning 0 is ignored and assigning 987654321012 raises
            ' the flag.
            If _idResumoDeVenda <> value Then
                _idResumoDeVenda = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property NoAgencia() As Int32
        Get
            Return _noAgencia
        End Get
        Set(ByVal value As Int32)
            If _noAgencia <> value Then
                _noAgencia = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property NoBanco() As Int64
        Get
            Return _noBanco
        End Get
        Set(ByVal value As Int64)
            If _noBanco <> value Then
                _noBanco = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property NoConta() As Int64
        Get
            Return _noConta
        End Get
        Set(ByVal value As Int64)
            If _noConta <> value Then
                _noConta = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property NoEstabelecimento() As Int64
        Get
            Return _noEstabelecimento
        End Get
        Set(ByVal value As Int64)
            If _noEstabelecimento <> value Then
                _noEstabelecimento = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property NoResumoDeVenda() As Int64
        Get
            Return _noResumoDeVenda
        End Get
        Set(ByVal value As Int64)
            If _noResumoDeVenda <> value Then
                _noResumoDeVenda = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property NoTipoResumoVenda() As Int64
        Get
            Return _noTipoResumoVenda
        End Get
        Set(ByVal value As Int64)
            If _noTipoResumoVenda <> value Then
                _noTipoResumoVenda = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property QtComprovanteVendaAceito() As Int32
        Get
            Return _qtComprovanteVendaAceito
        End Get
        Set(ByVal value As Int32)
            If _qtComprovanteVendaAceito <> value Then
                _qtComprovanteVendaAceito = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property QtComprovanteVendaRejeitado() As Int32
        Get
            Return _qtComprovanteVendaRejeitado
        End Get
        Set(ByVal value As Int32)
            If _qtComprovanteVendaRejeitado <> value Then
                _qtComprovanteVendaRejeitado = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property VlBruto() As Decimal
        Get
            Return _vlBruto
        End Get
        Set(ByVal value As Decimal)
            ' Decimal equality ignores scale: with 150.5 stored, assigning 150.50 is equal, so
            ' nothing changes and no flag is raised.
            If _vlBruto <> value Then
                _vlBruto = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property VlDesconto() As Decimal
        Get
            Return _vlDesconto
        End Get
        Set(ByVal value As Decimal)
            If _vlDesconto <> value Then
                _vlDesconto = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property VlLiquido() As Decimal
        Get
            Return _vlLiquido
        End Get
        Set(ByVal value As Decimal)
            If _vlLiquido <> value Then
                _vlLiquido = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property VlRejeitado() As Decimal
        Get
            Return _vlRejeitado
        End Get
        Set(ByVal value As Decimal)
            If _vlRejeitado <> value Then
                _vlRejeitado = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property TxComissao() As Decimal
        Get
            Return _txComissao
        End Get
        Set(ByVal value As Decimal)
            If _txComissao <> value Then
                _txComissao = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property TxGarantia() As Decimal
        Get
            Return _txGarantia
        End Get
        Set(ByVal value As Decimal)
            If _txGarantia <> value Then
                _txGarantia = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property NoParcela() As Int32
        Get
            Return _noParcela
        End Get
        Set(ByVal value As Int32)
            If _noParcela <> value Then
                _noParcela = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property QtParcela() As Int32
        Get
            Return _qtParcela
        End Get
        Set(ByVal value As Int32)
            If _qtParcela <> value Then
                _qtParcela = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DsIdentificadorUnico() As String
        Get
            Return _dsIdentificadorUnico
        End Get
        Set(ByVal value As String)
            If _dsIdentificadorUnico <> value Then
                _dsIdentificadorUnico = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property IcVendaGeradaPeloRecebimento() As Boolean
        Get
            Return _icVendaGeradaPeloRecebimento
        End Get
        Set(ByVal value As Boolean)
            ' Starts False, so assigning False to a fresh summary is not a change.
            If _icVendaGeradaPeloRecebimento <> value Then
                _icVendaGeradaPeloRecebimento = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property LstComprovanteEDIBO() As List(Of ExtratoEDIBOComprovanteEDIBO)
        Get
            Return _lstComprovanteEDIBO
        End Get
        Set(ByVal value As List(Of ExtratoEDIBOComprovanteEDIBO))
            ' List setters do not compare: assigning even the same list reference raises the flag,
            ' unlike the scalar setters above.
            _lstComprovanteEDIBO = value
            _icFoiAtualizado = True

        End Set
    End Property

    Public Property LstAjusteEDIBO() As List(Of ExtratoEDIBOAjusteEDIBO)
        Get
            Return _lstAjusteEDIBO
        End Get
        Set(ByVal value As List(Of ExtratoEDIBOAjusteEDIBO))
            ' Same rule as the voucher list: any assignment marks the summary as changed.
            _lstAjusteEDIBO = value
            _icFoiAtualizado = True

        End Set
    End Property

    Public Property LstParcelaEDIBO() As List(Of ExtratoEDIBOParcelaEDIBO)
        Get
            Return _lstParcelaEDIBO
        End Get
        Set(ByVal value As List(Of ExtratoEDIBOParcelaEDIBO))
            ' Same rule: reassigning the installment list always raises the flag.
            _lstParcelaEDIBO = value
            _icFoiAtualizado = True

        End Set
    End Property

#End Region

#End Region

#Region " Método(s) "

    ''' <summary>
    ''' The copy shares no objects with the original: the vouchers, adjustments and installments in
    ''' its lists are new instances, and private fields such as the change flag are copied too.
    ''' Because the parameter is ByRef, the caller's variable is replaced by the new object whatever
    ''' it held before.
    ''' </summary>
    Public Sub ClonarObjeto(ByRef oResumoDestino As ExtratoEDIBOResumoEDIBO)
        Dim oFormatoSerializacaoBinario As New BinaryFormatter()
        Dim oStream As New MemoryStream()
        ' Writes this summary and everything reachable from it to the stream; a non-serializable
        ' object in any list makes this call throw.
        Call oFormatoSerializacaoBinario.Serialize(oStream, Me)
        ' Serialize leaves the position at the end of the written data, so the stream must be
        ' rewound or Deserialize would read nothing.
        oStream.Seek(0, SeekOrigin.Begin)
        ' Deserialize returns Object; DirectCast is enough because the bytes were just produced
        ' from an instance of this same type.
        oResumoDestino = DirectCast(oFormatoSerializacaoBinario.Deserialize(oStream), ExtratoEDIBOResumoEDIBO)

    End Sub

#End Region

End Class
