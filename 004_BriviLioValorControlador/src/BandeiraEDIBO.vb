' Holds an IdBandeira and NmBandeira pair and reads, inserts, updates or deletes it through an
' IBandeiraEDIDAL obtained from FabricaDeDados. Tracked setters raise _icFoiAtualizado, which
' _consultar resets after loading. No DAL call here passes IdBandeira: _consultar, _existe and
' _excluir receive only BDados and fixed arguments, while _incluir and _alterar receive this
' object. _salvar picks insert or update from NoEdicaoObjeto or from _existe. _alterar writes only
' when a reloaded clone differs in IdBandeira or NmBandeira.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class BandeiraEDIBO

#Region "Declaração de variáveis internas"
    Private _conexao As DbConnection
    Private _idBandeira As System.Int32
    Private _nmBandeira As System.String
    Private _noCheckSum As System.Int32
    Private _noEdicaoObjeto As TipoEdicao
#End Region

#Region "Criação de atributos"
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so a new object starts with no recorded changes.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
#End Region

#Region "Construtor"
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"

    Public Property IdBandeira() As System.Int32
        Get
            Return _idBandeira
        End Get
        Set(value As System.Int32)
            If _idBandeira <> value Then
                _idBandeira = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmBandeira() As System.String
        Get
            Return _nmBandeira
        End Get
        Set(value As System.String)
            ' Nothing and an empty string compare equal here, so swapping one for the other does
            ' not raise the change flag.
            If _nmBandeira <> value Then
                _nmBandeira = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from No_CheckSum in _consultar; the setter does not raise the change flag.
    ''' </summary>
    Public Property NoCheckSum() As System.Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As System.Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Sets the fields directly, so the change flag is left untouched.
    ''' </summary>
    Public Sub Limpar()
        _idBandeira = Nothing
        _nmBandeira = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' No identifier is sent: the DAL gets Nothing and an empty string, and only the first returned
    ''' row is loaded. A null checksum becomes 0.
    ''' </summary>
    Friend Sub _consultar()

        Dim BandeiraEDIDAL As IBandeiraEDIDAL = FabricaDeDados.FabricarBandeiraEDIDAL
        Dim dr As DbDataReader = Nothing

        Try

            dr = BandeiraEDIDAL._consultar(BDados, Nothing, "")

            If dr.Read Then
                If Not dr("IdBandeira") Is DBNull.Value Then IdBandeira = CType(dr("IdBandeira"), System.Int32) Else IdBandeira = Nothing
                If Not dr("NmBandeira") Is DBNull.Value Then NmBandeira = CType(dr("NmBandeira"), System.String) Else NmBandeira = String.Empty
                If Not dr("No_CheckSum") Is DBNull.Value Then NoCheckSum = CType(dr("No_CheckSum"), System.Int32) Else NoCheckSum = 0
            End If
            ' Reset after loading so that the setter calls above do not count as changes.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

    End Sub

    Friend Sub _salvar()

        Try

            ' Any mode other than Incluindo or Alterando asks _existe, which receives only BDados,
            ' to choose between update and insert.
            If NoEdicaoObjeto = TipoEdicao.Incluindo Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterando Then
                _alterar()
            Else
                Dim BandeiraEDIDAL As IBandeiraEDIDAL = FabricaDeDados.FabricarBandeiraEDIDAL
                If BandeiraEDIDAL._existe(BDados) Then _alterar() Else _incluir()
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns _retorno, which is not assigned in this method, so the result is 0.
    ''' </summary>
    Friend Function _incluir() As System.Int32

        Dim _retorno As System.Int32

        Try
            'Cria instâncias necessárias
            Dim BandeiraEDIDAL As IBandeiraEDIDAL = FabricaDeDados.FabricarBandeiraEDIDAL

            'Executa funções de validação, caso hajam pendências de validação será disparado uma exceção
            _validar()

            BandeiraEDIDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

        Return _retorno

    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object, and the value returned is Nothing.
    ''' Validation runs first, and the DAL update happens only when the reloaded clone differs.
    ''' </summary>
    Friend Function _alterar()
        Try

            _validar()
            Dim BandeiraEDIDAL As IBandeiraEDIDAL = FabricaDeDados.FabricarBandeiraEDIDAL

            If _registroFoiAlterado() Then
                BandeiraEDIDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return Nothing

    End Function

    Friend Sub _excluir()
        Try
            Dim BandeiraEDIDAL As IBandeiraEDIDAL = FabricaDeDados.FabricarBandeiraEDIDAL
            ' The delete call receives only BDados.
            BandeiraEDIDAL._excluir(BDados)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Métodos Internos"
    ''' <summary>
    ''' The clone's _consultar does not use IdBandeira, so the comparison is against whatever row
    ''' the DAL returns first.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim BandeiraEDITMP As BandeiraEDIBO = _clonarObjeto()
        BandeiraEDITMP._consultar()
        Return Not _objetoEIgual(BandeiraEDITMP)
    End Function

    ''' <summary>
    ''' Copies the two fields that _objetoEIgual compares.
    ''' </summary>
    Friend Function _clonarObjeto() As BandeiraEDIBO
        Dim BandeiraEDIBO As New BandeiraEDIBO(BDados)
        With BandeiraEDIBO
            .IdBandeira = IdBandeira
            .NmBandeira = NmBandeira
        End With
        Return BandeiraEDIBO
    End Function

    Friend Function _objetoEIgual(ByVal BandeiraEDIBO As BandeiraEDIBO) As Boolean
        With BandeiraEDIBO
            If .IdBandeira <> IdBandeira Then Return False
            If .NmBandeira <> NmBandeira Then Return False
        End With
        Return True
    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Returns the DAL's identifier for the current BancoDeDados.
    ''' </summary>
    Private Function _consultarIdentificadorBandeiraEDI(ByRef dal As IBandeiraEDIDAL) As System.Int32

        Return dal._consultarIdentificador(BDados)

    End Function

    ''' <summary>
    ''' No checks run here, so icOcorreuErro stays False and the method returns without throwing.
    ''' </summary>
    Private Sub _validar()
        Dim lsErroNegocio As New List(Of ExceptionValidacaoVO)
        Dim icOcorreuErro As Boolean = False

        If icOcorreuErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdBandeira.ToString), Nothing, lsErroNegocio)
        End If
    End Sub

#End Region
End Class
