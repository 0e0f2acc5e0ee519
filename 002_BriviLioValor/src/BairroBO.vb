' Holds the neighbourhood's field values, edit mode and database connection, which the other parts
' of BairroBO share. The data setters raise a changed flag that _consultar clears after loading,
' and FoiAtualizado reports that flag.
Option Explicit On
Option Strict On

Partial Public Class BairroBO
#Region "Variáveis"

    Private _cdBairro As Int32
    Private _cdCidade As Int32
    Private _icSincronizado As Boolean
    Private _nmBairro As String
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean


    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag. It is set by the CdBairro, CdCidade, IcSincronizado and NmBairro setters and
    ''' cleared by _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Int32

#End Region

    ''' <summary>
    ''' Only stores the reference; nothing is loaded until _consultar runs.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


    Public Property CdBairro As Int32
        Get
            Return (_cdBairro)
        End Get
        Set(value As Int32)

            ' The flag is raised only on a real change: assigning 5 when CdBairro already holds 5
            ' leaves it as it was.
            If _cdBairro <> value Then
                _cdBairro = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property CdCidade As Int32
        Get
            Return (_cdCidade)
        End Get
        Set(value As Int32)

            If _cdCidade <> value Then
                _cdCidade = value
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

    Public Property NmBairro As String
        Get
            Return (_nmBairro)
        End Get
        Set(value As String)

            ' VB string comparison treats Nothing and String.Empty as equal, so switching between
            ' them does not raise the flag.
            If _nmBairro <> value Then
                _nmBairro = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are control values and never raise the
    ''' changed flag.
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
    ''' Limpa as informações do Bairro na memória
    ''' </summary>
    Public Sub Limpar()
        Me._cdBairro = 0
        Me._cdCidade = 0
        Me._icSincronizado = False
        Me._nmBairro = String.Empty
        Me._NmCidade = String.Empty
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
