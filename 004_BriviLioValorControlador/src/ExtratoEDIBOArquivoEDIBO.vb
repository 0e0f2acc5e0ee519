' Holds one imported EDI file in memory: header values such as establishment, sequence, movement
' type and totals, plus the sales summaries, processing errors and critiques gathered while
' reading it. Records are attached in file order: AdicionaResumo appends a summary and opens a
' gate, and AdicionaComprovante, AdicionaAjuste and AdicionaParcela then hang each detail record
' on the most recently appended summary. Most header setters compare with the stored value and
' raise the change flag read through IcFoiAtualizado only on a real difference. The whole tree is
' marked serializable, so the runtime serializer can carry the file, its summaries and their
' details together.
#Region " Option(s) "
Option Explicit On
Option Strict On
#End Region

#Region " Import(s) "
Imports System
Imports System.Collections.Generic

#End Region

''' <summary>
''' Serialization walks every referenced object, so each summary, voucher, adjustment and
''' installment held in the lists must also be serializable or the runtime serializer throws.
''' </summary>
<Serializable()> _
Public Class ExtratoEDIBOArquivoEDIBO
#Region " Atributo(s) "

    ''' <summary>
    ''' Gate for the detail-adding methods: False until the first summary is appended. No method
    ''' here sets it back to False; only the public setter can.
    ''' </summary>
    Private _icAdicionouResumo As Boolean

#Region " Membro(s) de Instância "

    ''' <summary>
    ''' Critiques raised while reading the file; ExisteCriticas reports on its Count.
    ''' </summary>
    Private _listCriticas As List(Of ExtratoCriticaArquivoEDIBO)
    ''' <summary>
    ''' Processing error messages; ExisteErrosProcessamento reports on its Count.
    ''' </summary>
    Private _lstErrosProcessamento As List(Of String)

    ''' <summary>
    ''' Change flag: starts False and is raised by the header setters when a stored value actually
    ''' changes. Nothing in this class lowers it again.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _dsCodigoEstabelecimento As String
    Private _dsUsoAdministradoraCartao As String
    Private _nmArquivo As String
    Private _dtEmissao As Date
    Private _hrInicioImportacao As Date
    Private _idAdministradoraCartao As Int32
    Private _idArquivoEDI As Int32
    Private _nmEmpresa As String
    Private _noEstabelecimento As Int32
    Private _noSequenciaArquivo As Int32
    Private _noTipoMovimento As Int32
    Private _qtComprovanteVendaAcatado As Int32
    Private _qtComprovanteVendaRejeitado As Int32
    Private _qtRegistros As Int32
    Private _vlTotalBruto As Decimal
    Private _vlTotalDesconto As Int32
    Private _vlTotalGorjeta As Decimal
    Private _vlTotalLiquido As Decimal
    Private _vlTotalParceladoSemJuros As Decimal
    Private _vlTotalRejeitado As Decimal
    Private _vlTotalRotativo As Int32
    Private _hrFinalImportacao As Date
    ''' <summary>
    ''' Summaries in the order they were read; the last one receives every detail record added
    ''' through the Adiciona methods.
    ''' </summary>
    Private _lstResumoDeVendaEDI As List(Of ExtratoEDIBOResumoEDIBO)

#End Region

#End Region

#Region " Construtor(es) "

    Public Sub New()
        MyBase.New()

        ' The lists are created up front because the Adiciona and Existe methods call Add and
        ' Count on them directly, which would throw on Nothing.
        Me._lstResumoDeVendaEDI = New List(Of ExtratoEDIBOResumoEDIBO)()
        Me._lstErrosProcessamento = New List(Of String)()
        Me._listCriticas = New List(Of ExtratoCriticaArquivoEDIBO)()
        Me._icFoiAtualizado = False
    End Sub

#End Region

#Region " Propriedade(s) "

    ''' <summary>
    ''' Writing this directly reopens or closes the gate used by the detail-adding methods, without
    ''' touching the summary list.
    ''' </summary>
    Public Property IcAdicionouResumo() As Boolean
        Get
            Return _icAdicionouResumo
        End Get
        Set(ByVal value As Boolean)
            _icAdicionouResumo = value
        End Set
    End Property

#Region " Membro(s) de Instância "

    ''' <summary>
    ''' Replacing the list swaps the reference without raising the change flag; assigning Nothing
    ''' makes ExisteCriticas throw NullReferenceException.
    ''' </summary>
    Public Property ListCriticas() As List(Of ExtratoCriticaArquivoEDIBO)
        Get
            Return _listCriticas
        End Get
        Set(ByVal value As List(Of ExtratoCriticaArquivoEDIBO))
            _listCriticas = value
        End Set
    End Property

    ''' <summary>
    ''' Same as ListCriticas: the new reference is taken as is, and Nothing breaks
    ''' ExisteErrosProcessamento.
    ''' </summary>
    Public Property LstErrosProcessamento() As List(Of String)
        Get
            Return _lstErrosProcessamento
        End Get
        Set(ByVal value As List(Of String))
            _lstErrosProcessamento = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only on purpose: callers learn whether anything changed, and only the setters below can
    ''' raise it.
    ''' </summary>
    Public ReadOnly Property IcFoiAtualizado() As Boolean
        Get
            Return _icFoiAtualizado
        End Get
    End Property

    Public Property DsCodigoEstabelecimento() As String
        Get
            Return _dsCodigoEstabelecimento
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and "" as equal, so on a fresh object assigning
            ' "" neither stores the value nor raises the flag, while assigning "123" does both.
            If _dsCodigoEstabelecimento <> value Then
                _dsCodigoEstabelecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsUsoAdministradoraCartao() As String
        Get
            Return _dsUsoAdministradoraCartao
        End Get
        Set(ByVal value As String)
            If _dsUsoAdministradoraCartao <> value Then
                _dsUsoAdministradoraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmArquivo() As String
        Get
            Return Me._nmArquivo
        End Get
        Set(ByVal value As String)
            If Me._nmArquivo <> value Then
                Me._nmArquivo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtEmissao() As Date
        Get
            Return Me._dtEmissao
        End Get
        Set(ByVal value As Date)
            ' An unset Date holds 1/1/0001 00:00, so assigning that value to a fresh object counts
            ' as no change; any other date, even differing only by time of day, raises the flag.
            If Not Me._dtEmissao = value Then
                Me._dtEmissao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrInicioImportacao() As Date
        Get
            Return Me._hrInicioImportacao
        End Get
        Set(ByVal value As Date)
            If Not Me._hrInicioImportacao = value Then
                Me._hrInicioImportacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdAdministradoraCartao() As Int32
        Get
            Return Me._idAdministradoraCartao
        End Get
        Set(ByVal value As Int32)
            ' An unset Int32 is 0, so assigning 0 to a fresh object leaves IcFoiAtualizado False;
            ' assigning 5 raises it.
            If Me._idAdministradoraCartao <> value Then
                Me._idAdministradoraCartao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdArquivoEDI() As Int32
        Get
            Return Me._idArquivoEDI
        End Get
        Set(ByVal value As Int32)
            If Me._idArquivoEDI <> value Then
                Me._idArquivoEDI = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEmpresa() As String
        Get
            Return Me._nmEmpresa
        End Get
        Set(ByVal value As String)
            If Me._nmEmpresa <> value Then
                Me._nmEmpresa = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEstabelecimento() As Int32
        Get
            Return Me._noEstabelecimento
        End Get
        Set(ByVal value As Int32)
            If Me._noEstabelecimento <> value Then
                Me._noEstabelecimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSequenciaArquivo() As Int32
        Get
            Return Me._noSequenciaArquivo
        End Get
        Set(ByVal value As Int32)
            If Me._noSequenciaArquivo <> value Then
                Me._noSequenciaArquivo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoMovimento() As Int32
        Get
            Return Me._noTipoMovimento
        End Get
        Set(ByVal value As Int32)
            If Me._noTipoMovimento <> value Then
                Me._noTipoMovimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtComprovanteVendaAcatado() As Int32
        Get
            Return Me._qtComprovanteVendaAcatado
        End Get
        Set(ByVal value As Int32)
            If Me._qtComprovanteVendaAcatado <> value Then
                Me._qtComprovanteVendaAcatado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtComprovanteVendaRejeitado() As Int32
        Get
            Return Me._qtComprovanteVendaRejeitado
        End Get
        Set(ByVal value As Int32)
            If Me._qtComprovanteVendaRejeitado <> value Then
                Me._qtComprovanteVendaRejeitado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtRegistros() As Int32
        Get
            Return Me._qtRegistros
        End Get
        Set(ByVal value As Int32)
            If Me._qtRegistros <> value Then
                Me._qtRegistros = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalBruto() As Decimal
        Get
            Return Me._vlTotalBruto
        End Get
        Set(ByVal value As Decimal)
            ' Decimal comparison ignores scale: with 10.0 stored, assigning 10.00 is equal, so
            ' neither the stored value nor the flag changes.
            If Me._vlTotalBruto <> value Then
                Me._vlTotalBruto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalDesconto() As Int32
        Get
            Return Me._vlTotalDesconto
        End Get
        Set(ByVal value As Int32)
            If Me._vlTotalDesconto <> value Then
                Me._vlTotalDesconto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalGorjeta() As Decimal
        Get
            Return Me._vlTotalGorjeta
        End Get
        Set(ByVal value As Decimal)
            If Me._vlTotalGorjeta <> value Then
                Me._vlTotalGorjeta = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalLiquido() As Decimal
        Get
            Return Me._vlTotalLiquido
        End Get
        Set(ByVal value As Decimal)
            If Me._vlTotalLiquido <> value Then
                Me._vlTotalLiquido = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalParceladoSemJuros() As Decimal
        Get
            Return Me._vlTotalParceladoSemJuros
        End Get
        Set(ByVal value As Decimal)
            If Me._vlTotalParceladoSemJuros <> value Then
                Me._vlTotalParceladoSemJuros = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalRejeitado() As Decimal
        Get
            Return Me._vlTotalRejeitado
        End Get
        Set(ByVal value As Decimal)
            If Me._vlTotalRejeitado <> value Then
                Me._vlTotalRejeitado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalRotativo() As Int32
        Get
            Return Me._vlTotalRotativo
        End Get
        Set(ByVal value As Int32)
            If Me._vlTotalRotativo <> value Then
                Me._vlTotalRotativo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrFinalImportacao() As Date
        Get
            Return Me._hrFinalImportacao
        End Get
        Set(ByVal value As Date)
            ' Unlike the other header setters, this one stores the new end time without raising
            ' IcFoiAtualizado, so recording it alone does not mark the file as changed.
            If Me._hrFinalImportacao <> value Then
                Me._hrFinalImportacao = value
            End If

        End Set
    End Property

    ''' <summary>
    ''' Replacing the summary list raises no change flag and leaves IcAdicionouResumo as it is, so
    ''' the gate can stay open over a list that has just been swapped.
    ''' </summary>
    Public Property LstResumoDeVendaEDI() As List(Of ExtratoEDIBOResumoEDIBO)
        Get
            Return Me._lstResumoDeVendaEDI
        End Get
        Set(ByVal value As List(Of ExtratoEDIBOResumoEDIBO))
            Me._lstResumoDeVendaEDI = value
        End Set
    End Property

    Public ReadOnly Property UltimoResumoEDIAdicionado() As ExtratoEDIBOResumoEDIBO
        Get
            ' Returns Nothing when the list is Nothing or empty, and otherwise its last element;
            ' after appending summaries A and B, it yields B.
            Return If(Not (Me._lstResumoDeVendaEDI IsNot Nothing AndAlso Me._lstResumoDeVendaEDI.Count <> 0), Nothing, Me._lstResumoDeVendaEDI.LastOrDefault())
        End Get
    End Property

#End Region

#End Region

#Region " Método(s) "

    Public Function ExisteErrosProcessamento() As Boolean
        ' True as soon as one error message is present; an empty list means processing produced no
        ' errors.
        Return Me._lstErrosProcessamento.Count > 0
    End Function

    Public Function ExisteCriticas() As Boolean
        ' True as soon as one critique is present.
        Return Me._listCriticas.Count > 0
    End Function

    ''' <summary>
    ''' Appends at the end and opens the gate, so every detail added afterward goes to this summary
    ''' until the next call.
    ''' </summary>
    Public Sub AdicionaResumo(ByVal oExtratoEDIBOResumoEDIBO As ExtratoEDIBOResumoEDIBO)
        Me._lstResumoDeVendaEDI.Add(oExtratoEDIBOResumoEDIBO)
        Me._icAdicionouResumo = True
    End Sub

    Public Sub AdicionaComprovante(ByVal oComprovanteDeVendaEDIBO As ExtratoEDIBOComprovanteEDIBO)
        ' Before the first summary is appended the gate is closed and the voucher is dropped
        ' without notice; a voucher read ahead of any summary header is therefore lost.
        If Me._icAdicionouResumo Then
            ' Adds to the last summary's own voucher list only; summaries appended later never see
            ' it.
            Me._lstResumoDeVendaEDI.LastOrDefault().LstComprovanteEDIBO.Add(oComprovanteDeVendaEDIBO)
        End If
    End Sub

    Public Sub AdicionaAjuste(ByVal oAjusteEDIBO As ExtratoEDIBOAjusteEDIBO)
        ' Same gate rule as vouchers: an adjustment arriving before any summary is dropped.
        If Me._icAdicionouResumo Then
            Me._lstResumoDeVendaEDI.LastOrDefault().LstAjusteEDIBO.Add(oAjusteEDIBO)
        End If
    End Sub

    Public Sub AdicionaParcela(ByVal oParcelaEDIBO As ExtratoEDIBOParcelaEDIBO)
        ' Same gate rule: installments go to the current last summary, or nowhere if none has been
        ' appended.
        If Me._icAdicionouResumo Then
            Me._lstResumoDeVendaEDI.LastOrDefault().LstParcelaEDIBO.Add(oParcelaEDIBO)
        End If
    End Sub

    Public Function ExisteMovimentoArquivo() As Boolean
        ' Only summaries count as movement; a file holding nothing but errors or critiques returns
        ' False.
        Return Me._lstResumoDeVendaEDI.Count > 0
    End Function

#End Region

End Class
