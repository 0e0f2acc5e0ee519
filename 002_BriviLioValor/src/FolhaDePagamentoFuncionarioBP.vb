' Loads and writes employee payroll sheet records for one user. Reads go through an
' IFolhaDePagamentoFuncionarioDAL from FabricaDeDados, and each reader row is mapped into a
' FolhaDePagamentoFuncionarioBO. Writes are delegated to each object's own _salvar, _incluir,
' _alterar or _excluir after it is bound to this class's BancoDeDados. A single BancoDeDados,
' built per module or passed in by the Friend constructor, is shared by every call, by every
' object created here and by the child BP objects. Public methods open and close that connection
' themselves, while the Friend _consultar and _obter expect the caller's connection to be open
' already.
Imports BriviLio.Valor.Comum
Public Class FolhaDePagamentoFuncionarioBP

    ''' <summary>
    ''' Connection holder for every database call in the class; set once by a constructor and handed
    ''' on to each business object, either through its constructor or through DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario on every permission check and forwarded
    ''' unchanged to the child BP objects built at the end of the class.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be created with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FolhaDePagamentoFuncionarioBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Creates a fresh BancoDeDados for the chosen module, passing an empty string as its second
    ''' argument; each Case maps a module to the same enum value. A module not matched by any Case
    ''' leaves _BDados as Nothing, so the first later BDados.AbrirConexao would raise a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema

            Case Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CRM, "")

            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")

            Case Enumerador.ModuloSistema.FiscalNFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FiscalNFe, "")

            Case Enumerador.ModuloSistema.FrenteDeCaixa
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FrenteDeCaixa, "")

            Case Enumerador.ModuloSistema.OrdemDeServico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.OrdemDeServico, "")

            Case Enumerador.ModuloSistema.AutoPosto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AutoPosto, "")

            Case Enumerador.ModuloSistema.SisCar
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SisCar, "")


            Case Enumerador.ModuloSistema.Sincronizador
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Sincronizador, "")

            Case Enumerador.ModuloSistema.FiscalCTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FiscalCTe, "")

            Case Enumerador.ModuloSistema.FiscalMDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FiscalMDFe, "")

            Case Enumerador.ModuloSistema.SisVenact
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SisVenact, "")


        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so the new instance works on the
    ''' same connection object as the caller; the child BP factories at the end of the class rely on
    ''' this.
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

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoFolhaDePagamentoFuncionario(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every matching row as a new business object; an empty result gives an empty list,
    ''' never Nothing. The optional filters are passed to the DAL unchanged, so how a zero code or
    ''' an empty name is treated is decided there.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdFolhaDePagamento As Int32 = 0, Optional ByVal CdFuncionario As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdVale As Int32 = 0, Optional ByVal NoContasAPagar As Int32 = 0, Optional ByVal NmFuncionario As String = "") As List(Of FolhaDePagamentoFuncionarioBO)
        Dim DalT As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL()
        Dim Dr As Common.DbDataReader = Nothing
        Dim Items As List(Of FolhaDePagamentoFuncionarioBO) = New List(Of FolhaDePagamentoFuncionarioBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' up the user through Contexto._obterUsuario using BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            Dr = DalT._consultar(BDados, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria, CdVale, NoContasAPagar, NmFuncionario)

            While Dr.Read()
                Dim EntidadeT As FolhaDePagamentoFuncionarioBO
                ' Each object is built with this class's BDados, so later writes on it use the
                ' same connection holder.
                EntidadeT = New FolhaDePagamentoFuncionarioBO(BDados)
                With EntidadeT
                    ' Every column is tested for DBNull before assignment; a null number becomes
                    ' 0, the flag becomes False and text becomes String.Empty. For example, a row
                    ' with Cd_Vale NULL and Vl_Saldo 150 yields CdVale = 0 and VlSaldo = 150.
                    ' Values arrive as Object, so each column type must convert to its property's
                    ' type.
                    If Not Dr("Cd_FolhaDePagamento") Is DBNull.Value Then .CdFolhaDePagamento = Dr("Cd_FolhaDePagamento") Else .CdFolhaDePagamento = 0
                    If Not Dr("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = Dr("Cd_Funcionario") Else .CdFuncionario = 0
                    If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not Dr("Cd_Vale") Is DBNull.Value Then .CdVale = Dr("Cd_Vale") Else .CdVale = 0
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Dr("No_ContasAPagar") Is DBNull.Value Then .NoContasAPagar = Dr("No_ContasAPagar") Else .NoContasAPagar = 0
                    If Not Dr("Vl_ContaRecebida") Is DBNull.Value Then .VlContaRecebida = Dr("Vl_ContaRecebida") Else .VlContaRecebida = 0
                    If Not Dr("Vl_Descontos") Is DBNull.Value Then .VlDescontos = Dr("Vl_Descontos") Else .VlDescontos = 0
                    If Not Dr("Vl_Salario") Is DBNull.Value Then .VlSalario = Dr("Vl_Salario") Else .VlSalario = 0
                    If Not Dr("Vl_Saldo") Is DBNull.Value Then .VlSaldo = Dr("Vl_Saldo") Else .VlSaldo = 0
                    If Not Dr("Ds_FolhaDePagamento") Is DBNull.Value Then .DsFolhaDePagamento = Dr("Ds_FolhaDePagamento") Else .DsFolhaDePagamento = String.Empty
                    If Not Dr("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = Dr("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not Dr("Cd_TipoDocumentoDespesa") Is DBNull.Value Then .CdTipoDocumentoDespesa = Dr("Cd_TipoDocumentoDespesa") Else .CdTipoDocumentoDespesa = 0
                    If Not Dr("Nm_TipoDocumentoDespesa") Is DBNull.Value Then .NmTipoDocumentoDespesa = Dr("Nm_TipoDocumentoDespesa") Else .NmTipoDocumentoDespesa = String.Empty

                    If Not Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Dr("No_CheckSum") Else .NoCheckSum = 0
                End With

                Items.Add(EntidadeT)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed and the reader released
            ' either way; after an exception the partial list is dropped and the exception
            ' propagates.
            BDados.FecharConexao()
            If Not Dr Is Nothing Then Dr.Close()

        End Try

        Return Items
    End Function

    ''' <summary>
    ''' Looks up a single record by its three codes and returns Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef CdFolhaDePagamento As Int32, ByRef CdFuncionario As Int32, ByRef CdPessoaUsuaria As Int32) As FolhaDePagamentoFuncionarioBO

        ' At least one of the three codes must be nonzero: (0, 7, 0) passes, while (0, 0, 0)
        ' throws before any database access or permission check.
        If (CdFolhaDePagamento = 0 And CdFuncionario = 0 And CdPessoaUsuaria = 0) Then Throw New Exception("Erro na consulta da FolhaDePagamentoFuncionario, não foi informado o código para pesquisa")

        Dim DalT As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL()
        Dim Dr As Common.DbDataReader
        Dim EntidadeT As FolhaDePagamentoFuncionarioBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            Dr = DalT._obter(BDados, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)

            ' Only the first row is read; any further rows the DAL returns are ignored.
            If Dr.Read() Then
                EntidadeT = New FolhaDePagamentoFuncionarioBO(BDados)

                With EntidadeT
                    If Not Dr("Cd_FolhaDePagamento") Is DBNull.Value Then .CdFolhaDePagamento = Dr("Cd_FolhaDePagamento") Else .CdFolhaDePagamento = 0
                    If Not Dr("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = Dr("Cd_Funcionario") Else .CdFuncionario = 0
                    If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not Dr("Cd_Vale") Is DBNull.Value Then .CdVale = Dr("Cd_Vale") Else .CdVale = 0
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Dr("No_ContasAPagar") Is DBNull.Value Then .NoContasAPagar = Dr("No_ContasAPagar") Else .NoContasAPagar = 0
                    If Not Dr("Vl_ContaRecebida") Is DBNull.Value Then .VlContaRecebida = Dr("Vl_ContaRecebida") Else .VlContaRecebida = 0
                    If Not Dr("Vl_Descontos") Is DBNull.Value Then .VlDescontos = Dr("Vl_Descontos") Else .VlDescontos = 0
                    If Not Dr("Vl_Salario") Is DBNull.Value Then .VlSalario = Dr("Vl_Salario") Else .VlSalario = 0
                    If Not Dr("Vl_Saldo") Is DBNull.Value Then .VlSaldo = Dr("Vl_Saldo") Else .VlSaldo = 0
                    If Not Dr("Ds_FolhaDePagamento") Is DBNull.Value Then .DsFolhaDePagamento = Dr("Ds_FolhaDePagamento") Else .DsFolhaDePagamento = String.Empty
                    If Not Dr("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = Dr("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not Dr("Cd_TipoDocumentoDespesa") Is DBNull.Value Then .CdTipoDocumentoDespesa = Dr("Cd_TipoDocumentoDespesa") Else .CdTipoDocumentoDespesa = 0
                    If Not Dr("Nm_TipoDocumentoDespesa") Is DBNull.Value Then .NmTipoDocumentoDespesa = Dr("Nm_TipoDocumentoDespesa") Else .NmTipoDocumentoDespesa = String.Empty
                    If Not Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Dr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not Dr Is Nothing Then Dr.Close()

        End Try

        Return EntidadeT
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing the connection, so the caller must
    ''' have BDados open and stays responsible for closing it; only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdFolhaDePagamento As Int32 = 0, Optional ByVal CdFuncionario As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdVale As Int32 = 0, Optional ByVal NoContasAPagar As Int32 = 0, Optional ByVal NmFuncionario As String = "") As List(Of FolhaDePagamentoFuncionarioBO)
        Dim DalT As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL()
        Dim Dr As Common.DbDataReader = Nothing
        Dim Items As List(Of FolhaDePagamentoFuncionarioBO) = New List(Of FolhaDePagamentoFuncionarioBO)
        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            Dr = DalT._consultar(BDados, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria, CdVale, NoContasAPagar, NmFuncionario)

            While Dr.Read()
                Dim EntidadeT As FolhaDePagamentoFuncionarioBO
                EntidadeT = New FolhaDePagamentoFuncionarioBO(BDados)
                With EntidadeT
                    If Not Dr("Cd_FolhaDePagamento") Is DBNull.Value Then .CdFolhaDePagamento = Dr("Cd_FolhaDePagamento") Else .CdFolhaDePagamento = 0
                    If Not Dr("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = Dr("Cd_Funcionario") Else .CdFuncionario = 0
                    If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not Dr("Cd_Vale") Is DBNull.Value Then .CdVale = Dr("Cd_Vale") Else .CdVale = 0
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Dr("No_ContasAPagar") Is DBNull.Value Then .NoContasAPagar = Dr("No_ContasAPagar") Else .NoContasAPagar = 0
                    If Not Dr("Vl_ContaRecebida") Is DBNull.Value Then .VlContaRecebida = Dr("Vl_ContaRecebida") Else .VlContaRecebida = 0
                    If Not Dr("Vl_Descontos") Is DBNull.Value Then .VlDescontos = Dr("Vl_Descontos") Else .VlDescontos = 0
                    If Not Dr("Vl_Salario") Is DBNull.Value Then .VlSalario = Dr("Vl_Salario") Else .VlSalario = 0
                    If Not Dr("Vl_Saldo") Is DBNull.Value Then .VlSaldo = Dr("Vl_Saldo") Else .VlSaldo = 0
                    If Not Dr("Ds_FolhaDePagamento") Is DBNull.Value Then .DsFolhaDePagamento = Dr("Ds_FolhaDePagamento") Else .DsFolhaDePagamento = String.Empty
                    If Not Dr("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = Dr("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not Dr("Cd_TipoDocumentoDespesa") Is DBNull.Value Then .CdTipoDocumentoDespesa = Dr("Cd_TipoDocumentoDespesa") Else .CdTipoDocumentoDespesa = 0
                    If Not Dr("Nm_TipoDocumentoDespesa") Is DBNull.Value Then .NmTipoDocumentoDespesa = Dr("Nm_TipoDocumentoDespesa") Else .NmTipoDocumentoDespesa = String.Empty
                    If Not Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Dr("No_CheckSum") Else .NoCheckSum = 0
                End With

                Items.Add(EntidadeT)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not Dr Is Nothing Then Dr.Close()

        End Try

        Return Items
    End Function

    ''' <summary>
    ''' Connection-neutral counterpart of Obter: same zero-code guard and first-row mapping, but it
    ''' relies on a connection the caller already opened and closes only the reader.
    ''' </summary>
    Friend Function _obter(ByRef CdFolhaDePagamento As Int32, ByRef CdFuncionario As Int32, ByRef CdPessoaUsuaria As Int32) As FolhaDePagamentoFuncionarioBO

        If (CdFolhaDePagamento = 0 And CdFuncionario = 0 And CdPessoaUsuaria = 0) Then Throw New Exception("Erro na consulta da FolhaDePagamentoFuncionario, não foi informado o código para pesquisa")

        Dim DalT As IFolhaDePagamentoFuncionarioDAL = FabricaDeDados.FabricarFolhaDePagamentoFuncionarioDAL()
        Dim Dr As Common.DbDataReader
        Dim EntidadeT As FolhaDePagamentoFuncionarioBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            Dr = DalT._obter(BDados, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)

            If Dr.Read() Then
                EntidadeT = New FolhaDePagamentoFuncionarioBO(BDados)

                With EntidadeT
                    If Not Dr("Cd_FolhaDePagamento") Is DBNull.Value Then .CdFolhaDePagamento = Dr("Cd_FolhaDePagamento") Else .CdFolhaDePagamento = 0
                    If Not Dr("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = Dr("Cd_Funcionario") Else .CdFuncionario = 0
                    If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not Dr("Cd_Vale") Is DBNull.Value Then .CdVale = Dr("Cd_Vale") Else .CdVale = 0
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Dr("No_ContasAPagar") Is DBNull.Value Then .NoContasAPagar = Dr("No_ContasAPagar") Else .NoContasAPagar = 0
                    If Not Dr("Vl_ContaRecebida") Is DBNull.Value Then .VlContaRecebida = Dr("Vl_ContaRecebida") Else .VlContaRecebida = 0
                    If Not Dr("Vl_Descontos") Is DBNull.Value Then .VlDescontos = Dr("Vl_Descontos") Else .VlDescontos = 0
                    If Not Dr("Vl_Salario") Is DBNull.Value Then .VlSalario = Dr("Vl_Salario") Else .VlSalario = 0
                    If Not Dr("Vl_Saldo") Is DBNull.Value Then .VlSaldo = Dr("Vl_Saldo") Else .VlSaldo = 0
                    If Not Dr("Ds_FolhaDePagamento") Is DBNull.Value Then .DsFolhaDePagamento = Dr("Ds_FolhaDePagamento") Else .DsFolhaDePagamento = String.Empty
                    If Not Dr("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = Dr("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not Dr("Cd_TipoDocumentoDespesa") Is DBNull.Value Then .CdTipoDocumentoDespesa = Dr("Cd_TipoDocumentoDespesa") Else .CdTipoDocumentoDespesa = 0
                    If Not Dr("Nm_TipoDocumentoDespesa") Is DBNull.Value Then .NmTipoDocumentoDespesa = Dr("Nm_TipoDocumentoDespesa") Else .NmTipoDocumentoDespesa = String.Empty
                    If Not Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Dr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not Dr Is Nothing Then Dr.Close()

        End Try

        Return EntidadeT
    End Function


    ''' <summary>
    ''' Saves a list of records as one unit, writing only those that report changes.
    ''' </summary>
    Public Sub Salvar(ByRef FolhaDePagamentoFuncionarioBO As List(Of FolhaDePagamentoFuncionarioBO))

        Try

            BDados.AbrirConexao()

            ' The permission check runs on a short-lived connection that is closed again right
            ' after, so the check happens outside the transaction below.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even when the caller already has one, so
            ' this batch commits or rolls back independently of the caller.
            Using TS As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' The connection is reopened inside the scope so every write in the loop happens
                ' while the transaction is active.
                BDados.AbrirConexao()

                For Each f As FolhaDePagamentoFuncionarioBO In FolhaDePagamentoFuncionarioBO
                    ' Items whose FoiAtualizado is False are skipped; an empty list, or one with
                    ' no changed items, completes the scope without writing anything.
                    If f.FoiAtualizado() Then
                        ' Each item is rebound to this BDados before saving, since it may have
                        ' been created by another BP instance with a different connection holder.
                        f.DefinirBDados(BDados)
                        f._salvar()
                    End If
                Next

                ' Reached only when every _salvar succeeded. If any call throws, Complete is
                ' skipped and disposing the scope at End Using rolls back the whole batch: with
                ' three changed items and a failure on the second, the first one's write is not
                ' kept either.
                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, on success and on failure
            ' alike.
            BDados.FecharConexao()

        End Try


    End Sub

    ''' <summary>
    ''' Single-object save with the same check-then-transaction pattern as the list overload, except
    ''' the object is written without consulting FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef FolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            Using TS As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                FolhaDePagamentoFuncionarioBO.DefinirBDados(BDados)
                FolhaDePagamentoFuncionarioBO._salvar()

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

        End Try


    End Sub

    ''' <summary>
    ''' Checks "Alterar" permission, not "Incluir", and opens the connection only for that check;
    ''' the returned object is bound to BDados, which is already closed again when the caller
    ''' receives it.
    ''' </summary>
    Public Function Novo() As FolhaDePagamentoFuncionarioBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Novo = New FolhaDePagamentoFuncionarioBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope and returns whatever _incluir returns, after binding the
    ''' object to this BDados.
    ''' </summary>
    Public Function Incluir(ByRef FolhaDePagamentoFuncionario As FolhaDePagamentoFuncionarioBO) As Int32
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            FolhaDePagamentoFuncionario.DefinirBDados(BDados)
            Incluir = FolhaDePagamentoFuncionario._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates the object directly through _alterar with no TransactionScope and no FoiAtualizado
    ''' check, on the connection opened here.
    ''' </summary>
    Public Sub Alterar(ByRef FolhaDePagamentoFuncionario As FolhaDePagamentoFuncionarioBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            FolhaDePagamentoFuncionario.DefinirBDados(BDados)
            FolhaDePagamentoFuncionario._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew scope,
    ''' so either all deletions commit or none do. The IcSincronizando argument does not change what
    ''' this method does.
    ''' </summary>
    Public Sub Excluir(ByRef FolhaDePagamentoFuncionarioBO As List(Of FolhaDePagamentoFuncionarioBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using TS As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each f As FolhaDePagamentoFuncionarioBO In FolhaDePagamentoFuncionarioBO
                    f.DefinirBDados(BDados)
                    f._excluir()
                Next

                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Single-object delete with the same check, reopen and transaction pattern as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef FolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using TS As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                FolhaDePagamentoFuncionarioBO.DefinirBDados(BDados)
                FolhaDePagamentoFuncionarioBO._excluir()
                TS.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Builds an EventoFolhaDePagamentoFuncionarioBP through its BancoDeDados and UsuarioVO
    ''' constructor, so it shares this instance's connection holder and user.
    ''' </summary>
    Public Function _EventoFolhaDePagamentoFuncionarioBP() As EventoFolhaDePagamentoFuncionarioBP
        _EventoFolhaDePagamentoFuncionarioBP = New EventoFolhaDePagamentoFuncionarioBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Returns a new instance built through the Friend constructor, sharing the same BDados and
    ''' user; its _consultar and _obter can then run on a connection this instance has already
    ''' opened.
    ''' </summary>
    Public Function _FolhaDePagamentoFuncionarioBP() As FolhaDePagamentoFuncionarioBP
        _FolhaDePagamentoFuncionarioBP = New FolhaDePagamentoFuncionarioBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Permission gate called at the start of every read and write. The public methods call it only
    ''' after BDados.AbrirConexao, because the user is loaded through Contexto._obterUsuario with
    ''' BDados.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim retorno As Boolean = False
        Dim obj As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' Each of the five recognised names, "Consultar", "Incluir", "Alterar", "Excluir" and
        ' "Imprimir", sets True. Any other string throws an ErroGenericoException naming it, so
        ' "Imprimir" returns True while a misspelled "alterar" raises instead of returning False.
        Select Case dsMetodo
            Case "Consultar"
                retorno = True

            Case "Incluir"
                retorno = True
            Case "Alterar"
                retorno = True

            Case "Excluir"
                retorno = True

            Case "Imprimir"
                retorno = True
            Case Else

                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return retorno
    End Function
End Class
