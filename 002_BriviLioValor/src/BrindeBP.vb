' Business layer for BrindeBO records, built on a BancoDeDados object chosen from the system
' module. Reads go through an IBrindeDAL from FabricaDeDados, which returns a data reader whose
' rows are copied into BrindeBO objects. Writes are passed back to the BrindeBO itself after
' DefinirBDados gives it this class's database object. Every public method opens the connection,
' runs _acessoPermitido, does its work and closes the connection in Finally. The Friend _consultar
' and _obter leave the connection alone, so their caller must already have it open.
Imports System.ServiceModel
Imports BriviLio.Valor.Controlador

''' <summary>
''' Each instance holds one database object and one user object, and every operation it performs
''' uses both of them.
''' </summary>
Public Class BrindeBP
    ''' <summary>
    ''' Set by a constructor and then shared by every query, by each BrindeBO this class creates and
    ''' by each object passed to DefinirBDados. The module constructor leaves it Nothing for any
    ''' module value that its Select Case does not list.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO
    ''' <summary>
    ''' Always throws, so the class cannot be built without a module and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BrindeBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module maps to a BancoDeDados for the same module, always with an empty second
    ''' argument. The parameters are ByRef but are only read.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Agricola
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Agricola, "")
            Case Comum.Enumerador.ModuloSistema.Bancario
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Bancario, "")
            Case Comum.Enumerador.ModuloSistema.ControleDePonto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleDePonto, "")
            Case Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.ParceiroDeNegocio
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ParceiroDeNegocio, "")
            Case Comum.Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoDeVenda, "")
            Case Comum.Enumerador.ModuloSistema.WebService
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebService, "")
            Case Comum.Enumerador.ModuloSistema.Sincronizado
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sincronizado, "")
            Case Comum.Enumerador.ModuloSistema.Instalador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Instalador, "")
            Case Comum.Enumerador.ModuloSistema.AgendamentoWebService
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AgendamentoWebService, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Lets code in the same assembly reuse an existing database object instead of creating one per
    ''' module. The _consultar and _obter methods depend on this, because they expect the connection
    ''' to be already open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    Public Event AndamentoBrinde(ByVal DsAndamento As String)
    ''' <summary>Obter uma coleção de Objeto BrindeBO do Banco de Dados</summary>
    ''' <param name="CdBrinde">Filtra Pelo código da do objeto BrindeBO</param>
    ''' <param name="CdPessoaUsuaria">Filtra Pelo código PessoaUsuaria do objeto BrindeBO</param>
    ''' <returns>Retorna uma coleção de Objeto BrindeBO</returns>
    Public Function Consultar(Optional ByVal CdBrinde As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmBrinde As String = "", Optional ByVal IcDisponivelParaResgateDePontosFidelidade As Integer = -1) As List(Of BrindeBO)
        ' A fresh DAL instance is obtained on every call, so no DAL state is carried between
        ' calls.
        Dim objBPDAL As IBrindeDAL = FabricaDeDados.FabricarBrindeDAL()
        Dim dtrResultados As System.Data.Common.DbDataReader = Nothing
        Dim objLista As New List(Of BrindeBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            Me.BDados.AbrirConexao()
            '  Passar as validações de Acessos Aqui
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The four filter values reach the DAL exactly as received, including the defaults 0,
            ' empty string and -1.
            dtrResultados = objBPDAL._consultar(Me.BDados, CdBrinde, CdPessoaUsuaria, NmBrinde, IcDisponivelParaResgateDePontosFidelidade)
            ' Each row becomes a new BrindeBO bound to the same BDados. A NULL column falls back
            ' to 0, False or an empty string, so a row with NULL Nm_Brinde and Qt_Ponto yields
            ' NmBrinde = "" and QtPonto = 0.
            While dtrResultados.Read()


                Dim objBrindeBO As New BrindeBO(Me.BDados)
                With objBrindeBO
                    If dtrResultados.Item("Cd_Brinde") IsNot DBNull.Value Then .CdBrinde = dtrResultados.Item("Cd_Brinde") Else .CdBrinde = 0
                    If dtrResultados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dtrResultados.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dtrResultados.Item("Ic_DisponivelParaResgateDePontosFidelidade") IsNot DBNull.Value Then .IcDisponivelParaResgateDePontosFidelidade = dtrResultados.Item("Ic_DisponivelParaResgateDePontosFidelidade") Else .IcDisponivelParaResgateDePontosFidelidade = False
                    If dtrResultados.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dtrResultados.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If dtrResultados.Item("Nm_Brinde") IsNot DBNull.Value Then .NmBrinde = dtrResultados.Item("Nm_Brinde") Else .NmBrinde = String.Empty
                    If dtrResultados.Item("Qt_Ponto") IsNot DBNull.Value Then .QtPonto = dtrResultados.Item("Qt_Ponto") Else .QtPonto = 0
                    If dtrResultados.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dtrResultados.Item("No_CheckSum") Else .NoCheckSum = 0

                End With
                objLista.Add(objBrindeBO)
            End While

        Catch excecao As Exception
            ' Any failure from opening, the access check, the DAL or the conversions propagates to
            ' the caller, and Finally still runs.
            Throw excecao
        Finally
            ' Runs on success and failure alike. The reader is still Nothing when the failure
            ' happened before the DAL call, and the Nothing check covers that case.
            Me.BDados.FecharConexao()
            If dtrResultados IsNot Nothing Then
                dtrResultados.Close()
            End If
        End Try
        ' A query with no matching rows returns an empty list, never Nothing.
        Return objLista
    End Function
    ''' <summary>Obter  uma Objeto BrindeBO do Banco de Dados</summary>
    ''' <param name="CdBrinde">Filtra Pelo código da do objeto BrindeBO</param>
    ''' <param name="CdPessoaUsuaria">Filtra Pelo código PessoaUsuaria do objeto BrindeBO</param>
    ''' <returns>Retorna uma Objeto BrindeBO</returns>
    Public Function Obter(ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) As BrindeBO
        ' At least one code must be non-zero. Obter(0, 7) proceeds, while Obter(0, 0) throws
        ' before any connection is opened.
        If CdBrinde = 0 And CdPessoaUsuaria = 0 Then _
              Throw New Exception("Erro na consulta da Brinde, não foi informado o código para pesquisa")
        Dim objBPDAL As IBrindeDAL = FabricaDeDados.FabricarBrindeDAL()
        ' A VB local starts as Nothing, so the Finally check is valid when a failure happens
        ' before the DAL call.
        Dim dtrResultados As System.Data.Common.DbDataReader
        Dim objBrinde As BrindeBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            '  Passar as validações de Acessos Aqui
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dtrResultados = objBPDAL._obter(Me.BDados, CdBrinde, CdPessoaUsuaria)
            ' Only the first row is mapped, and any further rows are ignored.
            If dtrResultados.Read Then
                Dim objBrindeBO As New BrindeBO(Me.BDados)
                With objBrindeBO
                    If dtrResultados.Item("Cd_Brinde") IsNot DBNull.Value Then .CdBrinde = dtrResultados.Item("Cd_Brinde") Else .CdBrinde = 0
                    If dtrResultados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dtrResultados.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dtrResultados.Item("Ic_DisponivelParaResgateDePontosFidelidade") IsNot DBNull.Value Then .IcDisponivelParaResgateDePontosFidelidade = dtrResultados.Item("Ic_DisponivelParaResgateDePontosFidelidade") Else .IcDisponivelParaResgateDePontosFidelidade = False
                    If dtrResultados.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dtrResultados.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If dtrResultados.Item("Nm_Brinde") IsNot DBNull.Value Then .NmBrinde = dtrResultados.Item("Nm_Brinde") Else .NmBrinde = String.Empty
                    If dtrResultados.Item("Qt_Ponto") IsNot DBNull.Value Then .QtPonto = dtrResultados.Item("Qt_Ponto") Else .QtPonto = 0
                    If dtrResultados.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dtrResultados.Item("No_CheckSum") Else .NoCheckSum = 0

                End With
                objBrinde = objBrindeBO
            End If
        Catch excecao As Exception
            Throw excecao
        Finally
            Me.BDados.FecharConexao()
            If dtrResultados IsNot Nothing Then dtrResultados.Close()
        End Try
        ' Returns Nothing when the DAL returns no row, so callers must test for it.
        Return objBrinde
    End Function
    ''' <summary>
    ''' Same filtering and column mapping as Consultar, but it neither opens nor closes the
    ''' connection. The caller must have BDados open before the call, and the connection is still
    ''' open afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdBrinde As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmBrinde As String = "", Optional ByVal IcDisponivelParaResgateDePontosFidelidade As Integer = -1) As List(Of BrindeBO)
        Dim objBPDAL As IBrindeDAL = FabricaDeDados.FabricarBrindeDAL()
        Dim dtrResultados As System.Data.Common.DbDataReader = Nothing
        Dim objLista As New List(Of BrindeBO)
        Try
            '  Passar as validações de Acessos Aqui
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dtrResultados = objBPDAL._consultar(Me.BDados, CdBrinde, CdPessoaUsuaria, NmBrinde, IcDisponivelParaResgateDePontosFidelidade)
            While dtrResultados.Read()
                Dim objBrindeBO As New BrindeBO(Me.BDados)
                With objBrindeBO
                    If dtrResultados.Item("Cd_Brinde") IsNot DBNull.Value Then .CdBrinde = dtrResultados.Item("Cd_Brinde") Else .CdBrinde = 0
                    If dtrResultados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dtrResultados.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dtrResultados.Item("Ic_DisponivelParaResgateDePontosFidelidade") IsNot DBNull.Value Then .IcDisponivelParaResgateDePontosFidelidade = dtrResultados.Item("Ic_DisponivelParaResgateDePontosFidelidade") Else .IcDisponivelParaResgateDePontosFidelidade = False
                    If dtrResultados.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dtrResultados.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If dtrResultados.Item("Nm_Brinde") IsNot DBNull.Value Then .NmBrinde = dtrResultados.Item("Nm_Brinde") Else .NmBrinde = String.Empty
                    If dtrResultados.Item("Qt_Ponto") IsNot DBNull.Value Then .QtPonto = dtrResultados.Item("Qt_Ponto") Else .QtPonto = 0
                    If dtrResultados.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dtrResultados.Item("No_CheckSum") Else .NoCheckSum = 0

                End With
                objLista.Add(objBrindeBO)
            End While

        Catch excecao As Exception
            Throw excecao
        Finally
            ' Only the reader is released here, so the connection stays under the caller's
            ' control.
            If dtrResultados IsNot Nothing Then
                dtrResultados.Close()
            End If
        End Try
        Return objLista
    End Function
    ''' <summary>
    ''' Same as Obter, including the rule that rejects two zero codes, but it expects an open
    ''' connection and leaves it open.
    ''' </summary>
    Friend Function _obter(ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) As BrindeBO
        If CdBrinde = 0 And CdPessoaUsuaria = 0 Then _
              Throw New Exception("Erro na consulta da Brinde, não foi informado o código para pesquisa")
        Dim objBPDAL As IBrindeDAL = FabricaDeDados.FabricarBrindeDAL()
        Dim dtrResultados As System.Data.Common.DbDataReader
        Dim objBrinde As BrindeBO = Nothing
        Try
            '  Passar as validações de Acessos Aqui
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dtrResultados = objBPDAL._obter(Me.BDados, CdBrinde, CdPessoaUsuaria)
            If dtrResultados.Read Then
                Dim objBrindeBO As New BrindeBO(Me.BDados)
                With objBrindeBO
                    If dtrResultados.Item("Cd_Brinde") IsNot DBNull.Value Then .CdBrinde = dtrResultados.Item("Cd_Brinde") Else .CdBrinde = 0
                    If dtrResultados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dtrResultados.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dtrResultados.Item("Ic_DisponivelParaResgateDePontosFidelidade") IsNot DBNull.Value Then .IcDisponivelParaResgateDePontosFidelidade = dtrResultados.Item("Ic_DisponivelParaResgateDePontosFidelidade") Else .IcDisponivelParaResgateDePontosFidelidade = False
                    If dtrResultados.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dtrResultados.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If dtrResultados.Item("Nm_Brinde") IsNot DBNull.Value Then .NmBrinde = dtrResultados.Item("Nm_Brinde") Else .NmBrinde = String.Empty
                    If dtrResultados.Item("Qt_Ponto") IsNot DBNull.Value Then .QtPonto = dtrResultados.Item("Qt_Ponto") Else .QtPonto = 0
                    If dtrResultados.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dtrResultados.Item("No_CheckSum") Else .NoCheckSum = 0

                End With
                objBrinde = objBrindeBO
            End If
        Catch excecao As Exception
            Throw excecao
        Finally
            If dtrResultados IsNot Nothing Then dtrResultados.Close()
        End Try
        Return objBrinde
    End Function
    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all inside one transaction.
    ''' </summary>
    Public Sub Salvar(ByRef BrindeBO As List(Of BrindeBO))
        Try
            '  Passar as validações de Acessos Aqui
            Me.BDados.AbrirConexao()
            ' The connection is opened only for the permission check and closed again before the
            ' transaction starts. The working connection is then opened inside the
            ' TransactionScope so that it can take part in the ambient transaction.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even when the caller already has one, so
            ' this batch commits or rolls back on its own.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each objBrinde In BrindeBO
                    ' Unchanged items are skipped entirely and are not bound to this database
                    ' object.
                    If objBrinde.FoiAtualizado Then
                        objBrinde.DefinirBDados(Me.BDados)
                        objBrinde._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeded. If one throws, the scope is
                ' disposed without Complete, and no save in this batch is committed.
                transacao.Complete()
            End Using

        Catch da As Exception
            Throw da
        Finally
            ' Closes the connection opened inside the scope, whether or not the transaction
            ' completed.
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the list overload, this saves the object without checking FoiAtualizado. It uses the
    ''' same pattern: close after the check, then reopen inside a new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef BrindeBO As BrindeBO)
        Try
            '  Passar as validações de Acessos Aqui
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                BrindeBO.DefinirBDados(Me.BDados)
                BrindeBO._salvar()
                transacao.Complete()
            End Using
        Catch da As Exception
            Throw da
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty BrindeBO bound to this BDados after the Incluir permission check. The
    ''' Finally closes the connection even on this Return, so the new object holds the database
    ''' object but the connection is closed.
    ''' </summary>
    Public Function Novo() As BrindeBO
        Try
            Me.BDados.AbrirConexao()
            '  Passar as validações de Acessos Aqui
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New BrindeBO(Me.BDados)
        Catch da As Exception
            Throw da
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever integer _incluir produces. Unlike Salvar and Excluir, there is no
    ''' TransactionScope here, so the insert runs directly on the connection opened for the
    ''' permission check.
    ''' </summary>
    Public Function Incluir(ByRef Brinde As BrindeBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            '  Passar as validações de Acessos Aqui
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            Brinde.DefinirBDados(Me.BDados)
            Return Brinde._incluir()

        Catch da As Exception
            Throw da
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Runs the access check and _alterar on one connection without a TransactionScope. The
    ''' connection is closed in Finally even if _alterar throws.
    ''' </summary>
    Public Sub Alterar(ByRef Brinde As BrindeBO)
        Try
            Me.BDados.AbrirConexao()
            '  Passar as validações de Acessos Aqui
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Brinde.DefinirBDados(Me.BDados)
            Brinde._alterar()
        Catch da As Exception
            Throw da
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list regardless of FoiAtualizado. All deletions share one
    ''' RequiresNew transaction, so one failure leaves the whole batch uncommitted.
    ''' </summary>
    Public Sub Excluir(ByRef BrindeBO As List(Of BrindeBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            '  Passar as validações de Acessos Aqui
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' The connection is reopened inside the scope, after the permission check closed
                ' it, in the same pattern as Salvar.
                Me.BDados.AbrirConexao()
                For Each objBrinde In BrindeBO
                    objBrinde.DefinirBDados(Me.BDados)
                    objBrinde._excluir()
                Next
                transacao.Complete()
            End Using

        Catch da As Exception
            Throw da
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object form of the batch delete, with its own transaction and the same
    ''' close-then-reopen order around the permission check.
    ''' </summary>
    Public Sub Excluir(ByRef BrindeBO As BrindeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            '  Passar as validações de Acessos Aqui
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                BrindeBO.DefinirBDados(Me.BDados)
                BrindeBO._excluir()
                transacao.Complete()
            End Using
        Catch da As Exception
            Throw da
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Loads the user object from usuarioVO and BDados, so it needs the connection that every
    ''' public caller opens first. The decision itself depends only on dsMetodo: each of the five
    ''' listed names returns True, and any other name throws.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim icAcessoPermitido As Boolean = False
        Dim objUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                icAcessoPermitido = True
            Case "Incluir"
                icAcessoPermitido = True
            Case "Alterar"
                icAcessoPermitido = True
            Case "Excluir"
                icAcessoPermitido = True
            ' The comparison is exact and case-sensitive, so only this spelling matches, and a
            ' different spelling falls through to Case Else.
            Case "Impremir"
                icAcessoPermitido = True
            Case Else
                ' An unknown method name ends in an exception, not in a False result, so the
                ' caller's own permission message is not the one shown.
                Throw New ErroGenericoException("O usuário não tem permissão para modulo  : " & dsMetodo & " procure o suporte técnico")
        End Select
        Return icAcessoPermitido
    End Function
End Class
