''' <summary>
''' Holds one TEF operation record keyed by NmRede and NoTipoTransacao and persists it through the
''' data layer supplied by FabricaDeDados. The data setters mark the object changed only on a real
''' change, and _consultar resets that mark after loading. _salvar picks insert or update from
''' NoEdicaoObjeto, or by whether the key exists. Both paths run _validar, whose only check compares
''' the stored checksum on an explicit update. An update is sent only if a copy reloaded from the
''' database differs in the fields _objetoEIgual compares.
''' </summary>
Public Class OperacaoTEFBO

    Private _conexao As System.Data.Common.DbConnection
    Private _cdTipoRecebimento As Byte
    Private _icSincronizado As Boolean
    Private _nmRede As String
    Private _noTipoTransacao As Byte
    Private _nmTipoRecebimento As String
    Private _dsCadastroECF As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    Private _icFoiAtualizado As Boolean = False

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdTipoRecebimento() As Byte
        Get
            Return _cdTipoRecebimento
        End Get
        Set(ByVal Value As Byte)
            If _cdTipoRecebimento <> Value Then
                _cdTipoRecebimento = Value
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

    ''' <summary>
    ''' Part of the record key together with NoTipoTransacao; an empty or Nothing value counts as
    ''' unset in _consultar.
    ''' </summary>
    Public Property NmRede() As String
        Get
            Return _nmRede
        End Get
        Set(ByVal Value As String)
            If _nmRede <> Value Then
                _nmRede = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoTransacao() As Byte
        Get
            Return _noTipoTransacao
        End Get
        Set(ByVal Value As Byte)
            If _noTipoTransacao <> Value Then
                _noTipoTransacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmTipoRecebimento() As String
        Get
            Return _nmTipoRecebimento
        End Get
        Set(ByVal Value As String)
            If _nmTipoRecebimento <> Value Then
                _nmTipoRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsCadastroECF() As String
        Get
            Return _dsCadastroECF
        End Get
        Set(ByVal Value As String)
            If _dsCadastroECF <> Value Then
                _dsCadastroECF = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are control fields, and their setters never
    ''' raise the dirty flag.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            _noCheckSum = Value
        End Set
    End Property


    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the backing fields directly, so the dirty flag, edit mode and database reference
    ''' survive the reset.
    ''' </summary>
    Public Sub Limpar()
        _cdTipoRecebimento = Nothing
        _icSincronizado = Nothing
        _nmRede = String.Empty
        _noTipoTransacao = Nothing
        _nmTipoRecebimento = String.Empty
        _dsCadastroECF = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' In VB, NmRede = String.Empty is also true for Nothing, and NoTipoTransacao = Nothing
        ' means 0, so either unset key part stops the lookup.
        If NmRede = String.Empty OrElse NoTipoTransacao = Nothing Then
            Throw New Exception("Erro na consulta da OperacaoTEF, não foi informado o código para pesquisa")
        End If

        Dim dal As IOperacaoTEFDAL = FabricaDeDados.FabricarOperacaoTEFDAL
        Dim reader As Common.DbDataReader = Nothing
        Try
            reader = dal._consultar(_BDados, 0, NmRede, NoTipoTransacao)
            ' Only the first row is used. With no row the fields keep their values, yet the flag
            ' is still cleared below. A null checksum becomes 0.
            If reader.Read Then
                If reader("Cd_TipoRecebimento") IsNot DBNull.Value Then
                    CdTipoRecebimento = CByte(reader("Cd_TipoRecebimento"))
                Else
                    CdTipoRecebimento = Nothing
                End If
                If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CBool(reader("Ic_Sincronizado"))
                Else
                    IcSincronizado = Nothing
                End If
                If reader("Nm_Rede") IsNot DBNull.Value Then
                    NmRede = CStr(reader("Nm_Rede"))
                Else
                    NmRede = String.Empty
                End If
                If reader("No_TipoTransacao") IsNot DBNull.Value Then
                    NoTipoTransacao = CByte(reader("No_TipoTransacao"))
                Else
                    NoTipoTransacao = Nothing
                End If
                If reader("Nm_TipoRecebimento") IsNot DBNull.Value Then
                    NmTipoRecebimento = CStr(reader("Nm_TipoRecebimento"))
                Else
                    NmTipoRecebimento = String.Empty
                End If
                If reader("Ds_CadastroECF") IsNot DBNull.Value Then
                    DsCadastroECF = CStr(reader("Ds_CadastroECF"))
                Else
                    DsCadastroECF = String.Empty
                End If
                If reader("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(reader("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
            End If
            ' The setters above raised the flag while loading, so it is reset to mark the object
            ' as matching the stored row.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' An explicit edit mode decides first. Otherwise the existence of NmRede plus
            ' NoTipoTransacao chooses update or insert, and in that fallback _validar skips the
            ' checksum test.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IOperacaoTEFDAL = FabricaDeDados.FabricarOperacaoTEFDAL
                If dal._existe(BDados, NmRede, NoTipoTransacao) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim dal As IOperacaoTEFDAL = FabricaDeDados.FabricarOperacaoTEFDAL()
            _validar()
            dal._incluir(BDados, Me)
            ' Nothing converts to 0 for the Integer result, so a successful insert returns 0.
            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation precedes the comparison, so a stale checksum fails even if nothing
            ' changed.
            _validar()
            Dim dal As IOperacaoTEFDAL = FabricaDeDados.FabricarOperacaoTEFDAL
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IOperacaoTEFDAL = FabricaDeDados.FabricarOperacaoTEFDAL
            dal._excluir(BDados, NmRede, NoTipoTransacao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone reloads the stored row over its own fields. If no row exists it keeps the
        ' current values, compares equal, and no update is sent.
        Dim OperacaoTEF As OperacaoTEFBO = _clonarObjeto()
        OperacaoTEF._consultar()
        Return Not _objetoEIgual(OperacaoTEF)
    End Function

    Friend Function _clonarObjeto() As OperacaoTEFBO
        ' Copies only CdTipoRecebimento, IcSincronizado, NmRede and NoTipoTransacao.
        ' NmTipoRecebimento and DsCadastroECF are filled on the clone only when _consultar finds a
        ' row.
        Dim OperacaoTEF As New OperacaoTEFBO(_BDados)


        With OperacaoTEF
            .CdTipoRecebimento = CdTipoRecebimento
            .IcSincronizado = IcSincronizado
            .NmRede = NmRede
            .NoTipoTransacao = NoTipoTransacao
        End With

        Return OperacaoTEF

    End Function

    Friend Function _objetoEIgual(ByVal OperacaoTEFBO As OperacaoTEFBO) As Boolean
        With OperacaoTEFBO
            ' Compares the same four fields. An edit limited to NmTipoRecebimento or DsCadastroECF
            ' therefore compares equal, and _alterar sends no update.
            If .CdTipoRecebimento <> CdTipoRecebimento Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmRede <> NmRede Then Return False
            If .NoTipoTransacao <> NoTipoTransacao Then Return False
        End With
        Return True
    End Function


#Region "IMPLEMENTAÇÂO DA REGRA DE NEGÓCIO"

    Private Function _consultarIdentificadorOperacaoTEF(ByRef dal As IOperacaoTEFDAL) As Integer
        _consultarIdentificadorOperacaoTEF = dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim dal As IOperacaoTEFDAL = FabricaDeDados.FabricarOperacaoTEFDAL
        Dim Erros As New List(Of ExceptionValidacaoVO)
        Dim _existeErro As Boolean = False


        ' While synchronizing, the checksum test is skipped entirely.
        If IcSincronizando Then Return

        'verifica se o objeto está desatualizado 
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' The checksum stored now must match the one loaded with the object; a difference
            ' means the record changed after it was read.
            Dim NoCheckSumAtual As Integer = dal._obterNoCheckSum(BDados, NmRede, NoTipoTransacao)
            If NoCheckSumAtual <> NoCheckSum Then
                Erros.Add(New ExceptionValidacaoVO("CdOperacaoTEF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _existeErro = True
            End If
        End If

        ' There are no required-field checks here, so validation can fail only on the checksum.
        If _existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", NoTipoTransacao.ToString), Nothing, Erros)
        End If

    End Sub

#End Region

End Class
