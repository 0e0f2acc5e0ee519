' Reads and writes TributosDespesaBO records for one BancoDeDados chosen at construction. Each
' public method opens that connection, checks the operation name through _acessoPermitido, and
' closes the connection in Finally. Reads call the ITributosDespesaDAL returned by FabricaDeDados
' and copy reader columns into new BOs. Writes bind each BO to this instance's BancoDeDados and
' call the BO's own _salvar, _incluir, _alterar or _excluir; the Salvar and Excluir overloads do
' this inside a new TransactionScope. The Friend _consultar and _obter repeat the reads without
' touching the connection, for callers that already manage it.
Option Strict Off

Imports System.Data.Common
Imports System.Transactions

Public Class TributosDespesaBP
    ''' <summary>
    ''' Shared by every TributosDespesaBO this class creates or saves: each one receives this same
    ''' instance through its constructor or DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check, together with _BDados.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so every public instance must be built with a system module and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TributosDespesaBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets its own BancoDeDados built with an empty second argument. A module
    ''' value not listed here leaves _BDados as Nothing, and any later method that reaches
    ''' BDados.AbrirConexao would then raise a NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Farmacia
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Farmacia, "")
            Case Comum.Enumerador.ModuloSistema.OnLine
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OnLine, "")
            Case Comum.Enumerador.ModuloSistema.Valor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.ValorCorp
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCorp, "")
            Case Comum.Enumerador.ModuloSistema.DashBoard
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DashBoard, "")
            Case Comum.Enumerador.ModuloSistema.Cidades
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cidades, "")
            Case Comum.Enumerador.ModuloSistema.CRM
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CRM, "")
            Case Comum.Enumerador.ModuloSistema.ValorAdmin
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorAdmin, "")
            Case Comum.Enumerador.ModuloSistema.OrdemDeServico
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OrdemDeServico, "")
            Case Comum.Enumerador.ModuloSistema.ValorFactor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorFactor, "")
            Case Comum.Enumerador.ModuloSistema.Clinica
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Clinica, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so that this class and its BOs share that
    ''' caller's connection. This is the case the Friend _consultar and _obter are written for.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoTributosDespesa(ByVal DsAndamento As String)

    ''' <summary>
    ''' Parameters left at their defaults reach the DAL as 0, 0, 0, "" and 0, because Nothing means
    ''' the type's default value for Integer and Decimal. The DAL decides how those values filter.
    ''' The result is never Nothing: no matching rows give an empty list.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCfop As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoDespesa As Integer = Nothing, Optional ByVal NoSitTributaria As String = "", Optional ByVal TxIcms As Decimal = Nothing) As System.Collections.Generic.List(Of TributosDespesaBO)
        Dim DAL As ITributosDespesaDAL = FabricaDeDados.FabricarTributosDespesaDAL
        Dim rdr As DbDataReader = Nothing
        Dim ResultadoBO As New System.Collections.Generic.List(Of TributosDespesaBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rdr = DAL._consultar(BDados, CdCfop, CdPessoaUsuaria, NoDespesa, NoSitTributaria, TxIcms)
            ' Each row becomes a new BO bound to BDados, so the BO can later save itself on the
            ' same connection.
            While rdr.Read
                Dim Novo As New TributosDespesaBO(BDados)
                With Novo
                    ' With Option Strict Off, the reader's Object values are converted late-bound
                    ' to each property's type. A DBNull column becomes Nothing, which is the
                    ' property type's default value, except for NoSitTributaria, which gets
                    ' String.Empty.
                    If rdr("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = rdr("Cd_Cfop")
                    Else
                        .CdCfop = Nothing
                    End If
                    If rdr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rdr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If rdr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rdr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If rdr("No_Despesa") IsNot DBNull.Value Then
                        .NoDespesa = rdr("No_Despesa")
                    Else
                        .NoDespesa = Nothing
                    End If
                    If rdr("No_SitTributaria") IsNot DBNull.Value Then
                        .NoSitTributaria = rdr("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If
                    If rdr("Tx_Icms") IsNot DBNull.Value Then
                        .TxIcms = rdr("Tx_Icms")
                    Else
                        .TxIcms = Nothing
                    End If
                    If rdr("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = rdr("Vl_Icms")
                    Else
                        .VlIcms = Nothing
                    End If
                    If rdr("Vl_TotalItem") IsNot DBNull.Value Then
                        .VlTotalItem = rdr("Vl_TotalItem")
                    Else
                        .VlTotalItem = Nothing
                    End If
                    If rdr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rdr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ResultadoBO.Add(Novo)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection in Finally, so it runs on success, on a permission failure and
            ' on a DAL error.
            Me.BDados.FecharConexao()
            If rdr IsNot Nothing Then rdr.Close()
        End Try
        Return ResultadoBO
    End Function
    ''' <summary>
    ''' At least one key must differ from its default. For example, CdCfop=0, CdPessoaUsuaria=0,
    ''' NoDespesa=0, NoSitTributaria="" and TxIcms=0 throws before any database work, while the same
    ''' call with TxIcms=12 goes on to the DAL. NoSitTributaria passed as Nothing also counts as
    ''' empty, because VB compares a Nothing string as equal to "".
    ''' </summary>
    Public Function Obter(ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer, ByRef NoSitTributaria As String, ByRef TxIcms As Decimal) As TributosDespesaBO
        ' And evaluates all five comparisons, not stopping at the first. Because they are joined
        ' by And, this is true only when every key is at its default.
        If CdCfop = Nothing _
        And CdPessoaUsuaria = Nothing _
        And NoDespesa = Nothing _
        And NoSitTributaria = String.Empty _
        And TxIcms = Nothing Then
            Throw New Exception("Erro na consulta da TributosDespesa, não foi informado o código para pesquisa")
        End If

        Dim DAL As ITributosDespesaDAL = FabricaDeDados.FabricarTributosDespesaDAL
        Dim rdr As DbDataReader
        Dim ResultadoBO As TributosDespesaBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rdr = DAL._obter(BDados, CdCfop, CdPessoaUsuaria, NoDespesa, NoSitTributaria, TxIcms)
            ' Only the first row is read. Any further rows the DAL returns are ignored, and no row
            ' leaves the result as Nothing.
            If rdr.Read Then
                Dim Novo As New TributosDespesaBO(BDados)
                With Novo
                    If rdr("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = rdr("Cd_Cfop")
                    Else
                        .CdCfop = Nothing
                    End If
                    If rdr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rdr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If rdr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rdr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If rdr("No_Despesa") IsNot DBNull.Value Then
                        .NoDespesa = rdr("No_Despesa")
                    Else
                        .NoDespesa = Nothing
                    End If
                    If rdr("No_SitTributaria") IsNot DBNull.Value Then
                        .NoSitTributaria = rdr("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If
                    If rdr("Tx_Icms") IsNot DBNull.Value Then
                        .TxIcms = rdr("Tx_Icms")
                    Else
                        .TxIcms = Nothing
                    End If
                    If rdr("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = rdr("Vl_Icms")
                    Else
                        .VlIcms = Nothing
                    End If
                    If rdr("Vl_TotalItem") IsNot DBNull.Value Then
                        .VlTotalItem = rdr("Vl_TotalItem")
                    Else
                        .VlTotalItem = Nothing
                    End If
                    If rdr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rdr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ' Assigned only after every column has been mapped, so an exception during mapping
                ' leaves ResultadoBO as Nothing.
                ResultadoBO = Novo
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If rdr IsNot Nothing Then rdr.Close()
        End Try
        Return ResultadoBO
    End Function
    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. The caller must have the
    ''' connection open and closes it afterwards, usually through an instance built with the Friend
    ''' constructor.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCfop As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoDespesa As Integer = Nothing, Optional ByVal NoSitTributaria As String = "", Optional ByVal TxIcms As Decimal = Nothing) As System.Collections.Generic.List(Of TributosDespesaBO)
        Dim DAL As ITributosDespesaDAL = FabricaDeDados.FabricarTributosDespesaDAL
        Dim rdr As DbDataReader = Nothing
        Dim ResultadoBO As New System.Collections.Generic.List(Of TributosDespesaBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Runs on whatever connection state BDados is in when called, so it can take part in a
            ' caller's open connection or transaction.
            rdr = DAL._consultar(BDados, CdCfop, CdPessoaUsuaria, NoDespesa, NoSitTributaria, TxIcms)
            While rdr.Read
                Dim Novo As New TributosDespesaBO(BDados)
                With Novo
                    If rdr("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = rdr("Cd_Cfop")
                    Else
                        .CdCfop = Nothing
                    End If
                    If rdr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rdr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If rdr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rdr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If rdr("No_Despesa") IsNot DBNull.Value Then
                        .NoDespesa = rdr("No_Despesa")
                    Else
                        .NoDespesa = Nothing
                    End If
                    If rdr("No_SitTributaria") IsNot DBNull.Value Then
                        .NoSitTributaria = rdr("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If
                    If rdr("Tx_Icms") IsNot DBNull.Value Then
                        .TxIcms = rdr("Tx_Icms")
                    Else
                        .TxIcms = Nothing
                    End If
                    If rdr("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = rdr("Vl_Icms")
                    Else
                        .VlIcms = Nothing
                    End If
                    If rdr("Vl_TotalItem") IsNot DBNull.Value Then
                        .VlTotalItem = rdr("Vl_TotalItem")
                    Else
                        .VlTotalItem = Nothing
                    End If
                    If rdr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rdr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ResultadoBO.Add(Novo)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If rdr IsNot Nothing Then rdr.Close()
        End Try
        Return ResultadoBO
    End Function
    ''' <summary>
    ''' Friend counterpart of Obter: the same all-defaults guard and first-row mapping, with
    ''' connection opening and closing left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer, ByRef NoSitTributaria As String, ByRef TxIcms As Decimal) As TributosDespesaBO
        If CdCfop = Nothing _
        And CdPessoaUsuaria = Nothing _
        And NoDespesa = Nothing _
        And NoSitTributaria = String.Empty _
        And TxIcms = Nothing Then
            Throw New Exception("Erro na consulta da TributosDespesa, não foi informado o código para pesquisa")
        End If

        Dim DAL As ITributosDespesaDAL = FabricaDeDados.FabricarTributosDespesaDAL
        Dim rdr As DbDataReader
        Dim ResultadoBO As TributosDespesaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL returns a reader on the caller's connection. Only its first row is mapped
            ' below.
            rdr = DAL._obter(BDados, CdCfop, CdPessoaUsuaria, NoDespesa, NoSitTributaria, TxIcms)
            If rdr.Read Then
                Dim Novo As New TributosDespesaBO(BDados)
                With Novo
                    If rdr("Cd_Cfop") IsNot DBNull.Value Then
                        .CdCfop = rdr("Cd_Cfop")
                    Else
                        .CdCfop = Nothing
                    End If
                    If rdr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rdr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If rdr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rdr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If rdr("No_Despesa") IsNot DBNull.Value Then
                        .NoDespesa = rdr("No_Despesa")
                    Else
                        .NoDespesa = Nothing
                    End If
                    If rdr("No_SitTributaria") IsNot DBNull.Value Then
                        .NoSitTributaria = rdr("No_SitTributaria")
                    Else
                        .NoSitTributaria = String.Empty
                    End If
                    If rdr("Tx_Icms") IsNot DBNull.Value Then
                        .TxIcms = rdr("Tx_Icms")
                    Else
                        .TxIcms = Nothing
                    End If
                    If rdr("Vl_Icms") IsNot DBNull.Value Then
                        .VlIcms = rdr("Vl_Icms")
                    Else
                        .VlIcms = Nothing
                    End If
                    If rdr("Vl_TotalItem") IsNot DBNull.Value Then
                        .VlTotalItem = rdr("Vl_TotalItem")
                    Else
                        .VlTotalItem = Nothing
                    End If
                    If rdr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rdr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ResultadoBO = Novo
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If rdr IsNot Nothing Then rdr.Close()
        End Try
        Return ResultadoBO
    End Function
    ''' <summary>
    ''' Saves a list in one transaction. The connection used for the permission check is closed
    ''' first and reopened inside the scope, so that it opens under the new ambient transaction. If
    ''' any _salvar throws, Complete is skipped and disposing the scope rolls back every row saved
    ''' so far.
    ''' </summary>
    Public Sub Salvar(ByRef TributosDespesaBO As System.Collections.Generic.List(Of TributosDespesaBO))
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each item As TributosDespesaBO In TributosDespesaBO
                    ' Items whose FoiAtualizado() returns False are skipped, so an unchanged list
                    ' performs no writes but still opens and completes a transaction.
                    If item.FoiAtualizado() Then
                        ' Rebinds the item to this instance's BancoDeDados before it saves,
                        ' because the item may have been created with a different one.
                        item.DefinirBDados(Me.BDados)
                        item._salvar()
                    End If
                Next
                ' Must be the last statement in the Using block: if it is not reached, leaving the
                ' block discards the transaction.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-record form of Salvar. It calls _salvar without checking FoiAtualizado, so the record
    ''' is written even when unchanged.
    ''' </summary>
    Public Sub Salvar(ByRef TributosDespesaBO As TributosDespesaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one the caller has, so
            ' this save commits or rolls back on its own.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                TributosDespesaBO.DefinirBDados(Me.BDados)
                TributosDespesaBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission. It returns an empty BO already bound to BDados and
    ''' performs no database write; the Finally still closes the connection after the Return value
    ''' is computed.
    ''' </summary>
    Public Function Novo() As TributosDespesaBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New TributosDespesaBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever Integer the BO's _incluir produces. Unlike Salvar, the insert runs on the
    ''' open connection without a TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef TributosDespesa As TributosDespesaBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TributosDespesa.DefinirBDados(Me.BDados)
            Return TributosDespesa._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one record on the open connection with no TransactionScope, so the BO's _alterar
    ''' alone determines what is written.
    ''' </summary>
    Public Sub Alterar(ByRef TributosDespesa As TributosDespesaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TributosDespesa.DefinirBDados(Me.BDados)
            TributosDespesa._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list in one transaction, with no FoiAtualizado filter. An
    ''' exception on any item skips Complete, so none of the deletions in the list are kept.
    ''' </summary>
    Public Sub Excluir(ByRef TributosDespesaBO As System.Collections.Generic.List(Of TributosDespesaBO), Optional ByVal IcSincronizando As Boolean = Nothing)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            ' Same close-then-reopen order as Salvar, so that the deletions open their connection
            ' under the new transaction.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each item As TributosDespesaBO In TributosDespesaBO
                    item.DefinirBDados(Me.BDados)
                    item._excluir()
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
    ''' Single-record delete under its own new TransactionScope, committed only if _excluir returns
    ''' normally.
    ''' </summary>
    Public Sub Excluir(ByRef TributosDespesaBO As TributosDespesaBO, Optional ByVal IcSincronizando As Boolean = Nothing)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                TributosDespesaBO.DefinirBDados(Me.BDados)
                TributosDespesaBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Accepts only the exact, case-sensitive strings "Consultar", "Incluir", "Alterar", "Excluir"
    ''' and "Impremir", each of which yields True. Any other string throws ErroGenericoException
    ''' rather than returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _acesso As Boolean = False
        ' Runs before the Select on every call and needs BDados. In the public methods the
        ' connection is opened first; the Friend reads rely on the caller having opened it.
        Dim _usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                _acesso = True
            Case "Incluir"
                _acesso = True
            Case "Alterar"
                _acesso = True
            Case "Excluir"
                _acesso = True
            Case "Impremir"
                _acesso = True
            Case Else
                ' The message embeds the rejected operation name followed by a request to contact
                ' technical support.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return _acesso
    End Function
End Class
