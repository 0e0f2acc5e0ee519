''' <summary>
''' Business-process layer for printer parameter records, tied to one BancoDeDados connection and
''' one user. Each operation first asks _acessoPermitido, which loads the user through Contexto on
''' that connection, then hands the work to a DAL obtained from FabricaDeDados or to the
''' ParametroImpressoraBO itself. Read paths turn each data-reader row into a ParametroImpressoraBO,
''' replacing nulls with fixed defaults. Public methods open and close BDados themselves, while the
''' Friend _consultar and _obter expect the caller to have opened it and leave it open. List saves,
''' single saves and deletes run inside a new TransactionScope; Incluir and Alterar run without one.
''' </summary>
Public Class ParametroImpressoraBP

#Region " Construtores "

    ''' <summary>
    ''' Always throws, so every instance must come from a constructor that supplies a module or an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroImpressoraBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, _
                   ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each listed module creates its own BancoDeDados with the same enum value and an empty
        ' second argument. Any other module value leaves _BDados as Nothing, so the first method
        ' that calls BDados throws a NullReferenceException.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.NFCe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFCe, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Comum.Enumerador.ModuloSistema.BlocoK
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BlocoK, "")
            Case Comum.Enumerador.ModuloSistema.Comercial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercial, "")
            Case Comum.Enumerador.ModuloSistema.Imobilizado_Custo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Imobilizado_Custo, "")
            Case Comum.Enumerador.ModuloSistema.Ambulancia
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ambulancia, "")
            Case Comum.Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSe, "")
            Case Comum.Enumerador.ModuloSistema.DocumentoFiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DocumentoFiscal, "")

        End Select
        ' Stored even when the module matched no case. Every permission check later passes this
        ' user to Contexto._obterUsuario.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares a BancoDeDados the caller already owns, so code in the same assembly can call
    ''' _consultar or _obter on a connection it has already opened, and inside its own transaction.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, _
                   ByRef UsuarioVO As Comum.UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' The one connection object used by every method here. It is also handed to each
    ''' ParametroImpressoraBO that is built or saved, so those objects work on whatever state this
    ''' connection is in.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region " Eventos "

    Public Event AndamentoParametroImpressora(ByVal DsAndamento As String)

#End Region

#Region " Métodos Públicos "

    ''' <summary>
    ''' Integer's Nothing is 0, so an omitted CdPessoaUsuaria arrives as 0 and omitted strings
    ''' arrive as empty strings. How those values filter the rows is up to the DAL's _consultar.
    ''' When no rows come back, the result is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                               Optional ByVal DsSerie As String = "", _
                               Optional ByVal NmComputador As String = "", _
                               Optional ByVal NoTipoImpresso As String = "") As List(Of ParametroImpressoraBO)

        Dim FabricaParametroImpressora As IParametroImpressoraDAL = FabricaDeDados.FabricarParametroImpressoraDAL
        Dim Leitor As Common.DbDataReader = Nothing
        Dim collParametroImpressora As New List(Of ParametroImpressoraBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido reads
            ' the user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Leitor = FabricaParametroImpressora._consultar(BDados, CdPessoaUsuaria, DsSerie, NmComputador, NoTipoImpresso)

            While Leitor.Read

                ' Each BO is created on the same BDados, so later saves through the BO reuse this
                ' connection unless DefinirBDados replaces it.
                Dim ParametroImpressoraBO As New ParametroImpressoraBO(BDados)

                With ParametroImpressoraBO

                    ' Leitor(...) returns Object and is assigned with implicit conversion. A
                    ' column whose value does not convert to the property's type throws
                    ' InvalidCastException, which is rethrown below.
                    If Not Leitor("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = Leitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Leitor("Ds_PortaOuIP") Is DBNull.Value Then
                        .DsPortaOuIP = Leitor("Ds_PortaOuIP")
                    Else
                        .DsPortaOuIP = String.Empty
                    End If
                    If Not Leitor("Ds_Serie") Is DBNull.Value Then
                        .DsSerie = Leitor("Ds_Serie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    If Not Leitor("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Leitor("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Leitor("Nm_Computador") Is DBNull.Value Then
                        .NmComputador = Leitor("Nm_Computador")
                    Else
                        .NmComputador = String.Empty
                    End If
                    ' A null here becomes -1 rather than 0, so a missing value stays
                    ' distinguishable from a stored 0.
                    If Not Leitor("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = Leitor("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    ' A null model becomes Nothing, which is the type's default; for a numeric or
                    ' enum property that is 0.
                    If Not Leitor("No_ModeloImpressora") Is DBNull.Value Then
                        .NoModeloImpressora = Leitor("No_ModeloImpressora")
                    Else
                        .NoModeloImpressora = Nothing
                    End If
                    If Not Leitor("No_TipoImpresso") Is DBNull.Value Then
                        .NoTipoImpresso = Leitor("No_TipoImpresso")
                    Else
                        .NoTipoImpresso = String.Empty
                    End If
                    If Not Leitor("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Leitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                collParametroImpressora.Add(ParametroImpressoraBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed whether or not mapping
            ' throws. The reader is closed only if the DAL actually returned one.
            BDados.FecharConexao()

            If Not Leitor Is Nothing Then
                Leitor.Close()
            End If
        End Try

        Return collParametroImpressora

    End Function

    ''' <summary>
    ''' Arguments are ByRef, so callers must pass assignable variables, and any change the DAL makes
    ''' to them reaches the caller. Returns Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, _
                           ByRef DsSerie As String, _
                           ByRef NmComputador As String, _
                           ByRef NoTipoImpresso As String) As ParametroImpressoraBO

        ' Rejects a lookup with no key at all. In VB a Nothing string equals String.Empty, so
        ' CdPessoaUsuaria = 0 with Nothing or "" for all three strings throws. CdPessoaUsuaria = 5
        ' with empty strings passes, and so does 0 with DsSerie = "1".
        If CdPessoaUsuaria = Nothing And DsSerie = String.Empty And NmComputador = String.Empty And NoTipoImpresso = String.Empty Then
            Throw New Exception("Erro na consulta da ParametroImpressora, não foi informado o código para pesquisa")
        End If

        Dim FabricaParametroImpressora As IParametroImpressoraDAL = FabricaDeDados.FabricarParametroImpressoraDAL
        ' A VB local reference starts as Nothing, so if the permission check throws before
        ' assignment, the Nothing test in Finally skips Close.
        Dim Leitor As Common.DbDataReader
        Dim ParametroImpressoraBO As ParametroImpressoraBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Leitor = FabricaParametroImpressora._obter(BDados, CdPessoaUsuaria, DsSerie, NmComputador, NoTipoImpresso)

            ' Only the first row is read. Any further rows the DAL returns are ignored.
            If Leitor.Read Then

                ParametroImpressoraBO = New ParametroImpressoraBO(BDados)

                With ParametroImpressoraBO

                    If Not Leitor("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = Leitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Leitor("Ds_PortaOuIP") Is DBNull.Value Then
                        .DsPortaOuIP = Leitor("Ds_PortaOuIP")
                    Else
                        .DsPortaOuIP = String.Empty
                    End If
                    If Not Leitor("Ds_Serie") Is DBNull.Value Then
                        .DsSerie = Leitor("Ds_Serie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    If Not Leitor("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Leitor("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Leitor("Nm_Computador") Is DBNull.Value Then
                        .NmComputador = Leitor("Nm_Computador")
                    Else
                        .NmComputador = String.Empty
                    End If
                    If Not Leitor("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = Leitor("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not Leitor("No_ModeloImpressora") Is DBNull.Value Then
                        .NoModeloImpressora = Leitor("No_ModeloImpressora")
                    Else
                        .NoModeloImpressora = Nothing
                    End If
                    If Not Leitor("No_TipoImpresso") Is DBNull.Value Then
                        .NoTipoImpresso = Leitor("No_TipoImpresso")
                    Else
                        .NoTipoImpresso = String.Empty
                    End If
                    If Not Leitor("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Leitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened above on every path, including when no row was found.
            BDados.FecharConexao()

            If Not Leitor Is Nothing Then
                Leitor.Close()
            End If
        End Try

        Return ParametroImpressoraBO

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. The caller must have the
    ''' connection open, typically from the Friend constructor, and it stays open afterwards. Only
    ''' the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                               Optional ByVal DsSerie As String = "", _
                               Optional ByVal NmComputador As String = "", _
                               Optional ByVal NoTipoImpresso As String = "") As List(Of ParametroImpressoraBO)

        Dim FabricaParametroImpressora As IParametroImpressoraDAL = FabricaDeDados.FabricarParametroImpressoraDAL
        Dim Leitor As Common.DbDataReader = Nothing
        Dim collParametroImpressora As New List(Of ParametroImpressoraBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Leitor = FabricaParametroImpressora._consultar(BDados, CdPessoaUsuaria, DsSerie, NmComputador, NoTipoImpresso)

            While Leitor.Read

                Dim ParametroImpressoraBO As New ParametroImpressoraBO(BDados)

                With ParametroImpressoraBO

                    If Not Leitor("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = Leitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Leitor("Ds_PortaOuIP") Is DBNull.Value Then
                        .DsPortaOuIP = Leitor("Ds_PortaOuIP")
                    Else
                        .DsPortaOuIP = String.Empty
                    End If
                    If Not Leitor("Ds_Serie") Is DBNull.Value Then
                        .DsSerie = Leitor("Ds_Serie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    If Not Leitor("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Leitor("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Leitor("Nm_Computador") Is DBNull.Value Then
                        .NmComputador = Leitor("Nm_Computador")
                    Else
                        .NmComputador = String.Empty
                    End If
                    If Not Leitor("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = Leitor("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not Leitor("No_ModeloImpressora") Is DBNull.Value Then
                        .NoModeloImpressora = Leitor("No_ModeloImpressora")
                    Else
                        .NoModeloImpressora = Nothing
                    End If
                    If Not Leitor("No_TipoImpresso") Is DBNull.Value Then
                        .NoTipoImpresso = Leitor("No_TipoImpresso")
                    Else
                        .NoTipoImpresso = String.Empty
                    End If
                    If Not Leitor("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Leitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                collParametroImpressora.Add(ParametroImpressoraBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not Leitor Is Nothing Then
                Leitor.Close()
            End If
        End Try

        Return collParametroImpressora

    End Function

    ''' <summary>
    ''' Same as Obter, including the all-empty key guard and first-row-only read, but it leaves
    ''' connection handling to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, _
                           ByRef DsSerie As String, _
                           ByRef NmComputador As String, _
                           ByRef NoTipoImpresso As String) As ParametroImpressoraBO

        If CdPessoaUsuaria = Nothing And DsSerie = String.Empty And NmComputador = String.Empty And NoTipoImpresso = String.Empty Then
            Throw New Exception("Erro na consulta da ParametroImpressora, não foi informado o código para pesquisa")
        End If

        Dim FabricaParametroImpressora As IParametroImpressoraDAL = FabricaDeDados.FabricarParametroImpressoraDAL
        Dim Leitor As Common.DbDataReader
        Dim ParametroImpressoraBO As ParametroImpressoraBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Leitor = FabricaParametroImpressora._obter(BDados, CdPessoaUsuaria, DsSerie, NmComputador, NoTipoImpresso)

            If Leitor.Read Then

                ParametroImpressoraBO = New ParametroImpressoraBO(BDados)

                With ParametroImpressoraBO

                    If Not Leitor("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = Leitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Leitor("Ds_PortaOuIP") Is DBNull.Value Then
                        .DsPortaOuIP = Leitor("Ds_PortaOuIP")
                    Else
                        .DsPortaOuIP = String.Empty
                    End If
                    If Not Leitor("Ds_Serie") Is DBNull.Value Then
                        .DsSerie = Leitor("Ds_Serie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    If Not Leitor("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Leitor("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Leitor("Nm_Computador") Is DBNull.Value Then
                        .NmComputador = Leitor("Nm_Computador")
                    Else
                        .NmComputador = String.Empty
                    End If
                    If Not Leitor("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = Leitor("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not Leitor("No_ModeloImpressora") Is DBNull.Value Then
                        .NoModeloImpressora = Leitor("No_ModeloImpressora")
                    Else
                        .NoModeloImpressora = Nothing
                    End If
                    If Not Leitor("No_TipoImpresso") Is DBNull.Value Then
                        .NoTipoImpresso = Leitor("No_TipoImpresso")
                    Else
                        .NoTipoImpresso = String.Empty
                    End If
                    If Not Leitor("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Leitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not Leitor Is Nothing Then
                Leitor.Close()
            End If
        End Try

        Return ParametroImpressoraBO

    End Function

    ''' <summary>
    ''' Permission is checked on a short-lived connection that is then closed, and the connection is
    ''' reopened inside a RequiresNew scope. The saves therefore run in a fresh transaction,
    ''' separate from any ambient one the caller may have.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroImpressoraBO As List(Of ParametroImpressoraBO))

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Only items whose FoiAtualizado is True are saved. Given three items with only
                ' the second changed, just that one reaches _salvar.
                For Each Itm As ParametroImpressoraBO In ParametroImpressoraBO
                    If (Itm.FoiAtualizado) Then
                        ' Rebinds the item to this instance's connection, whichever BancoDeDados
                        ' built it.
                        Itm.DefinirBDados(BDados)
                        Itm._salvar()
                    End If
                Next

                ' Reached only when every _salvar succeeds. If one throws, the scope is disposed
                ' without Complete and the whole batch rolls back.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this saves the object without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroImpressoraBO As ParametroImpressoraBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' The single save still gets its own RequiresNew transaction, so a failure inside
            ' _salvar rolls back everything that call wrote.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ParametroImpressoraBO.DefinirBDados(BDados)
                ParametroImpressoraBO._salvar()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The connection is opened only for the permission check. Finally closes it before the caller
    ''' receives the BO, so the new object holds a closed BancoDeDados until it is reopened
    ''' elsewhere.
    ''' </summary>
    Public Function Novo() As ParametroImpressoraBO

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ParametroImpressoraBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns whatever Integer the BO's _incluir produces. No TransactionScope is created here, so
    ''' the insert runs directly on the open connection and within any transaction the caller
    ''' already has.
    ''' </summary>
    Public Function Incluir(ByRef ParametroImpressora As ParametroImpressoraBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ParametroImpressora.DefinirBDados(BDados)
            Return ParametroImpressora._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Like Incluir, the update runs on the open connection without its own transaction scope.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroImpressora As ParametroImpressoraBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ParametroImpressora.DefinirBDados(BDados)
            ParametroImpressora._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' All deletions share one RequiresNew transaction. If any _excluir throws, Complete is skipped
    ''' and none of the rows are removed. Unlike the list Salvar, every item is deleted without any
    ''' filter.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroImpressoraBO As List(Of ParametroImpressoraBO), _
                       Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Reopening inside the scope puts the deletes on a connection opened within the
                ' new transaction, not the one used for the permission check.
                BDados.AbrirConexao()

                For Each Itm As ParametroImpressoraBO In ParametroImpressoraBO
                    Itm.DefinirBDados(BDados)
                    Itm._excluir()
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
    ''' Single-item variant of the transactional delete, using the same close-then-reopen order
    ''' around the scope.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroImpressoraBO As ParametroImpressoraBO, _
                       Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ParametroImpressoraBO.DefinirBDados(BDados)
                ParametroImpressoraBO._excluir()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Loads the user through Contexto on BDados, which is why every caller opens the connection
    ''' first. Each of the five method names listed returns True. Any other name throws
    ''' ErroGenericoException instead of returning False, so a misspelled name in a caller fails
    ''' with that message.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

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
                ' The message joins the method name with the support text. For dsMetodo
                ' "Imprimir2" it ends with "Imprimir2 procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return acessoPermitido
    End Function

#End Region

End Class
