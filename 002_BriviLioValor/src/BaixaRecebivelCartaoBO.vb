' Holds a card-receivable settlement's field values, edit mode, synchronisation switch and
' database connection, which the other parts of BaixaRecebivelCartaoBO share. The setters of the
' eleven data fields raise _icFoiAtualizado when the value actually changes; _consultar clears it
' after loading, and FoiAtualizado reports it. NoCheckSum, NoEdicaoObjeto and IcSincronizando are
' plain values that never touch the flag.
Option Explicit On
Option Strict On

Partial Public Class BaixaRecebivelCartaoBO
#Region "Variáveis"

    Private _conexao As System.Data.Common.DbConnection
    ''' <summary>
    ''' Together with _cdPessoaUsuaria, this forms the composite key that every DAL call in this
    ''' class receives.
    ''' </summary>
    Private _cdBaixaRecebivelCartao As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdRecebivelCartao As Int32
    ''' <summary>
    ''' Defaults to DateTime.MinValue, which also stands for a database NULL after _consultar or
    ''' Limpar.
    ''' </summary>
    Private _dtRecebimento As DateTime
    Private _icAtualizar As Boolean
    Private _icSincronizado As Boolean
    Private _noTipoBaixaRecebivelCartao As Int32
    Private _vlAjuste As Decimal
    Private _vlDesconto As Decimal
    Private _vlJurosAntecipacao As Decimal
    Private _vlRecebido As Decimal
    ''' <summary>
    ''' Checksum read by _consultar and compared by _validar against the stored one to detect
    ''' concurrent edits.
    ''' </summary>
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean


    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag shared with _consultar, which resets it to False after loading.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

    ''' <summary>
    ''' Keeps only the connection reference; fields stay at their defaults until _consultar or the
    ''' caller fills them.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


    Public Property CdBaixaRecebivelCartao As Int32
        Get
            Return (_cdBaixaRecebivelCartao)
        End Get
        Set(value As Int32)

            ' Raises the flag only on a real change; assigning the value the field already holds
            ' leaves it untouched.
            If _cdBaixaRecebivelCartao <> value Then
                _cdBaixaRecebivelCartao = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property CdPessoaUsuaria As Int32
        Get
            Return (_cdPessoaUsuaria)
        End Get
        Set(value As Int32)

            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property CdRecebivelCartao As Int32
        Get
            Return (_cdRecebivelCartao)
        End Get
        Set(value As Int32)

            If _cdRecebivelCartao <> value Then
                _cdRecebivelCartao = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property DtRecebimento As DateTime
        Get
            Return (_dtRecebimento)
        End Get
        Set(value As DateTime)

            ' DateTime comparison is to the tick, so two values on the same day at different times
            ' count as a change.
            If _dtRecebimento <> value Then
                _dtRecebimento = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property IcAtualizar As Boolean
        Get
            Return (_icAtualizar)
        End Get
        Set(value As Boolean)

            If _icAtualizar <> value Then
                _icAtualizar = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return (_icSincronizado)
        End Get
        Set(value As Boolean)

            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property NoTipoBaixaRecebivelCartao As Int32
        Get
            Return (_noTipoBaixaRecebivelCartao)
        End Get
        Set(value As Int32)

            If _noTipoBaixaRecebivelCartao <> value Then
                _noTipoBaixaRecebivelCartao = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property VlAjuste As Decimal
        Get
            Return (_vlAjuste)
        End Get
        Set(value As Decimal)

            ' Decimal equality ignores trailing zeros, so changing 10.0 to 10.00 does not raise
            ' the flag.
            If _vlAjuste <> value Then
                _vlAjuste = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property VlDesconto As Decimal
        Get
            Return (_vlDesconto)
        End Get
        Set(value As Decimal)

            If _vlDesconto <> value Then
                _vlDesconto = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property VlJurosAntecipacao As Decimal
        Get
            Return (_vlJurosAntecipacao)
        End Get
        Set(value As Decimal)

            If _vlJurosAntecipacao <> value Then
                _vlJurosAntecipacao = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property VlRecebido As Decimal
        Get
            Return (_vlRecebido)
        End Get
        Set(value As Decimal)

            If _vlRecebido <> value Then
                _vlRecebido = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    ''' <summary>
    ''' Not a data field: it neither raises the flag nor is copied or compared by _clonarObjeto and
    ''' _objetoEIgual.
    ''' </summary>
    Public Property NoCheckSum As Int32
        Get
            Return (_noCheckSum)
        End Get
        Set(value As Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return (_noEdicaoObjeto)
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' When True, _validar returns without any check.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return (_icSincronizando)
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Retorna o BD ativo configurado no objeto
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Limpa as informações do BaixaRecebivelCartao na memória
    ''' </summary>
    Public Sub Limpar()
        Me._cdBaixaRecebivelCartao = 0
        Me._cdPessoaUsuaria = 0
        Me._cdRecebivelCartao = 0
        Me._dtRecebimento = Date.MinValue
        Me._icAtualizar = False
        Me._icSincronizado = False
        Me._noTipoBaixaRecebivelCartao = 0
        Me._vlAjuste = 0
        Me._vlDesconto = 0
        Me._vlJurosAntecipacao = 0
        Me._vlRecebido = 0
        Me._noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Retorna se o objeto foi atualizado em relação ao banco de dados
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Define uma conexão ativa para comunicação com o Bando de dados
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

End Class
