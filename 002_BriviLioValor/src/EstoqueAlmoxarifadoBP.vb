' Reads and writes warehouse stock rows keyed by warehouse, user, product and movement date. Each
' method checks permission, gets a DAL from FabricaDeDados, and copies each reader row into an
' EstoqueAlmoxarifadoBO bound to the shared BancoDeDados. Public methods open and close BDados
' themselves, while the Friend _consultar and _obter use a connection the caller has already
' opened. Writes go through the BO's own _salvar, _incluir, _alterar and _excluir after
' DefinirBDados hands it this class's connection. Both Salvar and Excluir overloads run inside a
' new TransactionScope, so a failure on any item rolls back the whole batch.
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum

Public Class EstoqueAlmoxarifadoBP

    ''' <summary>
    ''' Connection wrapper set once by a constructor and shared by every method. Each BO this class
    ''' creates or saves is handed this same object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check, so it must be set before
    ''' any public method runs.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public Event AndamentoEstoqueAlmoxarifado(DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and a user, or with an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EstoqueAlmoxarifadoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module builds a BancoDeDados for that same module with an empty second argument.
    ''' A module not in the cases leaves _BDados as Nothing. Neither ByRef argument is reassigned
    ''' here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema
            Case ModuloSistema.Padrão
                _BDados = New BancoDeDados(ModuloSistema.Padrão, "")
            Case ModuloSistema.PDV
                _BDados = New BancoDeDados(ModuloSistema.PDV, "")
            Case ModuloSistema.Oficina
                _BDados = New BancoDeDados(ModuloSistema.Oficina, "")
            Case ModuloSistema.ControleDePonto
                _BDados = New BancoDeDados(ModuloSistema.ControleDePonto, "")
            Case ModuloSistema.Almoxarifado
                _BDados = New BancoDeDados(ModuloSistema.Almoxarifado, "")
            Case ModuloSistema.Telemarketing
                _BDados = New BancoDeDados(ModuloSistema.Telemarketing, "")
            Case ModuloSistema.SFC
                _BDados = New BancoDeDados(ModuloSistema.SFC, "")
            Case ModuloSistema.BalanceteOnline
                _BDados = New BancoDeDados(ModuloSistema.BalanceteOnline, "")
            Case ModuloSistema.Cobranca
                _BDados = New BancoDeDados(ModuloSistema.Cobranca, "")
        End Select
        _usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so this object shares that
    ''' connection and its open or closed state. This is what lets the Friend _consultar and _obter
    ''' run inside another operation's open connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Optional filters default to Nothing, which for Integer is 0 and for DateTime is
    ''' DateTime.MinValue, and these values reach the DAL unchanged. Opens the connection, checks
    ''' the "Consultar" permission, then reads every row into a new BO. A reader with no rows gives
    ''' an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAlmoxarifado As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdProduto As Integer = Nothing, Optional ByVal DtMovimento As DateTime = Nothing) As List(Of EstoqueAlmoxarifadoBO)

        Dim oEstoqueAlmoxarifadoDAL As IEstoqueAlmoxarifadoDAL = FabricaDeDados.FabricarEstoqueAlmoxarifadoDAL
        Dim drEstoqueAlmoxarifado As Common.DbDataReader = Nothing
        Dim oEstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO
        Dim rows As New List(Of EstoqueAlmoxarifadoBO)
        Try
            BDados.AbrirConexao()
            ' The check comes after AbrirConexao because _acessoPermitido looks up the user
            ' through BDados.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drEstoqueAlmoxarifado = oEstoqueAlmoxarifadoDAL._consultar(BDados, CdAlmoxarifado, CdPessoaUsuaria, CdProduto, DtMovimento)
            Do While drEstoqueAlmoxarifado.Read
                ' Every BO gets this same BDados, so saving it later writes through this class's
                ' connection.
                oEstoqueAlmoxarifadoBO = New EstoqueAlmoxarifadoBO(BDados)
                With oEstoqueAlmoxarifadoBO

                    ' Each column maps DBNull to the type's default: 0 for codes and quantities,
                    ' False for Ic_Sincronizado, DateTime.MinValue for Dt_Movimento. A NULL
                    ' Cd_Almoxarifado and a stored 0 therefore look identical to callers.
                    If Not drEstoqueAlmoxarifado("Cd_Almoxarifado") Is DBNull.Value Then
                        .CdAlmoxarifado = CInt(drEstoqueAlmoxarifado("Cd_Almoxarifado"))
                    Else
                        .CdAlmoxarifado = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drEstoqueAlmoxarifado("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CInt(drEstoqueAlmoxarifado("Cd_Produto"))
                    Else
                        .CdProduto = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Dt_Movimento") Is DBNull.Value Then
                        .DtMovimento = CDate(drEstoqueAlmoxarifado("Dt_Movimento"))
                    Else
                        .DtMovimento = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drEstoqueAlmoxarifado("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_Entradas") Is DBNull.Value Then
                        .QtEntradas = CDec(drEstoqueAlmoxarifado("Qt_Entradas"))
                    Else
                        .QtEntradas = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_EstoqueFinal") Is DBNull.Value Then
                        .QtEstoqueFinal = CDec(drEstoqueAlmoxarifado("Qt_EstoqueFinal"))
                    Else
                        .QtEstoqueFinal = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_EstoqueInicial") Is DBNull.Value Then
                        .QtEstoqueInicial = CDec(drEstoqueAlmoxarifado("Qt_EstoqueInicial"))
                    Else
                        .QtEstoqueInicial = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_Saidas") Is DBNull.Value Then
                        .QtSaidas = CDec(drEstoqueAlmoxarifado("Qt_Saidas"))
                    Else
                        .QtSaidas = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = CStr(drEstoqueAlmoxarifado("Nm_Produto"))
                    Else
                        ' The product name falls back to String.Empty rather than Nothing, so
                        ' callers can use it without a null check.
                        .NmProduto = String.Empty
                    End If

                    If Not drEstoqueAlmoxarifado("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drEstoqueAlmoxarifado("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ' Rows are added in the order the reader returns them. For example, three rows
                ' from the DAL give a list of three BOs in that order.
                rows.Add(oEstoqueAlmoxarifadoBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error alike, so the connection opened above is always closed
            ' before the method returns or rethrows.
            BDados.FecharConexao()
            If drEstoqueAlmoxarifado IsNot Nothing Then drEstoqueAlmoxarifado.Close()
        End Try

        Return rows

    End Function

    ''' <summary>
    ''' Returns at most one BO, taken from the first row the DAL's _obter reader yields, or Nothing
    ''' when there is no row. The ByRef parameters are read but never reassigned.
    ''' </summary>
    Public Function Obter(ByRef CdAlmoxarifado As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtMovimento As DateTime) As EstoqueAlmoxarifadoBO

        ' Throws only when all four keys are at their defaults. For example, CdProduto = 7 with
        ' the other three at 0/MinValue passes, and that partial key goes to the DAL.
        If CdAlmoxarifado = Nothing And CdPessoaUsuaria = Nothing And CdProduto = Nothing And DtMovimento = Nothing Then Throw New Exception("Erro na consulta da EstoqueAlmoxarifado, não foi informado o código para pesquisa")

        Dim oEstoqueAlmoxarifadoDAL As IEstoqueAlmoxarifadoDAL = FabricaDeDados.FabricarEstoqueAlmoxarifadoDAL
        Dim drEstoqueAlmoxarifado As Common.DbDataReader
        Dim oEstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drEstoqueAlmoxarifado = oEstoqueAlmoxarifadoDAL._obter(BDados, CdAlmoxarifado, CdPessoaUsuaria, CdProduto, DtMovimento)
            ' Only the first row is read; any further rows are ignored.
            If drEstoqueAlmoxarifado.Read Then
                oEstoqueAlmoxarifadoBO = New EstoqueAlmoxarifadoBO(BDados)
                With oEstoqueAlmoxarifadoBO

                    If Not drEstoqueAlmoxarifado("Cd_Almoxarifado") Is DBNull.Value Then
                        .CdAlmoxarifado = CInt(drEstoqueAlmoxarifado("Cd_Almoxarifado"))
                    Else
                        .CdAlmoxarifado = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drEstoqueAlmoxarifado("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CInt(drEstoqueAlmoxarifado("Cd_Produto"))
                    Else
                        .CdProduto = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Dt_Movimento") Is DBNull.Value Then
                        .DtMovimento = CDate(drEstoqueAlmoxarifado("Dt_Movimento"))
                    Else
                        .DtMovimento = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drEstoqueAlmoxarifado("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_Entradas") Is DBNull.Value Then
                        .QtEntradas = CDec(drEstoqueAlmoxarifado("Qt_Entradas"))
                    Else
                        .QtEntradas = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_EstoqueFinal") Is DBNull.Value Then
                        .QtEstoqueFinal = CDec(drEstoqueAlmoxarifado("Qt_EstoqueFinal"))
                    Else
                        .QtEstoqueFinal = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_EstoqueInicial") Is DBNull.Value Then
                        .QtEstoqueInicial = CDec(drEstoqueAlmoxarifado("Qt_EstoqueInicial"))
                    Else
                        .QtEstoqueInicial = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_Saidas") Is DBNull.Value Then
                        .QtSaidas = CDec(drEstoqueAlmoxarifado("Qt_Saidas"))
                    Else
                        .QtSaidas = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = CStr(drEstoqueAlmoxarifado("Nm_Produto"))
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not drEstoqueAlmoxarifado("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drEstoqueAlmoxarifado("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If drEstoqueAlmoxarifado IsNot Nothing Then drEstoqueAlmoxarifado.Close()
        End Try

        ' Nothing when the reader had no row, so callers must test the result before using it.
        Return oEstoqueAlmoxarifadoBO

    End Function

    ''' <summary>
    ''' Same row mapping as Consultar, but it never opens or closes BDados. The caller must have the
    ''' connection open, for example through the Friend constructor, and it stays open after this
    ''' returns.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAlmoxarifado As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdProduto As Integer = Nothing, Optional ByVal DtMovimento As DateTime = Nothing) As List(Of EstoqueAlmoxarifadoBO)

        Dim oEstoqueAlmoxarifadoDAL As IEstoqueAlmoxarifadoDAL = FabricaDeDados.FabricarEstoqueAlmoxarifadoDAL
        Dim drEstoqueAlmoxarifado As Common.DbDataReader = Nothing
        Dim oEstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO
        Dim rows As New List(Of EstoqueAlmoxarifadoBO)
        Try
            ' The permission check runs on the caller's already-open connection.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drEstoqueAlmoxarifado = oEstoqueAlmoxarifadoDAL._consultar(BDados, CdAlmoxarifado, CdPessoaUsuaria, CdProduto, DtMovimento)
            Do While drEstoqueAlmoxarifado.Read
                oEstoqueAlmoxarifadoBO = New EstoqueAlmoxarifadoBO(BDados)
                With oEstoqueAlmoxarifadoBO

                    If Not drEstoqueAlmoxarifado("Cd_Almoxarifado") Is DBNull.Value Then
                        .CdAlmoxarifado = CInt(drEstoqueAlmoxarifado("Cd_Almoxarifado"))
                    Else
                        .CdAlmoxarifado = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drEstoqueAlmoxarifado("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CInt(drEstoqueAlmoxarifado("Cd_Produto"))
                    Else
                        .CdProduto = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Dt_Movimento") Is DBNull.Value Then
                        .DtMovimento = CDate(drEstoqueAlmoxarifado("Dt_Movimento"))
                    Else
                        .DtMovimento = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drEstoqueAlmoxarifado("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_Entradas") Is DBNull.Value Then
                        .QtEntradas = CDec(drEstoqueAlmoxarifado("Qt_Entradas"))
                    Else
                        .QtEntradas = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_EstoqueFinal") Is DBNull.Value Then
                        .QtEstoqueFinal = CDec(drEstoqueAlmoxarifado("Qt_EstoqueFinal"))
                    Else
                        .QtEstoqueFinal = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_EstoqueInicial") Is DBNull.Value Then
                        .QtEstoqueInicial = CDec(drEstoqueAlmoxarifado("Qt_EstoqueInicial"))
                    Else
                        .QtEstoqueInicial = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_Saidas") Is DBNull.Value Then
                        .QtSaidas = CDec(drEstoqueAlmoxarifado("Qt_Saidas"))
                    Else
                        .QtSaidas = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = CStr(drEstoqueAlmoxarifado("Nm_Produto"))
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not drEstoqueAlmoxarifado("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drEstoqueAlmoxarifado("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                rows.Add(oEstoqueAlmoxarifadoBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection belongs to the caller.
            If drEstoqueAlmoxarifado IsNot Nothing Then drEstoqueAlmoxarifado.Close()
        End Try

        Return rows

    End Function
    ''' <summary>
    ''' Friend counterpart of Obter: same key guard and single-row mapping, but it relies on a
    ''' connection the caller has already opened and leaves it open.
    ''' </summary>
    Friend Function _obter(ByRef CdAlmoxarifado As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtMovimento As DateTime) As EstoqueAlmoxarifadoBO


        ' As in Obter, the call fails only when every key is at its default value.
        If CdAlmoxarifado = Nothing And CdPessoaUsuaria = Nothing And CdProduto = Nothing And DtMovimento = Nothing Then Throw New Exception("Erro na consulta da EstoqueAlmoxarifado, não foi informado o código para pesquisa")

        Dim oEstoqueAlmoxarifadoDAL As IEstoqueAlmoxarifadoDAL = FabricaDeDados.FabricarEstoqueAlmoxarifadoDAL
        Dim drEstoqueAlmoxarifado As Common.DbDataReader
        Dim oEstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drEstoqueAlmoxarifado = oEstoqueAlmoxarifadoDAL._obter(BDados, CdAlmoxarifado, CdPessoaUsuaria, CdProduto, DtMovimento)
            If drEstoqueAlmoxarifado.Read Then
                oEstoqueAlmoxarifadoBO = New EstoqueAlmoxarifadoBO(BDados)
                With oEstoqueAlmoxarifadoBO

                    If Not drEstoqueAlmoxarifado("Cd_Almoxarifado") Is DBNull.Value Then
                        .CdAlmoxarifado = CInt(drEstoqueAlmoxarifado("Cd_Almoxarifado"))
                    Else
                        .CdAlmoxarifado = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drEstoqueAlmoxarifado("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CInt(drEstoqueAlmoxarifado("Cd_Produto"))
                    Else
                        .CdProduto = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Dt_Movimento") Is DBNull.Value Then
                        .DtMovimento = CDate(drEstoqueAlmoxarifado("Dt_Movimento"))
                    Else
                        .DtMovimento = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drEstoqueAlmoxarifado("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_Entradas") Is DBNull.Value Then
                        .QtEntradas = CDec(drEstoqueAlmoxarifado("Qt_Entradas"))
                    Else
                        .QtEntradas = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_EstoqueFinal") Is DBNull.Value Then
                        .QtEstoqueFinal = CDec(drEstoqueAlmoxarifado("Qt_EstoqueFinal"))
                    Else
                        .QtEstoqueFinal = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_EstoqueInicial") Is DBNull.Value Then
                        .QtEstoqueInicial = CDec(drEstoqueAlmoxarifado("Qt_EstoqueInicial"))
                    Else
                        .QtEstoqueInicial = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Qt_Saidas") Is DBNull.Value Then
                        .QtSaidas = CDec(drEstoqueAlmoxarifado("Qt_Saidas"))
                    Else
                        .QtSaidas = Nothing
                    End If

                    If Not drEstoqueAlmoxarifado("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = CStr(drEstoqueAlmoxarifado("Nm_Produto"))
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not drEstoqueAlmoxarifado("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drEstoqueAlmoxarifado("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If drEstoqueAlmoxarifado IsNot Nothing Then drEstoqueAlmoxarifado.Close()
        End Try

        Return oEstoqueAlmoxarifadoBO

    End Function

    ''' <summary>
    ''' The permission check runs on a short-lived connection that is closed again. The connection
    ''' is then reopened inside a new TransactionScope so the provider can enlist it in that
    ''' transaction.
    ''' </summary>
    Public Sub Salvar(ByRef EstoqueAlmoxarifadoBO As List(Of EstoqueAlmoxarifadoBO))

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even if the caller already has one, so
            ' this batch commits or rolls back on its own.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oEstoqueAlmoxarifadoBO In EstoqueAlmoxarifadoBO
                    ' Only BOs flagged FoiAtualizado are written. For example, a list of three
                    ' where the second is unchanged causes two _salvar calls. An empty list
                    ' completes the scope with no writes.
                    If oEstoqueAlmoxarifadoBO.FoiAtualizado Then
                        ' DefinirBDados must come first so _salvar writes through the connection
                        ' opened inside the scope, not one bound earlier.
                        oEstoqueAlmoxarifadoBO.DefinirBDados(BDados)
                        oEstoqueAlmoxarifadoBO._salvar()
                    End If
                Next
                ' Reached only after every flagged item has saved. If any _salvar throws, Complete
                ' is skipped and disposing the scope rolls back the items already saved in this
                ' batch.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the transaction committed or rolled back.
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' The single-item overload saves unconditionally, without looking at FoiAtualizado, using the
    ''' same check-then-transaction sequence as the list version.
    ''' </summary>
    Public Sub Salvar(ByRef EstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                EstoqueAlmoxarifadoBO.DefinirBDados(BDados)
                EstoqueAlmoxarifadoBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission and returns an empty BO bound to BDados. Finally runs after
    ''' the return value is built, so the caller receives the BO with the connection already closed.
    ''' Saving it later goes through Salvar or Incluir, which open the connection again.
    ''' </summary>
    Public Function Novo() As EstoqueAlmoxarifadoBO

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New EstoqueAlmoxarifadoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Checks the "Incluir" permission and inserts one BO on the open connection, outside any
    ''' TransactionScope. The integer from the BO's _incluir is returned unchanged.
    ''' </summary>
    Public Function Incluir(ByRef EstoqueAlmoxarifado As EstoqueAlmoxarifadoBO) As Integer

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            EstoqueAlmoxarifado.DefinirBDados(BDados)
            Return EstoqueAlmoxarifado._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates a single BO through its _alterar on the open connection, with no TransactionScope
    ''' around the call.
    ''' </summary>
    Public Sub Alterar(ByRef EstoqueAlmoxarifado As EstoqueAlmoxarifadoBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            EstoqueAlmoxarifado.DefinirBDados(BDados)
            EstoqueAlmoxarifado._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Every BO in the list is deleted, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction. If the third of five deletions throws, the first two are rolled back when the
    ''' scope is disposed without Complete.
    ''' </summary>
    Public Sub Excluir(ByRef EstoqueAlmoxarifadoBO As List(Of EstoqueAlmoxarifadoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oEstoqueAlmoxarifadoBO In EstoqueAlmoxarifadoBO
                    oEstoqueAlmoxarifadoBO.DefinirBDados(BDados)
                    oEstoqueAlmoxarifadoBO._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Deletes a single BO inside its own RequiresNew transaction, after the same permission check
    ''' as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef EstoqueAlmoxarifadoBO As EstoqueAlmoxarifadoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                EstoqueAlmoxarifadoBO.DefinirBDados(BDados)
                EstoqueAlmoxarifadoBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' First loads the user through Contexto._obterUsuario on BDados, so this call can fail for any
    ''' method name and needs a usable connection. Each of the five known names then returns True.
    ''' Any other name throws ErroGenericoException instead of returning False. For example,
    ''' "Excluir" gives True, while a misspelled "Exclui" throws at run time.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Imprimir"
                acessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return acessoPermitido

    End Function
End Class
