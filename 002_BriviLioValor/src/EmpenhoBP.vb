' Loads, creates, changes and deletes Empenho records and their items for one user, through a
' single BancoDeDados handle that this object shares with every EmpenhoBO and ItemEmpenhoBO it
' creates or rebinds. Public methods open that connection, call _acessoPermitido with an operation
' name, hand the work to a DAL object from FabricaDeDados or to the business object's own methods,
' and close the connection in Finally. Friend methods with a leading underscore do the same work
' but leave the connection to the caller, although the item readers close it when they finish.
' Reader rows become business objects, with DBNull replaced by 0, empty string, False or
' Date.MinValue. Batch saves and deletes run inside a new TransactionScope, so the whole batch
' commits or none of it does.
Imports System.Transactions

Public Class EmpenhoBP

    Public Event AndamentoEmpenho(ByVal DsAndamento As String)

    ''' <summary>
    ''' Shared by this object and by every business object it creates or passes through
    ''' DefinirBDados, so opening or closing it here changes the connection state those objects see.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check; it is only stored, never changed
    ''' here.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Throws on purpose so that no instance can exist without a module and a user; callers must
    ''' use one of the other two constructors.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EmpenhoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the chosen system module, with an empty second argument, and
    ''' keeps the user for later permission checks.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

        ' Each listed module value maps one to one onto a BancoDeDados built for that same module.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Caixa
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Caixa, "")
            Case Comum.Enumerador.ModuloSistema.Contas_A_Pagar
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contas_A_Pagar, "")
            Case Comum.Enumerador.ModuloSistema.Contas_A_Receber
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contas_A_Receber, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.NFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.Bancos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Bancos, "")
            Case Comum.Enumerador.ModuloSistema.Pessoa
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Pessoa, "")
            Case Comum.Enumerador.ModuloSistema.Venda
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Venda, "")
            Case Comum.Enumerador.ModuloSistema.Compra
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Compra, "")
            Case Comum.Enumerador.ModuloSistema.Estoque
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Comum.Enumerador.ModuloSistema.Manutencao
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Manutencao, "")
        End Select

        Me._usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so code in the same assembly can run this
    ''' object's work on that caller's connection instead of a fresh one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub


#Region "propriedades"

    ''' <summary>
    ''' Every method below reads the handle through this property, not through the field.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Lists Empenho rows matching the optional filters. An omitted Integer filter arrives as 0, an
    ''' omitted Date as Date.MinValue and an omitted IdEmpenho as an empty string; how the DAL reads
    ''' those defaults is up to IEmpenhoDAL.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCliente As Integer = Nothing,
                                         Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                         Optional ByVal DtEmissaoInicial As Date = Nothing,
                                         Optional ByVal DtEmissaoFinal As Date = Nothing,
                                         Optional ByVal IdEmpenho As String = "",
                                         Optional ByVal NoSituacao As Integer = 0) As List(Of EmpenhoBO)

        Dim IEmpenho As IEmpenhoDAL = FabricaDeDados.FabricarEmpenhoDAL()
        Dim DRDados As Data.Common.DbDataReader = Nothing
        Dim ListaVO As New List(Of EmpenhoBO)
        Try

            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through Contexto with this same handle.
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The reader comes from the DAL and is read on the connection opened above; each row
            ' becomes one EmpenhoBO in the list.
            DRDados = IEmpenho._consultar(Me.BDados, CdCliente, CdPessoaUsuaria, DtEmissaoInicial, DtEmissaoFinal, IdEmpenho, NoSituacao)

            While DRDados.Read()
                ' Each new EmpenhoBO receives this object's handle, so later calls on it use the
                ' same connection.
                Dim UmaEmpenhoBO As New EmpenhoBO(Me.BDados)
                With UmaEmpenhoBO
                    ' A NULL column becomes a neutral value instead of raising a cast error; for
                    ' example a row with NULL Cd_Cliente and Vl_Total gives CdCliente = 0 and
                    ' VlTotal = 0, and a NULL Dt_Emissao gives Date.MinValue.
                    If Not DRDados("Cd_Cliente") Is DBNull.Value Then .CdCliente = DRDados("Cd_Cliente") Else .CdCliente = 0
                    If Not DRDados("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DRDados("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not DRDados("Ds_IdentificadorEmpenhoNaVenda") Is DBNull.Value Then .DsIdentificadorEmpenhoNaVenda = DRDados("Ds_IdentificadorEmpenhoNaVenda") Else .DsIdentificadorEmpenhoNaVenda = String.Empty
                    If Not DRDados("Ds_Observacao") Is DBNull.Value Then .DsObservacao = DRDados("Ds_Observacao") Else .DsObservacao = String.Empty
                    If Not DRDados("Dt_Emissao") Is DBNull.Value Then .DtEmissao = DRDados("Dt_Emissao") Else .DtEmissao = Date.MinValue
                    If Not DRDados("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DRDados("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not DRDados("Id_Empenho") Is DBNull.Value Then .IdEmpenho = DRDados("Id_Empenho") Else .IdEmpenho = String.Empty
                    If Not DRDados("No_Situacao") Is DBNull.Value Then .NoSituacao = DRDados("No_Situacao") Else .NoSituacao = 0
                    If Not DRDados("Ds_Situacao") Is DBNull.Value Then .DsSituacao = DRDados("Ds_Situacao") Else .DsSituacao = String.Empty
                    If Not DRDados("Vl_Total") Is DBNull.Value Then .VlTotal = DRDados("Vl_Total") Else .VlTotal = 0
                    If Not DRDados("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = DRDados("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not DRDados("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DRDados("No_CheckSum") Else .NoCheckSum = 0

                End With
                ListaVO.Add(UmaEmpenhoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened at the start is closed
            ' whether or not the read or the permission check threw.
            Me.BDados.FecharConexao()
            If Not DRDados Is Nothing Then DRDados.Close()
        End Try

        ' With no matching rows the result is an empty list, not Nothing.
        Return ListaVO

    End Function

    ''' <summary>
    ''' Returns one Empenho for the given keys, or Nothing when the reader yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdCliente As Integer,
                                         ByRef CdPessoaUsuaria As Integer,
                                         ByRef IdEmpenho As String) As EmpenhoBO


        ' Throws only when all three keys are empty; for example CdCliente = 5 with
        ' CdPessoaUsuaria = 0 and IdEmpenho empty passes the guard and goes to the DAL.
        If CdCliente = 0 And CdPessoaUsuaria = 0 And IdEmpenho = String.Empty Then Throw New Exception("Erro na consulta da Empenho, não foi informado o código para pesquisa")

        Dim IEmpenho As IEmpenhoDAL = FabricaDeDados.FabricarEmpenhoDAL()
        Dim DRDados As Data.Common.DbDataReader
        Dim ValorVO As EmpenhoBO = Nothing
        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            DRDados = IEmpenho._obter(Me.BDados, CdCliente, CdPessoaUsuaria, IdEmpenho)

            ' Only the first row is read; any further rows the DAL returns are ignored.
            If DRDados.Read() Then
                Dim UmaEmpenhoBO As New EmpenhoBO(Me.BDados)
                With UmaEmpenhoBO
                    If Not DRDados("Cd_Cliente") Is DBNull.Value Then .CdCliente = DRDados("Cd_Cliente") Else .CdCliente = 0
                    If Not DRDados("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DRDados("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not DRDados("Ds_IdentificadorEmpenhoNaVenda") Is DBNull.Value Then .DsIdentificadorEmpenhoNaVenda = DRDados("Ds_IdentificadorEmpenhoNaVenda") Else .DsIdentificadorEmpenhoNaVenda = String.Empty
                    If Not DRDados("Ds_Observacao") Is DBNull.Value Then .DsObservacao = DRDados("Ds_Observacao") Else .DsObservacao = String.Empty
                    If Not DRDados("Dt_Emissao") Is DBNull.Value Then .DtEmissao = DRDados("Dt_Emissao") Else .DtEmissao = Date.MinValue
                    If Not DRDados("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DRDados("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not DRDados("Id_Empenho") Is DBNull.Value Then .IdEmpenho = DRDados("Id_Empenho") Else .IdEmpenho = String.Empty
                    If Not DRDados("No_Situacao") Is DBNull.Value Then .NoSituacao = DRDados("No_Situacao") Else .NoSituacao = 0
                    If Not DRDados("Ds_Situacao") Is DBNull.Value Then .DsSituacao = DRDados("Ds_Situacao") Else .DsSituacao = String.Empty
                    If Not DRDados("Vl_Total") Is DBNull.Value Then .VlTotal = DRDados("Vl_Total") Else .VlTotal = 0
                    If Not DRDados("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = DRDados("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not DRDados("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DRDados("No_CheckSum") Else .NoCheckSum = 0

                End With
                ValorVO = UmaEmpenhoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not DRDados Is Nothing Then DRDados.Close()
        End Try

        Return ValorVO

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection, so the caller
    ''' must open BDados first; it passes no NoSituacao argument to the DAL.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCliente As Integer = Nothing,
                                         Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                         Optional ByVal DtEmissaoInicial As Date = Nothing,
                                         Optional ByVal DtEmissaoFinal As Date = Nothing,
                                         Optional ByVal IdEmpenho As String = "") As List(Of EmpenhoBO)

        Dim IEmpenho As IEmpenhoDAL = FabricaDeDados.FabricarEmpenhoDAL()
        Dim DRDados As Data.Common.DbDataReader = Nothing
        Dim ListaVO As New List(Of EmpenhoBO)
        Try

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            DRDados = IEmpenho._consultar(Me.BDados, CdCliente, CdPessoaUsuaria, DtEmissaoInicial, DtEmissaoFinal, IdEmpenho)

            While DRDados.Read()
                Dim UmaEmpenhoBO As New EmpenhoBO(Me.BDados)
                With UmaEmpenhoBO
                    If Not DRDados("Cd_Cliente") Is DBNull.Value Then .CdCliente = DRDados("Cd_Cliente") Else .CdCliente = 0
                    If Not DRDados("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DRDados("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not DRDados("Ds_IdentificadorEmpenhoNaVenda") Is DBNull.Value Then .DsIdentificadorEmpenhoNaVenda = DRDados("Ds_IdentificadorEmpenhoNaVenda") Else .DsIdentificadorEmpenhoNaVenda = String.Empty
                    If Not DRDados("Ds_Observacao") Is DBNull.Value Then .DsObservacao = DRDados("Ds_Observacao") Else .DsObservacao = String.Empty
                    If Not DRDados("Dt_Emissao") Is DBNull.Value Then .DtEmissao = DRDados("Dt_Emissao") Else .DtEmissao = Date.MinValue
                    If Not DRDados("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DRDados("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not DRDados("Id_Empenho") Is DBNull.Value Then .IdEmpenho = DRDados("Id_Empenho") Else .IdEmpenho = String.Empty
                    If Not DRDados("No_Situacao") Is DBNull.Value Then .NoSituacao = DRDados("No_Situacao") Else .NoSituacao = 0
                    If Not DRDados("Ds_Situacao") Is DBNull.Value Then .DsSituacao = DRDados("Ds_Situacao") Else .DsSituacao = String.Empty
                    If Not DRDados("Vl_Total") Is DBNull.Value Then .VlTotal = DRDados("Vl_Total") Else .VlTotal = 0
                    If Not DRDados("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = DRDados("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not DRDados("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DRDados("No_CheckSum") Else .NoCheckSum = 0

                End With
                ListaVO.Add(UmaEmpenhoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If DRDados IsNot Nothing Then DRDados.Close()
        End Try

        Return ListaVO

    End Function

    ''' <summary>
    ''' Variant of Obter for callers that already hold an open connection; it does not open or close
    ''' BDados itself, only the reader.
    ''' </summary>
    Friend Function _obter(ByRef CdCliente As Integer,
                                         ByRef CdPessoaUsuaria As Integer,
                                         ByRef IdEmpenho As String) As EmpenhoBO


        ' Same all-keys-empty guard as Obter: one non-empty key is enough to query.
        If CdCliente = 0 And CdPessoaUsuaria = 0 And IdEmpenho = String.Empty Then Throw New Exception("Erro na consulta da Empenho, não foi informado o código para pesquisa")

        Dim IEmpenho As IEmpenhoDAL = FabricaDeDados.FabricarEmpenhoDAL()
        Dim DRDados As Data.Common.DbDataReader
        Dim ValorVO As EmpenhoBO = Nothing
        Try

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            DRDados = IEmpenho._obter(Me.BDados, CdCliente, CdPessoaUsuaria, IdEmpenho)

            If DRDados.Read() Then
                Dim UmaEmpenhoBO As New EmpenhoBO(Me.BDados)
                With UmaEmpenhoBO
                    If Not DRDados("Cd_Cliente") Is DBNull.Value Then .CdCliente = DRDados("Cd_Cliente") Else .CdCliente = 0
                    If Not DRDados("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DRDados("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not DRDados("Ds_IdentificadorEmpenhoNaVenda") Is DBNull.Value Then .DsIdentificadorEmpenhoNaVenda = DRDados("Ds_IdentificadorEmpenhoNaVenda") Else .DsIdentificadorEmpenhoNaVenda = String.Empty
                    If Not DRDados("Ds_Observacao") Is DBNull.Value Then .DsObservacao = DRDados("Ds_Observacao") Else .DsObservacao = String.Empty
                    If Not DRDados("Dt_Emissao") Is DBNull.Value Then .DtEmissao = DRDados("Dt_Emissao") Else .DtEmissao = Date.MinValue
                    If Not DRDados("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DRDados("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not DRDados("Id_Empenho") Is DBNull.Value Then .IdEmpenho = DRDados("Id_Empenho") Else .IdEmpenho = String.Empty
                    If Not DRDados("No_Situacao") Is DBNull.Value Then .NoSituacao = DRDados("No_Situacao") Else .NoSituacao = 0
                    If Not DRDados("Ds_Situacao") Is DBNull.Value Then .DsSituacao = DRDados("Ds_Situacao") Else .DsSituacao = String.Empty
                    If Not DRDados("Vl_Total") Is DBNull.Value Then .VlTotal = DRDados("Vl_Total") Else .VlTotal = 0
                    If Not DRDados("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = DRDados("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not DRDados("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DRDados("No_CheckSum") Else .NoCheckSum = 0

                End With
                ValorVO = UmaEmpenhoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If DRDados IsNot Nothing Then DRDados.Close()
        End Try

        Return ValorVO

    End Function

    ''' <summary>
    ''' Saves a batch of Empenho objects as a single unit of work.
    ''' </summary>
    Public Sub Salvar(ByRef EmpenhoBO As List(Of EmpenhoBO))

        Try

            ' Opened only for the permission check and closed again right after, so the check does
            ' not run under the transaction created below.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even when the caller is already inside
            ' one, so this batch commits or rolls back apart from any outer scope.
            Using Transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope so that the connection is opened while the scope's
                ' transaction is the ambient one, and every _salvar below works under it.
                Me.BDados.AbrirConexao()

                For Each Uma As EmpenhoBO In EmpenhoBO
                    ' Only objects reporting a change are written; in a list of three where one
                    ' was edited, _salvar runs once.
                    If Uma.FoiAtualizado() Then
                        ' Rebinding each object to this handle makes it use the connection just
                        ' opened inside the scope instead of whatever handle it carried before.
                        Uma.DefinirBDados(Me.BDados)
                        Uma._salvar()
                    End If
                Next
                ' If any _salvar throws, this line is never reached and disposing the scope at End
                ' Using rolls back every write in the batch.
                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object save in its own new transaction; unlike the list overload, it calls _salvar
    ''' without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef EmpenhoBO As EmpenhoBO)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()

            Using Transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                EmpenhoBO.DefinirBDados(Me.BDados)
                EmpenhoBO._salvar()

                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Opens the connection only for the permission check; the returned EmpenhoBO keeps this
    ''' handle, which the Finally block closes after the Return value is built.
    ''' </summary>
    Public Function Novo() As EmpenhoBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            Return New EmpenhoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever integer EmpenhoBO._incluir yields; it runs on a plain connection with no
    ''' TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef Empenho As EmpenhoBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            Empenho.DefinirBDados(Me.BDados)
            Return Empenho._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one Empenho on a plain connection, without a transaction scope.
    ''' </summary>
    Public Sub Alterar(ByRef Empenho As EmpenhoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Empenho.DefinirBDados(Me.BDados)
            Empenho._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a batch inside one new transaction, so a failure on any element leaves every row of
    ''' the batch in place.
    ''' </summary>
    Public Sub Excluir(ByRef EmpenhoBO As List(Of EmpenhoBO), Optional ByVal IcSincronizando As Boolean = False)


        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            Using Transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ' Every element is deleted; there is no FoiAtualizado filter here as there is in
                ' the batch Salvar.
                For Each Uma As EmpenhoBO In EmpenhoBO
                    Uma.DefinirBDados(Me.BDados)
                    Uma._excluir()
                Next

                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object delete with the same check, close, reopen-in-scope sequence as the batch
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef EmpenhoBO As EmpenhoBO, Optional ByVal IcSincronizando As Boolean = False)


        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            Using Transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                EmpenhoBO.DefinirBDados(Me.BDados)
                EmpenhoBO._excluir()

                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Maps an operation name to a yes or no answer; callers pass "Consultar", "Incluir", "Alterar"
    ''' or "Excluir" and throw their own error on False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim RetorneTrue As Boolean = False
        ' Runs before the name is examined, so it needs BDados open; this is why each public
        ' caller opens the connection before checking access.
        Dim UsuarioBO1 As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Matching is by exact string, so a name that differs in spelling from the listed cases
        ' falls to Case Else.
        Select Case dsMetodo

            Case "Consultar"
                RetorneTrue = True

            Case "Incluir"
                RetorneTrue = True

            Case "Alterar"
                RetorneTrue = True

            Case "Excluir"
                RetorneTrue = True

            Case "Impremir"
                RetorneTrue = True

            ' An unknown operation name raises an error rather than returning False, so callers
            ' see this message, not their own.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return RetorneTrue

    End Function

    ''' <summary>
    ''' Re-saves every item already stored for one Empenho, identified by user, identifier and
    ''' client.
    ''' </summary>
    Public Sub SalvarItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal CdCliente As Integer)
        Try
            Me.BDados.AbrirConexao()

            Me._salvarItemEmpenho(CdPessoaUsuaria, IdEmpenho, CdCliente)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Creates or writes one item from the given values and returns the ItemEmpenhoBO that was
    ''' saved.
    ''' </summary>
    Public Function SalvarItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal NoItem As Integer, ByVal CdProduto As Integer, ByVal CdCliente As Integer, ByVal QtUnidade As Decimal, ByVal VlUnidade As Decimal) As ItemEmpenhoBO
        Try
            Me.BDados.AbrirConexao()

            Return Me._salvarItemEmpenho(CdPessoaUsuaria, IdEmpenho, NoItem, CdProduto, CdCliente, QtUnidade, VlUnidade)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Deletes one item, chosen by its NoItem within the Empenho.
    ''' </summary>
    Public Sub ExcluirItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal NoItem As Integer, ByVal CdCliente As Integer)
        Try
            Me.BDados.AbrirConexao()

            Me._excluirItemEmpenho(CdPessoaUsuaria, IdEmpenho, NoItem, CdCliente)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item of one Empenho.
    ''' </summary>
    Public Sub ExcluirItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal CdCliente As Integer)
        Try
            Me.BDados.AbrirConexao()

            Me._excluirItemEmpenho(CdPessoaUsuaria, IdEmpenho, CdCliente)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns one item, or Nothing if the reader yields no row.
    ''' </summary>
    Public Function ObterItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal NoItem As Integer, ByVal CdCliente As Integer) As ItemEmpenhoBO

        Dim ValorVO As ItemEmpenhoBO
        Try

            Me.BDados.AbrirConexao()

            ' The Friend method takes CdCliente first, so the arguments are passed in a different
            ' order from this method's own parameters.
            ValorVO = Me._obterItemEmpenho(CdCliente, CdPessoaUsuaria, IdEmpenho, NoItem)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

        Return ValorVO

    End Function

    ''' <summary>
    ''' Lists all items of one Empenho; the Friend method throws if any of the three keys is 0 or
    ''' empty.
    ''' </summary>
    Public Function ConsultarItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal CdCliente As Integer) As List(Of ItemEmpenhoBO)

        Dim ListaVO As List(Of ItemEmpenhoBO)
        Try

            Me.BDados.AbrirConexao()

            ListaVO = Me._consultarItemEmpenho(CdPessoaUsuaria, IdEmpenho, CdCliente)

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()
        End Try

        Return ListaVO

    End Function

    ''' <summary>
    ''' Returns the integer the DAL computes for this Empenho's items; the connection is opened here
    ''' because the Friend method does not open it.
    ''' </summary>
    Public Function ConsultarIdentificadorItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal CdCliente As Integer) As Integer

        Dim IdentificadorItem As Integer
        Try

            Me.BDados.AbrirConexao()

            IdentificadorItem = Me._consultarIdentificadorItemEmpenho(CdPessoaUsuaria, IdEmpenho, CdCliente)

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()
        End Try

        Return IdentificadorItem

    End Function

    ''' <summary>
    ''' Loads the stored items first and then calls _salvar on each, writing them back with the
    ''' values just read.
    ''' </summary>
    Friend Sub _salvarItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal CdCliente As Integer)

        Dim ListaVODadosBanco As List(Of ItemEmpenhoBO) = Me._consultarItemEmpenho(CdPessoaUsuaria, IdEmpenho, CdCliente)
        ' _consultarItemEmpenho closes the connection in its Finally block, so it has to be
        ' reopened before the items can be saved.
        Me.BDados.AbrirConexao()
        For Each Uma As ItemEmpenhoBO In ListaVODadosBanco

            With Uma
                .DefinirBDados(Me.BDados)
                ._salvar()
            End With
        Next

    End Sub

    ''' <summary>
    ''' Builds a new ItemEmpenhoBO from the arguments and saves it; whether _salvar inserts or
    ''' updates is decided inside ItemEmpenhoBO.
    ''' </summary>
    Friend Function _salvarItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal NoItem As Integer, ByVal CdProduto As Integer, ByVal CdCliente As Integer, ByVal QtUnidade As Decimal, ByVal VlUnidade As Decimal) As ItemEmpenhoBO

        Dim UmaEmpenho As New ItemEmpenhoBO(Me.BDados)
        With UmaEmpenho

            .CdPessoaUsuaria = CdPessoaUsuaria
            .IdEmpenho = IdEmpenho
            .NoItem = NoItem
            .CdProduto = CdProduto
            .CdCliente = CdCliente
            .QtUnidade = QtUnidade
            ' The VlUnidade argument feeds VlUnitario; VlTotal is not set here, so it keeps
            ' whatever default ItemEmpenhoBO gives it.
            .VlUnitario = VlUnidade
            ._salvar()

        End With

        Return UmaEmpenho

    End Function

    ''' <summary>
    ''' Deletes one item by key: the object is filled with the four keys, loaded, then deleted.
    ''' </summary>
    Friend Sub _excluirItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal NoItem As Integer, ByVal CdCliente As Integer)
        Dim UmaEmpenho As New ItemEmpenhoBO(Me.BDados)
        With UmaEmpenho

            .CdPessoaUsuaria = CdPessoaUsuaria
            .IdEmpenho = IdEmpenho
            .NoItem = NoItem
            .CdCliente = CdCliente
            ' Loads the stored row into the object before _excluir runs, so the delete works on
            ' the loaded state and not only on the keys set above.
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' Deletes every item of one Empenho, one at a time, with no transaction scope around the loop.
    ''' </summary>
    Friend Sub _excluirItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal CdCliente As Integer)

        Dim ListaVODadosBanco As List(Of ItemEmpenhoBO) = Me._consultarItemEmpenho(CdPessoaUsuaria, IdEmpenho, CdCliente)
        ' Reopened for the same reason as in _salvarItemEmpenho: the item query closed the
        ' connection.
        Me.BDados.AbrirConexao()
        For Each Uma As ItemEmpenhoBO In ListaVODadosBanco
            With Uma
                .DefinirBDados(Me.BDados)
                ._consultar()
                ._excluir()
            End With
        Next

    End Sub

    ''' <summary>
    ''' Reads one item by its four keys; unlike _consultarItemEmpenho it passes NoItem to the DAL
    ''' and reads at most one row.
    ''' </summary>
    Friend Function _obterItemEmpenho(ByRef CdCliente As Integer,
                                        ByRef CdPessoaUsuaria As Integer,
                                        ByRef IdEmpenho As String,
                                        ByRef NoItem As Integer) As ItemEmpenhoBO


        ' Throws only when all four keys are empty; any single non-empty key lets the query run.
        If CdCliente = 0 And CdPessoaUsuaria = 0 And IdEmpenho = String.Empty And NoItem = 0 Then Throw New Exception("Erro na consulta da ItemEmpenho, não foi informado o código para pesquisa")

        Dim IItemEmpenho As IItemEmpenhoDAL = FabricaDeDados.FabricarItemEmpenhoDAL()
        Dim DRDados As Data.Common.DbDataReader
        Dim ValorVO As ItemEmpenhoBO = Nothing
        Try

            DRDados = IItemEmpenho._obter(Me.BDados, CdCliente, CdPessoaUsuaria, IdEmpenho, NoItem)

            If DRDados.Read() Then
                Dim UmaItemEmpenhoBO As New ItemEmpenhoBO(Me.BDados)
                With UmaItemEmpenhoBO
                    If Not DRDados("Cd_Cliente") Is DBNull.Value Then .CdCliente = DRDados("Cd_Cliente") Else .CdCliente = 0
                    If Not DRDados("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DRDados("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not DRDados("Cd_Produto") Is DBNull.Value Then .CdProduto = DRDados("Cd_Produto") Else .CdProduto = 0
                    If Not DRDados("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DRDados("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not DRDados("Id_Empenho") Is DBNull.Value Then .IdEmpenho = DRDados("Id_Empenho") Else .IdEmpenho = String.Empty
                    If Not DRDados("No_Item") Is DBNull.Value Then .NoItem = DRDados("No_Item") Else .NoItem = 0
                    If Not DRDados("Qt_Unidade") Is DBNull.Value Then .QtUnidade = DRDados("Qt_Unidade") Else .QtUnidade = 0
                    If Not DRDados("Vl_Unitario") Is DBNull.Value Then .VlUnitario = DRDados("Vl_Unitario") Else .VlUnitario = 0
                    If Not DRDados("Vl_Total") Is DBNull.Value Then .VlTotal = DRDados("Vl_Total") Else .VlTotal = 0
                    If Not DRDados("Nm_Cliente") Is DBNull.Value Then .NmCliente = DRDados("Nm_Cliente") Else .NmCliente = String.Empty
                    If Not DRDados("Nm_Produto") Is DBNull.Value Then .NmProduto = DRDados("Nm_Produto") Else .NmProduto = String.Empty
                    If Not DRDados("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DRDados("No_CheckSum") Else .NoCheckSum = 0
                End With
                ValorVO = UmaItemEmpenhoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the shared connection on every path, so a caller that needs it afterwards
            ' must reopen it.
            Me.BDados.FecharConexao()
            If Not DRDados Is Nothing Then DRDados.Close()
        End Try

        Return ValorVO

    End Function

    ''' <summary>
    ''' Reads every item of one Empenho into a list; it uses the caller's open connection and closes
    ''' it when done.
    ''' </summary>
    Friend Function _consultarItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal CdCliente As Integer) As List(Of ItemEmpenhoBO)

        Dim IItemEmpenho As IItemEmpenhoDAL = FabricaDeDados.FabricarItemEmpenhoDAL()

        Dim DRDados As Data.Common.DbDataReader = Nothing
        Dim ListaVO As New List(Of ItemEmpenhoBO)

        ' Unlike the Obter guards, this one throws when any single key is missing; for example
        ' CdCliente = 0 with the other two set still throws.
        If CdPessoaUsuaria = 0 OrElse IdEmpenho = String.Empty OrElse CdCliente = 0 Then Throw New Exception("Erro na consulta da ItemComboProduto, não foi informado o código para pesquisa")

        Try
            ' The final 0 is passed as the item number, so the DAL gets no single item to select.
            DRDados = IItemEmpenho._consultar(Me.BDados, CdCliente, CdPessoaUsuaria, IdEmpenho, 0)
            While DRDados.Read()
                Dim UmaItemEmpenhoBO As New ItemEmpenhoBO(Me.BDados)
                With UmaItemEmpenhoBO
                    If Not DRDados("Cd_Cliente") Is DBNull.Value Then .CdCliente = DRDados("Cd_Cliente") Else .CdCliente = 0
                    If Not DRDados("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DRDados("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not DRDados("Cd_Produto") Is DBNull.Value Then .CdProduto = DRDados("Cd_Produto") Else .CdProduto = 0
                    If Not DRDados("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = DRDados("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not DRDados("Id_Empenho") Is DBNull.Value Then .IdEmpenho = DRDados("Id_Empenho") Else .IdEmpenho = String.Empty
                    If Not DRDados("No_Item") Is DBNull.Value Then .NoItem = DRDados("No_Item") Else .NoItem = 0
                    If Not DRDados("Qt_Unidade") Is DBNull.Value Then .QtUnidade = DRDados("Qt_Unidade") Else .QtUnidade = 0
                    If Not DRDados("Vl_Unitario") Is DBNull.Value Then .VlUnitario = DRDados("Vl_Unitario") Else .VlUnitario = 0
                    If Not DRDados("Vl_Total") Is DBNull.Value Then .VlTotal = DRDados("Vl_Total") Else .VlTotal = 0
                    If Not DRDados("Nm_Cliente") Is DBNull.Value Then .NmCliente = DRDados("Nm_Cliente") Else .NmCliente = String.Empty
                    If Not DRDados("Nm_Produto") Is DBNull.Value Then .NmProduto = DRDados("Nm_Produto") Else .NmProduto = String.Empty
                    If Not DRDados("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DRDados("No_CheckSum") Else .NoCheckSum = 0
                End With
                ListaVO.Add(UmaItemEmpenhoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If DRDados IsNot Nothing Then DRDados.Close()
        End Try

        Return ListaVO

    End Function

    ''' <summary>
    ''' Passes straight through to the DAL on the current connection; it neither opens nor closes
    ''' it, and CdPessoaUsuaria comes before CdCliente in the DAL call.
    ''' </summary>
    Friend Function _consultarIdentificadorItemEmpenho(ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal CdCliente As Integer) As Integer
        Dim IItemEmpenho As IItemEmpenhoDAL = FabricaDeDados.FabricarItemEmpenhoDAL()

        Return IItemEmpenho._consultarIdentificador(Me.BDados, CdPessoaUsuaria, IdEmpenho, CdCliente)
    End Function

    ''' <summary>
    ''' Returns the decimal quantity the DAL reports for one product, client and Empenho; the caller
    ''' must have the connection open.
    ''' </summary>
    Friend Function _consultarQtEmpenhoPendenteProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer, ByVal IdEmpenho As String) As Decimal
        Dim IItemEmpenho As IItemEmpenhoDAL = FabricaDeDados.FabricarItemEmpenhoDAL()

        Return IItemEmpenho._consultarQtEmpenhoPendenteProduto(Me.BDados, CdPessoaUsuaria, CdCliente, CdProduto, IdEmpenho)
    End Function

End Class
