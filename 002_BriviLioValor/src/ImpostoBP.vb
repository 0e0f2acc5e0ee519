' Reads and writes tax records keyed by CdPessoaUsuaria and CdTipoImposto, using an IImpostoDAL
' from FabricaDeDados over one shared BancoDeDados. Public methods open the connection, call
' _acessoPermitido, do the work and close the connection in a Finally block. The Friend _consultar
' and _obter leave opening and closing to a caller that already holds the connection. Each reader
' row becomes an ImpostoBO, with fixed defaults for null columns. Writes pass this instance's
' BancoDeDados to each ImpostoBO through DefinirBDados before calling its own save, insert, update
' or delete method, and the Salvar and Excluir paths wrap that work in a new TransactionScope.
Imports BriviLio.Valor.DAL

Imports BriviLio.Valor.Comum.Enumerador
Imports System.Xml.Serialization


Imports MDFe.Classes.Extencoes
Imports BriviLio.ValorCTe.BP

Imports BriviLio.Valor.Comum.Biblioteca
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Exceptions.Database
Imports BriviLio.Valor.Comum.Exceptions
Imports BriviLio.Valor.Comum.Boleto
Imports BriviLio.Valor.Comum.Boleto.Enumeradores
Imports BriviLio.Valor.DAL.NFSE.NFSEFactory




Imports System.Transactions
Imports BriviLio.Valor.Comum.NFSE
Imports BriviLio.Valor.Controlador
Imports Newtonsoft.Json
Imports FirebirdSql.Data.FirebirdClient

Public Class ImpostoBP

#Region "Construtores"
    ''' <summary>
    ''' The parameterless constructor always throws, so every instance must be created either with a
    ''' system module or with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ImpostoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a new BancoDeDados for the given module and keeps the user for the permission check
    ''' that each public method runs.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

        ' Each listed module is passed unchanged to BancoDeDados with an empty second argument; a
        ' module value outside these cases leaves _BDados unset.
        Select Case NoModuloSistema
            Case ModuloSistema.Boleto
                Me._BDados = New BancoDeDados(ModuloSistema.Boleto, "")
            Case ModuloSistema.Cliente
                Me._BDados = New BancoDeDados(ModuloSistema.Cliente, "")
            Case ModuloSistema.NFSE
                Me._BDados = New BancoDeDados(ModuloSistema.NFSE, "")
            Case ModuloSistema.Contabil
                Me._BDados = New BancoDeDados(ModuloSistema.Contabil, "")
            Case ModuloSistema.NFE
                Me._BDados = New BancoDeDados(ModuloSistema.NFE, "")
            Case ModuloSistema.CTE
                Me._BDados = New BancoDeDados(ModuloSistema.CTE, "")
            Case ModuloSistema.MDFE
                Me._BDados = New BancoDeDados(ModuloSistema.MDFE, "")
            Case ModuloSistema.Empresa
                Me._BDados = New BancoDeDados(ModuloSistema.Empresa, "")
            Case ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(ModuloSistema.Fiscal, "")
            Case ModuloSistema.Estoque
                Me._BDados = New BancoDeDados(ModuloSistema.Estoque, "")
            Case ModuloSistema.DFE
                Me._BDados = New BancoDeDados(ModuloSistema.DFE, "")
        End Select
        Me._usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados owned by the caller, so this instance shares that connection and any
    ''' transaction already running on it; nothing is opened here.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Shared by every method and handed to each ImpostoBO through its constructor or
    ''' DefinirBDados, so all entities work on the same connection as this object.
    ''' </summary>
    Private _BDados As BriviLio.Valor.Comum.BancoDeDados
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    Public ReadOnly Property BDados As BriviLio.Valor.Comum.BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

    Public Delegate Sub AndamentoImpostoEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoImposto As AndamentoImpostoEventHandler


#Region "Métodos Públicos     "

    ''' <summary>
    ''' Consulta a Imposto baseada do filtro 
    ''' </summary>
    ''' <returns>List (Of ImpostoBO)</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional CdTipoImposto As Integer = 0) As List(Of ImpostoBO)
        ' The DAL returns a reader, and its rows are turned into ImpostoBO objects here before the
        ' Finally block releases the connection and the reader.
        Dim IImpostoDAO As IImpostoDAL = FabricaDeDados.FabricarImpostoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim Imposto_col As New List(Of ImpostoBO)
        Try
            ' Opened before the permission check because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario.
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The optional codes default to 0 and go to the DAL unchanged, so the DAL decides how
            ' they filter.
            dr = IImpostoDAO._consultar(Me.BDados, CdPessoaUsuaria, CdTipoImposto)

            Do While dr.Read
                ' Null columns become 0, an empty string or False. For example, a row with
                ' Cd_ReceitaParaFisco null and No_DiaVencimento 10 gives CdReceitaParaFisco "" and
                ' NoDiaVencimento 10. Each entity is built on this BDados, so later saves reuse
                ' the same connection.
                Dim ImpostoBO As New ImpostoBO(Me.BDados) With
                    {
                        .CdPessoaUsuaria = If(dr("Cd_PessoaUsuaria") Is DBNull.Value, 0, CInt(dr("Cd_PessoaUsuaria"))),
                        .CdReceitaParaFisco = If(dr("Cd_ReceitaParaFisco") Is DBNull.Value, String.Empty, CStr(dr("Cd_ReceitaParaFisco"))),
                        .CdTipoImposto = If(dr("Cd_TipoImposto") Is DBNull.Value, 0, CInt(dr("Cd_TipoImposto"))),
                        .IcSincronizado = If(dr("Ic_Sincronizado") Is DBNull.Value, False, CBool(dr("Ic_Sincronizado"))),
                        .NoDiaVencimento = If(dr("No_DiaVencimento") Is DBNull.Value, 0, CInt(dr("No_DiaVencimento"))),
                        .NoCheckSum = If(dr("No_CheckSum") Is DBNull.Value, 0, CInt(dr("No_CheckSum")))
                    }

                Imposto_col.Add(ImpostoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is released even when the
            ' permission check or the read throws; a query with no rows still returns an empty
            ' list, not Nothing.
            Me.BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return Imposto_col
    End Function

    ''' <summary>
    ''' Obtem uma entidade de Imposto baseada na Imposto passada por parametro( ID)
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <returns> ImpostoBO</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoImposto As Integer) As ImpostoBO
        ' Rejects the call only when both codes are 0. Obter(5, 0) passes this check and reaches
        ' the DAL, while Obter(0, 0) throws before any connection is opened.
        If CdPessoaUsuaria = 0 And CdTipoImposto = 0 Then
            Throw New Exception("Erro na consulta da Imposto, não foi informado o código para pesquisa")
        End If

        Dim IImpostoDAO As IImpostoDAL = FabricaDeDados.FabricarImpostoDAL()
        Dim dr As Common.DbDataReader
        Dim Imposto_Bo As ImpostoBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = IImpostoDAO._obter(Me.BDados, CdPessoaUsuaria, CdTipoImposto)

            ' Only the first row is read; when the DAL returns no row, the method returns Nothing
            ' instead of throwing.
            If dr.Read Then
                Dim ImpostoBO As New ImpostoBO(Me.BDados) With
                    {
                        .CdPessoaUsuaria = If(dr("Cd_PessoaUsuaria") Is DBNull.Value, 0, CInt(dr("Cd_PessoaUsuaria"))),
                        .CdReceitaParaFisco = If(dr("Cd_ReceitaParaFisco") Is DBNull.Value, String.Empty, CStr(dr("Cd_ReceitaParaFisco"))),
                        .CdTipoImposto = If(dr("Cd_TipoImposto") Is DBNull.Value, 0, CInt(dr("Cd_TipoImposto"))),
                        .IcSincronizado = If(dr("Ic_Sincronizado") Is DBNull.Value, False, CBool(dr("Ic_Sincronizado"))),
                        .NoDiaVencimento = If(dr("No_DiaVencimento") Is DBNull.Value, 0, CInt(dr("No_DiaVencimento"))),
                        .NoCheckSum = If(dr("No_CheckSum") Is DBNull.Value, 0, CInt(dr("No_CheckSum")))
                    }

                Imposto_Bo = ImpostoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return Imposto_Bo
    End Function

    ''' <summary>
    ''' Consulta a Imposto baseada do filtro 
    ''' </summary>
    ''' <returns>List (Of ImpostoBO)</returns>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional CdTipoImposto As Integer = 0) As List(Of ImpostoBO)
        ' Uses the same mapping as Consultar but neither opens nor closes the connection, so the
        ' caller must already have BDados open, for example inside its own transaction; only the
        ' reader is closed here.
        Dim IImpostoDAO As IImpostoDAL = FabricaDeDados.FabricarImpostoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim Imposto_col As New List(Of ImpostoBO)
        Try
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = IImpostoDAO._consultar(Me.BDados, CdPessoaUsuaria, CdTipoImposto)

            Do While dr.Read
                Dim ImpostoBO As New ImpostoBO(Me.BDados) With
                    {
                        .CdPessoaUsuaria = If(dr("Cd_PessoaUsuaria") Is DBNull.Value, 0, CInt(dr("Cd_PessoaUsuaria"))),
                        .CdReceitaParaFisco = If(dr("Cd_ReceitaParaFisco") Is DBNull.Value, String.Empty, CStr(dr("Cd_ReceitaParaFisco"))),
                        .CdTipoImposto = If(dr("Cd_TipoImposto") Is DBNull.Value, 0, CInt(dr("Cd_TipoImposto"))),
                        .IcSincronizado = If(dr("Ic_Sincronizado") Is DBNull.Value, False, CBool(dr("Ic_Sincronizado"))),
                        .NoDiaVencimento = If(dr("No_DiaVencimento") Is DBNull.Value, 0, CInt(dr("No_DiaVencimento"))),
                        .NoCheckSum = If(dr("No_CheckSum") Is DBNull.Value, 0, CInt(dr("No_CheckSum")))
                    }

                Imposto_col.Add(ImpostoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return Imposto_col
    End Function

    ''' <summary>
    ''' Obtem uma entidade de Imposto baseada na Imposto passada por parametro( ID)
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <returns> ImpostoBO</returns>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoImposto As Integer) As ImpostoBO
        ' Follows the same both-zero rule as Obter and, like _consultar, leaves the connection
        ' state to the caller.
        If CdPessoaUsuaria = 0 And CdTipoImposto = 0 Then
            Throw New Exception("Erro na consulta da Imposto, não foi informado o código para pesquisa")
        End If

        Dim IImpostoDAO As IImpostoDAL = FabricaDeDados.FabricarImpostoDAL()
        Dim dr As Common.DbDataReader
        Dim Imposto_Bo As ImpostoBO = Nothing
        Try

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = IImpostoDAO._obter(Me.BDados, CdPessoaUsuaria, CdTipoImposto)

            If dr.Read Then
                Dim ImpostoBO As New ImpostoBO(Me.BDados) With
                    {
                        .CdPessoaUsuaria = If(dr("Cd_PessoaUsuaria") Is DBNull.Value, 0, CInt(dr("Cd_PessoaUsuaria"))),
                        .CdReceitaParaFisco = If(dr("Cd_ReceitaParaFisco") Is DBNull.Value, String.Empty, CStr(dr("Cd_ReceitaParaFisco"))),
                        .CdTipoImposto = If(dr("Cd_TipoImposto") Is DBNull.Value, 0, CInt(dr("Cd_TipoImposto"))),
                        .IcSincronizado = If(dr("Ic_Sincronizado") Is DBNull.Value, False, CBool(dr("Ic_Sincronizado"))),
                        .NoDiaVencimento = If(dr("No_DiaVencimento") Is DBNull.Value, 0, CInt(dr("No_DiaVencimento"))),
                        .NoCheckSum = If(dr("No_CheckSum") Is DBNull.Value, 0, CInt(dr("No_CheckSum")))
                    }

                Imposto_Bo = ImpostoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return Imposto_Bo
    End Function

    ''' <summary>
    ''' Salva uma coleção de Imposto
    ''' </summary>
    ''' <param name="ImpostoBO">Coleção de impostos à ser salva</param>
    Public Sub Salvar(ByRef ImpostoBO As List(Of ImpostoBO))
        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The permission check runs on a connection that is closed again before the scope
            ' starts, so the connection reopened inside the scope is the one that joins the new
            ' transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction that does not depend on any ambient one. If any
            ' _salvar throws, Complete is never reached, and disposing the scope rolls back every
            ' item saved so far.
            Using Transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each AConta As ImpostoBO In ImpostoBO
                    ' Only entities whose FoiAtualizado returns True are written. In a list of
                    ' three where only the second was changed, one _salvar call runs; an empty
                    ' list commits nothing.
                    If AConta.FoiAtualizado() Then
                        ' Binds the entity to this instance's connection so that its _salvar runs
                        ' inside the scope opened above.
                        AConta.DefinirBDados(Me.BDados)
                        AConta._salvar()
                    End If
                Next
                Transacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection whether
            ' the transaction committed or rolled back.
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Salva a entidade do Imposto passada por parâmetro
    ''' </summary>
    ''' <param name="ImpostoBO">Imposto a ser salva</param>
    Public Sub Salvar(ByRef ImpostoBO As ImpostoBO)
        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            ' Uses the same close-then-reopen order as the list overload, so the single entity is
            ' saved in its own new transaction.
            Using Transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ImpostoBO.DefinirBDados(Me.BDados)
                ImpostoBO._salvar()
                Transacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Cria uma nova entidade de Imposto 
    ''' </summary>
    ''' <returns>ImpostoBO</returns>
    Public Function Novo() As ImpostoBO
        ' The connection is opened only for the permission check; the Finally block still closes
        ' it after the Return.
        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ImpostoBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Inclui uma nova Imposto na base de dados e retorna o ID da Imposto incluída
    ''' </summary>
    ''' <param name="Imposto">Entidade de Imposto</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef Imposto As ImpostoBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            Imposto.DefinirBDados(Me.BDados)
            ' Unlike Salvar and Excluir, no TransactionScope is created here; the value from
            ' _incluir is returned straight to the caller.
            Return Imposto._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Altera uma Imposto existente.
    ''' </summary>
    ''' <param name="Imposto">Entidade de Imposto à ser alterada</param>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef Imposto As ImpostoBO)
        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Runs directly on the connection opened above, without a TransactionScope.
            Imposto.DefinirBDados(Me.BDados)
            Imposto._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma coleção de Impostoes
    ''' </summary>
    ''' <param name="ImpostoBO">Coleção de Impostoes à ser excluida</param>
    Public Sub Excluir(ByRef ImpostoBO As List(Of ImpostoBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using Transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ' Every entity in the list is deleted, with no FoiAtualizado filter as in Salvar,
                ' and all deletions commit or roll back together.
                For Each Imposto As ImpostoBO In ImpostoBO
                    Imposto.DefinirBDados(Me.BDados)
                    Imposto._excluir()
                Next

                ' Reached only when every _excluir succeeds; without this call, disposing the
                ' scope rolls back the deletions.
                Transacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Exclui um Imposto
    ''' </summary>
    ''' <param name="ImpostoBO">Imposto à ser excluido</param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef ImpostoBO As ImpostoBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using Transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope after the permission check closed it, so the deletion
                ' joins the new transaction.
                Me.BDados.AbrirConexao()
                ImpostoBO.DefinirBDados(Me.BDados)
                ImpostoBO._excluir()

                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

#End Region

#Region "Métodos Privados   "

    ''' <summary>
    ''' Turns an operation name into a permission result: each of the five recognised names returns
    ''' True and any other name throws, so callers must pass one of these exact strings.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Retorno As Boolean = False
        ' Looks up the current user through BDados, which is why the public methods open the
        ' connection before calling this method.
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                Retorno = True
            Case "Incluir"
                Retorno = True
            Case "Alterar"
                Retorno = True
            Case "Excluir"
                Retorno = True
            Case "Impremir"
                Retorno = True
            ' An unrecognised name, for example "Listar", ends the calling operation with an
            ' ErroGenericoException instead of returning False.
            Case Else
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo & " procure o suporte técnico"}")
        End Select


        Return Retorno
    End Function

#End Region

End Class
