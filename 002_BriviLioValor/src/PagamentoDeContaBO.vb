' Business object for one bill-payment row, keyed by CdPagamento, CdPessoaUsuaria and
' NoContasAPagar. It loads, saves and deletes itself through an IPagamentoDeContaDAL that it
' fetches from FabricaDeDados for each operation. Tracked setters raise a change flag, _consultar
' fills the object from the first row the DAL returns and then clears that flag, and _salvar picks
' _incluir or _alterar from NoEdicaoObjeto or, failing that, from whether the key already exists.
' _incluir, _alterar and _excluir each run _validar first, which checks required keys, a checksum
' match on alteration, and payments shared with other bills in one bank entry. All database work
' uses the BancoDeDados held in _BDados.
Imports System.Data.Common
Imports BriviLio.Valor.Comum


Public Class PagamentoDeContaBO

    Private _cdFuncionario As Integer
    Private _cdPagamento As Integer
    Private _cdPessoaUsuaria As Integer
    Private _noLancamentoCcPessoa As Integer
    Private _dtLancamento As Date
    Private _dsHistorico As String
    Private _vlLancamento As Decimal
    Private _icSincronizado As Boolean
    Private _noContasAPagar As Integer
    ''' <summary>
    ''' Checksum as last read from the database; _validar compares it with the stored value before
    ''' an alteration, and its setter does not mark the object as changed.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode set by the caller; it steers the branch taken in _salvar and which checks _validar
    ''' runs.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and no rule is applied.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag; Nothing on a Boolean is False, so a new instance counts as unchanged until a
    ''' tracked setter stores a different value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer


#Region "Construtor"
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Each tracked setter raises _icFoiAtualizado only when the new value differs, so assigning
    ''' CdFuncionario 7 over an existing 7 leaves the flag as it was.
    ''' </summary>
    Property CdFuncionario() As Integer
        Get
            Return _cdFuncionario
        End Get
        Set(ByVal value As Integer)
            If _cdFuncionario <> value Then
                _cdFuncionario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdPagamento() As Integer
        Get
            Return _cdPagamento
        End Get
        Set(ByVal value As Integer)
            If _cdPagamento <> value Then
                _cdPagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoLancamentoCcPessoa() As Integer
        Get
            Return _noLancamentoCcPessoa
        End Get
        Set(ByVal value As Integer)
            If _noLancamentoCcPessoa <> value Then
                _noLancamentoCcPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DtLancamento() As Date
        Get
            Return _dtLancamento
        End Get
        Set(ByVal value As Date)
            If _dtLancamento <> value Then
                _dtLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DsHistorico() As String
        Get
            Return _dsHistorico
        End Get
        Set(ByVal value As String)
            If _dsHistorico <> value Then
                _dsHistorico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property VlLancamento() As Decimal
        Get
            Return _vlLancamento
        End Get
        Set(ByVal value As Decimal)
            If _vlLancamento <> value Then
                _vlLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoContasAPagar() As Integer
        Get
            Return _noContasAPagar
        End Get
        Set(ByVal value As Integer)
            If _noContasAPagar <> value Then
                _noContasAPagar = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are control values whose setters store
    ''' without touching the change flag.
    ''' </summary>
    Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
#End Region

#Region "Metodos Publicos"
    ''' <summary>
    ''' Resets the data fields to their defaults (zero, False, the default Date, empty text); the
    ''' change flag, NoEdicaoObjeto, IcSincronizando and BDados keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdFuncionario = Nothing
        _cdPagamento = Nothing
        _cdPessoaUsuaria = Nothing
        _icSincronizado = Nothing
        _noContasAPagar = Nothing
        _noLancamentoCcPessoa = Nothing
        _dtLancamento = Nothing
        _dsHistorico = String.Empty
        _vlLancamento = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database handle; every later DAL call made by this object goes to the new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region


#Region "Metodos Amigaveis"
    ''' <summary>
    ''' Loads the stored row for the current key. An Integer equals Nothing only when it is zero, so
    ''' any key field at 0 raises before the database is touched.
    ''' </summary>
    Friend Sub _consultar()
        If (Me.CdPagamento = Nothing) OrElse (Me.CdPessoaUsuaria = Nothing) OrElse (Me.NoContasAPagar = Nothing) Then
            Throw New Exception("Erro na consulta da PagamentoDeConta, não foi informado o código para pesquisa")
        End If
        Dim dal As IPagamentoDeContaDAL = FabricaDeDados.FabricarPagamentoDeContaDAL()
        Dim reader As DbDataReader = Nothing
        Try
            With dal
                ' The DAL receives 0 plus the three key values; only the first row is copied, and
                ' when no row comes back the properties keep their current values.
                reader = ._consultar(BDados, 0, CdPagamento, CdPessoaUsuaria, NoContasAPagar)
                If reader.Read() Then

                    ' Each column maps DBNull to the property default (0 or False); assignments go
                    ' through the setters, which may raise the change flag.
                    If reader.Item("Cd_Funcionario") IsNot Convert.DBNull Then
                        Me.CdFuncionario = CInt(reader.Item("Cd_Funcionario"))
                    Else
                        Me.CdFuncionario = Nothing
                    End If

                    If reader.Item("Cd_Pagamento") IsNot Convert.DBNull Then
                        Me.CdPagamento = CInt(reader.Item("Cd_Pagamento"))
                    Else
                        Me.CdPagamento = Nothing
                    End If

                    If reader.Item("Cd_PessoaUsuaria") IsNot Convert.DBNull Then
                        Me.CdPessoaUsuaria = CInt(reader.Item("Cd_PessoaUsuaria"))
                    Else
                        Me.CdPessoaUsuaria = Nothing
                    End If

                    If reader.Item("Ic_Sincronizado") IsNot Convert.DBNull Then
                        Me.IcSincronizado = CBool(reader.Item("Ic_Sincronizado"))
                    Else
                        Me.IcSincronizado = Nothing
                    End If

                    If reader.Item("No_ContasAPagar") IsNot Convert.DBNull Then
                        Me.NoContasAPagar = CInt(reader.Item("No_ContasAPagar"))
                    Else
                        Me.NoContasAPagar = Nothing
                    End If

                    If reader.Item("No_CheckSum") IsNot Convert.DBNull Then
                        Me.NoCheckSum = CInt(reader.Item("No_CheckSum"))
                    Else
                        Me.NoCheckSum = Nothing
                    End If

                End If
            End With
            ' Cleared after loading so the values just read count as unchanged; this also happens
            ' when no row matched.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on failure, and the Nothing check covers the
            ' case where the DAL call itself threw.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inclusao inserts and Alteracao updates; any other mode asks the DAL whether the key exists,
    ''' updating when it does and inserting when it does not.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao) Then
                Me._incluir()
            ElseIf (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
                Me._alterar()
            Else
                Dim dal As IPagamentoDeContaDAL = FabricaDeDados.FabricarPagamentoDeContaDAL()
                If (dal._existe(Me.BDados, CdPagamento, CdPessoaUsuaria, NoContasAPagar)) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs before the insert, so a failed rule throws before anything reaches the DAL.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IPagamentoDeContaDAL = FabricaDeDados.FabricarPagamentoDeContaDAL()

            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validates, then writes only when _registroFoiAlterado finds a difference from the stored
    ''' row, so an unchanged object costs one read but no update.
    ''' </summary>
    Friend Function _alterar() As Object
        Try
            Me._validar()

            Dim dal As IPagamentoDeContaDAL = FabricaDeDados.FabricarPagamentoDeContaDAL()

            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' When NoEdicaoObjeto is Exclusao, _validar refuses the deletion if the payment shares a bank
    ''' entry with other bills.
    ''' </summary>
    Friend Sub _excluir()

        Try
        Dim dal As IPagamentoDeContaDAL = FabricaDeDados.FabricarPagamentoDeContaDAL()
        Me._validar()
        With dal
            ' The row is removed by its three key fields, after _validar has run on this path.
            ._excluir(Me.BDados, CdPagamento, CdPessoaUsuaria, NoContasAPagar)
        End With
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Builds a copy carrying the key, reloads the copy from the database and compares it with this
    ''' object. Example: CdFuncionario is 5 in memory and 3 when stored, so the objects differ and
    ''' the result is True. Only the fields _objetoEIgual checks count, so a change limited to
    ''' DtLancamento, DsHistorico or VlLancamento gives False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoORIG As PagamentoDeContaBO = Me._clonarObjeto()
        objetoORIG._consultar()

        Return Not (Me._objetoEIgual(objetoORIG))
    End Function

    ''' <summary>
    ''' The new instance shares this object's BDados and receives CdFuncionario, the three key
    ''' fields and IcSincronizado, which is enough for _consultar on the copy to find the same row.
    ''' </summary>
    Friend Function _clonarObjeto() As PagamentoDeContaBO
        Dim objeto As New PagamentoDeContaBO(Me.BDados)
        With objeto
            .CdFuncionario = Me.CdFuncionario
            .CdPagamento = Me.CdPagamento
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoContasAPagar = Me.NoContasAPagar
        End With
        Return objeto
    End Function

    ''' <summary>
    ''' Compares field by field and returns False at the first mismatch; it checks the same five
    ''' fields that _clonarObjeto copies.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal PagamentoDeContaBO As PagamentoDeContaBO) As Boolean
        With PagamentoDeContaBO
            If .CdFuncionario <> Me.CdFuncionario Then Return False
            If .CdPagamento <> Me.CdPagamento Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoContasAPagar <> Me.NoContasAPagar Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorPagamentoDeConta(ByRef dal As IPagamentoDeContaDAL) As Integer
        With dal
            Return ._consultarIdentificador(Me.BDados)
        End With
    End Function

    ''' <summary>
    ''' Collects every rule breach into one list and throws a single ErroValidacaoException, so the
    ''' caller sees all problems at once rather than only the first.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IPagamentoDeContaDAL = FabricaDeDados.FabricarPagamentoDeContaDAL()
        Dim lista As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        Dim NoCheckSumAtual As Integer

        If (IcSincronizando = True) Then
            Exit Sub 'para a validação durante a sincronização
        End If

        ' Optimistic concurrency check: the checksum loaded with the object must still equal the
        ' stored one. Example: loaded 41 while the stored value is now 42, so the alteration is
        ' refused until the caller reloads.
        If (NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
            With dal

                NoCheckSumAtual = ._obterNoCheckSum(Me.BDados, CdPagamento, CdPessoaUsuaria, NoContasAPagar)
            End With
            If NoCheckSumAtual <> Me.NoCheckSum Then
                lista.Add(New ExceptionValidacaoVO("CdPagamento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        ' The key fields are required, and zero counts as missing.
        If Me.CdPessoaUsuaria = Nothing Then
            lista.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no PagamentoDeConta"))
            existeErro = True
        End If

        If Me.CdPagamento = Nothing Then
            lista.Add(New ExceptionValidacaoVO("CdPagamento", "Obrigatório CdPagamento no PagamentoDeConta"))
            existeErro = True
        End If

        If Me.NoContasAPagar = Nothing Then
            lista.Add(New ExceptionValidacaoVO("NoContasAPagar", "Obrigatório NoContasAPagar no PagamentoDeConta"))
            existeErro = True
        End If

        Dim QtMesmoLancamento As Integer

        ' For alteration or deletion, counts the payments stored under the same CdPessoaUsuaria
        ' and CdPagamento; a count above 1, such as two bills paid in one bank entry, blocks the
        ' operation.
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao OrElse NoEdicaoObjeto = Enumerador.TipoEdicao.Exclusao Then
            With dal
                QtMesmoLancamento = ._obterQuantidadePagamentoMesmoLancamentoBancario(BDados, CdPessoaUsuaria, CdPagamento)
            End With
            If QtMesmoLancamento > 1 Then
                lista.Add(New ExceptionValidacaoVO("CdPagamento", "Esse pagamento foi somado ao pagamento de outras contas em um mesmo lançamento bancário, consequentemente não é permitido alterá-lo"))
                existeErro = True
            End If
        End If


        ' The message embeds CdPagamento, and the list carries one entry per failed rule.
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Pagamento De Conta {0}", CdPagamento.ToString()), Nothing, lista)
        End If
    End Sub

#End Region


End Class
