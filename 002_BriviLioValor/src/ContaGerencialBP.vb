' Business-layer access to management accounts (ContaGerencialBO) over one BancoDeDados connection
' held per instance. A typical public call opens that connection, passes the permission gate
' _acessoPermitido, and then does one of two things: it asks an IContaGerencialDAL from
' FabricaDeDados for a DbDataReader, or it tells the business objects to persist themselves. The
' connection is closed in Finally. Read methods turn each row into a new ContaGerencialBO bound to
' the same BDados, mapping DBNull to Nothing or String.Empty. Batch and single Salvar/Excluir
' reopen the connection inside a fresh TransactionScope so that one failure undoes the whole call.
' The Friend members _consultar and _obter neither open nor close the connection, so they run on
' one the caller already manages.
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' One instance keeps a single BancoDeDados and the caller's UsuarioVO for its whole life. Every
''' method reuses that same connection object, opening and closing it around each call, and business
''' objects created or saved here are bound to it as well.
''' </summary>
Public Class ContaGerencialBP

    ''' <summary>
    ''' Connection wrapper chosen by the constructor. Every query, the permission lookup and each BO
    ''' passed through DefinirBDados use this one object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check; it is stored as given, with
    ''' no null check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws ContrutorBPSemModuloException, so an instance can only come from the
    ''' module-based or the BancoDeDados-based constructor.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ContaGerencialBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module, always with an empty second argument. Each of
    ''' the eleven cases passes back the very enum value it matched. A module value not listed
    ''' leaves _BDados at Nothing. Both parameters are ByRef but neither is reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.CAIXA
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CAIXA, "")
            Case Comum.Enumerador.ModuloSistema.CONTABIL
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CONTABIL, "")
            Case Comum.Enumerador.ModuloSistema.EXTRATO
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EXTRATO, "")
            Case Comum.Enumerador.ModuloSistema.IMOB
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.IMOB, "")
            Case Comum.Enumerador.ModuloSistema.SISTEMAS
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SISTEMAS, "")
            Case Comum.Enumerador.ModuloSistema.GESTAOCONTABIL
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GESTAOCONTABIL, "")
            Case Comum.Enumerador.ModuloSistema.ASSOCIADO
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ASSOCIADO, "")
            Case Comum.Enumerador.ModuloSistema.CAIXA_ASSOCIADO
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CAIXA_ASSOCIADO, "")
            Case Comum.Enumerador.ModuloSistema.IMOBASSOCIADO
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.IMOBASSOCIADO, "")
            Case Comum.Enumerador.ModuloSistema.EXTRATO_ASSOCIADO
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EXTRATO_ASSOCIADO, "")
            Case Comum.Enumerador.ModuloSistema.CONTROLADORIA
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CONTROLADORIA, "")

        End Select
        ' Stored after the Select in every case, including when no module case matched.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend overload that shares an existing BancoDeDados instead of creating one. Work done
    ''' through this instance therefore runs on the creator's connection, which is what _consultar
    ''' and _obter expect.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Exposes the shared connection so callers and the BOs built here reach the same object that
    ''' this class opens and closes.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Filtered list query. Defaults 0, "" and -1 are forwarded unchanged to the DAL's _consultar,
    ''' which decides how each filter applies. The result is an empty list when no row matches,
    ''' never Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdContaGerencial As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NmContaGerencial As String = "", Optional NoNivel As Integer = 0, Optional IcFolha As Integer = -1) As List(Of ContaGerencialBO)
        Dim contaGerencialDAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim Registro As Common.DbDataReader = Nothing
        Dim lstContaGerencialBO As New List(Of ContaGerencialBO)
        Try
            ' Opened before the permission check because _acessoPermitido resolves the user
            ' through Contexto._obterUsuario with this BDados.
            Me.BDados.AbrirConexao()
            ' A refused check throws ErroGenericoException from inside the Try, so the Finally
            ' below still closes the connection.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader is filled by the DAL and read by column name below. Its result set must
            ' contain all seventeen names used, or the indexer throws on the first missing one.
            Registro = contaGerencialDAL._consultar(Me.BDados, CdContaGerencial, CdPessoaUsuaria, NmContaGerencial, NoNivel, IcFolha)
            While Registro.Read()
                ' Each row gets a new BO built with this BDados, so later DefinirBDados/_salvar
                ' calls can run on the same connection.
                Dim contaGerencialBO As ContaGerencialBO = New ContaGerencialBO(Me.BDados)
                With contaGerencialBO
                    ' Same DBNull rule on every line: numeric and code columns get Nothing, so a
                    ' NULL Cd_Despesa leaves CdDespesa at its type default, while text columns get
                    ' String.Empty. Each line uses the single-line If ... : Else : form.
                    If Not Registro("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = Registro("Cd_ContaGerencial") : Else : .CdContaGerencial = Nothing
                    If Not Registro("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Registro("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing
                    If Not Registro("Cd_ContaDRE") Is DBNull.Value Then .CdContaDRE = Registro("Cd_ContaDRE") : Else : .CdContaDRE = Nothing
                    If Not Registro("Cd_Despesa") Is DBNull.Value Then .CdDespesa = Registro("Cd_Despesa") : Else : .CdDespesa = Nothing
                    If Not Registro("Cd_LancDespesa") Is DBNull.Value Then .CdLancDespesa = Registro("Cd_LancDespesa") : Else : .CdLancDespesa = Nothing
                    If Not Registro("Cd_Nivel1") Is DBNull.Value Then .CdNivel1 = Registro("Cd_Nivel1") : Else : .CdNivel1 = Nothing
                    If Not Registro("Cd_Nivel2") Is DBNull.Value Then .CdNivel2 = Registro("Cd_Nivel2") : Else : .CdNivel2 = Nothing
                    If Not Registro("Cd_Nivel3") Is DBNull.Value Then .CdNivel3 = Registro("Cd_Nivel3") : Else : .CdNivel3 = Nothing
                    If Not Registro("Cd_Nivel4") Is DBNull.Value Then .CdNivel4 = Registro("Cd_Nivel4") : Else : .CdNivel4 = Nothing
                    If Not Registro("Cd_Nivel5") Is DBNull.Value Then .CdNivel5 = Registro("Cd_Nivel5") : Else : .CdNivel5 = Nothing
                    If Not Registro("Ic_Folha") Is DBNull.Value Then .IcFolha = Registro("Ic_Folha") : Else : .IcFolha = Nothing
                    If Not Registro("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Registro("Ic_Sincronizado") : Else : .IcSincronizado = Nothing
                    If Not Registro("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = Registro("Nm_ContaGerencial") : Else : .NmContaGerencial = String.Empty
                    ' Dt_Lancamento follows the text rule and receives String.Empty when NULL.
                    If Not Registro("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = Registro("Dt_Lancamento") : Else : .DtLancamento = String.Empty
                    If Not Registro("Ds_ContaDRE") Is DBNull.Value Then .DsContaDRE = Registro("Ds_ContaDRE") : Else : .DsContaDRE = String.Empty
                    If Not Registro("NmConta") Is DBNull.Value Then .NmConta = Registro("NmConta") : Else : .NmConta = String.Empty
                    ' No_CheckSum is copied as read; nothing here checks or recomputes it.
                    If Not Registro("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Registro("No_CheckSum") : Else : .NoCheckSum = Nothing
                End With
                ' Rows are appended in reader order; no sorting or de-duplication happens here.
                lstContaGerencialBO.Add(contaGerencialBO)
            End While

        Catch ex As Exception
            ' Any failure, including the permission refusal, leaves through here after the Finally
            ' has run.
            Throw ex
        Finally
            ' Runs on success and on every exception: the connection is closed first, then the
            ' reader, if one was returned.
            Me.BDados.FecharConexao()
            If Registro IsNot Nothing Then
                Registro.Close()
            End If
        End Try
        Return lstContaGerencialBO
    End Function

    ''' <summary>
    ''' Single-record lookup. It throws a plain Exception only when both codes are 0; for example
    ''' (0, 7) or (12, 0) still reaches the DAL. The codes are ByRef but are only read. It returns
    ''' Nothing when no row comes back.
    ''' </summary>
    Public Function Obter(ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) As ContaGerencialBO
        ' `And` evaluates both comparisons; the guard fires only for the pair (0, 0).
        If (CdContaGerencial = 0 And CdPessoaUsuaria = 0) Then
            Throw New Exception("Erro na consulta da ContaGerencial, não foi informado o código para pesquisa")
        End If

        Dim contaGerencialDAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim Registro As Common.DbDataReader = Nothing
        Dim contaGerencialBO As ContaGerencialBO = Nothing
        Try
            ' Connection opened before the check for the same reason as in Consultar: the user
            ' lookup needs BDados.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL's _obter receives both codes as given; which one drives the search is
            ' decided there.
            Registro = contaGerencialDAL._obter(Me.BDados, CdContaGerencial, CdPessoaUsuaria)
            ' Only the first row is read; any further rows in the reader are ignored and closed
            ' with it in Finally.
            If Registro.Read() Then
                contaGerencialBO = New ContaGerencialBO(Me.BDados)
                With contaGerencialBO
                    If Not Registro("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = Registro("Cd_ContaGerencial") : Else : .CdContaGerencial = Nothing
                    If Not Registro("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Registro("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing
                    If Not Registro("Cd_ContaDRE") Is DBNull.Value Then .CdContaDRE = Registro("Cd_ContaDRE") : Else : .CdContaDRE = Nothing
                    If Not Registro("Cd_Despesa") Is DBNull.Value Then .CdDespesa = Registro("Cd_Despesa") : Else : .CdDespesa = Nothing
                    If Not Registro("Cd_LancDespesa") Is DBNull.Value Then .CdLancDespesa = Registro("Cd_LancDespesa") : Else : .CdLancDespesa = Nothing
                    If Not Registro("Cd_Nivel1") Is DBNull.Value Then .CdNivel1 = Registro("Cd_Nivel1") : Else : .CdNivel1 = Nothing
                    If Not Registro("Cd_Nivel2") Is DBNull.Value Then .CdNivel2 = Registro("Cd_Nivel2") : Else : .CdNivel2 = Nothing
                    If Not Registro("Cd_Nivel3") Is DBNull.Value Then .CdNivel3 = Registro("Cd_Nivel3") : Else : .CdNivel3 = Nothing
                    If Not Registro("Cd_Nivel4") Is DBNull.Value Then .CdNivel4 = Registro("Cd_Nivel4") : Else : .CdNivel4 = Nothing
                    If Not Registro("Cd_Nivel5") Is DBNull.Value Then .CdNivel5 = Registro("Cd_Nivel5") : Else : .CdNivel5 = Nothing
                    If Not Registro("Ic_Folha") Is DBNull.Value Then .IcFolha = Registro("Ic_Folha") : Else : .IcFolha = Nothing
                    If Not Registro("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Registro("Ic_Sincronizado") : Else : .IcSincronizado = Nothing
                    If Not Registro("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = Registro("Nm_ContaGerencial") : Else : .NmContaGerencial = String.Empty
                    If Not Registro("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = Registro("Dt_Lancamento") : Else : .DtLancamento = String.Empty
                    If Not Registro("Ds_ContaDRE") Is DBNull.Value Then .DsContaDRE = Registro("Ds_ContaDRE") : Else : .DsContaDRE = String.Empty
                    If Not Registro("NmConta") Is DBNull.Value Then .NmConta = Registro("NmConta") : Else : .NmConta = String.Empty
                    If Not Registro("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Registro("No_CheckSum") : Else : .NoCheckSum = Nothing
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Registro IsNot Nothing Then
                Registro.Close()
            End If
        End Try
        ' Stays Nothing when Read found no row, so callers must test the result before use.
        Return contaGerencialBO
    End Function

    ''' <summary>
    ''' Friend counterpart of Consultar without a level filter: it always passes 0 for the DAL's
    ''' level argument. It neither opens nor closes BDados, so the caller must already have the
    ''' connection open, for example through the BancoDeDados-sharing constructor.
    ''' </summary>
    Friend Function _consultar(Optional CdContaGerencial As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NmContaGerencial As String = "", Optional IcFolha As Integer = -1) As List(Of ContaGerencialBO)
        Dim contaGerencialDAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim Registro As Common.DbDataReader = Nothing
        Dim lstContaGerencialBO As New List(Of ContaGerencialBO)
        Try
            ' Still runs the permission check, which uses BDados and therefore also needs the
            ' caller's open connection.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The fixed 0 sits where Consultar forwards its NoNivel argument.
            Registro = contaGerencialDAL._consultar(Me.BDados, CdContaGerencial, CdPessoaUsuaria, NmContaGerencial, 0, IcFolha)
            While Registro.Read()
                Dim contaGerencialBO As ContaGerencialBO = New ContaGerencialBO(Me.BDados)
                With contaGerencialBO
                    ' Column mapping identical to Consultar, so the same seventeen column names
                    ' must be present in the DAL's result.
                    If Not Registro("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = Registro("Cd_ContaGerencial") : Else : .CdContaGerencial = Nothing
                    If Not Registro("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Registro("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing
                    If Not Registro("Cd_ContaDRE") Is DBNull.Value Then .CdContaDRE = Registro("Cd_ContaDRE") : Else : .CdContaDRE = Nothing
                    If Not Registro("Cd_Despesa") Is DBNull.Value Then .CdDespesa = Registro("Cd_Despesa") : Else : .CdDespesa = Nothing
                    If Not Registro("Cd_LancDespesa") Is DBNull.Value Then .CdLancDespesa = Registro("Cd_LancDespesa") : Else : .CdLancDespesa = Nothing
                    If Not Registro("Cd_Nivel1") Is DBNull.Value Then .CdNivel1 = Registro("Cd_Nivel1") : Else : .CdNivel1 = Nothing
                    If Not Registro("Cd_Nivel2") Is DBNull.Value Then .CdNivel2 = Registro("Cd_Nivel2") : Else : .CdNivel2 = Nothing
                    If Not Registro("Cd_Nivel3") Is DBNull.Value Then .CdNivel3 = Registro("Cd_Nivel3") : Else : .CdNivel3 = Nothing
                    If Not Registro("Cd_Nivel4") Is DBNull.Value Then .CdNivel4 = Registro("Cd_Nivel4") : Else : .CdNivel4 = Nothing
                    If Not Registro("Cd_Nivel5") Is DBNull.Value Then .CdNivel5 = Registro("Cd_Nivel5") : Else : .CdNivel5 = Nothing
                    If Not Registro("Ic_Folha") Is DBNull.Value Then .IcFolha = Registro("Ic_Folha") : Else : .IcFolha = Nothing
                    If Not Registro("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Registro("Ic_Sincronizado") : Else : .IcSincronizado = Nothing
                    If Not Registro("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = Registro("Nm_ContaGerencial") : Else : .NmContaGerencial = String.Empty
                    If Not Registro("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = Registro("Dt_Lancamento") : Else : .DtLancamento = String.Empty
                    If Not Registro("Ds_ContaDRE") Is DBNull.Value Then .DsContaDRE = Registro("Ds_ContaDRE") : Else : .DsContaDRE = String.Empty
                    If Not Registro("NmConta") Is DBNull.Value Then .NmConta = Registro("NmConta") : Else : .NmConta = String.Empty
                    If Not Registro("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Registro("No_CheckSum") : Else : .NoCheckSum = Nothing
                End With
                lstContaGerencialBO.Add(contaGerencialBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays in whatever state the caller
            ' left it.
            If Registro IsNot Nothing Then
                Registro.Close()
            End If
        End Try
        Return lstContaGerencialBO
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter with the same (0, 0) guard and first-row-only reading.
    ''' Connection opening and closing are left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) As ContaGerencialBO
        If (CdContaGerencial = 0 And CdPessoaUsuaria = 0) Then
            Throw New Exception("Erro na consulta da ContaGerencial, não foi informado o código para pesquisa")
        End If

        Dim contaGerencialDAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim Registro As Common.DbDataReader = Nothing
        Dim contaGerencialBO As ContaGerencialBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on the caller's connection; a closed BDados surfaces here, or in the permission
            ' lookup above, as an exception from those calls.
            Registro = contaGerencialDAL._obter(Me.BDados, CdContaGerencial, CdPessoaUsuaria)
            If Registro.Read() Then
                contaGerencialBO = New ContaGerencialBO(Me.BDados)
                With contaGerencialBO
                    If Not Registro("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = Registro("Cd_ContaGerencial") : Else : .CdContaGerencial = Nothing
                    If Not Registro("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Registro("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing
                    If Not Registro("Cd_ContaDRE") Is DBNull.Value Then .CdContaDRE = Registro("Cd_ContaDRE") : Else : .CdContaDRE = Nothing
                    If Not Registro("Cd_Despesa") Is DBNull.Value Then .CdDespesa = Registro("Cd_Despesa") : Else : .CdDespesa = Nothing
                    If Not Registro("Cd_LancDespesa") Is DBNull.Value Then .CdLancDespesa = Registro("Cd_LancDespesa") : Else : .CdLancDespesa = Nothing
                    If Not Registro("Cd_Nivel1") Is DBNull.Value Then .CdNivel1 = Registro("Cd_Nivel1") : Else : .CdNivel1 = Nothing
                    If Not Registro("Cd_Nivel2") Is DBNull.Value Then .CdNivel2 = Registro("Cd_Nivel2") : Else : .CdNivel2 = Nothing
                    If Not Registro("Cd_Nivel3") Is DBNull.Value Then .CdNivel3 = Registro("Cd_Nivel3") : Else : .CdNivel3 = Nothing
                    If Not Registro("Cd_Nivel4") Is DBNull.Value Then .CdNivel4 = Registro("Cd_Nivel4") : Else : .CdNivel4 = Nothing
                    If Not Registro("Cd_Nivel5") Is DBNull.Value Then .CdNivel5 = Registro("Cd_Nivel5") : Else : .CdNivel5 = Nothing
                    If Not Registro("Ic_Folha") Is DBNull.Value Then .IcFolha = Registro("Ic_Folha") : Else : .IcFolha = Nothing
                    If Not Registro("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Registro("Ic_Sincronizado") : Else : .IcSincronizado = Nothing
                    If Not Registro("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = Registro("Nm_ContaGerencial") : Else : .NmContaGerencial = String.Empty
                    If Not Registro("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = Registro("Dt_Lancamento") : Else : .DtLancamento = String.Empty
                    If Not Registro("Ds_ContaDRE") Is DBNull.Value Then .DsContaDRE = Registro("Ds_ContaDRE") : Else : .DsContaDRE = String.Empty
                    If Not Registro("NmConta") Is DBNull.Value Then .NmConta = Registro("NmConta") : Else : .NmConta = String.Empty
                    If Not Registro("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Registro("No_CheckSum") : Else : .NoCheckSum = Nothing
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Registro IsNot Nothing Then
                Registro.Close()
            End If
        End Try
        ' Nothing when no row was read, as in Obter.
        Return contaGerencialBO
    End Function

    ''' <summary>
    ''' Saves a batch. The permission check uses its own open/close cycle, then every changed item
    ''' is saved inside one new transaction. An empty list, or one with no changed items, still
    ''' opens and completes a transaction without saving anything.
    ''' </summary>
    Public Sub Salvar(ByRef ContaGerencialBO As List(Of ContaGerencialBO))
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed so that the next open happens inside the TransactionScope, where the
            ' connection can take part in its transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any the caller may have open, so an
            ' outer transaction does not cover or roll back these saves.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Opened inside the scope; the statements run by each _salvar below go through
                ' this connection.
                Me.BDados.AbrirConexao()
                For Each contaGerencial As ContaGerencialBO In ContaGerencialBO
                    ' Only items whose FoiAtualizado is True are saved; the others are left
                    ' untouched.
                    If contaGerencial.FoiAtualizado Then
                        ' Rebinds each BO to this instance's connection, even if it was loaded by
                        ' another ContaGerencialBP, before asking it to save itself.
                        contaGerencial.DefinirBDados(Me.BDados)
                        contaGerencial._salvar()
                    End If
                Next
                ' Reached only after every _salvar returned. If any of them throws, the Using
                ' disposes the scope without Complete and the transaction is rolled back, so none
                ' of the batch is kept.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed, whether the transaction completed or not.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object version of Salvar. It uses the same check-then-reopen sequence and its own
    ''' RequiresNew transaction, and it saves whether or not FoiAtualizado is set.
    ''' </summary>
    Public Sub Salvar(ByRef ContaGerencialBO As ContaGerencialBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Bound to this connection before saving, as in the batch overload.
                ContaGerencialBO.DefinirBDados(Me.BDados)
                ContaGerencialBO._salvar()
                ' Skipped when _salvar throws, so disposal rolls the transaction back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty BO bound to BDados after an "Incluir" permission check; nothing is written
    ''' to the database here. The Finally closes the connection after the Return value has been
    ''' built.
    ''' </summary>
    Public Function Novo() As ContaGerencialBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The new BO keeps this BDados, so a later Incluir or Salvar through this instance
            ' reuses the same connection object.
            Return New ContaGerencialBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one BO on a plain open connection, with no TransactionScope. It returns the Integer
    ''' produced by the BO's _incluir unchanged.
    ''' </summary>
    Public Function Incluir(ByRef ContaGerencial As ContaGerencialBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Rebinding comes before _incluir so the insert runs on the connection opened above.
            ContaGerencial.DefinirBDados(Me.BDados)
            Return ContaGerencial._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Updates one BO through its _alterar, with no TransactionScope, unlike Salvar. A failure
    ''' part-way through is not rolled back by this method.
    ''' </summary>
    Public Sub Alterar(ByRef ContaGerencial As ContaGerencialBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Bound to this connection so _alterar runs on the one opened above.
            ContaGerencial.DefinirBDados(Me.BDados)
            ContaGerencial._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a batch inside one new transaction. Unlike batch Salvar, every item is deleted,
    ''' whatever its FoiAtualizado flag. An exception from any _excluir prevents Complete and rolls
    ''' back all the deletions.
    ''' </summary>
    Public Sub Excluir(ByRef ContaGerencialBO As List(Of ContaGerencialBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed before the scope for the same reason as in Salvar: the reopen inside the
            ' scope ties the deletions to its transaction.
            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each contaGerencial As ContaGerencialBO In ContaGerencialBO
                    contaGerencial.DefinirBDados(Me.BDados)
                    ' Each BO deletes itself on the shared connection after DefinirBDados.
                    contaGerencial._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete with the same check-then-reopen sequence and its own RequiresNew
    ''' transaction.
    ''' </summary>
    Public Sub Excluir(ByRef ContaGerencialBO As ContaGerencialBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ContaGerencialBO.DefinirBDados(Me.BDados)
                ContaGerencialBO._excluir()
                ' Skipped when _excluir throws, so disposal rolls the deletion back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Permission gate used by the public and Friend methods under the names "Consultar",
    ''' "Incluir", "Alterar", "Excluir" and "Impremir", spelled exactly as matched. It first looks
    ''' up the user, then sets True for each of those five names and throws ErroGenericoException
    ''' for any other string. For example, "Consultar" returns True, while "Gravar" throws with a
    ''' message that includes "Gravar".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Every branch of the Select either sets True or throws, so this initial False is never
        ' what the function returns.
        Dim acessoPermitido As Boolean = False

        ' Runs on every check, before the Select, and needs BDados usable. Any exception from the
        ' lookup reaches the caller even for a known method name.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                ' assumiu acesso como verdade, não tem return do acesso da permissão do usuário
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Impremir"
                acessoPermitido = True
            Case Else
                ' The method name is appended to the message text, so the exception shows which
                ' name was not recognised.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return acessoPermitido

    End Function

    ''' <summary>
    ''' Asks the DAL to run its balance-update procedure for one user code. There is no permission
    ''' check here. The result is True on success; any failure surfaces as an exception after the
    ''' connection is closed, so False is never returned.
    ''' </summary>
    Public Function AtualizaSaldoContaGerencialComStoreProcedure(CdPessoaUsuaria As Integer) As Boolean
        Dim contaGerencialDAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Try
            Me.BDados.AbrirConexao()

            ' The DAL call's own result, if any, is not read; the method relies only on it
            ' completing without an exception.
            contaGerencialDAL._atualizaSaldoContaGerencialComStoreProcedure(Me.BDados, CdPessoaUsuaria)
            Return True

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#Region "consultas para rentabilidade"

    ''' <summary>
    ''' Date-range query for a tree of accounts. Each row maps seven columns, including Ds_Nivel and
    ''' levels 1 to 3. Every other BO property keeps whatever the ContaGerencialBO constructor gives
    ''' it.
    ''' </summary>
    Public Function ConsultarContasTreeView(CdPessoaUsuaria As Integer, DtInIcial As DateTime, DtInFinal As DateTime) As List(Of ContaGerencialBO)
        Dim contaGerencialDAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim Registro As Common.DbDataReader = Nothing
        Dim lstContaGerencialBO As New List(Of ContaGerencialBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Both dates are forwarded unchanged; no check here that DtInIcial comes before
            ' DtInFinal.
            Registro = contaGerencialDAL._consultarContasTreeView(Me.BDados, CdPessoaUsuaria, DtInIcial, DtInFinal)
            While Registro.Read()
                Dim contaGerencialBO As ContaGerencialBO = New ContaGerencialBO(Me.BDados)
                With contaGerencialBO
                    If Not Registro("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = Registro("Cd_ContaGerencial") : Else : .CdContaGerencial = Nothing
                    If Not Registro("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Registro("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing
                    ' Ds_Nivel follows the text rule and becomes String.Empty when NULL.
                    If Not Registro("Ds_Nivel") Is DBNull.Value Then .DsNivel = Registro("Ds_Nivel") : Else : .DsNivel = String.Empty
                    If Not Registro("Cd_Nivel1") Is DBNull.Value Then .CdNivel1 = Registro("Cd_Nivel1") : Else : .CdNivel1 = Nothing
                    If Not Registro("Cd_Nivel2") Is DBNull.Value Then .CdNivel2 = Registro("Cd_Nivel2") : Else : .CdNivel2 = Nothing
                    If Not Registro("Cd_Nivel3") Is DBNull.Value Then .CdNivel3 = Registro("Cd_Nivel3") : Else : .CdNivel3 = Nothing
                    If Not Registro("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = Registro("Nm_ContaGerencial") : Else : .NmContaGerencial = String.Empty
                End With
                lstContaGerencialBO.Add(contaGerencialBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Registro IsNot Nothing Then
                Registro.Close()
            End If
        End Try
        Return lstContaGerencialBO
    End Function

    ''' <summary>
    ''' Date-range query narrowed by a level descriptor and three level codes, all forwarded to the
    ''' DAL as given. Rows carry the level codes, the name and the Vl_Recebido/Vl_Pago amounts.
    ''' </summary>
    Public Function ConsultarContas(CdPessoaUsuaria As Integer, DtInIcial As DateTime, DtInFinal As DateTime, DsNivel As String, CdNivel1 As Integer, CdNivel2 As Integer, CdNivel3 As Integer) As List(Of ContaGerencialBO)
        Dim contaGerencialDAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim Registro As Common.DbDataReader = Nothing
        Dim lstContaGerencialBO As New List(Of ContaGerencialBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Registro = contaGerencialDAL._consultarContas(Me.BDados, CdPessoaUsuaria, DtInIcial, DtInFinal, DsNivel, CdNivel1, CdNivel2, CdNivel3)
            While Registro.Read()
                Dim contaGerencialBO As ContaGerencialBO = New ContaGerencialBO(Me.BDados)
                With contaGerencialBO
                    If Not Registro("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = Registro("Cd_ContaGerencial") : Else : .CdContaGerencial = Nothing
                    If Not Registro("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Registro("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing
                    If Not Registro("Cd_Nivel1") Is DBNull.Value Then .CdNivel1 = Registro("Cd_Nivel1") : Else : .CdNivel1 = Nothing
                    If Not Registro("Cd_Nivel2") Is DBNull.Value Then .CdNivel2 = Registro("Cd_Nivel2") : Else : .CdNivel2 = Nothing
                    If Not Registro("Cd_Nivel3") Is DBNull.Value Then .CdNivel3 = Registro("Cd_Nivel3") : Else : .CdNivel3 = Nothing
                    If Not Registro("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = Registro("Nm_ContaGerencial") : Else : .NmContaGerencial = String.Empty
                    ' NULL amounts become Nothing, the type default of VlRecebido, rather than
                    ' raising an error.
                    If Not Registro("Vl_Recebido") Is DBNull.Value Then .VlRecebido = Registro("Vl_Recebido") : Else : .VlRecebido = Nothing
                    If Not Registro("Vl_Pago") Is DBNull.Value Then .VlPago = Registro("Vl_Pago") : Else : .VlPago = Nothing
                End With
                lstContaGerencialBO.Add(contaGerencialBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Registro IsNot Nothing Then
                Registro.Close()
            End If
        End Try
        Return lstContaGerencialBO
    End Function

    ''' <summary>
    ''' Totals query. VlValor and DsDescricao go to the DAL unchanged. Rows bring both amounts, the
    ''' account name and Nm_Historico, but no level codes.
    ''' </summary>
    Public Function ConsultarContasTotalizadas(CdPessoaUsuaria As Integer, DtInIcial As DateTime, DtInFinal As DateTime, VlValor As Decimal, DsDescricao As String) As List(Of ContaGerencialBO)
        Dim contaGerencialDAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim Registro As Common.DbDataReader = Nothing
        Dim lstContaGerencialBO As New List(Of ContaGerencialBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Registro = contaGerencialDAL._consultarContasTotalizadas(Me.BDados, CdPessoaUsuaria, DtInIcial, DtInFinal, VlValor, DsDescricao)
            While Registro.Read()
                Dim contaGerencialBO As ContaGerencialBO = New ContaGerencialBO(Me.BDados)
                With contaGerencialBO
                    If Not Registro("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = Registro("Cd_ContaGerencial") : Else : .CdContaGerencial = Nothing
                    If Not Registro("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Registro("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing
                    If Not Registro("Vl_Recebido") Is DBNull.Value Then .VlRecebido = Registro("Vl_Recebido") : Else : .VlRecebido = Nothing
                    If Not Registro("Vl_Pago") Is DBNull.Value Then .VlPago = Registro("Vl_Pago") : Else : .VlPago = Nothing
                    If Not Registro("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = Registro("Nm_ContaGerencial") : Else : .NmContaGerencial = String.Empty
                    ' Nm_Historico becomes String.Empty when NULL.
                    If Not Registro("Nm_Historico") Is DBNull.Value Then .NmHistorico = Registro("Nm_Historico") : Else : .NmHistorico = String.Empty
                End With
                lstContaGerencialBO.Add(contaGerencialBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Registro IsNot Nothing Then
                Registro.Close()
            End If
        End Try
        Return lstContaGerencialBO
    End Function

    ''' <summary>
    ''' Same row shape as ConsultarContasTreeView (codes, Ds_Nivel, levels 1 to 3, name), but fed by
    ''' the DAL's _consultarReceitaDespesaTreeView.
    ''' </summary>
    Public Function ConsultarReceitaDespesaTreeView(CdPessoaUsuaria As Integer, DtInIcial As DateTime, DtInFinal As DateTime) As List(Of ContaGerencialBO)
        Dim contaGerencialDAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim Registro As Common.DbDataReader = Nothing
        Dim lstContaGerencialBO As New List(Of ContaGerencialBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Registro = contaGerencialDAL._consultarReceitaDespesaTreeView(Me.BDados, CdPessoaUsuaria, DtInIcial, DtInFinal)
            While Registro.Read()
                Dim contaGerencialBO As ContaGerencialBO = New ContaGerencialBO(Me.BDados)
                With contaGerencialBO
                    If Not Registro("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = Registro("Cd_ContaGerencial") : Else : .CdContaGerencial = Nothing
                    If Not Registro("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Registro("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing
                    If Not Registro("Ds_Nivel") Is DBNull.Value Then .DsNivel = Registro("Ds_Nivel") : Else : .DsNivel = String.Empty
                    If Not Registro("Cd_Nivel1") Is DBNull.Value Then .CdNivel1 = Registro("Cd_Nivel1") : Else : .CdNivel1 = Nothing
                    If Not Registro("Cd_Nivel2") Is DBNull.Value Then .CdNivel2 = Registro("Cd_Nivel2") : Else : .CdNivel2 = Nothing
                    If Not Registro("Cd_Nivel3") Is DBNull.Value Then .CdNivel3 = Registro("Cd_Nivel3") : Else : .CdNivel3 = Nothing
                    If Not Registro("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = Registro("Nm_ContaGerencial") : Else : .NmContaGerencial = String.Empty
                End With
                lstContaGerencialBO.Add(contaGerencialBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Registro IsNot Nothing Then
                Registro.Close()
            End If
        End Try
        Return lstContaGerencialBO
    End Function

    ''' <summary>
    ''' Same filter arguments as ConsultarContas, sent to the DAL's _consultarReceitaDespesa. Rows
    ''' carry a single Vl_lancamento amount instead of separate received and paid amounts.
    ''' </summary>
    Public Function ConsultarReceitaDespesa(CdPessoaUsuaria As Integer, DtInIcial As DateTime, DtInFinal As DateTime, DsNivel As String, CdNivel1 As Integer, CdNivel2 As Integer, CdNivel3 As Integer) As List(Of ContaGerencialBO)
        Dim contaGerencialDAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim Registro As Common.DbDataReader = Nothing
        Dim lstContaGerencialBO As New List(Of ContaGerencialBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Registro = contaGerencialDAL._consultarReceitaDespesa(Me.BDados, CdPessoaUsuaria, DtInIcial, DtInFinal, DsNivel, CdNivel1, CdNivel2, CdNivel3)
            While Registro.Read()
                Dim contaGerencialBO As ContaGerencialBO = New ContaGerencialBO(Me.BDados)
                With contaGerencialBO
                    If Not Registro("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = Registro("Cd_ContaGerencial") : Else : .CdContaGerencial = Nothing
                    If Not Registro("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Registro("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing
                    If Not Registro("Cd_Nivel1") Is DBNull.Value Then .CdNivel1 = Registro("Cd_Nivel1") : Else : .CdNivel1 = Nothing
                    If Not Registro("Cd_Nivel2") Is DBNull.Value Then .CdNivel2 = Registro("Cd_Nivel2") : Else : .CdNivel2 = Nothing
                    If Not Registro("Cd_Nivel3") Is DBNull.Value Then .CdNivel3 = Registro("Cd_Nivel3") : Else : .CdNivel3 = Nothing
                    If Not Registro("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = Registro("Nm_ContaGerencial") : Else : .NmContaGerencial = String.Empty
                    ' Column and property names use the lowercase "l" as written; renaming one
                    ' side means changing both this line and the DAL's result set.
                    If Not Registro("Vl_lancamento") Is DBNull.Value Then .Vllancamento = Registro("Vl_lancamento") : Else : .Vllancamento = Nothing
                End With
                lstContaGerencialBO.Add(contaGerencialBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Registro IsNot Nothing Then
                Registro.Close()
            End If
        End Try
        Return lstContaGerencialBO
    End Function

    ''' <summary>
    ''' Same arguments as ConsultarContasTotalizadas, sent to the DAL's
    ''' _consultarReceitaDespesaTotalizadas. Each row carries only the two codes, the name and
    ''' Vl_lancamento.
    ''' </summary>
    Public Function ConsultarReceitaDespesaTotalizadas(CdPessoaUsuaria As Integer, DtInIcial As DateTime, DtInFinal As DateTime, VlValor As Decimal, DsDescricao As String) As List(Of ContaGerencialBO)
        Dim contaGerencialDAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim Registro As Common.DbDataReader = Nothing
        Dim lstContaGerencialBO As New List(Of ContaGerencialBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Registro = contaGerencialDAL._consultarReceitaDespesaTotalizadas(Me.BDados, CdPessoaUsuaria, DtInIcial, DtInFinal, VlValor, DsDescricao)
            While Registro.Read()
                Dim contaGerencialBO As ContaGerencialBO = New ContaGerencialBO(Me.BDados)
                With contaGerencialBO
                    If Not Registro("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = Registro("Cd_ContaGerencial") : Else : .CdContaGerencial = Nothing
                    If Not Registro("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Registro("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing
                    If Not Registro("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = Registro("Nm_ContaGerencial") : Else : .NmContaGerencial = String.Empty
                    If Not Registro("Vl_lancamento") Is DBNull.Value Then .Vllancamento = Registro("Vl_lancamento") : Else : .Vllancamento = Nothing
                End With
                lstContaGerencialBO.Add(contaGerencialBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Registro IsNot Nothing Then
                Registro.Close()
            End If
        End Try
        Return lstContaGerencialBO
    End Function

    ''' <summary>
    ''' Lists accounts for one user through the DAL's _consultarContaGerencialDespesas. Only the
    ''' code and the name are mapped per row, so every other BO property stays at its constructor
    ''' value.
    ''' </summary>
    Public Function ConsultarContasGerencialDespesas(CdPessoaUsuaria As Integer) As List(Of ContaGerencialBO)
        Dim contaGerencialDAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim Registro As Common.DbDataReader = Nothing
        Dim lstContaGerencialBO As New List(Of ContaGerencialBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The singular DAL method name is called from this plural public method; a search for
            ' either name must include both.
            Registro = contaGerencialDAL._consultarContaGerencialDespesas(Me.BDados, CdPessoaUsuaria)
            While Registro.Read()
                Dim contaGerencialBO As ContaGerencialBO = New ContaGerencialBO(Me.BDados)
                With contaGerencialBO
                    If Not Registro("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = Registro("Cd_ContaGerencial") : Else : .CdContaGerencial = Nothing
                    If Not Registro("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = Registro("Nm_ContaGerencial") : Else : .NmContaGerencial = String.Empty
                End With
                lstContaGerencialBO.Add(contaGerencialBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Same close order as the other queries: the connection first, then the reader if one
            ' exists.
            Me.BDados.FecharConexao()
            If Registro IsNot Nothing Then
                Registro.Close()
            End If
        End Try
        Return lstContaGerencialBO
    End Function

#End Region

    Public Event AndamentoContaGerencial(ByVal DsAndamento As String)
End Class
