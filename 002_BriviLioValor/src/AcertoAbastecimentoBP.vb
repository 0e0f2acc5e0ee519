' Serves as the business-process layer for AcertoAbastecimentoBO records. It holds a BancoDeDados
' chosen by system module and the logged UsuarioVO, checks each operation through
' _acessoPermitido, reads through an IAcertoAbastecimentoDAL built by FabricaDeDados, and writes
' through the BO's own _salvar, _incluir, _alterar and _excluir after handing it this BancoDeDados
' with DefinirBDados. Public methods open the connection, check permission, do the work and close
' the connection in Finally, while the Friend methods prefixed with an underscore expect the
' caller to have opened it already. Reads copy each reader row into a new BO, turning DBNull into
' 0, False or Nothing. Salvar and Excluir close the connection after the permission check and
' reopen it inside a RequiresNew TransactionScope so their writes commit together, whereas Incluir
' and Alterar run without a scope.
Imports System.ServiceModel
Imports System.Transactions

Public Class AcertoAbastecimentoBP
#Region "Propriedades escondidas"

    ''' <summary>
    ''' Shared by every method and handed to each BO, so all reads and writes of one instance go
    ''' through the same connection object; it is set only by a constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
#End Region

#Region "Construtores"

    ''' <summary>
    ''' Creating the class without a module is refused outright, so every usable instance has gone
    ''' through one of the two constructors below.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AcertoAbastecimentoBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module builds a BancoDeDados for that same module with an empty second
        ' argument; a module value with no Case here leaves _BDados as Nothing, so adding a module
        ' means adding a Case, or the first AbrirConexao call fails.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.SuperValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SuperValor, "")
            Case Comum.Enumerador.ModuloSistema.TurboValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TurboValor, "")
            Case Comum.Enumerador.ModuloSistema.FunValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FunValor, "")
            Case Comum.Enumerador.ModuloSistema.CoreValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CoreValor, "")
            Case Comum.Enumerador.ModuloSistema.CashValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CashValor, "")
            Case Comum.Enumerador.ModuloSistema.SetValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SetValor, "")
            Case Comum.Enumerador.ModuloSistema.BistrôValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BistrôValor, "")
            Case Comum.Enumerador.ModuloSistema.EmitteValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EmitteValor, "")
            Case Comum.Enumerador.ModuloSistema.ContaValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContaValor, "")
            Case Comum.Enumerador.ModuloSistema.ChefValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ChefValor, "")
            Case Comum.Enumerador.ModuloSistema.Servir
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servir, "")
        End Select
        ' Stored whether or not a Case matched, since _acessoPermitido needs it on every call.
        Me._usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that already exists, so this instance and its creator share one
    ''' connection and its open or closed state; this is the setting in which _consultar and _obter,
    ''' which never open it, can be used.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Métodos públicos"
#Region " Fábrica de objetos "


    Public Event AndamentoAcertoAbastecimento(ByVal DsAndamento As String)
#End Region
    ''' <summary>
    ''' Read-only on purpose: callers can reach the connection but cannot swap it, which keeps every
    ''' BO handed out by this class on the same BancoDeDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#Region " Métodos públicos "
    ''' <summary>Faz a busca no banco de dados pelos campos informados e retorna uma lista de <see cref="AcertoAbastecimentoBO"/> </summary>
    ''' <param name="CdFuncionario">Cd_funcionario da classe AcertoAbastecimentoBO(Nullable)</param>
    ''' <param name="CdPessoaUsuaria">Cd_PessoaUsuaria da classe AcertoAbastecimentoBO(Nullable)</param>
    ''' <param name="HrAcertoAbastecimentoInicial">Hr_AcertoAbastecimento da classe AcertoAbastecimentoBO(Nullable)</param>
    ''' <param name="HrAcertoAbastecimentoFinal">Hr_AcertoAbastecimento da classe AcertoAbastecimentoBO(Nullable)</param>
    ''' <param name="NoAcertoAbastecimento">No_AcertoAbastecimento da classe AcertoAbastecimentoBO(Nullable)</param>
    ''' <remarks>O método abre e fecha a conexão com o banco de dados</remarks>

    Public Function Consultar(Optional ByVal CdFuncionario As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal HrAcertoAbastecimentoInicial As Date = Nothing, Optional ByVal HrAcertoAbastecimentoFinal As Date = Nothing, Optional ByVal NoAcertoAbastecimento As Integer = Nothing) As Generic.List(Of AcertoAbastecimentoBO)
        ' Omitted optional arguments arrive as the type's default, 0 for the Integer filters and
        ' the default Date for the range bounds, and are passed to the DAL unchanged; how the DAL
        ' treats those defaults decides whether they filter.
        Dim DAO As IAcertoAbastecimentoDAL = FabricaDeDados.FabricarAcertoAbastecimentoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim Colecao As New Generic.List(Of AcertoAbastecimentoBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido calls
            ' Contexto._obterUsuario with this same BancoDeDados.
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader stays open while the loop runs, so the connection must remain open until
            ' the Finally below.
            dr = DAO._consultar(Me.BDados, CdFuncionario, CdPessoaUsuaria, HrAcertoAbastecimentoInicial, HrAcertoAbastecimentoFinal, NoAcertoAbastecimento)
            While dr.Read
                Dim x As New AcertoAbastecimentoBO(Me.BDados)
                With x
                    ' Every column follows the same pattern: a DBNull becomes the default for its
                    ' property, so a row with a NULL Vl_AcertoAbastecimento yields
                    ' VlAcertoAbastecimento = 0 and cannot be told apart from a stored zero.
                    If dr.Item("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = dr.Item("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Hr_AcertoAbastecimento") IsNot DBNull.Value Then
                        .HrAcertoAbastecimento = dr.Item("Hr_AcertoAbastecimento")
                    Else
                        ' Nothing on a Date property gives the default Date value, which is what
                        ' an empty Hr_AcertoAbastecimento looks like to callers.
                        .HrAcertoAbastecimento = Nothing
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dr.Item("No_AcertoAbastecimento") IsNot DBNull.Value Then
                        .NoAcertoAbastecimento = dr.Item("No_AcertoAbastecimento")
                    Else
                        .NoAcertoAbastecimento = 0
                    End If
                    If dr.Item("Vl_AcertoAbastecimento") IsNot DBNull.Value Then
                        .VlAcertoAbastecimento = dr.Item("Vl_AcertoAbastecimento")
                    Else
                        .VlAcertoAbastecimento = 0
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Each BO is built with Me.BDados, so the returned objects can later be saved
                ' through the same connection without calling DefinirBDados first.
                Colecao.Add(x)
            End While
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Runs whether the query succeeded or threw, so the connection is never left open by
            ' this method; an empty result simply returns an empty list, never Nothing.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return Colecao
    End Function
    ''' <summary>Retorna um objeto do tipo <see cref="AcertoAbastecimentoBO"/>conforme a chave informada</summary>
    ''' <remarks>Se o registro não for localizado o método retorna como NoThing (null)</remarks>
    ''' <param name="CdPessoaUsuaria">Cd_PessoaUsuaria da classe AcertoAbastecimentoBO(Not Nullable)</param>
    ''' <param name="NoAcertoAbastecimento">No_AcertoAbastecimento da classe AcertoAbastecimentoBO(Not Nullable)</param>

    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) As AcertoAbastecimentoBO


        ' Only the case where both keys are zero is rejected, since the test needs both sides
        ' true: CdPessoaUsuaria = 5 with NoAcertoAbastecimento = 0 passes and reaches the DAL with
        ' the zero key.
        If CdPessoaUsuaria = 0 And NoAcertoAbastecimento = 0 Then
            Throw New System.Exception("Erro na consulta da AcertoAbastecimento, não foi informado o código para pesquisa")
        End If
        Dim DAO As IAcertoAbastecimentoDAL = FabricaDeDados.FabricarAcertoAbastecimentoDAL()
        Dim dr As Common.DbDataReader
        Dim Registro As AcertoAbastecimentoBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Only the first row is read, so if the keys matched several rows the rest would be
            ' ignored.
            dr = DAO._obter(Me.BDados, CdPessoaUsuaria, NoAcertoAbastecimento)

            ' When no row comes back Registro stays Nothing, which is the value the caller
            ' receives.
            If dr.Read Then
                Dim x As New AcertoAbastecimentoBO(Me.BDados)
                With x
                    If dr.Item("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = dr.Item("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Hr_AcertoAbastecimento") IsNot DBNull.Value Then
                        .HrAcertoAbastecimento = dr.Item("Hr_AcertoAbastecimento")
                    Else
                        .HrAcertoAbastecimento = Nothing
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dr.Item("No_AcertoAbastecimento") IsNot DBNull.Value Then
                        .NoAcertoAbastecimento = dr.Item("No_AcertoAbastecimento")
                    Else
                        .NoAcertoAbastecimento = 0
                    End If
                    If dr.Item("Vl_AcertoAbastecimento") IsNot DBNull.Value Then
                        .VlAcertoAbastecimento = dr.Item("Vl_AcertoAbastecimento")
                    Else
                        .VlAcertoAbastecimento = 0
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The same DBNull defaults as in Consultar apply, so a found record with NULL
                ' columns carries 0, False or the default Date.
                Registro = x
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return Registro
    End Function

#End Region
    ''' <summary>Faz a busca no banco de dados pelos campos informados e retorna uma lista de <see cref="AcertoAbastecimentoBO"/> </summary>
    ''' <param name="CdFuncionario">Cd_funcionario da classe AcertoAbastecimentoBO(Nullable)</param>
    ''' <param name="CdPessoaUsuaria">Cd_PessoaUsuaria da classe AcertoAbastecimentoBO(Nullable)</param>
    ''' <param name="HrAcertoAbastecimentoInicial">Hr_AcertoAbastecimento da classe AcertoAbastecimentoBO(Nullable)</param>
    ''' <param name="HrAcertoAbastecimentoFinal">Hr_AcertoAbastecimento da classe AcertoAbastecimentoBO(Nullable)</param>
    ''' <param name="NoAcertoAbastecimento">No_AcertoAbastecimento da classe AcertoAbastecimentoBO(Nullable)</param>
    ''' <remarks>O método não abre e nem fecha a conexão com o banco de dados</remarks>

    Friend Function _consultar(Optional ByVal CdFuncionario As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal HrAcertoAbastecimentoInicial As Date = Nothing, Optional ByVal HrAcertoAbastecimentoFinal As Date = Nothing, Optional ByVal NoAcertoAbastecimento As Integer = Nothing) As Generic.List(Of AcertoAbastecimentoBO)
        ' Same mapping as Consultar but without AbrirConexao or FecharConexao, so the caller must
        ' already have the shared BancoDeDados open, typically through the Friend constructor, and
        ' stays in charge of closing it.
        Dim DAO As IAcertoAbastecimentoDAL = FabricaDeDados.FabricarAcertoAbastecimentoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim Colecao As New Generic.List(Of AcertoAbastecimentoBO)

        Try
            ' The permission check still runs here, and it calls Contexto._obterUsuario on the
            ' open connection.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = DAO._consultar(Me.BDados, CdFuncionario, CdPessoaUsuaria, HrAcertoAbastecimentoInicial, HrAcertoAbastecimentoFinal, NoAcertoAbastecimento)
            While dr.Read
                Dim x As New AcertoAbastecimentoBO(Me.BDados)
                With x
                    If dr.Item("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = dr.Item("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Hr_AcertoAbastecimento") IsNot DBNull.Value Then
                        .HrAcertoAbastecimento = dr.Item("Hr_AcertoAbastecimento")
                    Else
                        .HrAcertoAbastecimento = Nothing
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dr.Item("No_AcertoAbastecimento") IsNot DBNull.Value Then
                        .NoAcertoAbastecimento = dr.Item("No_AcertoAbastecimento")
                    Else
                        .NoAcertoAbastecimento = 0
                    End If
                    If dr.Item("Vl_AcertoAbastecimento") IsNot DBNull.Value Then
                        .VlAcertoAbastecimento = dr.Item("Vl_AcertoAbastecimento")
                    Else
                        .VlAcertoAbastecimento = 0
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Colecao.Add(x)
            End While
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left as the caller had it so that later
            ' work in the same unit can use it.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return Colecao
    End Function
    ''' <summary>Retorna um objeto do tipo <see cref="AcertoAbastecimentoBO"/>conforme a chave informada</summary>
    ''' <remarks>Se o registro não for localizado o método retorna como NoThing (null)</remarks>
    ''' <param name="CdPessoaUsuaria">Cd_PessoaUsuaria da classe AcertoAbastecimentoBO(Not Nullable)</param>
    ''' <param name="NoAcertoAbastecimento">No_AcertoAbastecimento da classe AcertoAbastecimentoBO(Not Nullable)</param>

    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) As AcertoAbastecimentoBO
        ' Same key rule as Obter: both keys zero throws, one nonzero key is enough to query.
        If CdPessoaUsuaria = 0 And NoAcertoAbastecimento = 0 Then
            Throw New System.Exception("Erro na consulta da AcertoAbastecimento, não foi informado o código para pesquisa")
        End If
        Dim DAO As IAcertoAbastecimentoDAL = FabricaDeDados.FabricarAcertoAbastecimentoDAL()
        Dim dr As Common.DbDataReader
        Dim Registro As AcertoAbastecimentoBO = Nothing

        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Runs on the caller's open connection; on a miss the method returns Nothing just like
            ' Obter.
            dr = DAO._obter(Me.BDados, CdPessoaUsuaria, NoAcertoAbastecimento)

            If dr.Read Then
                Dim x As New AcertoAbastecimentoBO(Me.BDados)
                With x
                    If dr.Item("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = dr.Item("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr.Item("Hr_AcertoAbastecimento") IsNot DBNull.Value Then
                        .HrAcertoAbastecimento = dr.Item("Hr_AcertoAbastecimento")
                    Else
                        .HrAcertoAbastecimento = Nothing
                    End If
                    If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If dr.Item("No_AcertoAbastecimento") IsNot DBNull.Value Then
                        .NoAcertoAbastecimento = dr.Item("No_AcertoAbastecimento")
                    Else
                        .NoAcertoAbastecimento = 0
                    End If
                    If dr.Item("Vl_AcertoAbastecimento") IsNot DBNull.Value Then
                        .VlAcertoAbastecimento = dr.Item("Vl_AcertoAbastecimento")
                    Else
                        .VlAcertoAbastecimento = 0
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Registro = x
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return Registro
    End Function

    ''' <summary>Gravar os dados na classe AcertoAbastecimento</summary>
    ''' <param name="AcertoAbastecimentoBO">Uma coleção da classe AcertoAbastecimento</param>
    ''' <remarks>O método abre e fecha a conexão com o banco de dados</remarks>

    Public Sub Salvar(ByRef AcertoAbastecimentoBO As Generic.List(Of AcertoAbastecimentoBO))
        ' The permission check is done on a short-lived connection outside the transaction, so
        ' that check is not part of the writes below.
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closing before the scope starts means the AbrirConexao inside the scope opens the
            ' connection while the new transaction is ambient, so the writes run under it.
            Me.BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller already has one, so
            ' these writes commit or roll back on their own.
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each x As AcertoAbastecimentoBO In AcertoAbastecimentoBO
                    ' Only objects flagged as changed are written; unchanged ones are skipped, so
                    ' a list with nothing changed, or an empty list, completes the scope with no
                    ' writes.
                    If x.FoiAtualizado Then
                        ' Each BO is pointed at this instance's BancoDeDados before _salvar,
                        ' because an object obtained elsewhere may carry another connection.
                        x.DefinirBDados(Me.BDados)
                        x._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally; if any throws, the Using
                ' disposes the scope without Complete and all writes of the list are rolled back
                ' together.
                TS.Complete()
            End Using

        Catch ex As System.Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed and also when the permission check throws, so the
            ' connection is always closed on exit.
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>Gravar os dados na classe AcertoAbastecimento</summary>
    ''' <param name="AcertoAbastecimentoBO">Um objeto da classe AcertoAbastecimento</param> 
    ''' <remarks>Este método abre e fecha o banco de dados</remarks>

    Public Sub Salvar(ByRef AcertoAbastecimentoBO As AcertoAbastecimentoBO)
        ' Single-object version of the list Salvar: the same check, close, scope, reopen order,
        ' but it saves the object without looking at FoiAtualizado.
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Rebinding to this instance's BancoDeDados makes _salvar run on the connection
                ' that was opened inside the scope.
                AcertoAbastecimentoBO.DefinirBDados(Me.BDados)
                AcertoAbastecimentoBO._salvar()
                TS.Complete()
            End Using

        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>Cria um novo objeto do tipo AcertoAbastecimentoBO</summary> 
    ''' <returns>Um objeto do tipo AcertoAbastecimentoBO</returns>
    ''' <remarks>Este método abre e fecha o banco de dados</remarks>

    Public Function Novo() As AcertoAbastecimentoBO
        ' Requires the Incluir permission, since the object returned is meant to be filled and
        ' then inserted.
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The new BO holds Me.BDados, but the Finally closes the connection before the caller
            ' receives it, so any later write on it must go through a method that opens the
            ' connection again.
            Return New AcertoAbastecimentoBO(Me.BDados)
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
#Region "Métodos TransactionScope"
    ''' <summary>Efetua o processo de inclusão de <see cref="AcertoAbastecimentoBO"/> </summary>
    ''' <param name="AcertoAbastecimento"><see cref="AcertoAbastecimentoBO"/> que será incluído</param>
    ''' <remarks>Não são permitidos nomes duplicados.</remarks>
    ''' <returns>Retorna como inteiro o código correspondente do item</returns>

    Public Function Incluir(ByRef AcertoAbastecimento As AcertoAbastecimentoBO) As Integer
        ' Unlike Salvar and Excluir, no TransactionScope is created, so _incluir runs on the
        ' plainly opened connection with whatever transaction the caller may already have.
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            AcertoAbastecimento.DefinirBDados(Me.BDados)
            ' The integer from _incluir is returned as the new item's code; Finally still closes
            ' the connection after the Return value has been computed.
            Return AcertoAbastecimento._incluir()
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>Efetua o processo de alteração na <see cref="AcertoAbastecimentoBO"/> </summary>
    ''' <param name="AcertoAbastecimento"><see cref="AcertoAbastecimentoBO"/> que será alterado</param>

    Public Sub Alterar(ByRef AcertoAbastecimento As AcertoAbastecimentoBO)
        ' Same shape as Incluir: open, check the Alterar permission, bind the connection and
        ' write, without a transaction scope.
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The object must be rebound before _alterar so the update runs on the connection
            ' opened just above.
            AcertoAbastecimento.DefinirBDados(Me.BDados)
            AcertoAbastecimento._alterar()
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary> Exclui a lista de objetos da classe<see cref=" AcertoAbastecimentoBO"/> passada por parametro  </summary>
    ''' <param name="AcertoAbastecimentoBO"> Lista de objetos da classe <see cref="AcertoAbastecimentoBO"/></param>
    ''' <param name="IcSincronizando"> Indica que está sendo executado pela sincronização</param>

    Public Sub Excluir(ByRef AcertoAbastecimentoBO As Generic.List(Of AcertoAbastecimentoBO), Optional ByVal IcSincronizando As Boolean = Nothing)

        ' Same sequence as the list Salvar: permission check on its own connection, then close and
        ' reopen inside a RequiresNew scope so every delete shares one transaction.
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()
            ' Every element is deleted, with no changed-flag filter as in Salvar; an empty list
            ' completes with no deletes.
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each x As AcertoAbastecimentoBO In AcertoAbastecimentoBO
                    x.DefinirBDados(Me.BDados)
                    ' If any delete throws, the loop stops and the scope is disposed without
                    ' Complete, so earlier deletes in the same list are rolled back too.
                    x._excluir()
                Next
                ' Commits the whole batch only after every element was deleted without error.
                TS.Complete()
            End Using

        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary> Exclui o objeto da classe<see cref=" AcertoAbastecimentoBO"/> passado por referência </summary>
    ''' <param name="AcertoAbastecimentoBO"> Instância de um objeto da classe <see cref="AcertoAbastecimentoBO"/></param> 
    ''' <param name="IcSincronizando"> Indica que está sendo executado pela sincronização</param>

    Public Sub Excluir(ByRef AcertoAbastecimentoBO As AcertoAbastecimentoBO, Optional ByVal IcSincronizando As Boolean = Nothing)

        ' Single-object delete inside its own RequiresNew scope, with the same close-then-reopen
        ' order as the list version so the delete runs under that scope.
        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                AcertoAbastecimentoBO.DefinirBDados(Me.BDados)
                AcertoAbastecimentoBO._excluir(
                        )
                ' Skipped when _excluir throws, so that delete is rolled back when the Using block
                ' disposes the scope.
                TS.Complete()
            End Using

        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region
#End Region

#Region "Métodos provadis"
    ''' <summary> Controla o acesso aos métodos conforme as funções do usuario logado. </summary>
    ''' <param name="dsMetodo"> Descrição do método que será validado. </param>
    ''' <remarks> A rotina obtem a lista de funções que o usuário tem acesso e verifica se o usuário tem acesso </remarks>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Starts as False, but each named case below overwrites it, so the False return is never
        ' the result of a recognised name.
        Dim retorno As Boolean = False

        ' The user is resolved through Contexto on the current BancoDeDados, so every caller must
        ' have opened the connection first; the Friend methods rely on their caller for that.
        Dim B As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The names must match exactly: each of Consultar, Incluir, Alterar, Excluir and Imprimir
        ' returns True, so the callers' "= False" checks pass for all five as written.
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
                ' Any other name, including a misspelled or differently cased one, throws here
                ' rather than returning False, so the caller's own permission message is not shown
                ' in that case.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        ' With the cases as shown this returns True for every accepted name; tightening
        ' permissions means changing the cases above rather than the callers.
        Return retorno
    End Function
#End Region
End Class
