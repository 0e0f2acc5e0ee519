' Gives permission-checked read and write access to PIS/COFINS parameter rows keyed by CFOP code
' and user-person code, turning DAL readers into ParametroSpedPisCofinsCfopBO objects. Public
' methods open the shared BancoDeDados connection, call _acessoPermitido, do their work, and close
' the connection in a Finally block. The Friend _consultar and _obter do the same mapping but
' never open or close the connection, so their caller must already hold it open. Batch and single
' saves and deletes run inside a new TransactionScope, with each business object bound to this
' class's BancoDeDados before it persists itself.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador


Public Class ParametroSpedPisCofinsCfopBP


    ''' <summary>
    ''' Connection wrapper created once per instance; every public method opens and closes it, and
    ''' it is handed to each business object this class builds or saves.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' User passed to the constructor; _acessoPermitido uses it to look up the UsuarioBO before any
    ''' operation proceeds.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a system module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroSpedPisCofinsCfopBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module, always with an empty second argument. A module
    ''' value not among the ten listed cases leaves _BDados as Nothing, and the first call that
    ''' touches BDados then fails with a null reference.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.PDV
                _BDados = New BancoDeDados(ModuloSistema.PDV, "")
            Case ModuloSistema.ValorClient
                _BDados = New BancoDeDados(ModuloSistema.ValorClient, "")
            Case ModuloSistema.Servidor
                _BDados = New BancoDeDados(ModuloSistema.Servidor, "")
            Case ModuloSistema.ValorWeb
                _BDados = New BancoDeDados(ModuloSistema.ValorWeb, "")
            Case ModuloSistema.ValorWebPadraoCidade
                _BDados = New BancoDeDados(ModuloSistema.ValorWebPadraoCidade, "")
            Case ModuloSistema.ValorWebDashboardCoordenador
                _BDados = New BancoDeDados(ModuloSistema.ValorWebDashboardCoordenador, "")
            Case ModuloSistema.ValorWebDashboardCliente
                _BDados = New BancoDeDados(ModuloSistema.ValorWebDashboardCliente, "")
            Case ModuloSistema.ValorWebRelatorioGerencialCoor
                _BDados = New BancoDeDados(ModuloSistema.ValorWebRelatorioGerencialCoor, "")
            Case ModuloSistema.ValorExtratorXML
                _BDados = New BancoDeDados(ModuloSistema.ValorExtratorXML, "")
            Case ModuloSistema.ValorWS
                _BDados = New BancoDeDados(ModuloSistema.ValorWS, "")
        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados supplied by other code in the assembly, so the Friend _consultar and
    ''' _obter can run on a connection that caller has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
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

    Public Event AndamentoParametroSpedPisCofinsCfop(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every row the DAL yields as a new list, empty when nothing matches. Both filters
    ''' default to zero and reach the DAL unchanged, together with an empty string as the fourth
    ''' argument.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCfop As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroSpedPisCofinsCfopBO)

        Dim daoParametroSpedPisCofinsCfop As IParametroSpedPisCofinsCfopDAL = FabricaDeDados.FabricarParametroSpedPisCofinsCfopDAL()
        Dim reader As DbDataReader = Nothing
        Dim ParametroSpedPisCofinsCfopBOList As New List(Of ParametroSpedPisCofinsCfopBO)

        Try

            ' The connection must be open before the permission check, since _acessoPermitido
            ' reads the user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = daoParametroSpedPisCofinsCfop._consultar(BDados, CdCfop, CdPessoaUsuaria, "")

            While reader.Read()

                ' Each row gets its own business object tied to this BancoDeDados, so later saves
                ' through that object use the same connection wrapper.
                Dim ParametroSpedPisCofinsCfop As New ParametroSpedPisCofinsCfopBO(BDados)

                With ParametroSpedPisCofinsCfop

                    ' Each column is checked against DBNull before it is assigned. NULL becomes 0
                    ' for codes and checksum, String.Empty for text, and False for the
                    ' synchronized flag, so callers never see DBNull.
                    If reader("Cd_Cfop") IsNot System.DBNull.Value Then
                        .CdCfop = reader("Cd_Cfop")
                    Else
                        .CdCfop = 0
                    End If

                    If reader("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                        .CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If reader("Ds_IdentificacaoContaContabil") IsNot System.DBNull.Value Then
                        .DsIdentificacaoContaContabil = reader("Ds_IdentificacaoContaContabil")
                    Else
                        .DsIdentificacaoContaContabil = String.Empty
                    End If

                    If reader("Nm_ContaContabil") IsNot System.DBNull.Value Then
                        .NmContaContabil = reader("Nm_ContaContabil")
                    Else
                        .NmContaContabil = String.Empty
                    End If

                    If reader("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If reader("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ParametroSpedPisCofinsCfopBOList.Add(ParametroSpedPisCofinsCfop)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            ' Runs on success and on failure, so a permission error or a bad column read still
            ' closes the connection.
            BDados.FecharConexao()

            If reader IsNot Nothing Then
                reader.Close()
            End If

        End Try

        Return ParametroSpedPisCofinsCfopBOList

    End Function

    ''' <summary>
    ''' Returns the first row the DAL finds for the key pair, or Nothing when no row matches. The
    ''' caller must handle Nothing.
    ''' </summary>
    Public Function Obter(ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer) As ParametroSpedPisCofinsCfopBO

        ' Rejects the call only when both codes are zero. For example, CdCfop = 1 with
        ' CdPessoaUsuaria = 0 passes this guard and reaches the DAL.
        If CdCfop = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroSpedPisCofinsCfop, não foi informado o código para pesquisa")
        End If

        Dim daoParametroSpedPisCofinsCfop As IParametroSpedPisCofinsCfopDAL = FabricaDeDados.FabricarParametroSpedPisCofinsCfopDAL()
        Dim reader As DbDataReader
        Dim ParametroSpedPisCofinsCfop As ParametroSpedPisCofinsCfopBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = daoParametroSpedPisCofinsCfop._obter(BDados, CdCfop, CdPessoaUsuaria)

            ' Only the first row is read; any further rows the reader holds are ignored.
            If reader.Read() Then

                ParametroSpedPisCofinsCfop = New ParametroSpedPisCofinsCfopBO(BDados)

                With ParametroSpedPisCofinsCfop

                    If reader("Cd_Cfop") IsNot System.DBNull.Value Then
                        .CdCfop = reader("Cd_Cfop")
                    Else
                        .CdCfop = 0
                    End If

                    If reader("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                        .CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If reader("Ds_IdentificacaoContaContabil") IsNot System.DBNull.Value Then
                        .DsIdentificacaoContaContabil = reader("Ds_IdentificacaoContaContabil")
                    Else
                        .DsIdentificacaoContaContabil = String.Empty
                    End If

                    If reader("Nm_ContaContabil") IsNot System.DBNull.Value Then
                        .NmContaContabil = reader("Nm_ContaContabil")
                    Else
                        .NmContaContabil = String.Empty
                    End If

                    If reader("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If reader("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally

            BDados.FecharConexao()

            If reader IsNot Nothing Then
                reader.Close()
            End If

        End Try

        Return ParametroSpedPisCofinsCfop

    End Function

    ''' <summary>
    ''' Same mapping as Consultar but with no AbrirConexao or FecharConexao. It relies on a caller
    ''' that already opened BDados, typically one built through the Friend constructor with a shared
    ''' BancoDeDados.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCfop As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroSpedPisCofinsCfopBO)

        Dim daoParametroSpedPisCofinsCfop As IParametroSpedPisCofinsCfopDAL = FabricaDeDados.FabricarParametroSpedPisCofinsCfopDAL()
        Dim reader As DbDataReader = Nothing
        Dim ParametroSpedPisCofinsCfopBOList As New List(Of ParametroSpedPisCofinsCfopBO)

        Try

            ' The permission check still runs here, so the user lookup happens on the caller's
            ' open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = daoParametroSpedPisCofinsCfop._consultar(BDados, CdCfop, CdPessoaUsuaria, "")

            While reader.Read()

                Dim ParametroSpedPisCofinsCfop As New ParametroSpedPisCofinsCfopBO(BDados)

                With ParametroSpedPisCofinsCfop


                    If reader("Cd_Cfop") IsNot System.DBNull.Value Then
                        .CdCfop = reader("Cd_Cfop")
                    Else
                        .CdCfop = 0
                    End If

                    If reader("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                        .CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If reader("Ds_IdentificacaoContaContabil") IsNot System.DBNull.Value Then
                        .DsIdentificacaoContaContabil = reader("Ds_IdentificacaoContaContabil")
                    Else
                        .DsIdentificacaoContaContabil = String.Empty
                    End If

                    If reader("Nm_ContaContabil") IsNot System.DBNull.Value Then
                        .NmContaContabil = reader("Nm_ContaContabil")
                    Else
                        .NmContaContabil = String.Empty
                    End If

                    If reader("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If reader("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ParametroSpedPisCofinsCfopBOList.Add(ParametroSpedPisCofinsCfop)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            ' Only the reader is closed; the connection stays open for the caller that owns it.
            If reader IsNot Nothing Then
                reader.Close()
            End If

        End Try

        Return ParametroSpedPisCofinsCfopBOList

    End Function

    ''' <summary>
    ''' Connection-less counterpart of Obter, with the same both-zero guard and the same Nothing
    ''' result when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer) As ParametroSpedPisCofinsCfopBO

        If CdCfop = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroSpedPisCofinsCfop, não foi informado o código para pesquisa")
        End If

        Dim daoParametroSpedPisCofinsCfop As IParametroSpedPisCofinsCfopDAL = FabricaDeDados.FabricarParametroSpedPisCofinsCfopDAL()
        Dim reader As DbDataReader
        Dim ParametroSpedPisCofinsCfop As ParametroSpedPisCofinsCfopBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = daoParametroSpedPisCofinsCfop._obter(BDados, CdCfop, CdPessoaUsuaria)

            If reader.Read() Then

                ParametroSpedPisCofinsCfop = New ParametroSpedPisCofinsCfopBO(BDados)

                With ParametroSpedPisCofinsCfop

                    If reader("Cd_Cfop") IsNot System.DBNull.Value Then
                        .CdCfop = reader("Cd_Cfop")
                    Else
                        .CdCfop = 0
                    End If

                    If reader("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                        .CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If reader("Ds_IdentificacaoContaContabil") IsNot System.DBNull.Value Then
                        .DsIdentificacaoContaContabil = reader("Ds_IdentificacaoContaContabil")
                    Else
                        .DsIdentificacaoContaContabil = String.Empty
                    End If

                    If reader("Nm_ContaContabil") IsNot System.DBNull.Value Then
                        .NmContaContabil = reader("Nm_ContaContabil")
                    Else
                        .NmContaContabil = String.Empty
                    End If

                    If reader("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If reader("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally

            If reader IsNot Nothing Then
                reader.Close()
            End If

        End Try

        Return ParametroSpedPisCofinsCfop

    End Function

    ''' <summary>
    ''' Saves only the objects whose FoiAtualizado flag is set, all inside one new transaction, so
    ''' either every changed item is written or none is.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroSpedPisCofinsCfopBO As List(Of ParametroSpedPisCofinsCfopBO))

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed before the scope is created.
            ' It is reopened inside the scope, which lets a provider that enlists automatically
            ' join the new ambient transaction.
            BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even if the caller is already inside
            ' one, so this commit or rollback does not depend on an outer scope.
            Using scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each vParametroSpedPisCofinsCfopBO As ParametroSpedPisCofinsCfopBO In ParametroSpedPisCofinsCfopBO

                    If vParametroSpedPisCofinsCfopBO.FoiAtualizado Then

                        With vParametroSpedPisCofinsCfopBO
                            ' Each item is pointed at this class's BancoDeDados first, so its
                            ' _salvar runs on the connection opened inside the scope.
                            .DefinirBDados(BDados)
                            ._salvar()
                        End With

                    End If

                Next

                ' Reached only when every _salvar returned without throwing. If an exception skips
                ' it, disposing the scope rolls back all writes made in the loop.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection whether
            ' the transaction committed or rolled back.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object version of the batch Salvar. It does not check FoiAtualizado, so _salvar runs
    ''' on the given object unconditionally, inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroSpedPisCofinsCfopBO As ParametroSpedPisCofinsCfopBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                With ParametroSpedPisCofinsCfopBO
                    .DefinirBDados(BDados)
                    ._salvar()
                End With

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Opens the connection only to run the Alterar permission check. It then returns an unsaved
    ''' business object bound to BDados, which Incluir or Salvar can persist later.
    ''' </summary>
    Public Function Novo() As ParametroSpedPisCofinsCfopBO

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Returning from inside Try still runs Finally, so the connection is closed before the
            ' caller gets the new object.
            Return New ParametroSpedPisCofinsCfopBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Persists a new object through its own _incluir and returns that method's Integer result
    ''' unchanged. Unlike Salvar and Excluir, no TransactionScope is created here.
    ''' </summary>
    Public Function Incluir(ByRef ParametroSpedPisCofinsCfop As ParametroSpedPisCofinsCfopBO) As Integer

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            With ParametroSpedPisCofinsCfop
                .DefinirBDados(BDados)
                ' The Finally block still closes the connection after this Return inside the With
                ' block.
                Return ._incluir
            End With

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one object through _alterar on this class's connection, without a transaction scope.
    ''' A failure partway depends on what _alterar itself does.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroSpedPisCofinsCfop As ParametroSpedPisCofinsCfopBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            With ParametroSpedPisCofinsCfop
                .DefinirBDados(BDados)
                ._alterar()
            End With

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every object in the list inside one new transaction, with no per-item filtering. One
    ''' failing _excluir rolls back the deletes already made in the loop.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroSpedPisCofinsCfopBO As List(Of ParametroSpedPisCofinsCfopBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' The permission-check connection was closed just before, and is reopened inside the
            ' scope as in Salvar so the deletes can run under the new transaction.
            Using scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each vParametroSpedPisCofinsCfopBO As ParametroSpedPisCofinsCfopBO In ParametroSpedPisCofinsCfopBO

                    With vParametroSpedPisCofinsCfopBO
                        .DefinirBDados(BDados)
                        ._excluir()
                    End With

                Next

                ' Commits only if the loop finished without an exception; otherwise disposing the
                ' scope discards every delete.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object delete, wrapped in its own new transaction like the list version.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroSpedPisCofinsCfopBO As ParametroSpedPisCofinsCfopBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                With ParametroSpedPisCofinsCfopBO
                    .DefinirBDados(BDados)
                    ._excluir()
                End With


                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission flag. The user is looked up through
    ''' Contexto._obterUsuario before the name is checked, so BDados must already be open. The five
    ''' known names all return True, and any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim liberado As Boolean = False

        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)


        Select Case dsMetodo

            Case "Consultar"
                liberado = True


            Case "Incluir"
                liberado = True


            Case "Alterar"
                liberado = True


            Case "Excluir"
                liberado = True


            Case "Imprimir"
                liberado = True


            ' A misspelled operation name from a caller, such as "consultar" in lower case, lands
            ' here because Select Case compares strings exactly.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return liberado

    End Function

End Class
