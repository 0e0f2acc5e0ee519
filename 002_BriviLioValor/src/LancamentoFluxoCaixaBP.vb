' Business layer for cash-flow entries (LancamentoFluxoCaixaBO) over one shared BancoDeDados. Each
' public method opens the connection, runs _acessoPermitido, calls a DAL that FabricaDeDados
' builds, and closes the connection in Finally. Reads turn each DbDataReader row into a BO bound
' to that same BancoDeDados, or into a PosicaoFinanceiraVO for the two position reports. Writes
' pass BDados into each BO through DefinirBDados before calling its underscore method. The Friend
' underscore methods neither open nor close the connection, so they need a caller that already
' holds it open, such as the instance built by the Friend constructor in
' GerarLancamentoFluxoCaixa.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum

Public Class LancamentoFluxoCaixaBP

    ''' <summary>
    ''' Every method reads this one database object, and every BO this class creates or saves is
    ''' handed this same instance, so they all share its connection state.
    ''' </summary>
    Dim _BDados As BancoDeDados
    Dim _usuarioVO As UsuarioVO

    ''' <summary>
    ''' This constructor always throws, so an instance can only be built with a module and user, or
    ''' with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LancamentoFluxoCaixaBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Each listed module yields a BancoDeDados for that same module with an empty second argument;
    ''' for a module with no case here, no branch runs and _BDados stays Nothing. The ByRef
    ''' parameters are only read, never reassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

        Select Case NoModuloSistema
            Case ModuloSistema.NFeTransmissor : _BDados = New BancoDeDados(ModuloSistema.NFeTransmissor, "")
            Case ModuloSistema.NFeGerenciador : _BDados = New BancoDeDados(ModuloSistema.NFeGerenciador, "")
            Case ModuloSistema.CTeTransmissor : _BDados = New BancoDeDados(ModuloSistema.CTeTransmissor, "")
            Case ModuloSistema.CTeGerenciador : _BDados = New BancoDeDados(ModuloSistema.CTeGerenciador, "")
            Case ModuloSistema.SEFAZTransmissor : _BDados = New BancoDeDados(ModuloSistema.SEFAZTransmissor, "")
            Case ModuloSistema.TransmissorContabil : _BDados = New BancoDeDados(ModuloSistema.TransmissorContabil, "")
            Case ModuloSistema.MDFeTransmissor : _BDados = New BancoDeDados(ModuloSistema.MDFeTransmissor, "")
            Case ModuloSistema.NFSeTransmissor : _BDados = New BancoDeDados(ModuloSistema.NFSeTransmissor, "")
            Case ModuloSistema.SEFAZCTeTransmissor : _BDados = New BancoDeDados(ModuloSistema.SEFAZCTeTransmissor, "")
            Case ModuloSistema.WebFiscal : _BDados = New BancoDeDados(ModuloSistema.WebFiscal, "")
            Case ModuloSistema.ClienteEmail : _BDados = New BancoDeDados(ModuloSistema.ClienteEmail, "")

            Case ModuloSistema.VALOR_SISTEMAS_APP : _BDados = New BancoDeDados(ModuloSistema.VALOR_SISTEMAS_APP, "")
        End Select
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so this instance's methods act on
    ''' a connection the caller has already opened and will close.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoLancamentoFluxoCaixa(DsAndamento As String)

    ''' <summary>
    ''' An omitted Integer filter is Nothing, which for Integer is 0, and an omitted Date is
    ''' Date.MinValue; these values reach DAL._consultar unchanged. For example,
    ''' Consultar(CdPessoaUsuaria:=7) sends 0 for every other code and Date.MinValue for both dates.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdContaGerencial As Integer = Nothing, Optional ByVal CdLancamentoFluxoCaixa As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdTipoLancamentoFluxoCaixa As Integer = Nothing, Optional ByVal DtLancamentoFluxoCaixaInicial As Date = Nothing, Optional ByVal DtLancamentoFluxoCaixaFinal As Date = Nothing, Optional NoLancamentoCaixaGeral As Integer = Nothing, Optional NoLanCcBancaria As Integer = Nothing, Optional NoOrigemLancamentoFluxoCaixa As Integer = Nothing) As List(Of BriviLio.Valor.LancamentoFluxoCaixaBO)
        Dim DAL As ILancamentoFluxoCaixaDAL
        DAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL
        Dim myDataReader As DbDataReader = Nothing
        Dim lst As New List(Of LancamentoFluxoCaixaBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            myDataReader = DAL._consultar(BDados, CdContaGerencial, CdLancamentoFluxoCaixa, CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa, DtLancamentoFluxoCaixaInicial, DtLancamentoFluxoCaixaFinal, NoLancamentoCaixaGeral, NoLanCcBancaria, NoOrigemLancamentoFluxoCaixa)
            ' Every row becomes a new BO constructed with this instance's BDados, so later saves
            ' from that BO use the same database.
            While myDataReader.Read
                Dim d As New LancamentoFluxoCaixaBO(BDados)
                With d
                    ' Each column is tested for DBNull before it is assigned; a NULL column leaves
                    ' the property at its type's default (Nothing), so a NULL Cd_ContaGerencial on
                    ' a numeric property reads back as 0 and cannot be told apart from a stored 0.
                    If Not myDataReader("Cd_ContaGerencial") Is DBNull.Value Then
                        .CdContaGerencial = myDataReader("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = Nothing
                    End If
                    If Not myDataReader("Cd_LancamentoFluxoCaixa") Is DBNull.Value Then
                        .CdLancamentoFluxoCaixa = myDataReader("Cd_LancamentoFluxoCaixa")
                    Else
                        .CdLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = myDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not myDataReader("Cd_TipoLancamentoFluxoCaixa") Is DBNull.Value Then
                        .CdTipoLancamentoFluxoCaixa = myDataReader("Cd_TipoLancamentoFluxoCaixa")
                    Else
                        .CdTipoLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Dt_LancamentoFluxoCaixa") Is DBNull.Value Then
                        .DtLancamentoFluxoCaixa = myDataReader("Dt_LancamentoFluxoCaixa")
                    Else
                        .DtLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = myDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not myDataReader("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = myDataReader("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = Nothing
                    End If
                    If Not myDataReader("No_LanCcBancaria") Is DBNull.Value Then
                        .NoLanCcBancaria = myDataReader("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If Not myDataReader("No_OrigemLancamentoFluxoCaixa") Is DBNull.Value Then
                        .NoOrigemLancamentoFluxoCaixa = myDataReader("No_OrigemLancamentoFluxoCaixa")
                    Else
                        .NoOrigemLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Vl_LancamentoFluxoCaixa") Is DBNull.Value Then
                        .VlLancamentoFluxoCaixa = myDataReader("Vl_LancamentoFluxoCaixa")
                    Else
                        .VlLancamentoFluxoCaixa = Nothing
                    End If
                    ' Unlike the other columns, a NULL checksum becomes String.Empty instead of
                    ' Nothing, so callers can compare it as a string without a null test.
                    If Not myDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = myDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = String.Empty
                    End If
                End With
                lst.Add(d)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader. The reader stays Nothing if the
            ' exception came before the DAL returned, which is why it is tested before Close.
            BDados.FecharConexao()
            If Not myDataReader Is Nothing Then
                myDataReader.Close()
            End If
        End Try
        ' When the query returns no rows, the result is an empty list, not Nothing.
        Return lst
    End Function

    Public Function Obter(ByRef CdLancamentoFluxoCaixa As Integer, ByRef CdPessoaUsuaria As Integer) As LancamentoFluxoCaixaBO
        ' The search is rejected only when both codes are 0; with And, either code alone is
        ' enough, so (0, 5) goes through and (0, 0) throws.
        If CdLancamentoFluxoCaixa = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da LancamentoFluxoCaixa, não foi informado o código para pesquisa")
        Dim DAL As ILancamentoFluxoCaixaDAL
        DAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL
        ' There is no initializer, but a local reference still starts as Nothing, so the Is
        ' Nothing test in Finally holds when the DAL call never returned.
        Dim myDataReader As DbDataReader
        Dim d As LancamentoFluxoCaixaBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            myDataReader = DAL._obter(BDados, CdLancamentoFluxoCaixa, CdPessoaUsuaria)
            ' Only the first row is read; if more rows match, the rest are ignored.
            If myDataReader.Read Then
                d = New LancamentoFluxoCaixaBO(BDados)
                With d
                    If Not myDataReader("Cd_ContaGerencial") Is DBNull.Value Then
                        .CdContaGerencial = myDataReader("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = Nothing
                    End If
                    If Not myDataReader("Cd_LancamentoFluxoCaixa") Is DBNull.Value Then
                        .CdLancamentoFluxoCaixa = myDataReader("Cd_LancamentoFluxoCaixa")
                    Else
                        .CdLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = myDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not myDataReader("Cd_TipoLancamentoFluxoCaixa") Is DBNull.Value Then
                        .CdTipoLancamentoFluxoCaixa = myDataReader("Cd_TipoLancamentoFluxoCaixa")
                    Else
                        .CdTipoLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Dt_LancamentoFluxoCaixa") Is DBNull.Value Then
                        .DtLancamentoFluxoCaixa = myDataReader("Dt_LancamentoFluxoCaixa")
                    Else
                        .DtLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = myDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not myDataReader("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = myDataReader("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = Nothing
                    End If
                    If Not myDataReader("No_LanCcBancaria") Is DBNull.Value Then
                        .NoLanCcBancaria = myDataReader("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If Not myDataReader("No_OrigemLancamentoFluxoCaixa") Is DBNull.Value Then
                        .NoOrigemLancamentoFluxoCaixa = myDataReader("No_OrigemLancamentoFluxoCaixa")
                    Else
                        .NoOrigemLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Vl_LancamentoFluxoCaixa") Is DBNull.Value Then
                        .VlLancamentoFluxoCaixa = myDataReader("Vl_LancamentoFluxoCaixa")
                    Else
                        .VlLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = myDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = String.Empty
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not myDataReader Is Nothing Then
                myDataReader.Close()
            End If
        End Try
        ' Returns Nothing when the DAL finds no row, so callers must test the result before using
        ' it.
        Return d
    End Function
    ''' <summary>
    ''' Funçao utilizada para sincronizaçao de estações clientes com base central
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdContaGerencial As Integer = Nothing, Optional ByVal CdLancamentoFluxoCaixa As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdTipoLancamentoFluxoCaixa As Integer = Nothing, Optional ByVal DtLancamentoFluxoCaixaInicial As Date = Nothing, Optional ByVal DtLancamentoFluxoCaixaFinal As Date = Nothing, Optional NoLancamentoCaixaGeral As Integer = Nothing, Optional NoLanCcBancaria As Integer = Nothing, Optional NoOrigemLancamentoFluxoCaixa As Integer = Nothing) As List(Of LancamentoFluxoCaixaBO)
        ' Same filters and column mapping as Consultar, but the connection is neither opened nor
        ' closed here; the caller must open BDados first and close it afterwards.
        Dim DAL As ILancamentoFluxoCaixaDAL
        DAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL
        Dim myDataReader As DbDataReader = Nothing
        Dim lst As New List(Of LancamentoFluxoCaixaBO)
        Try
            ' This check runs on whatever connection state the caller left, because nothing is
            ' opened in this method.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            myDataReader = DAL._consultar(BDados, CdContaGerencial, CdLancamentoFluxoCaixa, CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa, DtLancamentoFluxoCaixaInicial, DtLancamentoFluxoCaixaFinal, NoLancamentoCaixaGeral, NoLanCcBancaria, NoOrigemLancamentoFluxoCaixa)
            While myDataReader.Read
                Dim d As New LancamentoFluxoCaixaBO(BDados)
                With d
                    If Not myDataReader("Cd_ContaGerencial") Is DBNull.Value Then
                        .CdContaGerencial = myDataReader("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = Nothing
                    End If
                    If Not myDataReader("Cd_LancamentoFluxoCaixa") Is DBNull.Value Then
                        .CdLancamentoFluxoCaixa = myDataReader("Cd_LancamentoFluxoCaixa")
                    Else
                        .CdLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = myDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not myDataReader("Cd_TipoLancamentoFluxoCaixa") Is DBNull.Value Then
                        .CdTipoLancamentoFluxoCaixa = myDataReader("Cd_TipoLancamentoFluxoCaixa")
                    Else
                        .CdTipoLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Dt_LancamentoFluxoCaixa") Is DBNull.Value Then
                        .DtLancamentoFluxoCaixa = myDataReader("Dt_LancamentoFluxoCaixa")
                    Else
                        .DtLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = myDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not myDataReader("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = myDataReader("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = Nothing
                    End If
                    If Not myDataReader("No_LanCcBancaria") Is DBNull.Value Then
                        .NoLanCcBancaria = myDataReader("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If Not myDataReader("No_OrigemLancamentoFluxoCaixa") Is DBNull.Value Then
                        .NoOrigemLancamentoFluxoCaixa = myDataReader("No_OrigemLancamentoFluxoCaixa")
                    Else
                        .NoOrigemLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Vl_LancamentoFluxoCaixa") Is DBNull.Value Then
                        .VlLancamentoFluxoCaixa = myDataReader("Vl_LancamentoFluxoCaixa")
                    Else
                        .VlLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = myDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = String.Empty
                    End If
                End With
                lst.Add(d)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed in Finally, leaving the connection open for the caller's
            ' next step.
            If Not myDataReader Is Nothing Then
                myDataReader.Close()
            End If
        End Try
        Return lst
    End Function

    ''' <summary>
    ''' Funçao utilizada para sincronizaçao de estações clientes com base central
    ''' </summary>
    Friend Function _obter(ByRef CdLancamentoFluxoCaixa As Integer, ByRef CdPessoaUsuaria As Integer) As LancamentoFluxoCaixaBO
        ' The same rule as Obter applies: both codes 0 throws, and any non-zero code lets the
        ' search go ahead.
        If CdLancamentoFluxoCaixa = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da LancamentoFluxoCaixa, não foi informado o código para pesquisa")
        Dim DAL As ILancamentoFluxoCaixaDAL
        DAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL
        Dim myDataReader As DbDataReader
        Dim d As LancamentoFluxoCaixaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The lookup runs on the caller's open connection; this method does not open or close
            ' it.
            myDataReader = DAL._obter(BDados, CdLancamentoFluxoCaixa, CdPessoaUsuaria)
            If myDataReader.Read Then
                d = New LancamentoFluxoCaixaBO(BDados)
                With d
                    If Not myDataReader("Cd_ContaGerencial") Is DBNull.Value Then
                        .CdContaGerencial = myDataReader("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = Nothing
                    End If
                    If Not myDataReader("Cd_LancamentoFluxoCaixa") Is DBNull.Value Then
                        .CdLancamentoFluxoCaixa = myDataReader("Cd_LancamentoFluxoCaixa")
                    Else
                        .CdLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = myDataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not myDataReader("Cd_TipoLancamentoFluxoCaixa") Is DBNull.Value Then
                        .CdTipoLancamentoFluxoCaixa = myDataReader("Cd_TipoLancamentoFluxoCaixa")
                    Else
                        .CdTipoLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Dt_LancamentoFluxoCaixa") Is DBNull.Value Then
                        .DtLancamentoFluxoCaixa = myDataReader("Dt_LancamentoFluxoCaixa")
                    Else
                        .DtLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = myDataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not myDataReader("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = myDataReader("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = Nothing
                    End If
                    If Not myDataReader("No_LanCcBancaria") Is DBNull.Value Then
                        .NoLanCcBancaria = myDataReader("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If Not myDataReader("No_OrigemLancamentoFluxoCaixa") Is DBNull.Value Then
                        .NoOrigemLancamentoFluxoCaixa = myDataReader("No_OrigemLancamentoFluxoCaixa")
                    Else
                        .NoOrigemLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("Vl_LancamentoFluxoCaixa") Is DBNull.Value Then
                        .VlLancamentoFluxoCaixa = myDataReader("Vl_LancamentoFluxoCaixa")
                    Else
                        .VlLancamentoFluxoCaixa = Nothing
                    End If
                    If Not myDataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = myDataReader("No_CheckSum")
                    Else
                        .NoCheckSum = String.Empty
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader; the connection is still the caller's to close.
            If Not myDataReader Is Nothing Then
                myDataReader.Close()
            End If
        End Try
        ' Nothing is returned when no row matches.
        Return d
    End Function


    ''' <summary>
    ''' Only BOs whose FoiAtualizado is True are written; the rest are skipped without error. All
    ''' writes share one transaction, so they commit together or not at all.
    ''' </summary>
    Public Sub Salvar(ByRef LancamentoFluxoCaixaBO As List(Of LancamentoFluxoCaixaBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The permission check runs on a connection closed before the scope is created; the
            ' connection is then reopened inside the scope so the writes run on a connection
            ' opened within it.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one, so an outer
            ' caller's rollback does not undo these saves once this scope completes.
            Using t As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each d As LancamentoFluxoCaixaBO In LancamentoFluxoCaixaBO
                    If d.FoiAtualizado Then
                        ' Binding each BO to this BDados before _salvar makes it write on the
                        ' connection opened inside the scope rather than on any database it held
                        ' before.
                        d.DefinirBDados(BDados)
                        d._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeded; an exception skips it, and
                ' disposing the scope then rolls back every save in the batch. An empty list
                ' completes with no writes.
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, and also when the permission
            ' check itself threw.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one saves without checking FoiAtualizado, so the BO is
    ''' written even if it was never changed.
    ''' </summary>
    Public Sub Salvar(ByRef LancamentoFluxoCaixaBO As LancamentoFluxoCaixaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using t As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Binds the BO to the connection reopened inside the scope before it saves itself.
                LancamentoFluxoCaixaBO.DefinirBDados(BDados)
                LancamentoFluxoCaixaBO._salvar()
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The check uses the "Alterar" permission, not "Incluir". The returned BO holds this BDados,
    ''' but Finally closes the connection before the caller receives it.
    ''' </summary>
    Public Function Novo() As LancamentoFluxoCaixaBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New LancamentoFluxoCaixaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope, so the insert commits on its own. The Integer returned is
    ''' whatever the BO's _incluir produces.
    ''' </summary>
    Public Function Incluir(ByRef LancamentoFluxoCaixa As LancamentoFluxoCaixaBO) As Integer

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            LancamentoFluxoCaixa.DefinirBDados(BDados)
            Return LancamentoFluxoCaixa._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one BO directly on the open connection, with no transaction scope, unlike Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef LancamentoFluxoCaixa As LancamentoFluxoCaixaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            LancamentoFluxoCaixa.DefinirBDados(BDados)
            LancamentoFluxoCaixa._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every BO in the list is deleted, with no FoiAtualizado filter, inside one RequiresNew scope,
    ''' so a failure on any item rolls back the deletes already made in the batch.
    ''' </summary>
    Public Sub Excluir(ByRef LancamentoFluxoCaixaBO As List(Of LancamentoFluxoCaixaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            ' As in Salvar, the connection is closed after the check and reopened inside the
            ' scope, so the deletes run on a connection opened within the transaction.
            BDados.FecharConexao()
            Using t As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each d As LancamentoFluxoCaixaBO In LancamentoFluxoCaixaBO
                    d.DefinirBDados(BDados)
                    d._excluir()
                Next
                ' Reached only when every _excluir succeeded; otherwise disposing the scope undoes
                ' the whole batch.
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete with the same close-then-reopen order and its own RequiresNew
    ''' transaction, committed only when _excluir returns normally.
    ''' </summary>
    Public Sub Excluir(ByRef LancamentoFluxoCaixaBO As LancamentoFluxoCaixaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using t As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LancamentoFluxoCaixaBO.DefinirBDados(BDados)
                LancamentoFluxoCaixaBO._excluir()
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for each of the five listed operation names and throws for any other name, so a
    ''' misspelled name passed by a caller surfaces as this exception, not as the caller's own
    ''' permission message.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim ret As Boolean = False

        ' Loads the user for the stored UsuarioVO through BDados, which is why every caller runs
        ' this check only after the connection is open.
        Dim usuario As UsuarioBO = BriviLio.Valor.Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                ret = True
            Case "Incluir"
                ret = True
            Case "Alterar"
                ret = True
            Case "Excluir"
                ret = True
            Case "Imprimir"
                ret = True
            Case Else
                ' For an unknown name such as "Imprimir2", the message reads "O usuário não tem
                ' permissão para modulo  : Imprimir2 procure o suporte técnico", with the name and
                ' the advice joined into the single placeholder.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return ret
    End Function

#Region "Funçoes do Desktop"

    ''' <summary>
    ''' Summary position rows are returned as display-ready PosicaoFinanceiraVO objects: text fields
    ''' and a pre-formatted total string, read from the DAL with the user code, the DsSerieHD value
    ''' and the date range.
    ''' </summary>
    Public Function ConsultarPosicaoFinanceiraSintetica(ByVal CdPessoaUsuaria As Integer, ByVal DsSerieHD As String, ByVal DtInicial As Date, ByVal DtFinal As Date) As List(Of PosicaoFinanceiraVO)
        Dim DAL As ILancamentoFluxoCaixaDAL
        DAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL
        Dim myDataReader As DbDataReader = Nothing
        Dim lst As New List(Of PosicaoFinanceiraVO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            myDataReader = DAL._consultarPosicaoFinanceiraSintetica(BDados, CdPessoaUsuaria, DsSerieHD, DtInicial, DtFinal)
            While myDataReader.Read
                Dim d As New PosicaoFinanceiraVO
                With d

                    ' A NULL group number becomes String.Empty, while a NULL group description
                    ' becomes 0, so the defaults here differ from what the field names suggest.
                    If Not myDataReader("No_Grupo") Is DBNull.Value Then
                        .NoGrupo = myDataReader("No_Grupo")
                    Else
                        .NoGrupo = String.Empty
                    End If
                    If Not myDataReader("Ds_Grupo") Is DBNull.Value Then
                        .DsGrupo = myDataReader("Ds_Grupo")
                    Else
                        .DsGrupo = 0
                    End If
                    If Not myDataReader("No_Item") Is DBNull.Value Then
                        .NoItem = myDataReader("No_Item")
                    Else
                        .NoItem = Nothing
                    End If
                    If Not myDataReader("Ds_Item") Is DBNull.Value Then
                        .DsItem = myDataReader("Ds_Item")
                    Else
                        .DsItem = String.Empty
                    End If
                    If Not myDataReader("Vl_Total") Is DBNull.Value Then
                        ' The total is stored as formatted text; 1234567.5 gives "1,234,567.50"
                        ' with invariant separators, and the group and decimal marks follow the
                        ' current culture, so "1.234.567,50" appears where the comma is the
                        ' decimal mark. The 0 placeholders make a zero total "0.00".
                        .VlTotal = Format(myDataReader("Vl_Total"), "###,###,##0.00")
                    Else
                        ' A NULL total becomes an empty string, not "0.00", so a missing total and
                        ' a zero total look different on screen.
                        .VlTotal = String.Empty
                    End If

                End With
                lst.Add(d)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not myDataReader Is Nothing Then
                myDataReader.Close()
            End If
        End Try
        Return lst
    End Function

    ''' <summary>
    ''' Detail rows for one group and item of the summary, filtered by DsSerieHD, NoGrupo and
    ''' NoItem, are turned into VOs carrying the person, due date and formatted total.
    ''' </summary>
    Public Function ConsultarPosicaoFinanceiraAnalitica(ByVal DsSerieHD As String, ByVal NoGrupo As Integer, ByVal NoItem As Integer) As List(Of PosicaoFinanceiraVO)
        Dim DAL As ILancamentoFluxoCaixaDAL
        DAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL
        Dim myDataReader As DbDataReader = Nothing
        Dim lst As New List(Of PosicaoFinanceiraVO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The same DsSerieHD value sent to the summary query must be used here for the detail
            ' to match it.
            myDataReader = DAL._consultarPosicaoFinanceiraAnalitica(BDados, DsSerieHD, NoGrupo, NoItem)
            While myDataReader.Read
                Dim d As New PosicaoFinanceiraVO
                With d

                    If Not myDataReader("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = myDataReader("Cd_Pessoa")
                    Else
                        .CdPessoa = Nothing
                    End If
                    If Not myDataReader("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = myDataReader("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not myDataReader("Dt_Vencimento") Is DBNull.Value Then
                        ' Due dates become text with day and month padded to two digits, so day 5
                        ' of month 3 gives "05/03/" followed by the four-digit year; the "/" is
                        ' replaced by the current culture's date separator.
                        .DtVencimento = Format(myDataReader("Dt_Vencimento"), "dd/MM/yyyy")
                    Else
                        .DtVencimento = Nothing
                    End If
                    If Not myDataReader("Vl_Total") Is DBNull.Value Then
                        ' Uses the same number format as the summary, so a detail total and its
                        ' summary total print alike.
                        .VlTotal = Format(myDataReader("Vl_Total"), "###,###,##0.00")
                    Else
                        .VlTotal = String.Empty
                    End If

                End With
                lst.Add(d)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not myDataReader Is Nothing Then
                myDataReader.Close()
            End If
        End Try
        Return lst
    End Function

    ''' <summary>
    ''' Rotina que salva os lançamenots de fluxo de caixa feita a inclusao de um lancamento no ccbancario
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="CdPessoaUsuaria">Pessoa usuaria conta conrto</param>
    ''' <param name="DsLanCcBancaria">Descriçao do estorno conta corrente</param>
    Public Sub GerarLancamentoFluxoCaixa(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DsLanCcBancaria As String)
        ' The BDados parameter hides the property, so this method opens, uses and closes the
        ' database passed in, not this instance's own.
        Try
            BDados.AbrirConexao()
            ' A second BP built with the Friend constructor over the passed database and the same
            ' user lets the Friend routine run its permission check and DAL call on the connection
            ' just opened.
            Dim bp As New LancamentoFluxoCaixaBP(BDados, _usuarioVO)
            bp._gerarLancamentoFluxoCaixa(CdPessoaUsuaria, DsLanCcBancaria)
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the passed database's connection even when the generation fails.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Neither opens nor closes the connection and starts no transaction, so the caller must hold
    ''' BDados open; the DAL then writes the cash-flow entries for the given user code and
    ''' bank-entry description.
    ''' </summary>
    Friend Sub _gerarLancamentoFluxoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal DsLanCcBancaria As String)
        Dim DAL As ILancamentoFluxoCaixaDAL
        DAL = FabricaDeDados.FabricarLancamentoFluxoCaixaDAL
        ' The check uses "Incluir", since this routine only adds entries.
        If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para incluir")
        DAL._gerarLancamentoFluxoDeCaixa(BDados, CdPessoaUsuaria, DsLanCcBancaria)
    End Sub
#End Region

#Region "Funçoes para o projeto"
#End Region


End Class
