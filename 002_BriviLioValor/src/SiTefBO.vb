' Business object for one SiTef record, identified by the key CdPessoaUsuaria, DsTipoOperacao and
' NoIdentificacao, which hands all database work to an ISiTefDAL obtained from FabricaDeDados and
' passes it the BancoDeDados held here. _consultar fills the properties from the stored row, and
' _salvar routes to _incluir or _alterar by NoEdicaoObjeto, or by asking the DAL whether the key
' exists. Before writing, _validar rejects an Alteracao whose NoCheckSum no longer matches the
' stored one. _alterar then writes only when a freshly read copy differs from this object. A
' caller editing a record should therefore load it with _consultar first, so NoCheckSum holds the
' current stored value.
Imports BriviLio.Valor.Comum

Public Class SiTefBO

#Region " Atributos "

    Private _conexao As System.Data.Common.DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _dsStatus As String
    Private _dsTipoOperacao As String
    Private _dtPreDatado As DateTime
    Private _dtTransacao As DateTime
    Private _hrTransacaoHost As DateTime
    Private _hrTransacaoLocal As DateTime
    Private _icSincronizado As Boolean
    Private _nmRede As String
    Private _noAtualizacao As Integer
    Private _noAutorizacao As Integer
    Private _noBDFezAtualizacao As Integer
    Private _noIdentificacao As Integer
    Private _noLote As Integer
    Private _noRecebimento As Integer
    Private _noTipoParcelamento As Byte
    Private _noTipoTransacao As Byte
    Private _noTransacao As String
    Private _qtParcelas As Byte
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the branch in _salvar and decides whether _validar runs the checksum comparison,
    ''' which happens only for Alteracao.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and the checksum comparison is skipped entirely.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag set by the tracked property setters only when a value really changes and cleared
    ''' at the end of _consultar; Limpar assigns backing fields directly, so it neither sets nor
    ''' clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Only the database handle is stored; every other field keeps its type default, so
    ''' NoBDFezAtualizacao starts at 0 rather than the -1 that Limpar and a NULL column give.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' This setter and every other setter down to QtParcelas assign and mark the object dirty only
    ''' when the value differs, so writing 5 over an existing 5 leaves FoiAtualizado unchanged.
    ''' </summary>
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsStatus As String
        Get
            Return _dsStatus
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so replacing
            ' Nothing with "" does not mark the object dirty.
            If _dsStatus <> value Then
                _dsStatus = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoOperacao As String
        Get
            Return _dsTipoOperacao
        End Get
        Set(value As String)
            If _dsTipoOperacao <> value Then
                _dsTipoOperacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtPreDatado As DateTime
        Get
            Return _dtPreDatado
        End Get
        Set(value As DateTime)
            If _dtPreDatado <> value Then
                _dtPreDatado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtTransacao As DateTime
        Get
            Return _dtTransacao
        End Get
        Set(value As DateTime)
            If _dtTransacao <> value Then
                _dtTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrTransacaoHost As DateTime
        Get
            Return _hrTransacaoHost
        End Get
        Set(value As DateTime)
            If _hrTransacaoHost <> value Then
                _hrTransacaoHost = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrTransacaoLocal As DateTime
        Get
            Return _hrTransacaoLocal
        End Get
        Set(value As DateTime)
            If _hrTransacaoLocal <> value Then
                _hrTransacaoLocal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmRede As String
        Get
            Return _nmRede
        End Get
        Set(value As String)
            If _nmRede <> value Then
                _nmRede = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAtualizacao As Integer
        Get
            Return _noAtualizacao
        End Get
        Set(value As Integer)
            If _noAtualizacao <> value Then
                _noAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAutorizacao As Integer
        Get
            Return _noAutorizacao
        End Get
        Set(value As Integer)
            If _noAutorizacao <> value Then
                _noAutorizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBDFezAtualizacao As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(value As Integer)
            If _noBDFezAtualizacao <> value Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoIdentificacao As Integer
        Get
            Return _noIdentificacao
        End Get
        Set(value As Integer)
            If _noIdentificacao <> value Then
                _noIdentificacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLote As Integer
        Get
            Return _noLote
        End Get
        Set(value As Integer)
            If _noLote <> value Then
                _noLote = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoRecebimento As Integer
        Get
            Return _noRecebimento
        End Get
        Set(value As Integer)
            If _noRecebimento <> value Then
                _noRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoParcelamento As Byte
        Get
            Return _noTipoParcelamento
        End Get
        Set(value As Byte)
            If _noTipoParcelamento <> value Then
                _noTipoParcelamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoTransacao As Byte
        Get
            Return _noTipoTransacao
        End Get
        Set(value As Byte)
            If _noTipoTransacao <> value Then
                _noTipoTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTransacao As String
        Get
            Return _noTransacao
        End Get
        Set(value As String)
            If _noTransacao <> value Then
                _noTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtParcelas As Byte
        Get
            Return _qtParcelas
        End Get
        Set(value As Byte)
            If _qtParcelas <> value Then
                _qtParcelas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Not dirty-tracked; it holds the checksum loaded by _consultar, which _validar compares with
    ''' the database value before an Alteracao.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Not dirty-tracked, so changing the edit mode never makes FoiAtualizado return True.
    ''' </summary>
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region " Métodos Públicos "

    ''' <summary>
    ''' Resets the data fields to the same defaults _consultar uses for NULL columns, including -1
    ''' for NoBDFezAtualizacao; NoEdicaoObjeto, IcSincronizando and BDados are left as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _dsStatus = String.Empty
        _dsTipoOperacao = String.Empty
        _dtPreDatado = DateTime.MinValue
        _dtTransacao = DateTime.MinValue
        _hrTransacaoHost = DateTime.MinValue
        _hrTransacaoLocal = DateTime.MinValue
        _icSincronizado = False
        _nmRede = String.Empty
        _noAtualizacao = 0
        _noAutorizacao = 0
        _noBDFezAtualizacao = -1
        _noIdentificacao = 0
        _noLote = 0
        _noRecebimento = 0
        _noTipoParcelamento = 0
        _noTipoTransacao = 0
        _noTransacao = String.Empty
        _qtParcelas = 0
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return (_icFoiAtualizado)
    End Function

    ''' <summary>
    ''' Replaces the handle that every later DAL call in this object uses; the ByRef argument is
    ''' only read, never reassigned.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Métodos Internos "

    Friend Sub _consultar()
        ' All three key parts must be set before the lookup; a DsTipoOperacao of Nothing also
        ' counts as empty under VB string comparison and throws here.
        If CdPessoaUsuaria = 0 OrElse DsTipoOperacao = String.Empty OrElse NoIdentificacao = 0 Then
            Throw New Exception("Erro na consulta da SiTef, não foi informado o código para pesquisa")
        End If

        Dim dal As ISiTefDAL = FabricaDeDados.FabricarSiTefDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try
            ' Only the first row is read; if there is none, the properties keep their current
            ' values.
            dr = dal._consultar(BDados, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)
            If dr.Read() Then
                ' Each column follows the same rule: a DBNull becomes the default that Limpar
                ' uses, otherwise the value is converted and assigned through the property setter,
                ' which marks the object dirty until the flag is cleared below.
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = 0
                End If
                If dr("Ds_Status") IsNot DBNull.Value Then
                    DsStatus = CStr(dr("Ds_Status"))
                Else
                    DsStatus = String.Empty
                End If
                If dr("Ds_TipoOperacao") IsNot DBNull.Value Then
                    DsTipoOperacao = CStr(dr("Ds_TipoOperacao"))
                Else
                    DsTipoOperacao = String.Empty
                End If
                If dr("Dt_PreDatado") IsNot DBNull.Value Then
                    DtPreDatado = CDate(dr("Dt_PreDatado"))
                Else
                    DtPreDatado = DateTime.MinValue
                End If
                If dr("Dt_Transacao") IsNot DBNull.Value Then
                    DtTransacao = CDate(dr("Dt_Transacao"))
                Else
                    DtTransacao = DateTime.MinValue
                End If
                If dr("Hr_TransacaoHost") IsNot DBNull.Value Then
                    HrTransacaoHost = CDate(dr("Hr_TransacaoHost"))
                Else
                    HrTransacaoHost = DateTime.MinValue
                End If
                If dr("Hr_TransacaoLocal") IsNot DBNull.Value Then
                    HrTransacaoLocal = CDate(dr("Hr_TransacaoLocal"))
                Else
                    HrTransacaoLocal = DateTime.MinValue
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    IcSincronizado = False
                End If
                If dr("Nm_Rede") IsNot DBNull.Value Then
                    NmRede = CStr(dr("Nm_Rede"))
                Else
                    NmRede = String.Empty
                End If
                If dr("No_Atualizacao") IsNot DBNull.Value Then
                    NoAtualizacao = CInt(dr("No_Atualizacao"))
                Else
                    NoAtualizacao = 0
                End If
                If dr("No_Autorizacao") IsNot DBNull.Value Then
                    NoAutorizacao = CInt(dr("No_Autorizacao"))
                Else
                    NoAutorizacao = 0
                End If
                If dr("No_BDFezAtualizacao") IsNot DBNull.Value Then
                    NoBDFezAtualizacao = CInt(dr("No_BDFezAtualizacao"))
                Else
                    ' -1 rather than 0 marks a NULL value here, matching Limpar.
                    NoBDFezAtualizacao = -1
                End If
                If dr("No_Identificacao") IsNot DBNull.Value Then
                    NoIdentificacao = CInt(dr("No_Identificacao"))
                Else
                    NoIdentificacao = 0
                End If
                If dr("No_Lote") IsNot DBNull.Value Then
                    NoLote = CInt(dr("No_Lote"))
                Else
                    NoLote = 0
                End If
                If dr("No_Recebimento") IsNot DBNull.Value Then
                    NoRecebimento = CInt(dr("No_Recebimento"))
                Else
                    NoRecebimento = 0
                End If
                If dr("No_TipoParcelamento") IsNot DBNull.Value Then
                    ' CByte raises OverflowException for a stored value outside 0 to 255, and that
                    ' exception propagates to the caller.
                    NoTipoParcelamento = CByte(dr("No_TipoParcelamento"))
                Else
                    NoTipoParcelamento = 0
                End If
                If dr("No_TipoTransacao") IsNot DBNull.Value Then
                    NoTipoTransacao = CByte(dr("No_TipoTransacao"))
                Else
                    NoTipoTransacao = 0
                End If
                If dr("No_Transacao") IsNot DBNull.Value Then
                    NoTransacao = CStr(dr("No_Transacao"))
                Else
                    NoTransacao = String.Empty
                End If
                If dr("Qt_Parcelas") IsNot DBNull.Value Then
                    QtParcelas = CByte(dr("Qt_Parcelas"))
                Else
                    QtParcelas = 0
                End If
                ' This loaded value is the reference that _validar later compares with the
                ' database before an Alteracao is allowed.
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Cleared after loading so a freshly read object reports no changes; this also runs
            ' when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the load succeeds, finds no row or throws.
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Inclusao always inserts and Alteracao always updates; any other edit mode performs
            ' an upsert by checking whether the key already exists.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                Dim dal As ISiTefDAL = FabricaDeDados.FabricarSiTefDAL()
                If dal._existe(BDados, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' With Inclusao the checksum check in _validar does not apply, so the whole object goes to the
    ''' DAL insert as it stands.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As ISiTefDAL = FabricaDeDados.FabricarSiTefDAL()
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation comes first, so an Alteracao with a stale NoCheckSum throws before any comparison
    ''' or write.
    ''' </summary>
    Friend Function _alterar() As Object
        Try
            _validar()
            Dim dal As ISiTefDAL = FabricaDeDados.FabricarSiTefDAL()
            ' Costs an extra database read, but skips the update when the stored row already
            ' matches this object.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by key alone, with no validation or checksum comparison.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As ISiTefDAL = FabricaDeDados.FabricarSiTefDAL()
            dal._excluir(BDados, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Works on a clone so this object's values survive: the clone carries the same key, _consultar
    ''' overwrites it with the stored row, and the two are compared. If no row exists the clone
    ''' keeps this object's values, compares equal, and False is returned, so _alterar writes
    ''' nothing. A key part left empty makes _consultar throw.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoBanco As SiTefBO = _clonarObjeto()
        objetoBanco._consultar()
        Return Not _objetoEIgual(objetoBanco)
    End Function

    ''' <summary>
    ''' Copies every dirty-tracked property but not NoCheckSum, NoEdicaoObjeto or IcSincronizando.
    ''' The clone shares this object's BancoDeDados instance rather than opening its own.
    ''' </summary>
    Friend Function _clonarObjeto() As SiTefBO
        Dim objeto As SiTefBO
        objeto = New SiTefBO(BDados)
        With objeto
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsStatus = DsStatus
            .DsTipoOperacao = DsTipoOperacao
            .DtPreDatado = DtPreDatado
            .DtTransacao = DtTransacao
            .HrTransacaoHost = HrTransacaoHost
            .HrTransacaoLocal = HrTransacaoLocal
            .IcSincronizado = IcSincronizado
            .NmRede = NmRede
            .NoAtualizacao = NoAtualizacao
            .NoAutorizacao = NoAutorizacao
            .NoBDFezAtualizacao = NoBDFezAtualizacao
            .NoIdentificacao = NoIdentificacao
            .NoLote = NoLote
            .NoRecebimento = NoRecebimento
            .NoTipoParcelamento = NoTipoParcelamento
            .NoTipoTransacao = NoTipoTransacao
            .NoTransacao = NoTransacao
            .QtParcelas = QtParcelas
        End With
        Return objeto
    End Function

    ''' <summary>
    ''' Compares field by field and stops at the first difference. NoAtualizacao, NoBDFezAtualizacao
    ''' and NoCheckSum are not compared, so two objects that differ only in those, for example
    ''' NoAtualizacao 3 against 4, count as equal.
    ''' </summary>
    Friend Function _objetoEIgual(SiTefBO As SiTefBO) As Boolean
        With SiTefBO
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then
                Return False
            ElseIf .DsStatus <> DsStatus Then
                Return False
            ElseIf .DsTipoOperacao <> DsTipoOperacao Then
                Return False
            ElseIf .DtPreDatado <> DtPreDatado Then
                Return False
            ElseIf .DtTransacao <> DtTransacao Then
                Return False
            ElseIf .HrTransacaoHost <> HrTransacaoHost Then
                Return False
            ElseIf .HrTransacaoLocal <> HrTransacaoLocal Then
                Return False
            ElseIf .IcSincronizado <> IcSincronizado Then
                Return False
            ElseIf .NmRede <> NmRede Then
                Return False
            ElseIf .NoAutorizacao <> NoAutorizacao Then
                Return False
            ElseIf .NoIdentificacao <> NoIdentificacao Then
                Return False
            ElseIf .NoLote <> NoLote Then
                Return False
            ElseIf .NoRecebimento <> NoRecebimento Then
                Return False
            ElseIf .NoTipoParcelamento <> NoTipoParcelamento Then
                Return False
            ElseIf .NoTipoTransacao <> NoTipoTransacao Then
                Return False
            ElseIf .NoTransacao <> NoTransacao Then
                Return False
            ElseIf .QtParcelas <> QtParcelas Then
                Return False
            End If
        End With
        Return True
    End Function

#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Asks the given DAL for an identifier, using this object's BDados, and returns the result
    ''' unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorSiTef(ByRef dal As ISiTefDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Errors are collected in a list and thrown together as one ErroValidacaoException. Example: a
    ''' record loaded with NoCheckSum 10 whose stored checksum is now 11 fails when edited as
    ''' Alteracao, while the same record under Inclusao or with IcSincronizando set passes.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ISiTefDAL = FabricaDeDados.FabricarSiTefDAL()
        Dim _erros As New List(Of ExceptionValidacaoVO)
        Dim _icHouveErro As Boolean = False

        If IcSincronizando Then Return

        Dim noCheckSumBanco As Integer

        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' Reads the current stored checksum for this key so that changes saved by someone else
            ' since the last _consultar are detected.
            noCheckSumBanco = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, DsTipoOperacao, NoIdentificacao)
            If noCheckSumBanco <> NoCheckSum Then
                _erros.Add(New ExceptionValidacaoVO("CdSiTef", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _icHouveErro = True
            End If
        End If

        If _icHouveErro Then
            ' The message names only CdPessoaUsuaria; the details are in the error list, whose one
            ' possible entry is keyed "CdSiTef".
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString()), Nothing, _erros)
        End If
    End Sub

#End Region

End Class
