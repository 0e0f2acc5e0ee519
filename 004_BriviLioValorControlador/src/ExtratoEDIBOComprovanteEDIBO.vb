' Carries one sale voucher taken from an EDI file: card, authorization, terminal, dates, amounts
' and the identifiers that tie it to its file and summary. Every setter compares the incoming
' value with the stored one and, only on a difference, stores it and raises the change flag
' exposed through IcFoiAtualizado. Instances end up in a summary's voucher list, and being
' serializable lets them travel with that summary when it is serialized or cloned.
#Region " Option(s) "

Option Explicit On
Option Strict On

#End Region

#Region " Import(s) "

Imports System
#End Region

''' <summary>
''' The attribute is needed because serializing a summary also serializes its voucher list; without
''' it the runtime serializer throws on the first voucher.
''' </summary>
<Serializable()> _
Public Class ExtratoEDIBOComprovanteEDIBO
#Region " Atributo(s) "

#Region " Membro(s) de Instância "

    ''' <summary>
    ''' Change flag: False from construction, raised by any setter that stores a different value,
    ''' and never lowered by this class.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _dsAutorizacao As String
    Private _dsComprovanteVenda As String
    Private _dsNumeroCartao As String
    Private _dsTerminal As String
    Private _dtComprovanteVenda As Date
    Private _dtCredito As Date
    Private _idAdministradoraCartao As Int32
    Private _idArquivoEDI As Int32
    Private _idComprovanteVenda As Int32
    Private _idMotivoRejeicao As Int32
    Private _idResumoDeVenda As Int32
    Private _idTipoCaptura As Int32
    Private _noEstabelecimento As Int32
    Private _vlComprovanteVenda As Decimal
    Private _vlDesconto As Decimal
    Private _vlLiquido As Decimal
    Private _icGeradoDaVenda As Boolean
#End Region

#End Region

#Region " Construtor(es) "

    ''' <summary>
    ''' The constructor sets nothing, so a new voucher starts with strings at Nothing, numbers at 0,
    ''' dates at 1/1/0001 and both flags False.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Propriedade(s) "

#Region " Membro(s) de Instância "

    ''' <summary>
    ''' True once any setter has stored a value different from the one already held.
    ''' </summary>
    Public ReadOnly Property IcFoiAtualizado() As Boolean
        Get
            Return _icFoiAtualizado
        End Get
    End Property

    Public Property DsAutorizacao() As String
        Get
            Return _dsAutorizacao
        End Get
        Set(ByVal value As String)
            ' VB treats Nothing and "" as equal here, so assigning "" to a fresh voucher is
            ' ignored and the flag stays False; assigning "A1B2" stores it and raises the flag.
            If _dsAutorizacao <> value Then
                _dsAutorizacao = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DsComprovanteVenda() As String
        Get
            Return _dsComprovanteVenda
        End Get
        Set(ByVal value As String)
            If _dsComprovanteVenda <> value Then
                _dsComprovanteVenda = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DsNumeroCartao() As String
        Get
            Return _dsNumeroCartao
        End Get
        Set(ByVal value As String)
            If _dsNumeroCartao <> value Then
                _dsNumeroCartao = value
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

    Public Property DtComprovanteVenda() As Date
        Get
            Return _dtComprovanteVenda
        End Get
        Set(ByVal value As Date)
            ' Date equality compares the full instant: with 03/10 00:00 stored, assigning 03/10
            ' 14:30 counts as a change and raises the flag.
            If _dtComprovanteVenda <> value Then
                _dtComprovanteVenda = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DtCredito() As Date
        Get
            Return _dtCredito
        End Get
        Set(ByVal value As Date)
            If _dtCredito <> value Then
                _dtCredito = value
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

    Public Property IdComprovanteVenda() As Int32
        Get
            Return _idComprovanteVenda
        End Get
        Set(ByVal value As Int32)
            ' A fresh voucher already holds 0, so assigning 0 is not a change; assigning 1234 is.
            If _idComprovanteVenda <> value Then
                _idComprovanteVenda = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property IdMotivoRejeicao() As Int32
        Get
            Return _idMotivoRejeicao
        End Get
        Set(ByVal value As Int32)
            If _idMotivoRejeicao <> value Then
                _idMotivoRejeicao = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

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

    Public Property IdTipoCaptura() As Int32
        Get
            Return _idTipoCaptura
        End Get
        Set(ByVal value As Int32)
            If _idTipoCaptura <> value Then
                _idTipoCaptura = value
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

    Public Property VlComprovanteVenda() As Decimal
        Get
            Return _vlComprovanteVenda
        End Get
        Set(ByVal value As Decimal)
            ' Decimal comparison ignores trailing zeros: with 10.0 stored, assigning 10.00 is
            ' treated as equal, so the old value stays and no flag is raised.
            If _vlComprovanteVenda <> value Then
                _vlComprovanteVenda = value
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

    Public Property IcGeradoDaVenda() As Boolean
        Get
            Return _icGeradoDaVenda
        End Get
        Set(ByVal value As Boolean)
            ' Starts False, so assigning False to a fresh voucher leaves IcFoiAtualizado False;
            ' only assigning True counts as a change.
            If _icGeradoDaVenda <> value Then
                _icGeradoDaVenda = value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

#End Region

#End Region

End Class
