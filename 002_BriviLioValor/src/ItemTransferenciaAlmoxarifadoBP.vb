' Business-layer gateway for the items of a warehouse transfer. It checks the caller's permission,
' asks a data-access object built by FabricaDeDados for readers or writes, and maps each returned
' row into an ItemTransferenciaAlmoxarifadoBO. The public query and write methods open the shared
' BancoDeDados, call _acessoPermitido and close the connection in a Finally block, while the
' Friend _consultar and _obter leave opening and closing to their caller. Salvar and Excluir check
' access on one connection, close it, and reopen it inside a new TransactionScope, binding each
' item to it through DefinirBDados before the item saves or deletes itself. Each instance keeps
' one connection object and one user for its whole lifetime.
Imports BriviLio.Valor.Comum
Imports System.Transactions

''' <summary>
''' An instance is tied to one connection object and one user, and the constructor chosen decides
''' whether it builds its own BancoDeDados or shares one the caller supplies.
''' </summary>
Public Class ItemTransferenciaAlmoxarifadoBP
    ''' <summary>
    ''' Connection wrapper passed to every DAL call and to every item this class creates or binds,
    ''' so all of them work through the same object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every access check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public Sub New()
        ' This overload always throws, so an instance can only be built through an overload that
        ' supplies a module or an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ItemTransferenciaAlmoxarifadoBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets its own BancoDeDados, built with that module and an empty second
        ' argument; a module value not listed here leaves _BDados unset.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Pessoa
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Pessoa, "")
            Case Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
            Case Enumerador.ModuloSistema.PontoVenda
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoVenda, "")
            Case Enumerador.ModuloSistema.NotaFiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NotaFiscal, "")
            Case Enumerador.ModuloSistema.Caixa
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Caixa, "")
            Case Enumerador.ModuloSistema.Suporte
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Suporte, "")
            Case Enumerador.ModuloSistema.Portal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Portal, "")
            Case Enumerador.ModuloSistema.Licencas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Licencas, "")
            Case Enumerador.ModuloSistema.Contabilidade
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabilidade, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares the caller's BancoDeDados instead of creating one, which fits the Friend methods
    ''' _consultar and _obter, since they run on whatever connection state the caller has set up.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Returns the same BancoDeDados held in _BDados; the methods below reach the connection
    ''' through this property.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Returns the user given at construction, which _acessoPermitido resolves again on each check.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region "Consultar"
    ''' <summary>
    ''' Retorna os Items da Transferencia de Produtos conforme os parametros informados
    ''' </summary>
    ''' <returns>List(Of ItemTransferenciaAlmoxarifadoBO)</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTransferenciaAlmoxarifado As Integer = 0, Optional ByVal NoItemTransferenciaAlmoxarifado As Integer = 0) As List(Of ItemTransferenciaAlmoxarifadoBO)

        ' A new DAL instance is obtained on each call; it hands back a forward-only reader that
        ' this method turns into objects.
        Dim _ItemTransferenciaAlmoxarifadoDAL As IItemTransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL()
        ' Starts as Nothing so the Finally block can tell whether the DAL call got as far as
        ' returning a reader.
        Dim _DataReader As IDataReader = Nothing
        Dim _ItemTransferenciaAlmoxarifado As ItemTransferenciaAlmoxarifadoBO
        Dim _ListaItemTransferenciaAlmoxarifado As List(Of ItemTransferenciaAlmoxarifadoBO) = New List(Of ItemTransferenciaAlmoxarifadoBO)
        Try
            ' The connection is opened before the access check, which hands BDados to
            ' Contexto._obterUsuario, and it stays open while the reader is consumed.
            BDados.AbrirConexao()

            'Verificar se o Usuario tem acesso para Visualizar a Tela
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Rotina de Consulta 
            _DataReader = _ItemTransferenciaAlmoxarifadoDAL._consultar(BDados, CdPessoaUsuaria, CdTransferenciaAlmoxarifado, NoItemTransferenciaAlmoxarifado)

            'Percorrer o resultado da consulta
            While _DataReader.Read = True

                ' Each row gets its own business object bound to this instance's BDados, so the
                ' item works through the same connection wrapper as this class.
                _ItemTransferenciaAlmoxarifado = New ItemTransferenciaAlmoxarifadoBO(BDados)

                With _ItemTransferenciaAlmoxarifado

                    ' Every column is copied only when it is not DBNull. A null numeric column
                    ' becomes 0 and a null Nm_Produto becomes String.Empty, so callers never see
                    ' DBNull. Example: a row with Cd_KardexSaida NULL and Qt_Unidade 3 yields
                    ' CdKardexSaida = 0 and QtUnidade = 3, and afterwards a stored 0 and a NULL
                    ' look the same.
                    If _DataReader("Cd_KardexEntrada") IsNot DBNull.Value Then
                        .CdKardexEntrada = _DataReader("Cd_KardexEntrada")
                    Else
                        .CdKardexEntrada = 0
                    End If

                    If _DataReader("Cd_KardexSaida") IsNot DBNull.Value Then
                        .CdKardexSaida = _DataReader("Cd_KardexSaida")
                    Else
                        .CdKardexSaida = 0
                    End If

                    If _DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _DataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If _DataReader("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = _DataReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If _DataReader("Cd_TransferenciaAlmoxarifado") IsNot DBNull.Value Then
                        .CdTransferenciaAlmoxarifado = _DataReader("Cd_TransferenciaAlmoxarifado")
                    Else
                        .CdTransferenciaAlmoxarifado = 0
                    End If

                    ' Ic_Sincronizado follows the same rule as the numeric codes and becomes 0
                    ' when the column is null.
                    If _DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _DataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If

                    If _DataReader("No_ItemTransferenciaAlmoxarifado") IsNot DBNull.Value Then
                        .NoItemTransferenciaAlmoxarifado = _DataReader("No_ItemTransferenciaAlmoxarifado")
                    Else
                        .NoItemTransferenciaAlmoxarifado = 0
                    End If

                    If _DataReader("Qt_Unidade") IsNot DBNull.Value Then
                        .QtUnidade = _DataReader("Qt_Unidade")
                    Else
                        .QtUnidade = 0
                    End If

                    If _DataReader("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = _DataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    ' No_CheckSum is copied as stored; this mapping neither computes nor verifies
                    ' it.
                    If _DataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _DataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' Items are added in the order the reader returns the rows. With no matching rows
                ' the method returns an empty list, never Nothing.
                _ListaItemTransferenciaAlmoxarifado.Add(_ItemTransferenciaAlmoxarifado)

            End While

        Catch ex As Exception
            ' Any failure, including the permission error, reaches the caller only after the
            ' Finally block has run.
            Throw ex
        Finally
            ' Runs on both success and failure, so this method never returns with the connection
            ' left open. The reader is closed only if the DAL call returned one.
            BDados.FecharConexao()
            If _DataReader IsNot Nothing Then
                _DataReader.Close()
            End If
        End Try

        Return _ListaItemTransferenciaAlmoxarifado

    End Function

    ''' <summary>
    ''' Retorna uma unica ItemTransferenciaAlmoxarifado conforme os parametros informados
    ''' </summary>
    ''' <returns>ItemTransferenciaAlmoxarifadoBO</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) As ItemTransferenciaAlmoxarifadoBO

        ' The lookup is refused only when all three keys are zero, and any single non-zero key
        ' lets it proceed. Example: (0, 0, 0) throws before any connection is opened, while (12,
        ' 0, 0) goes on to the DAL.
        If CdPessoaUsuaria = 0 And CdTransferenciaAlmoxarifado = 0 And NoItemTransferenciaAlmoxarifado = 0 Then
            Throw New Exception("Erro na consulta da ItemTransferenciaAlmoxarifado, não foi informado o código para pesquisa")
        End If

        Dim _ItemTransferenciaAlmoxarifadoDAL As IItemTransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL()
        Dim _DataReader As IDataReader
        Dim _ItemTransferenciaAlmoxarifado As ItemTransferenciaAlmoxarifadoBO = Nothing
        Try
            ' Opened before the access check for the same reason as in Consultar.
            BDados.AbrirConexao()

            'Verificar se o Usuario tem acesso para Visualizar a Tela
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            'Rotina de Consulta 
            _DataReader = _ItemTransferenciaAlmoxarifadoDAL._obter(BDados, CdPessoaUsuaria, CdTransferenciaAlmoxarifado, NoItemTransferenciaAlmoxarifado)

            'Percorrer o resultado da consulta
            If _DataReader.Read = True Then

                ' Only the first row is mapped and any further rows are ignored. If the reader has
                ' no rows, the Nothing set at declaration is returned, so callers must test for
                ' Nothing.
                _ItemTransferenciaAlmoxarifado = New ItemTransferenciaAlmoxarifadoBO(BDados)

                With _ItemTransferenciaAlmoxarifado

                    If _DataReader("Cd_KardexEntrada") IsNot DBNull.Value Then
                        .CdKardexEntrada = _DataReader("Cd_KardexEntrada")
                    Else
                        .CdKardexEntrada = 0
                    End If

                    If _DataReader("Cd_KardexSaida") IsNot DBNull.Value Then
                        .CdKardexSaida = _DataReader("Cd_KardexSaida")
                    Else
                        .CdKardexSaida = 0
                    End If

                    If _DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _DataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If _DataReader("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = _DataReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If _DataReader("Cd_TransferenciaAlmoxarifado") IsNot DBNull.Value Then
                        .CdTransferenciaAlmoxarifado = _DataReader("Cd_TransferenciaAlmoxarifado")
                    Else
                        .CdTransferenciaAlmoxarifado = 0
                    End If

                    If _DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _DataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If

                    If _DataReader("No_ItemTransferenciaAlmoxarifado") IsNot DBNull.Value Then
                        .NoItemTransferenciaAlmoxarifado = _DataReader("No_ItemTransferenciaAlmoxarifado")
                    Else
                        .NoItemTransferenciaAlmoxarifado = 0
                    End If

                    If _DataReader("Qt_Unidade") IsNot DBNull.Value Then
                        .QtUnidade = _DataReader("Qt_Unidade")
                    Else
                        .QtUnidade = 0
                    End If

                    If _DataReader("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = _DataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If _DataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _DataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If _DataReader IsNot Nothing Then
                _DataReader.Close()
            End If
        End Try

        Return _ItemTransferenciaAlmoxarifado

    End Function

#End Region
#Region "Métodos Friend"
    ''' <summary>
    ''' Same query and row mapping as Consultar, but it neither opens nor closes the connection. The
    ''' caller must have BDados open before calling, and it is still open afterwards for the
    ''' caller's further work.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTransferenciaAlmoxarifado As Integer = 0, Optional ByVal NoItemTransferenciaAlmoxarifado As Integer = 0) As List(Of ItemTransferenciaAlmoxarifadoBO)

        Dim _ItemTransferenciaAlmoxarifadoDAL As IItemTransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL()
        Dim _DataReader As IDataReader = Nothing
        Dim _ItemTransferenciaAlmoxarifado As ItemTransferenciaAlmoxarifadoBO
        Dim _ListaItemTransferenciaAlmoxarifado As List(Of ItemTransferenciaAlmoxarifadoBO) = New List(Of ItemTransferenciaAlmoxarifadoBO)
        Try

            'Verificar se o Usuario tem acesso para Visualizar a Tela
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Rotina de Consulta 
            _DataReader = _ItemTransferenciaAlmoxarifadoDAL._consultar(BDados, CdPessoaUsuaria, CdTransferenciaAlmoxarifado, NoItemTransferenciaAlmoxarifado)

            'Percorrer o resultado da consulta
            While _DataReader.Read = True

                _ItemTransferenciaAlmoxarifado = New ItemTransferenciaAlmoxarifadoBO(BDados)

                With _ItemTransferenciaAlmoxarifado

                    If _DataReader("Cd_KardexEntrada") IsNot DBNull.Value Then
                        .CdKardexEntrada = _DataReader("Cd_KardexEntrada")
                    Else
                        .CdKardexEntrada = 0
                    End If

                    If _DataReader("Cd_KardexSaida") IsNot DBNull.Value Then
                        .CdKardexSaida = _DataReader("Cd_KardexSaida")
                    Else
                        .CdKardexSaida = 0
                    End If

                    If _DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _DataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If _DataReader("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = _DataReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If _DataReader("Cd_TransferenciaAlmoxarifado") IsNot DBNull.Value Then
                        .CdTransferenciaAlmoxarifado = _DataReader("Cd_TransferenciaAlmoxarifado")
                    Else
                        .CdTransferenciaAlmoxarifado = 0
                    End If

                    If _DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _DataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If

                    If _DataReader("No_ItemTransferenciaAlmoxarifado") IsNot DBNull.Value Then
                        .NoItemTransferenciaAlmoxarifado = _DataReader("No_ItemTransferenciaAlmoxarifado")
                    Else
                        .NoItemTransferenciaAlmoxarifado = 0
                    End If

                    If _DataReader("Qt_Unidade") IsNot DBNull.Value Then
                        .QtUnidade = _DataReader("Qt_Unidade")
                    Else
                        .QtUnidade = 0
                    End If

                    If _DataReader("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = _DataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If _DataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _DataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                _ListaItemTransferenciaAlmoxarifado.Add(_ItemTransferenciaAlmoxarifado)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection remains the caller's to close.
            If _DataReader IsNot Nothing = True Then
                _DataReader.Close()
            End If
        End Try

        Return _ListaItemTransferenciaAlmoxarifado

    End Function

    ''' <summary>
    ''' Single-row counterpart of _consultar, with the same all-zero key check as Obter and the same
    ''' need for an already open connection.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer, ByRef NoItemTransferenciaAlmoxarifado As Integer) As ItemTransferenciaAlmoxarifadoBO

        If CdPessoaUsuaria = 0 And CdTransferenciaAlmoxarifado = 0 And NoItemTransferenciaAlmoxarifado = 0 Then
            Throw New Exception("Erro na consulta da ItemTransferenciaAlmoxarifado, não foi informado o código para pesquisa")
        End If

        Dim _ItemTransferenciaAlmoxarifadoDAL As IItemTransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL()
        Dim _DataReader As IDataReader
        Dim _ItemTransferenciaAlmoxarifado As ItemTransferenciaAlmoxarifadoBO = Nothing
        Try

            'Verificar se o Usuario tem acesso para Visualizar a Tela
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            'Rotina de Consulta 
            _DataReader = _ItemTransferenciaAlmoxarifadoDAL._obter(BDados, CdPessoaUsuaria, CdTransferenciaAlmoxarifado, NoItemTransferenciaAlmoxarifado)

            'Percorrer o resultado da consulta
            If _DataReader.Read = True Then

                _ItemTransferenciaAlmoxarifado = New ItemTransferenciaAlmoxarifadoBO(BDados)

                With _ItemTransferenciaAlmoxarifado

                    If _DataReader("Cd_KardexEntrada") IsNot DBNull.Value Then
                        .CdKardexEntrada = _DataReader("Cd_KardexEntrada")
                    Else
                        .CdKardexEntrada = 0
                    End If

                    If _DataReader("Cd_KardexSaida") IsNot DBNull.Value Then
                        .CdKardexSaida = _DataReader("Cd_KardexSaida")
                    Else
                        .CdKardexSaida = 0
                    End If

                    If _DataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _DataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If _DataReader("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = _DataReader("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If

                    If _DataReader("Cd_TransferenciaAlmoxarifado") IsNot DBNull.Value Then
                        .CdTransferenciaAlmoxarifado = _DataReader("Cd_TransferenciaAlmoxarifado")
                    Else
                        .CdTransferenciaAlmoxarifado = 0
                    End If

                    If _DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _DataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If

                    If _DataReader("No_ItemTransferenciaAlmoxarifado") IsNot DBNull.Value Then
                        .NoItemTransferenciaAlmoxarifado = _DataReader("No_ItemTransferenciaAlmoxarifado")
                    Else
                        .NoItemTransferenciaAlmoxarifado = 0
                    End If

                    If _DataReader("Qt_Unidade") IsNot DBNull.Value Then
                        .QtUnidade = _DataReader("Qt_Unidade")
                    Else
                        .QtUnidade = 0
                    End If

                    If _DataReader("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = _DataReader("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If _DataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _DataReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If _DataReader IsNot Nothing = True Then
                _DataReader.Close()
            End If
        End Try

        Return _ItemTransferenciaAlmoxarifado

    End Function

#End Region
#Region "ItemTransferenciaAlmoxarifado"

    ''' <summary>
    ''' Salvar um Grupo de ItemTransferenciaAlmoxarifado
    ''' </summary>
    Public Sub Salvar(ByRef ItemTransferenciaAlmoxarifadoBO As List(Of ItemTransferenciaAlmoxarifadoBO))

        Try

            ' This first connection serves only the access check and is closed before the
            ' transaction starts, so the check takes no part in the transaction.
            BDados.AbrirConexao()

            'Verificar se o Usuario tem acesso para Alterar a Tela
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' RequiresNew starts a transaction apart from any ambient one the caller may have. The
            ' connection is reopened inside the scope so that the writes below run within it.
            Using Txn As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each _itemTransferenciaAlmoxarifado As ItemTransferenciaAlmoxarifadoBO In ItemTransferenciaAlmoxarifadoBO
                    ' Only items flagged FoiAtualizado are written and unchanged items are
                    ' skipped, so an empty or unchanged list commits nothing.
                    If _itemTransferenciaAlmoxarifado.FoiAtualizado Then
                        ' Each item is bound to this instance's connection before saving, so its
                        ' _salvar runs on the connection opened inside the scope, whatever BDados
                        ' the item held before.
                        _itemTransferenciaAlmoxarifado.DefinirBDados(BDados)
                        _itemTransferenciaAlmoxarifado._salvar()
                    End If
                Next

                ' Reached only if every _salvar succeeded. If one throws, the scope is disposed
                ' without Complete and the earlier saves in this loop are rolled back together
                ' with it.
                Txn.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, or the first one if the access check
            ' threw.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Salvar um Item da Transferencia
    ''' </summary>
    Public Sub Salvar(ByRef ItemTransferenciaAlmoxarifadoBO As ItemTransferenciaAlmoxarifadoBO)

        Try

            BDados.AbrirConexao()

            'Verificar se o Usuario tem acesso para Alterar a Tela
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()


            ' Same check, close and reopen-in-scope sequence as the list overload, but the item is
            ' saved whether or not FoiAtualizado is set.
            Using Txn As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                With ItemTransferenciaAlmoxarifadoBO
                    .DefinirBDados(BDados)
                    ItemTransferenciaAlmoxarifadoBO._salvar()
                End With

                ' Commits only when _salvar returns normally; an exception skips this line and the
                ' scope rolls back on disposal.
                Txn.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Retorna uma nova instancia de ItemTransferenciaAlmoxarifado
    ''' </summary>
    Public Function Novo() As ItemTransferenciaAlmoxarifadoBO

        Try

            'Verificar se o Usuario tem acesso para Alterar a Tela
            BDados.AbrirConexao()
            ' Creating a new item is gated by the Alterar permission, not by Incluir.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Finally still runs after this Return, so FecharConexao is called before the caller
            ' receives the new object, which is bound to this same BDados.
            Return New ItemTransferenciaAlmoxarifadoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Runs the item's _incluir on this connection and passes its integer result back unchanged.
    ''' Unlike Salvar and Excluir, it creates no TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef ItemTransferenciaAlmoxarifado As ItemTransferenciaAlmoxarifadoBO) As Integer

        Try

            BDados.AbrirConexao()

            'Incluir um Item da Trasnferencia
            'Verificar se o Usuario tem acesso para Incluir a Tela
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            'Setar o Valor de BDados
            With ItemTransferenciaAlmoxarifado
                .DefinirBDados(BDados)
                ' Returning from inside the With block still goes through Finally, so the
                ' connection is closed after _incluir finishes.
                Return ItemTransferenciaAlmoxarifado._incluir()
            End With

        Catch ex As Exception
            Throw ex
        Finally
            'Fechar a Conexão com Banco de Dados
            BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Salvar um Item da Transferencia de Produtos
    ''' </summary>
    Public Sub Alterar(ByRef ItemTransferenciaAlmoxarifado As ItemTransferenciaAlmoxarifadoBO)

        Try

            BDados.AbrirConexao()

            'Alterar
            'Verificar se o Usuario tem acesso para Alterar a Tela
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            'Setar o Valor de BDados
            With ItemTransferenciaAlmoxarifado
                .DefinirBDados(BDados)
                ' Calls the item's _alterar directly, without the FoiAtualizado filter or the
                ' transaction scope that Salvar uses.
                ItemTransferenciaAlmoxarifado._alterar()
            End With

        Catch ex As Exception
            Throw ex
        Finally
            'Fechar a Conexão com Banco de Dados
            BDados.FecharConexao()
        End Try

    End Sub


#End Region

#Region "Excluir"
    ''' <summary>
    ''' Excluir um Grupo de Items da Transferencia de Produtos
    ''' </summary>
    Public Sub Excluir(ByRef ItemTransferenciaAlmoxarifadoBO As List(Of ItemTransferenciaAlmoxarifadoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            'Verificar se o Usuario tem acesso para Alterar a Tela
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' The access check's connection is closed here so that the deletes below open a
            ' connection inside the new scope.
            BDados.FecharConexao()

            Using Txn As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Every item in the list is deleted, with no change-flag filter, and each is bound
                ' to the scoped connection first. An empty list just completes an empty
                ' transaction.
                For Each _itemTransferenciaAlmoxarifado As ItemTransferenciaAlmoxarifadoBO In ItemTransferenciaAlmoxarifadoBO
                    With _itemTransferenciaAlmoxarifado
                        .DefinirBDados(BDados)
                        _itemTransferenciaAlmoxarifado._excluir()
                    End With
                Next
                ' Reached only if every deletion succeeded, so the list is removed as a whole or
                ' not at all.
                Txn.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    Public Sub Excluir(ByRef ItemTransferenciaAlmoxarifadoBO As ItemTransferenciaAlmoxarifadoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()


            'Verificar se o Usuario tem acesso para Alterar a Tela
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' Single-item form of the list overload above: the delete commits only if _excluir
            ' returns without throwing.
            Using Txn As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                With ItemTransferenciaAlmoxarifadoBO
                    .DefinirBDados(BDados)
                    ItemTransferenciaAlmoxarifadoBO._excluir()
                End With
                Txn.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#End Region


    ''' <summary>
    ''' Resolves the user through Contexto and then decides by operation name. The five names
    ''' Consultar, Incluir, Alterar, Excluir and Imprimir return True, and any other name throws
    ''' ErroGenericoException instead of returning False. Example: "Alterar" returns True, while
    ''' "Exportar" raises an error whose message contains that name.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Default result before the name is examined; each listed case overwrites it.
        _acessoPermitido = False

        'Obter Regras 
        Dim _usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
                Exit Select
            Case "Incluir"
                _acessoPermitido = True
                Exit Select
            Case "Alterar"
                _acessoPermitido = True
                Exit Select
            Case "Excluir"
                _acessoPermitido = True
                Exit Select
            Case "Imprimir"
                _acessoPermitido = True
                Exit Select
            Case Else
                ' The message puts the operation name into the format placeholder, followed by a
                ' request to contact technical support.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

    End Function

    ''' <summary>
    ''' Asks the DAL for an item number within one transfer of one user, opening and closing the
    ''' connection around the call. Unlike the other public operations, this one makes no access
    ''' check.
    ''' </summary>
    Public Function ObterNoItemTransferenciaAlmoxarifado(ByVal CdPessoaUsuaria As Integer, ByVal CdTransferenciaAlmoxarifado As Integer) As Integer
        Dim _itemTransferenciaAlmoxarifadoDAL As IItemTransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL
        Try

            BDados.AbrirConexao()
            'Retorna o proximo Codigo 
            Return _itemTransferenciaAlmoxarifadoDAL._obterNoItemTransferenciaAlmoxarifado(BDados, CdPessoaUsuaria, CdTransferenciaAlmoxarifado)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#Region "Eventos"
    ''' <summary>
    ''' Declares a progress notification that carries a text description; callers subscribe with
    ''' AddHandler or WithEvents.
    ''' </summary>
    Public Event AndamentoItemTransferenciaAlmoxarifado(ByVal DsAndamento As String)
#End Region

End Class
