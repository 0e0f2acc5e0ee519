''' <summary>
''' Serializable record of ten values (four Int32 ids, two Int32 numbers, a date and three Decimal
''' amounts) that tracks whether any of them changed. Each setter compares the incoming value with
''' the stored one. Only when they differ does it store the value and set the private flag exposed
''' read-only as IcFoiAtualizado. No member resets the flag, so once raised it stays True for the
''' object's lifetime.
''' </summary>
<Serializable()> _
Public Class ExtratoEDIBOParcelaEDIBO
#Region "Atributos"
    ''' <summary>
    ''' Starts False. The setters below raise it, and nothing in this class clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _dtCreditoParcela As DateTime
    Private _idAdministradoraCartao As Int32
    Private _idArquivoEDI As Int32
    Private _idComprovanteVenda As Int32
    Private _idResumoDeVenda As Int32
    ''' <summary>
    ''' Int32 here, while the TEF record classes store NoEstabelecimento as Int64.
    ''' </summary>
    Private _noEstabelecimento As Int32
    Private _noParcela As Int32
    Private _vlDesconto As Decimal
    Private _vlLiquido As Decimal
    Private _vlParcela As Decimal
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Read-only, so outside code cannot clear it. It only reports whether some setter has stored a
    ''' different value.
    ''' </summary>
    Public ReadOnly Property IcFoiAtualizado() As Boolean
        Get
            Return _icFoiAtualizado
        End Get
    End Property

    Public Property DtCreditoParcela() As DateTime
        Get
            Return _dtCreditoParcela
        End Get
        Set(ByVal value As DateTime)
            ' Worked example: on a new object _dtCreditoParcela is DateTime.MinValue. Assigning
            ' MinValue leaves the flag False, while assigning any other date stores it and sets
            ' the flag to True.
            If _dtCreditoParcela <> value Then
                _dtCreditoParcela = value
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
            If _idComprovanteVenda <> value Then
                _idComprovanteVenda = value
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

    Public Property NoParcela() As Int32
        Get
            Return _noParcela
        End Get
        Set(ByVal value As Int32)
            ' Example: the field starts at 0, so NoParcela = 0 is ignored and the flag stays
            ' False. NoParcela = 3 stores 3 and raises the flag, and a second NoParcela = 3
            ' changes nothing.
            If _noParcela <> value Then
                _noParcela = value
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

    Public Property VlParcela() As Decimal
        Get
            Return _vlParcela
        End Get
        Set(ByVal value As Decimal)
            ' Decimal equality ignores scale, so replacing 10.5 with 10.50 counts as no change and
            ' does not raise the flag.
            If _vlParcela <> value Then
                _vlParcela = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

End Class
