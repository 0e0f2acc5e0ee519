' Keeps one daily-closing record in memory, keyed by CdPessoaUsuaria, and moves it to and from the
' database through the IFechamentoDiarioDAL that FabricaDeDados supplies. _salvar picks insert or
' update, and each path runs _validar first. An update goes through only when _registroFoiAlterado
' finds a difference from the stored row. Both inserts and real updates write a
' LogFechamentoDiarioBO entry built from a fresh read of the stored row. The BancoDeDados handle
' in _BDados is handed to every clone, reloaded copy and log object, so all of them work against
' the same database.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

Public Class FechamentoDiarioBO


#Region "Propriedades"

    Private _conexao As DbConnection

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' The user, editor and date setters set this to True when a value actually changes, and the
    ''' end of _consultar sets it back to False; FoiAtualizado reports it. CdCgcCpf, NoCheckSum and
    ''' the edit-state properties never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Private _cdPessoaUsuaria As Integer

    Public    Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdUsuarioUltimaEdicao As Integer

    Public    Property CdUsuarioUltimaEdicao As Integer
        Get
            Return _cdUsuarioUltimaEdicao
        End Get
        Set(Value As Integer)
            If _cdUsuarioUltimaEdicao <> Value Then
                _cdUsuarioUltimaEdicao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _dtFechamentoCaixa As Date

    Public    Property DtFechamentoCaixa As Date
        Get
            Return _dtFechamentoCaixa
        End Get
        Set(Value As Date)
            If _dtFechamentoCaixa <> Value Then
                _dtFechamentoCaixa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _dtFechamentoFiscal As Date

    Public    Property DtFechamentoFiscal As Date
        Get
            Return _dtFechamentoFiscal
        End Get
        Set(Value As Date)
            If _dtFechamentoFiscal <> Value Then
                _dtFechamentoFiscal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _dtFechamentoGerencial As Date

    Public    Property DtFechamentoGerencial As Date
        Get
            Return _dtFechamentoGerencial
        End Get
        Set(Value As Date)
            If _dtFechamentoGerencial <> Value Then
                _dtFechamentoGerencial = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _dtUltimaEdicao As Date

    Public    Property DtUltimaEdicao As Date
        Get
            Return _dtUltimaEdicao
        End Get
        Set(Value As Date)
            If _dtUltimaEdicao <> Value Then
                _dtUltimaEdicao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdCgcCpf As String

    Public    Property CdCgcCpf As String
        Get
            Return _cdCgcCpf
        End Get
        Set(Value As String)
            If _cdCgcCpf <> Value Then
                _cdCgcCpf = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Row version read from No_CheckSum. Before an Alterando save, _validar compares it with the
    ''' value now stored, so an edit made on an outdated copy is refused.
    ''' </summary>
    Private _noCheckSum As Integer
    Public    Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(Value As Integer)
            _noCheckSum = Value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the branch taken by _salvar and decides whether _validar runs the checksum
    ''' comparison.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Public    Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(Value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property


    ''' <summary>
    ''' When True, _validar returns at once and skips every check, including the checksum
    ''' comparison.
    ''' </summary>
    Private _icSincronizando As Boolean
    Public    Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

#End Region

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#Region "Métodos"

    ''' <summary>
    ''' Método público para limpar o objeto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        ' Writes the backing fields directly, so the change flag keeps its value. Integers become
        ' 0 and dates become the default Date. CdCgcCpf, NoEdicaoObjeto and IcSincronizando keep
        ' their values.
        _cdPessoaUsuaria = Nothing
        _cdUsuarioUltimaEdicao = Nothing
        _dtFechamentoCaixa = Nothing
        _dtFechamentoFiscal = Nothing
        _dtFechamentoGerencial = Nothing
        _dtUltimaEdicao = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "CRUD"

    ''' <summary>
    ''' Método para consulta de FechamentoDiario
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()
        ' For an Integer, comparing with Nothing means comparing with 0, so a key of 0 raises an
        ' exception before any database call.
        Dim dal As IFechamentoDiarioDAL
        'Mensagem de erro
        If (Me.CdPessoaUsuaria = Nothing) Then Throw New Exception("Erro na consulta da FechamentoDiario, não foi informado o código para pesquisa")

        dal = FabricaDeDados.FabricarFechamentoDiarioDAL

        'Chamado da consulta
        Dim leitor As DbDataReader = Nothing

        Try
            ' Besides the key, the DAL query gets three more arguments, all left as Nothing. Only
            ' the first row returned is read.
            leitor = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Nothing, Nothing, Nothing)

            ' With no matching row the properties keep their current values, yet the flag is still
            ' cleared below. Each column goes through its setter: a DBNull integer or date becomes
            ' 0 or the default Date, a null document code becomes an empty string, and a null
            ' checksum becomes 0.
            If leitor.Read Then

                If (leitor("Cd_PessoaUsuaria") IsNot DBNull.Value) Then Me.CdPessoaUsuaria = CType(leitor("Cd_PessoaUsuaria"), Integer) Else Me.CdPessoaUsuaria = Nothing
                If (leitor("Cd_UsuarioUltimaEdicao") IsNot DBNull.Value) Then Me.CdUsuarioUltimaEdicao = CType(leitor("Cd_UsuarioUltimaEdicao"), Integer) Else Me.CdUsuarioUltimaEdicao = Nothing
                If (leitor("Dt_FechamentoCaixa") IsNot DBNull.Value) Then Me.DtFechamentoCaixa = CType(leitor("Dt_FechamentoCaixa"), Date) Else Me.DtFechamentoCaixa = Nothing
                If (leitor("Dt_FechamentoFiscal") IsNot DBNull.Value) Then Me.DtFechamentoFiscal = CType(leitor("Dt_FechamentoFiscal"), Date) Else Me.DtFechamentoFiscal = Nothing
                If (leitor("Dt_FechamentoGerencial") IsNot DBNull.Value) Then Me.DtFechamentoGerencial = CType(leitor("Dt_FechamentoGerencial"), Date) Else Me.DtFechamentoGerencial = Nothing
                If (leitor("Dt_UltimaEdicao") IsNot DBNull.Value) Then Me.DtUltimaEdicao = CType(leitor("Dt_UltimaEdicao"), Date) Else Me.DtUltimaEdicao = Nothing
                If (leitor("Cd_CgcCpf") IsNot DBNull.Value) Then Me.CdCgcCpf = CType(leitor("Cd_CgcCpf"), String) Else Me.CdCgcCpf = String.Empty
                If (leitor("No_CheckSum") IsNot DBNull.Value) Then Me.NoCheckSum = CType(leitor("No_CheckSum"), Integer) Else Me.NoCheckSum = 0

            End If

            ' Cleared after the setters have run, so a freshly loaded object reports no pending
            ' changes.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether the read succeeded or threw, so the reader is always closed.
            If Not leitor Is Nothing Then
                leitor.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Dim dal As IFechamentoDiarioDAL

        Try
            If (Me.NoEdicaoObjeto = TipoEdicao.Incluindo) Then
                Me._incluir()
            Else
                If (Me.NoEdicaoObjeto = TipoEdicao.Alterando) Then
                    Me._alterar()
                Else
                    dal = FabricaDeDados.FabricarFechamentoDiarioDAL()

                    ' Reached only when NoEdicaoObjeto is neither Incluindo nor Alterando. Since
                    ' _validar checks the checksum only in Alterando mode, an update chosen here
                    ' runs without that check.
                    If dal._existe(Me.BDados, Me.CdPessoaUsuaria) Then
                        Me._alterar()
                    Else
                        Me._incluir()
                    End If

                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Dim dal As IFechamentoDiarioDAL
        Try
            dal = FabricaDeDados.FabricarFechamentoDiarioDAL()
            ' Validation runs before the insert, so a validation exception stops the save before
            ' the DAL is called.
            Me._validar()
            ' After the insert, the log reads the row back by key, so it records what was stored.
            dal._incluir(Me.BDados, Me)
            'Funçao para salvar o Log
            SalvarLogFechamentoDiario()
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.CdPessoaUsuaria
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object: the key after a real update, Nothing
    ''' when the update is skipped.
    ''' </summary>
    Friend Function _alterar()
        Dim dal As IFechamentoDiarioDAL
        Try
            ' REGRA: nao alterar se nao tiver mudancas da versao em banco.
            Me._validar()

            dal = FabricaDeDados.FabricarFechamentoDiarioDAL()

            ' The log is written before dal._alterar, and SalvarLogFechamentoDiario reads the
            ' stored row, so the entry holds the values from before this update. For example, if
            ' the stored CdUsuarioUltimaEdicao is 5 and this object has 7, the log is built from
            ' the row that still has 5.
            If Me._registroFoiAlterado() Then
                SalvarLogFechamentoDiario()
                dal._alterar(Me.BDados, Me)
            Else
                ' When nothing differs from the stored row, neither the update nor the log runs.
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.CdPessoaUsuaria
    End Function

    Friend Sub _excluir()
        Dim dal As IFechamentoDiarioDAL

        Try
            dal = FabricaDeDados.FabricarFechamentoDiarioDAL()
            ' Deletes by key only, with no validation and no log entry.
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "Métodos auxiliares"

    ''' <summary>
    ''' Método que verifica se o objeto carregado é diferente da versão atualmente salva no banco
    ''' </summary>
    ''' <remarks>
    ''' Carrega a versão salva no banco em um clone e a compara com o objeto atual
    ''' </remarks> 
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts as a copy of this object, and _consultar then overwrites it with the
        ' stored row. If no row exists, the clone keeps the copied values and the result is False.
        ' Example: with CdUsuarioUltimaEdicao 7 here and 5 in the database, the clone ends up with
        ' 5, the comparison fails and the result is True. A key of 0 makes _consultar throw.
        Dim clone As FechamentoDiarioBO

        clone = Me._clonarObjeto()
        clone._consultar()

        Return Not Me._objetoEIgual(clone)
    End Function


    Friend Function _clonarObjeto() As FechamentoDiarioBO
        Dim clone As FechamentoDiarioBO
        ' The clone shares this object's BancoDeDados. Only the key and the five other compared
        ' fields are copied; CdCgcCpf and NoCheckSum are left out.
        clone = New FechamentoDiarioBO(Me.BDados)

        With clone
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdUsuarioUltimaEdicao = Me.CdUsuarioUltimaEdicao
            .DtFechamentoCaixa = Me.DtFechamentoCaixa
            .DtFechamentoFiscal = Me.DtFechamentoFiscal
            .DtFechamentoGerencial = Me.DtFechamentoGerencial
            .DtUltimaEdicao = Me.DtUltimaEdicao
        End With

        Return clone
    End Function

    Friend Function _objetoEIgual(FechamentoDiarioBO As FechamentoDiarioBO) As Boolean
        ' Checks six fields in order and returns False at the first mismatch. CdCgcCpf and
        ' NoCheckSum play no part, so a change only to CdCgcCpf counts as no change and is not
        ' saved by _alterar.
        With FechamentoDiarioBO

            If (.CdPessoaUsuaria <> Me.CdPessoaUsuaria) Then
                Return False
            ElseIf (.CdUsuarioUltimaEdicao <> Me.CdUsuarioUltimaEdicao) Then
                Return False
            ElseIf (.DtFechamentoCaixa <> Me.DtFechamentoCaixa) Then
                Return False
            ElseIf (.DtFechamentoFiscal <> Me.DtFechamentoFiscal) Then
                Return False
            ElseIf (.DtFechamentoGerencial <> Me.DtFechamentoGerencial) Then
                Return False
            ElseIf (.DtUltimaEdicao <> Me.DtUltimaEdicao) Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

#End Region

#Region "Validações"

    Private Function _consultarIdentificadorFechamentoDiario(ByRef dal As IFechamentoDiarioDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim dal As IFechamentoDiarioDAL

        dal = FabricaDeDados.FabricarFechamentoDiarioDAL()

        Dim cols As New List(Of BriviLio.Valor.ExceptionValidacaoVO)
        Dim temErro As Boolean = False
        Dim NoCheckSumBanco As Integer


        'Validações
        If (IcSincronizando) Then Exit Sub

        ' Only in Alterando mode is the stored checksum for this key read. It must equal the
        ' NoCheckSum loaded with the object: a loaded 12 against a stored 13 adds an error and the
        ' save is refused.
        If (Me.NoEdicaoObjeto = TipoEdicao.Alterando) Then
            NoCheckSumBanco = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria)

            If (Not NoCheckSumBanco = Me.NoCheckSum) Then
                cols.Add(New BriviLio.Valor.ExceptionValidacaoVO("CdFechamentoDiario", _
                                                         "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temErro = True
            End If
        End If

        ' All collected errors go out in one ErroValidacaoException, whose message includes the
        ' CdPessoaUsuaria value.
        If (temErro) Then Throw New BriviLio.Valor.ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, cols)
    End Sub

#End Region

#Region "Logs de objeto"

    ''' <summary>
    ''' Blocks the calling thread for one second. It then loads a separate copy of the stored row by
    ''' key and inserts a LogFechamentoDiarioBO with the key, the three closing dates, the current
    ''' time and the user from Contexto.CdUsuario. A key of 0 makes _consultar throw before any log
    ''' is written.
    ''' </summary>
    Friend Sub SalvarLogFechamentoDiario()
        
        'Começo da funçao para salvar o Log
        'Chamo um Thread.Sleep para fazer a thread parar por 1 segundo
        System.Threading.Thread.Sleep(1000)

        'Crio o objeto e preencho os campos com a versao de salvamento
        Dim daoLogFechamentoDiario As New LogFechamentoDiarioBO(Me.BDados)
        ' A separate object keeps this instance's unsaved values out of the log, which mirrors
        ' only what the database holds at this moment.
        Dim daoFechamentoDiarioSalvar As New FechamentoDiarioBO(Me.BDados)
        With daoFechamentoDiarioSalvar
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            ._consultar()

            With daoLogFechamentoDiario
                .CdPessoaUsuaria = daoFechamentoDiarioSalvar.CdPessoaUsuaria
                .DtFechamentoCaixa = daoFechamentoDiarioSalvar.DtFechamentoCaixa
                .DtFechamentoFiscal = daoFechamentoDiarioSalvar.DtFechamentoFiscal
                .DtFechamentoGerencial = daoFechamentoDiarioSalvar.DtFechamentoGerencial
                ' DtEdicao is the time the log is written, not the record's DtUltimaEdicao.
                .DtEdicao = Now
                .CdUsuarioEdicao = Contexto.CdUsuario

                ._incluir()

            End With
        End With

    End Sub

#End Region

End Class
