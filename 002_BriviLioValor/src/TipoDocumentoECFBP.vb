' Serves as the business-layer gateway for TipoDocumentoECF records. Each public method opens the
' connection held in BDados, checks the requested operation name with _acessoPermitido, works
' through the data-access object built by FabricaDeDados or through the business objects
' themselves, and closes the connection in a Finally block. Reads map each DbDataReader row into a
' TipoDocumentoECFBO, replace database nulls with 0, False or String.Empty, and bind every object
' to the same BDados. The Friend variants _consultar and _obter skip opening and closing, so they
' expect a caller that already holds an open BancoDeDados, such as one passed to the Friend
' constructor. Batch and single saves and deletes run the permission check on a short-lived
' connection, close it, and then reopen it inside a RequiresNew TransactionScope so that their
' writes commit together or not at all.
Imports System.Data.Common
Imports System.Transactions
Imports System.Collections.Generic
''' <summary>
''' Classe de regras de negócio para tabela de TipoDocumentoECF
''' </summary>
Public Class TipoDocumentoECFBP


    ''' <summary>
    ''' Connection wrapper set by a constructor. Every business object this class builds or saves is
    ''' handed this same instance, so they all share its open or closed state.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario, together with BDados, on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Propriedade para controle da conexão com o banco de dados / final da rotina
    ''' </summary>
    ''' <value>Conexão com Banco de Dados</value>
    ''' <returns>Conexão com Banco de Dados</returns>
    ''' <remarks>Toda conexão com o Banco de Dados devera ser feita atravez dessa propriedade </remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored user. _acessoPermitido reads the user through this property.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region "Métodos Construtores"


    ''' <summary>
    ''' Construtor padrão, deverá sempre ser informado o módulo do sistema para geração de log de erro
    ''' </summary>
    Public Sub New()
        ' Always throws, so an instance can only be built from a module and a user, or from an
        ' existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoDocumentoECFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor padrão, deverá sempre ser informado o módulo do sistema para geração de log de erro
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets its own BancoDeDados, built from that module and an empty second
        ' argument. There are eleven cases and no Case Else, so any other module value leaves
        ' _BDados as Nothing, and the first BDados.AbrirConexao call then fails with a
        ' NullReferenceException.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Creditar : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Creditar, "")
            Case Comum.Enumerador.ModuloSistema.FieldWeb : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FieldWeb, "")
            Case Comum.Enumerador.ModuloSistema.Field : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Field, "")
            Case Comum.Enumerador.ModuloSistema.Portal : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Portal, "")
            Case Comum.Enumerador.ModuloSistema.Valor : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.Auditor : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Auditor, "")
            Case Comum.Enumerador.ModuloSistema.Bolsas : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Bolsas, "")
            Case Comum.Enumerador.ModuloSistema.GestorDeContratos : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestorDeContratos, "")
            Case Comum.Enumerador.ModuloSistema.SPEDContabil : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SPEDContabil, "")
            Case Comum.Enumerador.ModuloSistema.SPEDFiscal : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SPEDFiscal, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscaleletronica : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscaleletronica, "")
        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a caller's BancoDeDados instead of creating one. This lets the Friend methods
    ''' _consultar and _obter run on a connection that the caller has already opened and will close.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub


#End Region


#Region "Métodos de Consulta"

    ''' <summary>
    ''' Consulta de TipoDocumentoECF preenchendo para as propriedades da classe, o conteudo retornado pelo Select
    ''' </summary>
    ''' <param name="CdTipoDocumentoECF">Código do TipoDocumentoECF</param>
    ''' <returns>Collection de TipoDocumentoECFBO preenchida com o conteudo retornado pelo Select</returns>
    ''' <remarks>
    ''' Geração automática de código</remarks>
    Public Function Consultar(Optional ByVal CdTipoDocumentoECF As Integer = 0) As List(Of TipoDocumentoECFBO)
        Dim TipoDocumentoECFDAL As ITipoDocumentoECFDAL = FabricaDeDados.FabricarTipoDocumentoECFDAL
        Dim Dr As DbDataReader = Nothing
        Dim TipoDocumentoECFVOList As New List(Of TipoDocumentoECFBO)
        Try
            ' The connection is opened before the permission check, so _acessoPermitido and its
            ' Contexto._obterUsuario call run with the connection open.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The code, 0 by default, goes straight to the DAL, which decides which rows come
            ' back. An empty reader yields an empty list, never Nothing.
            Dr = TipoDocumentoECFDAL._consultar(BDados, CdTipoDocumentoECF)
            While Dr.Read
                Dim TipoDocumentoECFVO As New TipoDocumentoECFBO(BDados)
                With TipoDocumentoECFVO
                    ' Each column falls back to a neutral value when null. For example, a row with
                    ' all four columns null becomes a BO with code 0, IcSincronizado False, an
                    ' empty name and checksum 0. The column names must match those returned by the
                    ' DAL query, or the reader indexer throws.
                    If Dr("Cd_TipoDocumentoECF") IsNot DBNull.Value Then
                        .CdTipoDocumentoECF = CType(Dr("Cd_TipoDocumentoECF"), Integer)
                    Else
                        .CdTipoDocumentoECF = 0
                    End If
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Dr("Nm_TipoDocumentoECF") IsNot DBNull.Value Then
                        .NmTipoDocumentoECF = CType(Dr("Nm_TipoDocumentoECF"), String)
                    Else
                        .NmTipoDocumentoECF = String.Empty
                    End If
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(Dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                TipoDocumentoECFVOList.Add(TipoDocumentoECFVO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is released even when the
            ' permission check, the DAL call or the mapping throws. Dr is still Nothing if the DAL
            ' call never returned, and the null check covers that case.
            BDados.FecharConexao()
            If Dr IsNot Nothing Then Dr.Close()
        End Try

        Return TipoDocumentoECFVOList

    End Function
    ''' <summary>
    ''' Método que obtém a TipoDocumentoECF 
    ''' </summary>
    ''' <param name="CdTipoDocumentoECF">Código  da TipoDocumentoECF</param>
    Public Function Obter(ByRef CdTipoDocumentoECF As Integer) As TipoDocumentoECFBO

        ' Code 0 is rejected before any connection is opened, so Obter(0) throws a plain Exception
        ' without touching the database.
        If CdTipoDocumentoECF = 0 Then
            Throw New Exception("Erro na consulta da TipoDocumentoECF, não foi informado o código para pesquisa")
        End If

        Dim TipoDocumentoECFDAL As ITipoDocumentoECFDAL = FabricaDeDados.FabricarTipoDocumentoECFDAL
        ' This local has no explicit initializer, but Visual Basic locals start as Nothing, so the
        ' Finally check still works when the DAL call throws.
        Dim Dr As DbDataReader
        Dim TipoDocumentoECFVO As TipoDocumentoECFBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = TipoDocumentoECFDAL._obter(BDados, CdTipoDocumentoECF)
            ' Only the first row is read. If the reader is empty, the method returns Nothing
            ' instead of throwing, so callers must test the result.
            If Dr.Read = True Then
                TipoDocumentoECFVO = New TipoDocumentoECFBO(BDados)
                With TipoDocumentoECFVO
                    If Dr("Cd_TipoDocumentoECF") IsNot DBNull.Value Then
                        .CdTipoDocumentoECF = CType(Dr("Cd_TipoDocumentoECF"), Integer)
                    Else
                        .CdTipoDocumentoECF = 0
                    End If
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Dr("Nm_TipoDocumentoECF") IsNot DBNull.Value Then
                        .NmTipoDocumentoECF = CType(Dr("Nm_TipoDocumentoECF"), String)
                    Else
                        .NmTipoDocumentoECF = String.Empty
                    End If
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(Dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Dr IsNot Nothing Then Dr.Close()
        End Try

        Return TipoDocumentoECFVO
    End Function
    ''' <summary>
    ''' Uses the same mapping as Consultar but without AbrirConexao or FecharConexao. It assumes
    ''' BDados is already open, leaves it open, and closes only its own reader.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoDocumentoECF As Integer = 0) As List(Of TipoDocumentoECFBO)
        Dim TipoDocumentoECFDAL As ITipoDocumentoECFDAL = FabricaDeDados.FabricarTipoDocumentoECFDAL
        Dim Dr As DbDataReader = Nothing
        Dim TipoDocumentoECFVOList As New List(Of TipoDocumentoECFBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = TipoDocumentoECFDAL._consultar(BDados, CdTipoDocumentoECF)
            While Dr.Read
                Dim TipoDocumentoECFVO As New TipoDocumentoECFBO(BDados)
                With TipoDocumentoECFVO
                    If Dr("Cd_TipoDocumentoECF") IsNot DBNull.Value Then
                        .CdTipoDocumentoECF = CType(Dr("Cd_TipoDocumentoECF"), Integer)
                    Else
                        .CdTipoDocumentoECF = 0
                    End If
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Dr("Nm_TipoDocumentoECF") IsNot DBNull.Value Then
                        .NmTipoDocumentoECF = CType(Dr("Nm_TipoDocumentoECF"), String)
                    Else
                        .NmTipoDocumentoECF = String.Empty
                    End If
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(Dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                TipoDocumentoECFVOList.Add(TipoDocumentoECFVO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Dr IsNot Nothing Then Dr.Close()
        End Try

        Return TipoDocumentoECFVOList

    End Function

    ''' <summary>
    ''' Works like Obter, including the rejection of code 0, but is meant for an operation that
    ''' already owns an open BDados. The connection state is left untouched.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoDocumentoECF As Integer) As TipoDocumentoECFBO
        If CdTipoDocumentoECF = 0 Then
            Throw New Exception("Erro na consulta da TipoDocumentoECF, não foi informado o código para pesquisa")
        End If
        Dim TipoDocumentoECFDAL As ITipoDocumentoECFDAL = FabricaDeDados.FabricarTipoDocumentoECFDAL
        Dim Dr As DbDataReader
        Dim TipoDocumentoECFVO As TipoDocumentoECFBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = TipoDocumentoECFDAL._obter(BDados, CdTipoDocumentoECF)
            If Dr.Read = True Then
                TipoDocumentoECFVO = New TipoDocumentoECFBO(BDados)
                With TipoDocumentoECFVO
                    If Dr("Cd_TipoDocumentoECF") IsNot DBNull.Value Then
                        .CdTipoDocumentoECF = CType(Dr("Cd_TipoDocumentoECF"), Integer)
                    Else
                        .CdTipoDocumentoECF = 0
                    End If
                    If Dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Dr("Nm_TipoDocumentoECF") IsNot DBNull.Value Then
                        .NmTipoDocumentoECF = CType(Dr("Nm_TipoDocumentoECF"), String)
                    Else
                        .NmTipoDocumentoECF = String.Empty
                    End If
                    If Dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(Dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Dr IsNot Nothing Then Dr.Close()
        End Try


        Return TipoDocumentoECFVO
    End Function

#End Region

#Region "Métodos de Manutenção"

    ''' <summary>
    ''' Método que salva os objetos alterados da colletion de TipoDocumentoECF, para manutenção dos dados do objeto
    ''' </summary>
    ''' <param name="TipoDocumentoECFBO">TipoDocumentoECFBO alterado que será persistido na base de dados através da Business</param>
    Public Sub Salvar(ByRef TipoDocumentoECFBO As List(Of TipoDocumentoECFBO))
        Try
            ' The permission check runs on its own connection, which is closed before the
            ' transaction starts, so the check's database work is not part of the transaction.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even when the caller is already inside
            ' one, so these writes commit or roll back on their own. If anything throws before
            ' Complete, disposing the scope rolls back every save made in the loop.
            Using TrScope As TransactionScope = New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)

                ' The connection is reopened inside the scope so that it is opened under the new
                ' ambient transaction.
                BDados.AbrirConexao()

                For Each TipoDocumentoECF As TipoDocumentoECFBO In TipoDocumentoECFBO
                    ' Objects whose FoiAtualizado is False are skipped. An empty list, or one with
                    ' no changed objects, completes the scope without writing anything. Each
                    ' changed object is rebound to this BDados first, so its _salvar uses the
                    ' connection opened inside the scope.
                    If TipoDocumentoECF.FoiAtualizado Then
                        TipoDocumentoECF.DefinirBDados(BDados)
                        TipoDocumentoECF._salvar()
                    End If
                Next

                TrScope.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Método que salva os objetos alterados da TipoDocumentoECF, para manutenção dos dados do objeto
    ''' </summary>
    ''' <param name="TipoDocumentoECFBO">TipoDocumentoECFBO alterado que será persistido na base de dados através da Business</param>
    Public Sub Salvar(ByRef TipoDocumentoECFBO As TipoDocumentoECFBO)
        ' Follows the same check, close and reopen sequence as the list overload, but saves the
        ' object without checking FoiAtualizado.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using TrScope As TransactionScope = New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoDocumentoECFBO.DefinirBDados(BDados)
                TipoDocumentoECFBO._salvar()
                TrScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the Alterar permission, not Incluir. The returned object is bound to BDados but
    ''' nothing is written, and the Finally block closes the connection after the object is created.
    ''' </summary>
    Public Function Novo() As TipoDocumentoECFBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New TipoDocumentoECFBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Função para inclusão de dados de TipoDocumentoECF, persistindo os dados do objeto na camada DAL
    ''' </summary>
    ''' <param name="TipoDocumentoECF">TipoDocumentoECFVO de objeto alterado</param>
    Public Function Incluir(ByRef TipoDocumentoECF As TipoDocumentoECFBO) As Integer
        ' Unlike Salvar and Excluir, this method uses no TransactionScope. The Integer produced by
        ' the object's _incluir is returned unchanged.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TipoDocumentoECF.DefinirBDados(BDados)
            Return TipoDocumentoECF._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Função responsável pela alteração da TipoDocumentoECF criada
    ''' </summary>
    ''' <param name="TipoDocumentoECF">TipoDocumentoECFVO de objeto recuperado</param>
    Public Sub Alterar(ByRef TipoDocumentoECF As TipoDocumentoECFBO)

        ' Runs _alterar directly on the open connection, without a TransactionScope and without
        ' checking FoiAtualizado.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TipoDocumentoECF.DefinirBDados(BDados)
            TipoDocumentoECF._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos de exclusão"
    ''' <summary>
    ''' Função para exclusão de TipoDocumentoECF criada
    ''' </summary>
    ''' <param name="TipoDocumentoECFBO">TipoDocumentoECFBOVO de objeto recuperado</param>
    Public Sub Excluir(ByRef TipoDocumentoECFBO As List(Of TipoDocumentoECFBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' Every object in the list is deleted, regardless of FoiAtualizado, inside one
            ' RequiresNew scope. A failure on any item before Complete rolls back the deletions
            ' already made in the loop.
            Using TrScope As TransactionScope = New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each TipoDocumentoECF As TipoDocumentoECFBO In TipoDocumentoECFBO
                    TipoDocumentoECF.DefinirBDados(BDados)
                    TipoDocumentoECF._excluir()
                Next
                TrScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Função para exclusão de TipoDocumentoECF criada
    ''' </summary>
    ''' <param name="TipoDocumentoECFBO">TipoDocumentoECFBOVO de objeto recuperado</param>
    Public Sub Excluir(ByRef TipoDocumentoECFBO As TipoDocumentoECFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            ' Deletes one object in its own RequiresNew transaction, after the same check, close
            ' and reopen sequence as the list overload.
            Using TrScope As TransactionScope = New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoDocumentoECFBO.DefinirBDados(BDados)
                TipoDocumentoECFBO._excluir()

                TrScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario on every call, then matches the operation name
    ''' exactly against five fixed names, all of which are allowed. Any other name throws
    ''' ErroGenericoException instead of returning False, so the value returned by the listed names
    ''' is always True.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim Permitir As Boolean = False
        Dim usuarioLogado As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo

            Case "Consultar" : Permitir = True
            Case "Incluir" : Permitir = True
            Case "Alterar" : Permitir = True
            Case "Excluir" : Permitir = True
            ' The print operation must be passed with the spelling "Impremir" to match this case.
            Case "Impremir" : Permitir = True
            ' The message includes the rejected name. For example, _acessoPermitido("Imprimir")
            ' throws with "Imprimir procure o suporte técnico" in the text, because only
            ' "Impremir" is listed.
            Case Else : Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return Permitir

    End Function

#End Region

    Public Event AndamentoTipoDocumentoECF(ByVal DsAndamento As String)

End Class
