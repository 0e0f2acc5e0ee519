' Holds the fields of one adjustment record in a serializable object that tracks changes. Each
' property reads its private field directly. Each setter stores a value only when it differs from
' the current one, and then turns on the shared _icFoiAtualizado flag. IcFoiAtualizado exposes
' that flag read-only, so code that loads an instance and then edits it can ask whether any edit
' actually altered a field. No setter validates its input, and the only required order is creating
' the instance before using it.
#Region " Option(s) "

Option Explicit On
Option Strict On

#End Region

#Region " Import(s) "

Imports System

#End Region

''' <summary>
''' One adjustment record belonging to a summary. The constructor sets nothing, so strings start as
''' Nothing, dates as Date.MinValue and numbers as 0.
''' </summary>
<Serializable()> _
Public Class ExtratoEDIBOAjusteEDIBO
#Region " Atributo(s) "

#Region " Membro(s) de Instância "

    ''' <summary>
    ''' True after any setter stores a different value, and never reset here. Assigning the current
    ''' value, including a default, leaves it False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    ''' <summary>
    ''' Every numeric field starts at 0, so a record whose identifiers were never filled looks the
    ''' same as one assigned 0. On a fresh instance, assigning 0 through a setter is also treated as
    ''' no change.
    ''' </summary>
    Private _idAdministradoraCartao As Int32
    Private _idAjusteEDI As Int32
    Private _idArquivoEDI As Int32
    Private _idResumoDeVenda As Int32
    Private _idTipoAjusteEDI As Int32
    Private _noEstabelecimento As Int32
    ''' <summary>
    ''' The string fields are compared by value in their setters, so assigning an equal string held
    ''' in another object does not count as a change.
    ''' </summary>
    Private _dsComprovanteVendaOriginal As String
    Private _dsNumeroCartao As String
    Private _dsNumeroDocumento As String
    Private _dsTerminal As String
    Private _dtPagamentoOriginal As Date
    Private _dtSolicitacaoCancelamento As Date
    Private _dtTransacaoOriginal As Date
    Private _noResumoDeVendaOriginal As Int32
    Private _noTipoAjusteEDI As Int32
    Private _vlAjusteEDI As Decimal

#End Region

#End Region

#Region " Construtor(es) "

    ''' <summary>
    ''' Runs only the Object constructor, so a new instance reports IcFoiAtualizado as False until a
    ''' setter stores a differing value.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub

#End Region


#Region " Propriedade(s) "
#Region " Membro(s) de Instância "

    ''' <summary>
    ''' The class is marked Serializable, so binary serialization carries this private flag along
    ''' with the other fields, and a deserialized copy reports the same state as the original.
    ''' </summary>
    Public ReadOnly Property IcFoiAtualizado() As Boolean
        Get
            Return _icFoiAtualizado
        End Get
    End Property

    Public Property IdAdministradoraCartao() As Int32
        Get
            Return _idAdministradoraCartao
        End Get
        Set(ByVal value As Int32)
            ' The setter compares before it assigns. If IdAdministradoraCartao is 0 and 5 is
            ' assigned, 5 is stored and the flag becomes True. Assigning 5 again stores nothing,
            ' and the flag stays True. Every setter below follows this pattern.
            If _idAdministradoraCartao <> value Then
                _idAdministradoraCartao = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property IdAjusteEDI() As Int32
        Get
            Return _idAjusteEDI
        End Get
        Set(ByVal value As Int32)
            ' There is no uniqueness or sign check, so a negative or repeated identifier is stored
            ' like any other value.
            If _idAjusteEDI <> value Then
                _idAjusteEDI = value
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

    ''' <summary>
    ''' Int32, while the summary's IdResumoDeVenda is Int64. Filling this from the summary needs an
    ''' explicit narrowing conversion, which overflows above Int32.MaxValue.
    ''' </summary>
    Public Property IdResumoDeVenda() As Int32
        Get
            Return _idResumoDeVenda
        End Get
        Set(ByVal value As Int32)
            If _idResumoDeVenda <> value Then
                _idResumoDeVenda = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property IdTipoAjusteEDI() As Int32
        Get
            Return _idTipoAjusteEDI
        End Get
        Set(ByVal value As Int32)
            If _idTipoAjusteEDI <> value Then
                _idTipoAjusteEDI = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property NoEstabelecimento() As Int32
        Get
            Return _noEstabelecimento
        End Get
        Set(ByVal value As Int32)
            If _noEstabelecimento <> value Then
                _noEstabelecimento = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DsComprovanteVendaOriginal() As String
        Get
            Return _dsComprovanteVendaOriginal
        End Get
        Set(ByVal value As String)
            ' Nothing and "" compare equal in VB, so switching between them is not seen as a
            ' change. All four String setters here behave this way.
            If _dsComprovanteVendaOriginal <> value Then
                _dsComprovanteVendaOriginal = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DsNumeroCartao() As String
        Get
            Return _dsNumeroCartao
        End Get
        Set(ByVal value As String)
            ' The card number is stored exactly as given, without trimming, masking or a length
            ' check, so any formatting must happen before assignment.
            If _dsNumeroCartao <> value Then
                _dsNumeroCartao = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DsNumeroDocumento() As String
        Get
            Return _dsNumeroDocumento
        End Get
        Set(ByVal value As String)
            If _dsNumeroDocumento <> value Then
                _dsNumeroDocumento = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DsTerminal() As String
        Get
            Return _dsTerminal
        End Get
        Set(ByVal value As String)
            If _dsTerminal <> value Then
                _dsTerminal = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DtPagamentoOriginal() As Date
        Get
            Return _dtPagamentoOriginal
        End Get
        Set(ByVal value As Date)
            ' DateTime equality compares ticks and ignores Kind. Assigning the same instant with a
            ' different Kind counts as no change, and the stored value keeps its earlier Kind.
            If _dtPagamentoOriginal <> value Then
                _dtPagamentoOriginal = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DtSolicitacaoCancelamento() As Date
        Get
            Return _dtSolicitacaoCancelamento
        End Get
        Set(ByVal value As Date)
            ' A date left at its Date.MinValue default cannot be told apart from one explicitly
            ' set to that value. Dates compare including time of day.
            If _dtSolicitacaoCancelamento <> value Then
                _dtSolicitacaoCancelamento = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DtTransacaoOriginal() As Date
        Get
            Return _dtTransacaoOriginal
        End Get
        Set(ByVal value As Date)
            If _dtTransacaoOriginal <> value Then
                _dtTransacaoOriginal = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property NoResumoDeVendaOriginal() As Int32
        Get
            Return _noResumoDeVendaOriginal
        End Get
        Set(ByVal value As Int32)
            ' This original number is stored independently of IdResumoDeVenda. Nothing here keeps
            ' the two consistent with each other.
            If _noResumoDeVendaOriginal <> value Then
                _noResumoDeVendaOriginal = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property NoTipoAjusteEDI() As Int32
        Get
            Return _noTipoAjusteEDI
        End Get
        Set(ByVal value As Int32)
            If _noTipoAjusteEDI <> value Then
                _noTipoAjusteEDI = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no sign or range check.
    ''' </summary>
    Public Property VlAjusteEDI() As Decimal
        Get
            Return _vlAjusteEDI
        End Get
        Set(ByVal value As Decimal)
            ' Decimal equality ignores scale. With 1.0 stored, assigning 1.00 is no change, so the
            ' field keeps 1.0 with its single decimal place, and the flag is not set.
            If _vlAjusteEDI <> value Then
                _vlAjusteEDI = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

#End Region
#End Region

End Class
