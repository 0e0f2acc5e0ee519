' Holds one receivable entry tied to a revenue record, keyed by CdContaAReceber, CdPessoaUsuaria
' and NoReceita, and moves it to and from storage through an IContaAReceberDeReceitaDAL obtained
' from FabricaDeDados. Property setters raise a dirty flag on real changes, and _consultar fills
' the object from a DbDataReader and then clears that flag. _salvar chooses insert or update from
' NoEdicaoObjeto, or asks the DAL whether the row exists when the edit state is neither Novo nor
' Editando. Both write paths run _validar first, which checks the required keys and, while
' editing, compares NoCheckSum with the stored value. Updates are sent only when
' _registroFoiAlterado finds a difference against a freshly loaded copy.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common

Public Class ContaAReceberDeReceitaBO
#Region "Propriedades"
    Private _cdContaAReceber As Int32
    Private _cdPessoaUsuaria As Int32
    Private _icSincronizado As Boolean
    Private _noReceita As Int32
    Private _vlDebito As Decimal
    Private _vlPagamentos As Decimal
    Private _vlSaldo As Decimal
    Private _dtVencimento As DateTime
    Private _dsTipoFaturamento As String
    Private _nmPessoa As String
    Private _nmFuncionario As String
    Private _nmDescricao As String
    Private _nmContaReceber As String
    Private _dsOrigem As String
    Private _nmCarCob As String
    Private _dsSituacaoPagamento As String
    Private _cdCliente As Int32
    Private _cdTipoContaAReceber As Int32
    Private _nmIdDocumento As String
    Private _dtLancamento As DateTime
    Private _vlMoraMulta As Decimal
    Private _noLanCcBancaria As Int32
    Private _nmTipoLanCcBancaria As String
    Private _idLancamento As String
    Private _vlLancamento As Decimal
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Edit state read by _salvar to pick insert or update, and by _validar to decide whether the
    ''' checksum comparison runs.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns immediately, so neither the checksum comparison nor the
    ''' required-key checks are applied.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Data access context passed to every DAL call and handed on to objects built by
    ''' _clonarObjeto.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: set by the tracked setters on a real change, cleared at the end of _consultar,
    ''' and read through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Int32

    ''' <summary>
    ''' Each tracked setter writes its field and sets _icFoiAtualizado only when the new value
    ''' differs, so assigning the current value again leaves FoiAtualizado unchanged.
    ''' </summary>
    Public Property CdContaAReceber() As Int32
        Get
            Return _cdContaAReceber
        End Get
        Set(ByVal value As Int32)
            If Not _cdContaAReceber = value Then
                _cdContaAReceber = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoReceita() As Int32
        Get
            Return _noReceita
        End Get
        Set(ByVal value As Int32)
            If Not _noReceita = value Then
                _noReceita = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlDebito() As Decimal
        Get
            Return _vlDebito
        End Get
        Set(ByVal value As Decimal)
            If Not _vlDebito = value Then
                _vlDebito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlPagamentos() As Decimal
        Get
            Return _vlPagamentos
        End Get
        Set(ByVal value As Decimal)
            If Not _vlPagamentos = value Then
                _vlPagamentos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlSaldo() As Decimal
        Get
            Return _vlSaldo
        End Get
        Set(ByVal value As Decimal)
            If Not _vlSaldo = value Then
                _vlSaldo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtVencimento() As DateTime
        Get
            Return _dtVencimento
        End Get
        Set(ByVal value As DateTime)
            If Not _dtVencimento = value Then
                _dtVencimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoFaturamento() As String
        Get
            Return _dsTipoFaturamento
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and String.Empty as equal, so assigning "" to a
            ' field that still holds Nothing neither stores the value nor marks the object dirty.
            If Not _dsTipoFaturamento = value Then
                _dsTipoFaturamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal value As String)
            If Not _nmPessoa = value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmFuncionario() As String
        Get
            Return _nmFuncionario
        End Get
        Set(ByVal value As String)
            If Not _nmFuncionario = value Then
                _nmFuncionario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmDescricao() As String
        Get
            Return _nmDescricao
        End Get
        Set(ByVal value As String)
            If Not _nmDescricao = value Then
                _nmDescricao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmContaReceber() As String
        Get
            Return _nmContaReceber
        End Get
        Set(ByVal value As String)
            If Not NmContaReceber = value Then
                _nmContaReceber = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsOrigem() As String
        Get
            Return _dsOrigem
        End Get
        Set(ByVal value As String)
            If Not _dsOrigem = value Then
                _dsOrigem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmCarCob() As String
        Get
            Return _nmCarCob
        End Get
        Set(ByVal value As String)
            If Not _nmCarCob = value Then
                _nmCarCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsSituacaoPagamento() As String
        Get
            Return _dsSituacaoPagamento
        End Get
        Set(ByVal value As String)
            If Not _dsSituacaoPagamento = value Then
                _dsSituacaoPagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCliente() As Int32
        Get
            Return _cdCliente
        End Get
        Set(ByVal value As Int32)
            If Not _cdCliente = value Then
                _cdCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoContaAReceber() As Int32
        Get
            Return _cdTipoContaAReceber
        End Get
        Set(ByVal value As Int32)
            If Not _cdTipoContaAReceber = value Then
                _cdTipoContaAReceber = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmIdDocumento() As String
        Get
            Return _nmIdDocumento
        End Get
        Set(ByVal value As String)
            If Not _nmIdDocumento = value Then
                _nmIdDocumento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtLancamento() As DateTime
        Get
            Return _dtLancamento
        End Get
        Set(ByVal value As DateTime)
            If Not _dtLancamento = value Then
                _dtLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlMoraMulta() As Decimal
        Get
            Return _vlMoraMulta
        End Get
        Set(ByVal value As Decimal)
            If Not _vlMoraMulta = value Then
                _vlMoraMulta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoLanCcBancaria() As Int32
        Get
            Return _noLanCcBancaria
        End Get
        Set(ByVal value As Int32)
            If Not _noLanCcBancaria = value Then
                _noLanCcBancaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmTipoLanCcBancaria() As String
        Get
            Return _nmTipoLanCcBancaria
        End Get
        Set(ByVal value As String)
            If Not _nmTipoLanCcBancaria = value Then
                _nmTipoLanCcBancaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IdLancamento() As String
        Get
            Return _idLancamento
        End Get
        Set(ByVal value As String)
            If Not _idLancamento = value Then
                _idLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlLancamento() As Decimal
        Get
            Return _vlLancamento
        End Get
        Set(ByVal value As Decimal)
            If Not _vlLancamento = value Then
                _vlLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Not tracked by the dirty flag; it keeps the value loaded by _consultar so that _validar can
    ''' compare it with the stored checksum while editing.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Int32)
            _noCheckSum = Value
        End Set
    End Property
    ''' <summary>
    ''' Changing the edit state does not mark the object dirty.
    ''' </summary>
    Public Property NoEdicaoObjeto As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    ''' <summary>
    ''' Not tracked; a True value makes _validar skip all of its checks.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Construtores"
    ''' <summary>
    ''' Friend, so instances are created only within this assembly; the given BDados reference is
    ''' kept and used for every later DAL call.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
#End Region

#Region "Metodos"

    ''' <summary>
    ''' Writes the fields directly and bypasses the setters, so _icFoiAtualizado, NoEdicaoObjeto,
    ''' IcSincronizando and BDados keep their values; the dates become Nothing, which for DateTime
    ''' is DateTime.MinValue.
    ''' </summary>
    Public Sub Limpar()
        _cdContaAReceber = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _noReceita = 0
        _vlDebito = 0
        _vlPagamentos = 0
        _vlSaldo = 0
        _dtVencimento = Nothing
        _dsTipoFaturamento = String.Empty
        _nmPessoa = String.Empty
        _nmFuncionario = String.Empty
        _nmDescricao = String.Empty
        _nmContaReceber = String.Empty
        _dsOrigem = String.Empty
        _nmCarCob = String.Empty
        _dsSituacaoPagamento = String.Empty
        _vlMoraMulta = 0
        _noLanCcBancaria = 0
        _nmTipoLanCcBancaria = String.Empty
        _idLancamento = String.Empty
        _vlLancamento = 0
        _noCheckSum = 0
        _cdCliente = 0
        _cdTipoContaAReceber = 0
        _nmIdDocumento = String.Empty
        _dtLancamento = Nothing
    End Sub
    ''' <summary>
    ''' True when a tracked setter changed a value since construction or since the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the data context that all later DAL calls and clones will use.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
#End Region

#Region "DAO"

#Region "Consulta"
    ''' <summary>
    ''' Loads the stored row for the three keys into this object; all three must be non-zero,
    ''' otherwise it throws before any DAL call is made.
    ''' </summary>
    Friend Sub _consultar()
        If CdContaAReceber = 0 OrElse CdPessoaUsuaria = 0 OrElse NoReceita = 0 Then
            Throw New Exception("Erro na consulta da ContaAReceberDeReceita, não foi informado o código para pesquisa")
        End If
        Dim dal As IContaAReceberDeReceitaDAL = FabricaDeDados.FabricarContaAReceberDeReceitaDAL()
        Dim Dr As DbDataReader = Nothing
        Try
            ' Only the first row is read. When there is no row, every property keeps its current
            ' value, including the keys.
            Dr = dal._consultar(BDados, CdContaAReceber, CdPessoaUsuaria, NoReceita)
            If Dr.Read Then
                ' Each column follows the same rule: a DBNull becomes 0, False, Nothing or
                ' String.Empty. Only the columns listed here are read, so CdCliente, DtLancamento,
                ' VlMoraMulta and the bank-entry fields keep whatever they held.
                If Not Dr("Cd_ContaAReceber") Is DBNull.Value Then
                    CdContaAReceber = Dr("Cd_ContaAReceber")
                Else
                    CdContaAReceber = 0
                End If
                If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = Dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = Dr("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If Not Dr("No_Receita") Is DBNull.Value Then
                    NoReceita = Dr("No_Receita")
                Else
                    NoReceita = 0
                End If
                If Not Dr("Vl_Debito") Is DBNull.Value Then
                    VlDebito = Dr("Vl_Debito")
                Else
                    VlDebito = 0
                End If
                If Not Dr("Vl_Pagamentos") Is DBNull.Value Then
                    VlPagamentos = Dr("Vl_Pagamentos")
                Else
                    VlPagamentos = 0
                End If
                If Not Dr("Vl_Saldo") Is DBNull.Value Then
                    VlSaldo = Dr("Vl_Saldo")
                Else
                    VlSaldo = 0
                End If
                If Not Dr("Dt_Vencimento") Is DBNull.Value Then
                    DtVencimento = Dr("Dt_Vencimento")
                Else
                    DtVencimento = Nothing
                End If
                If Not Dr("Ds_TipoFaturamento") Is DBNull.Value Then
                    DsTipoFaturamento = Dr("Ds_TipoFaturamento")
                Else
                    DsTipoFaturamento = String.Empty
                End If
                If Not Dr("Nm_Pessoa") Is DBNull.Value Then
                    NmPessoa = Dr("Nm_Pessoa")
                Else
                    NmPessoa = String.Empty
                End If
                If Not Dr("Nm_Funcionario") Is DBNull.Value Then
                    NmFuncionario = Dr("Nm_Funcionario")
                Else
                    NmFuncionario = String.Empty
                End If
                If Not Dr("Nm_Descricao") Is DBNull.Value Then
                    NmDescricao = Dr("Nm_Descricao")
                Else
                    NmDescricao = String.Empty
                End If
                If Not Dr("Nm_ContaReceber") Is DBNull.Value Then
                    NmContaReceber = Dr("Nm_ContaReceber")
                Else
                    NmContaReceber = String.Empty
                End If
                If Not Dr("Ds_Origem") Is DBNull.Value Then
                    DsOrigem = Dr("Ds_Origem")
                Else
                    DsOrigem = String.Empty
                End If
                If Not Dr("Nm_CarCob") Is DBNull.Value Then
                    NmCarCob = Dr("Nm_CarCob")
                Else
                    NmCarCob = String.Empty
                End If
                If Not Dr("Ds_SituacaoPagamento") Is DBNull.Value Then
                    DsSituacaoPagamento = Dr("Ds_SituacaoPagamento")
                Else
                    DsSituacaoPagamento = String.Empty
                End If
                If Not Dr("No_CheckSum") Is DBNull.Value Then
                    ' NoCheckSum's setter does not touch the dirty flag, so this value is kept
                    ' only for the later comparison in _validar.
                    NoCheckSum = Dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Assigning through the setters raised the dirty flag, so it is cleared here to leave
            ' the object marked as matching storage; this also happens when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in every case, including when Read or a column conversion
            ' throws.
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
    End Sub
#End Region

#Region "Salvar"
    ''' <summary>
    ''' Novo always inserts and Editando always updates, with no existence query in either case.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = TipoEdicao.Novo Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Editando Then
                _alterar()
            Else
                ' Any other edit state falls back to an existence query on the three keys: an
                ' existing row is updated, otherwise a new row is inserted.
                Dim dal As IContaAReceberDeReceitaDAL = FabricaDeDados.FabricarContaAReceberDeReceitaDAL()
                Dim existeObjeto As Boolean = dal._existe(BDados, CdContaAReceber, CdPessoaUsuaria, NoReceita)
                If existeObjeto Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Validation runs before the insert and throws if a key is missing. Because NoEdicaoObjeto is
    ''' not Editando on this path, no checksum query is made. The whole object is passed to the DAL.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As IContaAReceberDeReceitaDAL = FabricaDeDados.FabricarContaAReceberDeReceitaDAL()
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Validation runs first and throws on a missing key or a stale checksum; the DAL update is
    ''' called only when the stored row differs in the fields compared by _objetoEIgual.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As IContaAReceberDeReceitaDAL = FabricaDeDados.FabricarContaAReceberDeReceitaDAL()
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Excluir"
    ''' <summary>
    ''' No validation runs here; the delete is keyed only by the three identifiers as they currently
    ''' stand.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IContaAReceberDeReceitaDAL = FabricaDeDados.FabricarContaAReceberDeReceitaDAL()
            dal._excluir(Me.BDados, CdContaAReceber, CdPessoaUsuaria, NoReceita)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Builds a copy carrying the same keys, reloads it from storage, and compares the result with
    ''' this object. For example, with IcSincronizado True in memory and False stored, this returns
    ''' True. If only VlSaldo differs, it returns False because that field is not compared.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim Dao As ContaAReceberDeReceitaBO = Me._clonarObjeto()
        Dao._consultar()
        Return Not Me._objetoEIgual(Dao)
    End Function

    ''' <summary>
    ''' Copies only the three keys and IcSincronizado, enough for _consultar to locate the row and
    ''' overwrite the copy. The copy shares this object's BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As ContaAReceberDeReceitaBO
        Dim Dao As New ContaAReceberDeReceitaBO(BDados)
        With Dao
            .CdContaAReceber = CdContaAReceber
            .CdPessoaUsuaria = CdPessoaUsuaria
            .IcSincronizado = IcSincronizado
            .NoReceita = NoReceita
        End With
        Return Dao
    End Function

    ''' <summary>
    ''' Compares only CdContaAReceber, CdPessoaUsuaria, IcSincronizado and NoReceita, and stops at
    ''' the first mismatch.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO) As Boolean
        Dim Dao As ContaAReceberDeReceitaBO = ContaAReceberDeReceitaBO
        With Dao
            If Not .CdContaAReceber = CdContaAReceber Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .NoReceita = NoReceita Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns the identifier value obtained from the given DAL, using this object's BDados.
    ''' </summary>
    Private Function _consultarIdentificadorContaAReceberDeReceita(ByRef dal As IContaAReceberDeReceitaDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Gathers every problem into one list and throws a single ErroValidacaoException instead of
    ''' stopping at the first error.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IContaAReceberDeReceitaDAL = FabricaDeDados.FabricarContaAReceberDeReceitaDAL()
        Dim excecoes = New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        If Me.IcSincronizando Then Return

        'BUSCA DADOS NO BANCO PARA VALIDAR CONCORRENCIA
        If Me.NoEdicaoObjeto = TipoEdicao.Editando Then
            ' While editing, the stored checksum is fetched by the three keys; a value different
            ' from the one loaded earlier means the record is reported as out of date and must be
            ' queried again.
            Dim NoCheckSumBD As Int32 = dal._obterNoCheckSum(BDados, CdContaAReceber, CdPessoaUsuaria, NoReceita)
            If Not NoCheckSumBD = NoCheckSum Then
                excecoes.Add(New ExceptionValidacaoVO("CdContaAReceber", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        'VALIDANDO ATRIBUTOS

        If Me.CdPessoaUsuaria = 0 Then
            excecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            existeErro = True
        End If

        ' The key checks run independently of the checksum result, so one exception can report
        ' both a stale record and missing keys.
        If Me.CdContaAReceber = 0 Then
            excecoes.Add(New ExceptionValidacaoVO("CdContaAReceber", "Obrigatório"))
            existeErro = True
        End If

        If Me.NoReceita = 0 Then
            excecoes.Add(New ExceptionValidacaoVO("NoReceita", "Obrigatório"))
            existeErro = True
        End If

        ' Example: with CdContaAReceber = 7, CdPessoaUsuaria = 0 and NoReceita = 0, the list holds
        ' two entries and the message ends with "7".
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da ContaAReceberDeReceita {0}", Me.CdContaAReceber.ToString()), Nothing, excecoes)
        End If
    End Sub

#End Region

End Class
