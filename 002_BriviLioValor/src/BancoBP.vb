Imports System.Transactions
Public Class BancoBP
#Region "Constructors"
    ''' <summary>
    ''' Construction without a module is rejected at once, so every usable instance must come from
    ''' one of the other two constructors, which set the database and the user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BancoBP sem informar o módulo do Sistema")
    End Sub


    ''' <summary>
    ''' Builds a fresh BancoDeDados for the chosen module, always with an empty second argument. A
    ''' module value not listed in the Select Case leaves _BDados as Nothing. The user object is
    ''' only stored here and is read later by _acessoPermitido on every permission check.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Magis
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Magis, "")
            Case Comum.Enumerador.ModuloSistema.Zeus
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Zeus, "")
            Case Comum.Enumerador.ModuloSistema.Garbo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Garbo, "")
            Case Comum.Enumerador.ModuloSistema.Ifestus
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ifestus, "")
            Case Comum.Enumerador.ModuloSistema.ByteYon
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ByteYon, "")
            Case Comum.Enumerador.ModuloSistema.DocumetosFiscais
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DocumetosFiscais, "")
            Case Comum.Enumerador.ModuloSistema.ControleVeiculos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleVeiculos, "")
            Case Comum.Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSe, "")
            Case Comum.Enumerador.ModuloSistema.Agata
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Agata, "")
            Case Comum.Enumerador.ModuloSistema.Solon
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Solon, "")
            Case Comum.Enumerador.ModuloSistema.PontoEletronico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoEletronico, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Shares a BancoDeDados that the caller already holds, so the Friend _consultar and _obter
    ''' methods can run on a connection that another business object has opened. This instance never
    ''' opens it itself in those paths.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' This one database object is handed to every BancoBO created or saved through this class via
    ''' its constructor or DefinirBDados. Opening and closing it here therefore affects those
    ''' objects too.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Events"
    Public Event AndamentoBanco(ByVal DsAndamento As String)
#End Region

#Region "Métodos"

    ''' <summary>
    ''' 	Função para consultar Banco
    ''' </summary>
    ''' <param name="CdBanco">Código do Banco</param>
    Public Function Consultar(Optional ByVal CdBanco As Integer = 0, Optional NmBanco As String = "") As List(Of BancoBO)
        Dim BancoDAL As IBancoDAL = FabricaDeDados.FabricarBancoDAL
        Dim Resultado As Data.Common.DbDataReader = Nothing
        Dim BancoVO As BancoBO
        Dim BancoVOs As New List(Of BancoBO)
        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Resultado = BancoDAL._consultar(BDados, CdBanco, NmBanco)
            While Resultado.Read = True
                BancoVO = New BancoBO(BDados)
                With BancoVO
                    If Not Resultado("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = Resultado("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If Not Resultado("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Resultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Resultado("Nm_Banco") Is DBNull.Value Then
                        .NmBanco = Resultado("Nm_Banco")
                    Else
                        .NmBanco = String.Empty
                    End If
                    If Not Resultado("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Resultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                BancoVOs.Add(BancoVO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader in this Finally block, so every row must
            ' already have been read into BancoVOs by this point.
            BDados.FecharConexao()
            If Not Resultado Is Nothing Then Resultado.Close()
        End Try
        Return BancoVOs
    End Function


    ''' <summary>
    ''' Fetches a single bank by code under the "Consultar" right. For an Integer, comparing with
    ''' Nothing means comparing with 0, so a code of 0 is rejected before any connection is opened.
    ''' When the reader has no row, the method returns Nothing.
    ''' </summary>
    Public Function Obter(ByRef CdBanco As Integer) As BancoBO
        If CdBanco = Nothing Then
            Throw New Exception("Erro na consulta da Banco, não foi informado o código para pesquisa")
        End If
        Dim BancoDAL As IBancoDAL = FabricaDeDados.FabricarBancoDAL
        Dim Resultado As Data.Common.DbDataReader
        Dim BancoVO As BancoBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Resultado = BancoDAL._obter(BDados, CdBanco)
            ' Only the first row is read. Any further rows the DAL returns are ignored.
            If Resultado.Read = True Then
                BancoVO = New BancoBO(BDados)
                With BancoVO
                    If Not Resultado("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = Resultado("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If Not Resultado("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Resultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Resultado("Nm_Banco") Is DBNull.Value Then
                        .NmBanco = Resultado("Nm_Banco")
                    Else
                        .NmBanco = String.Empty
                    End If
                    If Not Resultado("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Resultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not Resultado Is Nothing Then Resultado.Close()
        End Try
        Return BancoVO
    End Function

    ''' <summary>
    ''' Works the same way as Consultar, but it neither opens nor closes BDados. The caller must
    ''' already have an open connection, such as one shared through the Friend constructor, and it
    ''' stays open afterwards. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdBanco As Integer = 0, Optional NmBanco As String = "") As List(Of BancoBO)
        Dim BancoDAL As IBancoDAL = FabricaDeDados.FabricarBancoDAL
        Dim Resultado As Data.Common.DbDataReader = Nothing
        Dim BancoVO As BancoBO
        Dim BancoVOs As New List(Of BancoBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Resultado = BancoDAL._consultar(BDados, CdBanco, NmBanco)
            While Resultado.Read = True
                BancoVO = New BancoBO(BDados)
                With BancoVO
                    If Not Resultado("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = Resultado("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If Not Resultado("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Resultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Resultado("Nm_Banco") Is DBNull.Value Then
                        .NmBanco = Resultado("Nm_Banco")
                    Else
                        .NmBanco = String.Empty
                    End If
                    If Not Resultado("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Resultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                BancoVOs.Add(BancoVO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not Resultado Is Nothing Then Resultado.Close()
        End Try
        Return BancoVOs
    End Function


    ''' <summary>
    ''' The in-transaction counterpart of Obter. It assumes BDados is already open and leaves it
    ''' open, and like Obter it rejects a code of 0 and returns Nothing when there is no row.
    ''' </summary>
    Friend Function _obter(ByRef CdBanco As Integer) As BancoBO
        If CdBanco = Nothing Then
            Throw New Exception("Erro na consulta da Banco, não foi informado o código para pesquisa")
        End If
        Dim BancoDAL As IBancoDAL = FabricaDeDados.FabricarBancoDAL
        Dim Resultado As Data.Common.DbDataReader
        Dim BancoVO As BancoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Resultado = BancoDAL._obter(BDados, CdBanco)
            If Resultado.Read = True Then
                BancoVO = New BancoBO(BDados)
                With BancoVO
                    If Not Resultado("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = Resultado("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If Not Resultado("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Resultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Resultado("Nm_Banco") Is DBNull.Value Then
                        .NmBanco = Resultado("Nm_Banco")
                    Else
                        .NmBanco = String.Empty
                    End If
                    If Not Resultado("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Resultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not Resultado Is Nothing Then Resultado.Close()
        End Try
        Return BancoVO
    End Function


    ''' <summary>
    ''' 	Função para alterar/Incluir Banco
    ''' </summary>
    Public Sub Salvar(ByRef BancoBO As List(Of BancoBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even if the caller is already in one. An
            ' exception before TS.Complete makes disposal roll back every save in the loop, so the
            ' list is never written only in part.
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Banco As BancoBO In BancoBO
                    If Banco.FoiAtualizado() Then
                        ' Each item is bound to this instance's database before saving, so all
                        ' writes go through the connection opened inside the scope.
                        Banco.DefinirBDados(BDados)
                        Banco._salvar()
                    End If
                Next
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The single-item form of Salvar. It uses the same permission check, new transaction and
    ''' rebinding, but it does not check FoiAtualizado, so _salvar runs even on an unchanged object.
    ''' </summary>
    Public Sub Salvar(ByRef BancoBO As BancoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                BancoBO.DefinirBDados(BDados)
                BancoBO._salvar()
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' 	Função para Instanciar um Banco
    ''' </summary>
    Public Function Novo() As BancoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New BancoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' 	Função que Insere um Banco
    ''' </summary>
    ''' <param name="Banco"> Banco a ser inserido</param>
    Public Function Incluir(ByRef Banco As BancoBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Banco.DefinirBDados(BDados)
            Return Banco._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' 	 Função que Altera um Banco
    ''' </summary>
    Public Sub Alterar(ByRef Banco As BancoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Banco.DefinirBDados(BDados)
            Banco._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' 	Função para Excluir Bancos
    ''' </summary>
    Public Sub Excluir(ByRef BancoBO As List(Of BancoBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Banco As BancoBO In BancoBO
                    Banco.DefinirBDados(BDados)
                    Banco._excluir()
                Next
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' 	Função para Excluir um Banco
    ''' </summary>
    Public Sub Excluir(ByRef BancoBO As BancoBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                BancoBO.DefinirBDados(BDados)
                BancoBO._excluir()
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Auxiliares"
    ''' <summary>
    ''' Loads the current user through Contexto._obterUsuario on each call, using BDados, so BDados
    ''' must be open. It then maps the operation name to one permission flag, and the right is
    ''' granted only when that flag equals the string "1". For example, "Excluir" with FlcBancosE =
    ''' "1" gives True, while "0" or any other value gives False, and the caller then throws
    ''' ErroGenericoException.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Resultado As Boolean = False
        Dim Usuario As UsuarioBO

        Usuario = Contexto._obterUsuario(usuarioVO, BDados)


        Select Case dsMetodo
            Case "Consultar" ' Seleção
                Resultado = Usuario.FlcBancosC = "1"
            Case "Incluir" ' Inserção
                Resultado = Usuario.FlCBancosI = "1"
            Case "Alterar" ' Alteração
                Resultado = Usuario.FlCBancosA = "1"
            Case "Excluir" ' Remoção
                Resultado = Usuario.FlcBancosE = "1"
            ' "Impremir" is granted without consulting any flag.
            Case "Impremir" ' Impremir
                Resultado = True
            ' Any other name, including a spelling or casing that differs from the literals above,
            ' raises an exception instead of returning False.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return Resultado
    End Function

#End Region

End Class
