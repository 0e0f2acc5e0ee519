' Controller for EDI parameter records that wraps each database operation in a permission check
' and connection handling. Every public method opens the instance's shared BancoDeDados, calls
' _acessoPermitido, then delegates either to the DAL built by FabricaDeDados or to the business
' object's own _salvar, _incluir, _alterar or _excluir, and closes the connection in Finally.
' Reads map each reader row into a ParametroEDIBO bound to that same BancoDeDados. Saves and
' deletes check permission on one connection, close it, then reopen it inside a new
' TransactionScope so their writes commit or roll back together. The Friend read variants neither
' open nor close the connection, relying on whatever state the caller left.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Constantes
Imports System.Transactions

Public Class ParametroEDIBP
#Region "Construtores"
    ''' <summary>
    ''' The user passed here is what _acessoPermitido later loads, along with its group, before
    ''' every operation.
    ''' </summary>
    Public Sub New(ByVal UsuarioVO As UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Privates"
    ''' <summary>
    ''' Created once per controller instance; every method of this instance, and every
    ''' ParametroEDIBO it builds or saves, shares this one BancoDeDados and its open or closed
    ''' state.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")
    Private _usuarioVO As UsuarioVO
#End Region

#Region "Eventos"
    Public Event AndamentoParametroEDI(ByVal DsAndamento As String)
#End Region

#Region "Propriedades"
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
#End Region

#Region "Métodos Privados"

#End Region

#Region "Metodos"
    ''' <summary>
    ''' Optional Integer parameters declared as Nothing default to 0, so an omitted filter reaches
    ''' the DAL as 0; what 0 means there is decided by the DAL.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdAdministradoraCartao As Integer = Nothing, Optional ByVal IdCliente As Integer = Nothing, Optional ByVal NoEstabelecimento As Integer = Nothing) As Generic.List(Of ParametroEDIBO)
        Dim dal As IParametroEDIDAL = FabricaDeDados.FabricarParametroEDIDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim lista As New Generic.List(Of ParametroEDIBO)
        Try
            BDados.AbrirConexao()
            ' The check runs after AbrirConexao because _acessoPermitido reads the user and group
            ' through BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = dal._consultar(BDados, IdAdministradoraCartao, IdCliente, NoEstabelecimento)
            While dr.Read
                Dim bo As New ParametroEDIBO(BDados)
                With bo
                    ' NULL columns become String.Empty for text fields and 0 for integer fields,
                    ' so a row with IdCliente NULL yields a business object whose IdCliente is 0,
                    ' indistinguishable from a stored 0.
                    If dr("DsComplementoCaminhoArquivosEDI") IsNot DBNull.Value Then .DsComplementoCaminhoArquivosEDI = CStr(dr("DsComplementoCaminhoArquivosEDI")) Else .DsComplementoCaminhoArquivosEDI = String.Empty
                    If dr("IdAdministradoraCartao") IsNot DBNull.Value Then .IdAdministradoraCartao = CInt(dr("IdAdministradoraCartao")) Else .IdAdministradoraCartao = Nothing
                    If dr("IdCliente") IsNot DBNull.Value Then .IdCliente = CInt(dr("IdCliente")) Else .IdCliente = Nothing
                    If dr("NoEstabelecimento") IsNot DBNull.Value Then .NoEstabelecimento = CInt(dr("NoEstabelecimento")) Else .NoEstabelecimento = Nothing
                    If dr("DsLeiauteImportacaoEDI") IsNot DBNull.Value Then .DsLeiauteImportacaoEDI = CStr(dr("DsLeiauteImportacaoEDI")) Else .DsLeiauteImportacaoEDI = String.Empty
                    ' The column is read as No_CheckSum, with an underscore, while the property is
                    ' NoCheckSum.
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
                lista.Add(bo)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' An empty result set returns an empty list, not Nothing.
        Return lista
    End Function
    ''' <summary>
    ''' Looks up a single parameter by card administrator id and establishment number.
    ''' </summary>
    Public Function Obter(ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer) As ParametroEDIBO
        Dim dal As IParametroEDIDAL = FabricaDeDados.FabricarParametroEDIDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim bo As ParametroEDIBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = dal._obter(BDados, IdAdministradoraCartao, NoEstabelecimento)
            ' Only the first row is read; any further rows the DAL returns are ignored.
            If dr.Read Then
                bo = New ParametroEDIBO(BDados)
                With bo
                    If dr("DsComplementoCaminhoArquivosEDI") IsNot DBNull.Value Then .DsComplementoCaminhoArquivosEDI = CStr(dr("DsComplementoCaminhoArquivosEDI")) Else .DsComplementoCaminhoArquivosEDI = String.Empty
                    If dr("IdAdministradoraCartao") IsNot DBNull.Value Then .IdAdministradoraCartao = CInt(dr("IdAdministradoraCartao")) Else .IdAdministradoraCartao = Nothing
                    If dr("IdCliente") IsNot DBNull.Value Then .IdCliente = CInt(dr("IdCliente")) Else .IdCliente = Nothing
                    If dr("NoEstabelecimento") IsNot DBNull.Value Then .NoEstabelecimento = CInt(dr("NoEstabelecimento")) Else .NoEstabelecimento = Nothing
                    If dr("DsLeiauteImportacaoEDI") IsNot DBNull.Value Then .DsLeiauteImportacaoEDI = CStr(dr("DsLeiauteImportacaoEDI")) Else .DsLeiauteImportacaoEDI = String.Empty
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' Returns Nothing when the reader has no row, so callers must test for Nothing before
        ' using the result.
        Return bo
    End Function
    ''' <summary>
    ''' Same mapping as Consultar, but without opening or closing the connection, so it can run
    ''' inside a connection or transaction the caller already opened; the caller must have BDados
    ''' open.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdAdministradoraCartao As Integer = Nothing, Optional ByVal IdCliente As Integer = Nothing, Optional ByVal NoEstabelecimento As Integer = Nothing) As Generic.List(Of ParametroEDIBO)
        Dim dal As IParametroEDIDAL = FabricaDeDados.FabricarParametroEDIDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim lista As New Generic.List(Of ParametroEDIBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = dal._consultar(BDados, IdAdministradoraCartao, IdCliente, NoEstabelecimento)
            While dr.Read
                Dim bo As New ParametroEDIBO(BDados)
                With bo
                    If dr("DsComplementoCaminhoArquivosEDI") IsNot DBNull.Value Then .DsComplementoCaminhoArquivosEDI = CStr(dr("DsComplementoCaminhoArquivosEDI")) Else .DsComplementoCaminhoArquivosEDI = String.Empty
                    If dr("IdAdministradoraCartao") IsNot DBNull.Value Then .IdAdministradoraCartao = CInt(dr("IdAdministradoraCartao")) Else .IdAdministradoraCartao = Nothing
                    If dr("IdCliente") IsNot DBNull.Value Then .IdCliente = CInt(dr("IdCliente")) Else .IdCliente = Nothing
                    If dr("NoEstabelecimento") IsNot DBNull.Value Then .NoEstabelecimento = CInt(dr("NoEstabelecimento")) Else .NoEstabelecimento = Nothing
                    If dr("DsLeiauteImportacaoEDI") IsNot DBNull.Value Then .DsLeiauteImportacaoEDI = CStr(dr("DsLeiauteImportacaoEDI")) Else .DsLeiauteImportacaoEDI = String.Empty
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
                lista.Add(bo)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return lista
    End Function
    ''' <summary>
    ''' Friend counterpart of Obter that leaves connection handling to the caller; returns Nothing
    ''' when no row matches.
    ''' </summary>
    Friend Function _obter(ByVal IdAdministradoraCartao As Integer, ByVal NoEstabelecimento As Integer) As ParametroEDIBO
        Dim dal As IParametroEDIDAL = FabricaDeDados.FabricarParametroEDIDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim bo As ParametroEDIBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = dal._obter(BDados, IdAdministradoraCartao, NoEstabelecimento)
            If dr.Read Then
                bo = New ParametroEDIBO(BDados)
                With bo
                    If dr("DsComplementoCaminhoArquivosEDI") IsNot DBNull.Value Then .DsComplementoCaminhoArquivosEDI = CStr(dr("DsComplementoCaminhoArquivosEDI")) Else .DsComplementoCaminhoArquivosEDI = String.Empty
                    If dr("IdAdministradoraCartao") IsNot DBNull.Value Then .IdAdministradoraCartao = CInt(dr("IdAdministradoraCartao")) Else .IdAdministradoraCartao = Nothing
                    If dr("IdCliente") IsNot DBNull.Value Then .IdCliente = CInt(dr("IdCliente")) Else .IdCliente = Nothing
                    If dr("NoEstabelecimento") IsNot DBNull.Value Then .NoEstabelecimento = CInt(dr("NoEstabelecimento")) Else .NoEstabelecimento = Nothing
                    If dr("DsLeiauteImportacaoEDI") IsNot DBNull.Value Then .DsLeiauteImportacaoEDI = CStr(dr("DsLeiauteImportacaoEDI")) Else .DsLeiauteImportacaoEDI = String.Empty
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return bo
    End Function
    ''' <summary>
    ''' Saves only the items flagged as updated, all within one new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroEDIBO As Generic.List(Of ParametroEDIBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The permission connection is closed so the connection can be reopened inside the
            ' scope below and take part in the new transaction.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller is already inside
            ' one, so these writes do not join or depend on an outer scope.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each b As ParametroEDIBO In ParametroEDIBO
                    ' Items whose FoiAtualizado is False are skipped; an empty list or one with no
                    ' updated items completes the scope having written nothing.
                    If b.FoiAtualizado Then
                        ' Each item is rebound to this controller's BancoDeDados before saving, so
                        ' objects loaded by another instance write through this connection.
                        b.DefinirBDados(BDados)
                        b._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded; if one throws, the scope is disposed
                ' without Complete and all earlier saves in the loop roll back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object form of Salvar; it saves the object regardless of FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroEDIBO As ParametroEDIBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroEDIBO.DefinirBDados(BDados)
                ParametroEDIBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Requires the Alterar permission rather than Incluir, and returns an object not yet stored.
    ''' </summary>
    Public Function Novo() As ParametroEDIBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The connection is closed by Finally after this object is created, so it holds a
            ' BancoDeDados that is closed on return.
            Return New ParametroEDIBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns the integer produced by the business object's _incluir; unlike Salvar and Excluir it
    ''' opens no TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef ParametroEDI As ParametroEDIBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ParametroEDI.DefinirBDados(BDados)
            Return ParametroEDI._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one object on the plain connection, without a TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroEDI As ParametroEDIBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ParametroEDI.DefinirBDados(BDados)
            ParametroEDI._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list inside one new transaction; if any _excluir throws, Complete
    ''' is skipped and all deletions in the loop roll back.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroEDIBO As Generic.List(Of ParametroEDIBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each b As ParametroEDIBO In ParametroEDIBO
                    b.DefinirBDados(BDados)
                    b._excluir()
                Next
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object delete using the same close, reopen and TransactionScope sequence as the list
    ''' form.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroEDIBO As ParametroEDIBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroEDIBO.DefinirBDados(BDados)
                ParametroEDIBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Recognises five operation names and returns True for each; any other name throws instead of
    ''' returning False, so the False branches at the call sites are reached only if this changes.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim icpermitido As Boolean = False
        ' Both lookups run before the name is examined and need BDados open, which is why every
        ' caller opens the connection first; a failure loading the user or group surfaces as an
        ' exception from the calling method.
        Dim boUsuario As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim boGrupoUsuario As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, boUsuario.IdGrupoUsuario)
        Select Case dsMetodo
            Case "Consultar"
                icpermitido = True
                Exit Select
            Case "Incluir"
                icpermitido = True
                Exit Select
            Case "Alterar"
                icpermitido = True
                Exit Select
            Case "Excluir"
                icpermitido = True
                Exit Select
            Case "Imprimir"
                icpermitido = True
                Exit Select
            ' An unknown operation name raises an error telling the user to contact technical
            ' support, naming the operation in the message.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return icpermitido
    End Function
    ''' <summary>
    ''' Looks up the file folder by card administrator name, not id, plus establishment number, and
    ''' returns the string the DAL gives back.
    ''' </summary>
    Public Function ObterPastaArquivos(ByVal NmAdministradoraCartao As String, ByVal NoEstabelecimento As Integer) As String
        Dim dal As IParametroEDIDAL = FabricaDeDados.FabricarParametroEDIDAL
        Dim DsPasta As String = String.Empty

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The value is returned inside Try, but Finally still closes the connection before
            ' control reaches the caller.
            DsPasta = dal._obterPastaArquivos(BDados, NmAdministradoraCartao, NoEstabelecimento)
            Return DsPasta
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

End Class
