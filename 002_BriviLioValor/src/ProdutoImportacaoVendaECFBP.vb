' Reads and writes product-to-ECF-sale-import mappings through a data-access object obtained from
' FabricaDeDados. Each reader row becomes a ProdutoImportacaoVendaECFBO, and writes go back
' through the BO's own _salvar, _incluir, _alterar and _excluir. All methods share the one
' BancoDeDados held by the instance. Public methods open it, run _acessoPermitido and close it in
' Finally, while the Friend _consultar and _obter leave the connection to their caller. Batch
' saves and deletes close the connection after the permission check and reopen it inside a new
' TransactionScope, so the whole batch commits at scope.Complete or rolls back when the scope is
' disposed without it. Each BO gets the shared BancoDeDados through its constructor or
' DefinirBDados before it touches the database.
Imports System.Data.Common
Imports System.Transactions

Public Class ProdutoImportacaoVendaECFBP

    Public Event AndamentoProdutoImportacaoVendaECF(ByVal DsAndamento As String)
    ''' <summary>
    ''' The single database handle used by every query and write in this instance. It is passed on
    ''' to each BO created, saved or deleted here, and it is set only by a constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User data handed to Contexto._obterUsuario, together with BDados, on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' This constructor always throws, so an instance can only be built from a module and user, or
    ''' from an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProdutoImportacaoVendaECFBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema,
                   ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets a new BancoDeDados for that same module with an empty second
        ' argument. A module value not listed here leaves _BDados as Nothing. The ByRef parameters
        ' are only read, so the caller's variables are not changed.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.DESKTOP : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DESKTOP, "")
            Case Comum.Enumerador.ModuloSistema.WEB : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WEB, "")
            Case Comum.Enumerador.ModuloSistema.MOBILE : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MOBILE, "")
            Case Comum.Enumerador.ModuloSistema.TROPICO : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TROPICO, "")
            Case Comum.Enumerador.ModuloSistema.CORDOVA : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CORDOVA, "")
            Case Comum.Enumerador.ModuloSistema.SERVICO : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SERVICO, "")
            Case Comum.Enumerador.ModuloSistema.RELATORIO : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RELATORIO, "")
            Case Comum.Enumerador.ModuloSistema.EXTRATOR : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EXTRATOR, "")
            Case Comum.Enumerador.ModuloSistema.WCF : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WCF, "")
            Case Comum.Enumerador.ModuloSistema.CINTO : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CINTO, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so this instance shares that object and
    ''' whatever connection state the caller has opened on it. Being Friend, it can only be called
    ''' from the same assembly.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,
                   ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Every method below reaches the database handle through this property rather than through the
    ''' field.
    ''' </summary>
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

    ''' <summary>
    ''' Returns one BO per row of the DAL's _consultar. The default arguments (0, "", 0) are passed
    ''' on unchanged, and how they filter is up to the DAL. On success the result is a list, empty
    ''' when there are no rows and never Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0,
                              Optional CdProdutoVendaECF As String = "",
                              Optional CdTipoImportacaoVendaECF As Integer = 0) As List(Of ProdutoImportacaoVendaECFBO)
        Dim produtoimportacaovendaecfDAL As IProdutoImportacaoVendaECFDAL
        produtoimportacaovendaecfDAL = FabricaDeDados.FabricarProdutoImportacaoVendaECFDAL
        Dim dataReader As DbDataReader = Nothing
        Dim ProdutoImportacaoVendaECFBOs As New List(Of ProdutoImportacaoVendaECFBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dataReader = produtoimportacaovendaecfDAL._consultar(BDados,
                                                                 CdPessoaUsuaria,
                                                                 CdProdutoVendaECF,
                                                                 CdTipoImportacaoVendaECF)
            ' A new BO is built for each row, bound to BDados so it can later save itself through
            ' the same handle.
            While dataReader.Read
                Dim produtoimportacaovendaecfBO As New ProdutoImportacaoVendaECFBO(BDados)
                With produtoimportacaovendaecfBO

                    ' Each column is compared with DBNull before it is assigned. NULL key and flag
                    ' columns become Nothing, which is the default of the property's type, and
                    ' NULL text columns become String.Empty. Assigning the reader's Object value
                    ' to a typed property relies on implicit conversion, so a value that cannot
                    ' convert throws InvalidCastException.
                    If Not dataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dataReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = dataReader("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If

                    ' A NULL Cd_ProdutoVendaECF is stored as 0 here, although the filter parameter
                    ' of the same name is a String.
                    If Not dataReader("Cd_ProdutoVendaECF") Is DBNull.Value Then
                        .CdProdutoVendaECF = dataReader("Cd_ProdutoVendaECF")
                    Else
                        .CdProdutoVendaECF = 0
                    End If

                    If Not dataReader("Cd_TipoImportacaoVendaECF") Is DBNull.Value Then
                        .CdTipoImportacaoVendaECF = dataReader("Cd_TipoImportacaoVendaECF")
                    Else
                        .CdTipoImportacaoVendaECF = Nothing
                    End If

                    If Not dataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dataReader("Tx_Conversao") Is DBNull.Value Then
                        .TxConversao = dataReader("Tx_Conversao")
                    Else
                        .TxConversao = Nothing
                    End If

                    If Not dataReader("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = dataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not dataReader("Nm_ProdutoVendaECF") Is DBNull.Value Then
                        .NmProdutoVendaECF = dataReader("Nm_ProdutoVendaECF")
                    Else
                        .NmProdutoVendaECF = String.Empty
                    End If

                    If Not dataReader("Ds_UnidMedida") Is DBNull.Value Then
                        .DsUnidMedida = dataReader("Ds_UnidMedida")
                    Else
                        .DsUnidMedida = String.Empty
                    End If

                    If Not dataReader("Nm_ImportacaoVendaECF") Is DBNull.Value Then
                        .NmImportacaoVendaECF = dataReader("Nm_ImportacaoVendaECF")
                    Else
                        .NmImportacaoVendaECF = String.Empty
                    End If

                    ' A NULL No_CheckSum is stored as 0.
                    If Not dataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' A row is added only after all its columns are mapped. An exception partway
                ' through propagates, so no partial list is returned.
                ProdutoImportacaoVendaECFBOs.Add(produtoimportacaovendaecfBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, closing the connection and then the reader.
            ' dataReader starts as Nothing, so Close is skipped when the DAL call never returned a
            ' reader.
            BDados.FecharConexao()
            If dataReader IsNot Nothing Then
                dataReader.Close()
            End If
        End Try
        Return ProdutoImportacaoVendaECFBOs
    End Function

    ''' <summary>
    ''' Looks up a single mapping by the three key parts and returns Nothing when the DAL's _obter
    ''' yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                          ByRef CdProdutoVendaECF As String,
                          ByRef CdTipoImportacaoVendaECF As Integer) As ProdutoImportacaoVendaECFBO
        ' Throws before any database work only when all three keys are empty. For example, (0, "",
        ' 0) and (0, "0", 0) throw, while (0, "7", 0) or (5, "", 0) pass. For an Integer, Nothing
        ' compares as 0. Because the operator is And rather than AndAlso, all three tests are
        ' evaluated.
        If CdPessoaUsuaria = Nothing And
            (String.IsNullOrEmpty(CdProdutoVendaECF) OrElse CdProdutoVendaECF = "0") And
            CdTipoImportacaoVendaECF = Nothing Then
            Throw New Exception("Erro na consulta da ProdutoImportacaoVendaECF, não foi informado o código para pesquisa")
        End If

        Dim produtoimportacaovendaecfDAL As IProdutoImportacaoVendaECFDAL
        produtoimportacaovendaecfDAL = FabricaDeDados.FabricarProdutoImportacaoVendaECFDAL
        Dim dataReader As DbDataReader
        Dim produtoimportacaovendaecfBO As ProdutoImportacaoVendaECFBO = Nothing

        Try
            ' Opened before the permission check for the same reason as in Consultar.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dataReader = produtoimportacaovendaecfDAL._obter(BDados,
                                                             CdPessoaUsuaria,
                                                             CdProdutoVendaECF,
                                                             CdTipoImportacaoVendaECF)
            ' Only the first row is mapped and any further rows are ignored. When Read returns
            ' False, the method returns the Nothing it started with.
            If dataReader.Read() Then
                produtoimportacaovendaecfBO = New ProdutoImportacaoVendaECFBO(BDados)
                With produtoimportacaovendaecfBO

                    ' Same NULL-to-default rules as Consultar, so the two methods give identical
                    ' BOs for the same row.
                    If Not dataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dataReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = dataReader("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If

                    If Not dataReader("Cd_ProdutoVendaECF") Is DBNull.Value Then
                        .CdProdutoVendaECF = dataReader("Cd_ProdutoVendaECF")
                    Else
                        .CdProdutoVendaECF = 0
                    End If

                    If Not dataReader("Cd_TipoImportacaoVendaECF") Is DBNull.Value Then
                        .CdTipoImportacaoVendaECF = dataReader("Cd_TipoImportacaoVendaECF")
                    Else
                        .CdTipoImportacaoVendaECF = Nothing
                    End If

                    If Not dataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dataReader("Tx_Conversao") Is DBNull.Value Then
                        .TxConversao = dataReader("Tx_Conversao")
                    Else
                        .TxConversao = Nothing
                    End If

                    If Not dataReader("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = dataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not dataReader("Nm_ProdutoVendaECF") Is DBNull.Value Then
                        .NmProdutoVendaECF = dataReader("Nm_ProdutoVendaECF")
                    Else
                        .NmProdutoVendaECF = String.Empty
                    End If

                    If Not dataReader("Ds_UnidMedida") Is DBNull.Value Then
                        .DsUnidMedida = dataReader("Ds_UnidMedida")
                    Else
                        .DsUnidMedida = String.Empty
                    End If

                    If Not dataReader("Nm_ImportacaoVendaECF") Is DBNull.Value Then
                        .NmImportacaoVendaECF = dataReader("Nm_ImportacaoVendaECF")
                    Else
                        .NmImportacaoVendaECF = String.Empty
                    End If

                    If Not dataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection and then the reader whether the lookup succeeded or threw.
            BDados.FecharConexao()
            If dataReader IsNot Nothing Then
                dataReader.Close()
            End If
        End Try
        Return produtoimportacaovendaecfBO
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but it never opens or closes the connection. The caller
    ''' must already have BDados open, for example inside its own TransactionScope, and the
    ''' connection stays open afterwards. The permission check still runs against that open handle.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0,
                               Optional CdProdutoVendaECF As String = "",
                               Optional CdTipoImportacaoVendaECF As Integer = 0) As List(Of ProdutoImportacaoVendaECFBO)
        Dim produtoimportacaovendaecfDAL As IProdutoImportacaoVendaECFDAL
        produtoimportacaovendaecfDAL = FabricaDeDados.FabricarProdutoImportacaoVendaECFDAL
        Dim dataReader As DbDataReader = Nothing
        Dim ProdutoImportacaoVendaECFBOs As New List(Of ProdutoImportacaoVendaECFBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dataReader = produtoimportacaovendaecfDAL._consultar(BDados,
                                                                 CdPessoaUsuaria,
                                                                 CdProdutoVendaECF,
                                                                 CdTipoImportacaoVendaECF)
            While dataReader.Read
                Dim produtoimportacaovendaecfBO As New ProdutoImportacaoVendaECFBO(BDados)
                With produtoimportacaovendaecfBO

                    ' Column mapping and NULL defaults match the public Consultar exactly.
                    If Not dataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dataReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = dataReader("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If

                    If Not dataReader("Cd_ProdutoVendaECF") Is DBNull.Value Then
                        .CdProdutoVendaECF = dataReader("Cd_ProdutoVendaECF")
                    Else
                        .CdProdutoVendaECF = 0
                    End If

                    If Not dataReader("Cd_TipoImportacaoVendaECF") Is DBNull.Value Then
                        .CdTipoImportacaoVendaECF = dataReader("Cd_TipoImportacaoVendaECF")
                    Else
                        .CdTipoImportacaoVendaECF = Nothing
                    End If

                    If Not dataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dataReader("Tx_Conversao") Is DBNull.Value Then
                        .TxConversao = dataReader("Tx_Conversao")
                    Else
                        .TxConversao = Nothing
                    End If

                    If Not dataReader("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = dataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not dataReader("Nm_ProdutoVendaECF") Is DBNull.Value Then
                        .NmProdutoVendaECF = dataReader("Nm_ProdutoVendaECF")
                    Else
                        .NmProdutoVendaECF = String.Empty
                    End If

                    If Not dataReader("Ds_UnidMedida") Is DBNull.Value Then
                        .DsUnidMedida = dataReader("Ds_UnidMedida")
                    Else
                        .DsUnidMedida = String.Empty
                    End If

                    If Not dataReader("Nm_ImportacaoVendaECF") Is DBNull.Value Then
                        .NmImportacaoVendaECF = dataReader("Nm_ImportacaoVendaECF")
                    Else
                        .NmImportacaoVendaECF = String.Empty
                    End If

                    If Not dataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ProdutoImportacaoVendaECFBOs.Add(produtoimportacaovendaecfBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection belongs to the caller.
            If dataReader IsNot Nothing Then
                dataReader.Close()
            End If
        End Try
        Return ProdutoImportacaoVendaECFBOs
    End Function

    ''' <summary>
    ''' Same single-row lookup as Obter, but it leaves the connection to the caller, which must have
    ''' BDados open.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                           ByRef CdProdutoVendaECF As String,
                           ByRef CdTipoImportacaoVendaECF As Integer) As ProdutoImportacaoVendaECFBO
        ' Same guard as Obter: it throws only when every key is empty, for example (0, "0", 0).
        If CdPessoaUsuaria = Nothing And
            (String.IsNullOrEmpty(CdProdutoVendaECF) OrElse CdProdutoVendaECF = "0") And
            CdTipoImportacaoVendaECF = Nothing Then
            Throw New Exception("Erro na consulta da ProdutoImportacaoVendaECF, não foi informado o código para pesquisa")
        End If
        Dim produtoimportacaovendaecfDAL As IProdutoImportacaoVendaECFDAL
        produtoimportacaovendaecfDAL = FabricaDeDados.FabricarProdutoImportacaoVendaECFDAL
        Dim dataReader As DbDataReader
        Dim produtoimportacaovendaecfBO As ProdutoImportacaoVendaECFBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dataReader = produtoimportacaovendaecfDAL._obter(BDados,
                                                             CdPessoaUsuaria,
                                                             CdProdutoVendaECF,
                                                             CdTipoImportacaoVendaECF)
            ' If there is no row, Nothing is returned. Otherwise only the first row is mapped.
            If dataReader.Read() Then
                produtoimportacaovendaecfBO = New ProdutoImportacaoVendaECFBO(BDados)
                With produtoimportacaovendaecfBO

                    If Not dataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dataReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = dataReader("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If

                    If Not dataReader("Cd_ProdutoVendaECF") Is DBNull.Value Then
                        .CdProdutoVendaECF = dataReader("Cd_ProdutoVendaECF")
                    Else
                        .CdProdutoVendaECF = 0
                    End If

                    If Not dataReader("Cd_TipoImportacaoVendaECF") Is DBNull.Value Then
                        .CdTipoImportacaoVendaECF = dataReader("Cd_TipoImportacaoVendaECF")
                    Else
                        .CdTipoImportacaoVendaECF = Nothing
                    End If

                    If Not dataReader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not dataReader("Tx_Conversao") Is DBNull.Value Then
                        .TxConversao = dataReader("Tx_Conversao")
                    Else
                        .TxConversao = Nothing
                    End If

                    If Not dataReader("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = dataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not dataReader("Nm_ProdutoVendaECF") Is DBNull.Value Then
                        .NmProdutoVendaECF = dataReader("Nm_ProdutoVendaECF")
                    Else
                        .NmProdutoVendaECF = String.Empty
                    End If

                    If Not dataReader("Ds_UnidMedida") Is DBNull.Value Then
                        .DsUnidMedida = dataReader("Ds_UnidMedida")
                    Else
                        .DsUnidMedida = String.Empty
                    End If

                    If Not dataReader("Nm_ImportacaoVendaECF") Is DBNull.Value Then
                        .NmImportacaoVendaECF = dataReader("Nm_ImportacaoVendaECF")
                    Else
                        .NmImportacaoVendaECF = String.Empty
                    End If

                    If Not dataReader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If dataReader IsNot Nothing Then
                dataReader.Close()
            End If
        End Try
        Return produtoimportacaovendaecfBO
    End Function

    ''' <summary>
    ''' Persists only the BOs whose FoiAtualizado is True. An empty list, or one with no updated
    ''' items, creates and completes the scope without writing anything.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoImportacaoVendaECFBO As List(Of ProdutoImportacaoVendaECFBO))

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed before the scope exists and
            ' reopened inside it, so the writes are opened while the new transaction is ambient.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any scope the caller already has. If
            ' any _salvar throws, Complete is skipped and disposing the scope rolls back every
            ' item saved earlier in the loop.
            Using scope As New _
                    TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each itemBO As ProdutoImportacaoVendaECFBO In ProdutoImportacaoVendaECFBO
                    If itemBO.FoiAtualizado Then
                        ' Rebinds each item to this instance's handle before saving, so BOs
                        ' created elsewhere write through the connection opened in this scope.
                        itemBO.DefinirBDados(BDados)
                        itemBO._salvar()
                    End If
                Next
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection on both
            ' success and failure.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one saves the BO without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoImportacaoVendaECFBO As ProdutoImportacaoVendaECFBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' The single save still runs in its own RequiresNew scope. An exception from _salvar
            ' skips Complete and rolls the save back.
            Using scope As New _
                    TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ProdutoImportacaoVendaECFBO.DefinirBDados(BDados)
                ProdutoImportacaoVendaECFBO._salvar()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the Alterar permission. The returned BO is created before Finally runs, so it holds
    ''' BDados with the connection already closed again.
    ''' </summary>
    Public Function Novo() As ProdutoImportacaoVendaECFBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ProdutoImportacaoVendaECFBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever integer the BO's _incluir produces. No TransactionScope is created here, so
    ''' the insert runs in the caller's ambient transaction if there is one.
    ''' </summary>
    Public Function Incluir(ByRef ProdutoImportacaoVendaECF As ProdutoImportacaoVendaECFBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binds the BO to this instance's handle so the insert uses the connection just
            ' opened.
            ProdutoImportacaoVendaECF.DefinirBDados(BDados)
            Return (ProdutoImportacaoVendaECF._incluir())

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one BO under the Alterar permission, with no TransactionScope of its own, and closes
    ''' the connection in Finally.
    ''' </summary>
    Public Sub Alterar(ByRef ProdutoImportacaoVendaECF As ProdutoImportacaoVendaECFBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ProdutoImportacaoVendaECF.DefinirBDados(BDados)
            ProdutoImportacaoVendaECF._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, whatever its FoiAtualizado value, in one RequiresNew scope.
    ''' A failure on any item rolls back the deletes already made.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoImportacaoVendaECFBO As List(Of ProdutoImportacaoVendaECFBO),
                       Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using scope As New _
                    TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each itemBO As ProdutoImportacaoVendaECFBO In ProdutoImportacaoVendaECFBO
                    ' Each item is rebound to this instance's handle before _excluir so that it
                    ' deletes through the connection opened in the scope.
                    itemBO.DefinirBDados(BDados)
                    itemBO._excluir()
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
    ''' Deletes one BO using the same close, scope, reopen and Complete sequence as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoImportacaoVendaECFBO As ProdutoImportacaoVendaECFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using scope As New _
                    TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ProdutoImportacaoVendaECFBO.DefinirBDados(BDados)
                ProdutoImportacaoVendaECFBO._excluir()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario first, so any failure in that lookup becomes
    ''' the caller's exception. It then maps the method name: each of Consultar, Incluir, Alterar,
    ''' Excluir and Imprimir gives True, and any other name throws ErroGenericoException.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim IcPermissao As Boolean = False
        Dim usuarioBO As UsuarioBO

        usuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar" : IcPermissao = True
            Case "Incluir" : IcPermissao = True
            Case "Alterar" : IcPermissao = True
            Case "Excluir" : IcPermissao = True
            Case "Imprimir" : IcPermissao = True
            ' For example, dsMetodo "Gravar" produces the message "O usuário não tem permissão
            ' para modulo  : Gravar procure o suporte técnico", with the two spaces kept.
            Case Else : Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return IcPermissao
    End Function

    ''' <summary>
    ''' Lists the rows returned by the DAL's MFD query, which takes no filter arguments. Its mapping
    ''' omits Ic_Sincronizado and No_CheckSum, so those properties keep the values the BO
    ''' constructor gives them.
    ''' </summary>
    Public Function ConsultarMFDItensCadastradosSemCorrespondente() As List(Of ProdutoImportacaoVendaECFBO)
        Dim produtoimportacaovendaecfDAL As IProdutoImportacaoVendaECFDAL
        produtoimportacaovendaecfDAL = FabricaDeDados.FabricarProdutoImportacaoVendaECFDAL
        Dim dataReader As DbDataReader = Nothing
        Dim ProdutoImportacaoVendaECFBOs As New List(Of ProdutoImportacaoVendaECFBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Only BDados is passed, so which rows come back depends entirely on the DAL's query.
            dataReader = produtoimportacaovendaecfDAL._consultarMFDItensCadastradosSemCorrespondenteNoProdutoImportacaoVendaECF(BDados)
            While dataReader.Read
                Dim produtoimportacaovendaecfBO As New ProdutoImportacaoVendaECFBO(BDados)
                With produtoimportacaovendaecfBO

                    If Not dataReader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dataReader("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = dataReader("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If

                    ' Here a NULL Cd_ProdutoVendaECF becomes String.Empty, whereas the other
                    ' readers store 0.
                    If Not dataReader("Cd_ProdutoVendaECF") Is DBNull.Value Then
                        .CdProdutoVendaECF = dataReader("Cd_ProdutoVendaECF")
                    Else
                        .CdProdutoVendaECF = String.Empty
                    End If

                    If Not dataReader("Cd_TipoImportacaoVendaECF") Is DBNull.Value Then
                        .CdTipoImportacaoVendaECF = dataReader("Cd_TipoImportacaoVendaECF")
                    Else
                        .CdTipoImportacaoVendaECF = Nothing
                    End If

                    If Not dataReader("Tx_Conversao") Is DBNull.Value Then
                        .TxConversao = dataReader("Tx_Conversao")
                    Else
                        .TxConversao = Nothing
                    End If

                    If Not dataReader("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = dataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not dataReader("Nm_ProdutoVendaECF") Is DBNull.Value Then
                        .NmProdutoVendaECF = dataReader("Nm_ProdutoVendaECF")
                    Else
                        .NmProdutoVendaECF = String.Empty
                    End If

                    If Not dataReader("Ds_UnidMedida") Is DBNull.Value Then
                        .DsUnidMedida = dataReader("Ds_UnidMedida")
                    Else
                        .DsUnidMedida = String.Empty
                    End If

                    If Not dataReader("Nm_ImportacaoVendaECF") Is DBNull.Value Then
                        .NmImportacaoVendaECF = dataReader("Nm_ImportacaoVendaECF")
                    Else
                        .NmImportacaoVendaECF = String.Empty
                    End If

                End With
                ' The BO is added only after its columns are mapped. A conversion failure on any
                ' row aborts the whole call.
                ProdutoImportacaoVendaECFBOs.Add(produtoimportacaovendaecfBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection and then the reader on both success and failure. The Nothing
            ' check covers a failure before the reader was returned.
            BDados.FecharConexao()
            If dataReader IsNot Nothing Then
                dataReader.Close()
            End If
        End Try
        Return ProdutoImportacaoVendaECFBOs
    End Function

End Class
