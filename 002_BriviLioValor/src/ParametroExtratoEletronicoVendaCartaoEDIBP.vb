' Builds and persists the per-user parameter records for electronic card-sale statements by
' reading database rows through a DAL from FabricaDeDados and turning each row into a
' ParametroExtratoEletronicoVendaCartaoEDIBO. Each public method opens the BancoDeDados
' connection, runs _acessoPermitido, does its work and closes the connection in Finally. The
' Friend _consultar and _obter do the same reads without touching the connection, so the caller
' must already have it open. Writes are delegated to the BO itself after DefinirBDados hands it
' this instance's BancoDeDados. The batch Salvar and Excluir calls, and the single-item ones, run
' inside a new TransactionScope.
Imports BriviLio.Valor.Comum
Imports System.Transactions

''' <summary>
''' Business layer for these parameter records; the instance holds one BancoDeDados and one user,
''' and every read and write goes through them.
''' </summary>
Public Class ParametroExtratoEletronicoVendaCartaoEDIBP

    ''' <summary>
    ''' Set once by a constructor and shared by every method; it is also handed to each BO it
    ''' creates or saves, so they all work on the same connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario during each permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Throws at once, so an instance can only be built with a system module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroExtratoEletronicoVendaCartaoEDIBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Creates a BancoDeDados for the same module that was passed in, for each of the nine listed
    ''' modules, then stores the user.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.AutomacaoBancaria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AutomacaoBancaria)
            Case Comum.Enumerador.ModuloSistema.AutomacaoComercial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AutomacaoComercial)
            Case Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal)
            Case Comum.Enumerador.ModuloSistema.Servidor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servidor)
            Case Comum.Enumerador.ModuloSistema.PainelControle
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PainelControle)
            Case Comum.Enumerador.ModuloSistema.ContadorWEB
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContadorWEB)
            Case Comum.Enumerador.ModuloSistema.Mobile
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Mobile)
            Case Comum.Enumerador.ModuloSistema.Importador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Importador)
            Case Comum.Enumerador.ModuloSistema.ImportadorRMS
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ImportadorRMS)
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds instead of making a new one; this matches the
    ''' Friend _consultar and _obter, which expect the connection to be managed outside them.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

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

    Public Event AndamentoParametroExtratoEletronicoVendaCartaoEDI(ByVal DsAndamento As String)

    ''' <summary>
    ''' Opens the connection, checks the "Consultar" permission, and passes all three filters
    ''' unchanged to the DAL's _consultar; the defaults 0 and "" are sent to the DAL as they are.
    ''' Returns one BO per row read, or an empty list when the reader has no rows.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NmAdministradoraCartao As String = "", Optional ByVal NmBandeira As String = "") As List(Of ParametroExtratoEletronicoVendaCartaoEDIBO)
        Dim PDal As IParametroExtratoEletronicoVendaCartaoEDIDAL = FabricaDeDados.FabricarParametroExtratoEletronicoVendaCartaoEDIDAL
        Dim Leitor As Common.DbDataReader = Nothing

        Dim Retorno As New List(Of ParametroExtratoEletronicoVendaCartaoEDIBO)

        Try
            ' Opened before the permission check because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Leitor = PDal._consultar(BDados, CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira)

            ' Each row gets its own BO bound to BDados, filled column by column and then added to
            ' the list in reader order.
            Do While Leitor.Read
                Dim ParametroExtratoEletronicoVendaCartaoEDIBO As New ParametroExtratoEletronicoVendaCartaoEDIBO(BDados)
                With ParametroExtratoEletronicoVendaCartaoEDIBO
                    ' Every column is tested for DBNull before it is copied. Nulls become 0 for
                    ' codes and the checksum, Nothing for the date, False for the flag and
                    ' String.Empty for the names. For example, a row whose Nm_Bandeira is NULL
                    ' yields NmBandeira = "" rather than Nothing.
                    If Not Leitor("Cd_BandeiraCartao") Is DBNull.Value Then
                        .CdBandeiraCartao = Leitor("Cd_BandeiraCartao")
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If Not Leitor("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = Leitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Leitor("Dt_InicioUtilizacao") Is DBNull.Value Then
                        .DtInicioUtilizacao = Leitor("Dt_InicioUtilizacao")
                    Else
                        .DtInicioUtilizacao = Nothing
                    End If
                    If Not Leitor("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Leitor("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Leitor("Nm_AdministradoraCartao") Is DBNull.Value Then
                        .NmAdministradoraCartao = Leitor("Nm_AdministradoraCartao")
                    Else
                        .NmAdministradoraCartao = String.Empty
                    End If
                    If Not Leitor("Nm_Bandeira") Is DBNull.Value Then
                        .NmBandeira = Leitor("Nm_Bandeira")
                    Else
                        .NmBandeira = String.Empty
                    End If
                    If Not Leitor("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Leitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Retorno.Add(ParametroExtratoEletronicoVendaCartaoEDIBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection opened above is closed even when the
            ' permission check or the read throws.
            BDados.FecharConexao()
            If Not Leitor Is Nothing Then
                Leitor.Close()
            End If
        End Try
        Return Retorno
    End Function

    ''' <summary>
    ''' Reads at most one record: only the first row from the DAL's _obter is mapped, and Nothing is
    ''' returned when there is no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef NmAdministradoraCartao As String, ByRef NmBandeira As String) As ParametroExtratoEletronicoVendaCartaoEDIBO
        ' Rejects the call only when all three keys are blank. Since And evaluates every operand,
        ' the call is rejected only for (0, "", ""); (0, "", "X") or (5, "", "") go on to the
        ' query.
        If CdPessoaUsuaria = 0 And NmAdministradoraCartao = String.Empty And NmBandeira = String.Empty Then
            Throw New System.Exception("Erro na consulta da ParametroExtratoEletronicoVendaCartaoEDI, não foi informado o código para pesquisa")
        End If

        Dim PDal As IParametroExtratoEletronicoVendaCartaoEDIDAL = FabricaDeDados.FabricarParametroExtratoEletronicoVendaCartaoEDIDAL
        Dim Leitor As Common.DbDataReader
        Dim ParametroExtratoEletronicoVendaCartaoEDIBO As ParametroExtratoEletronicoVendaCartaoEDIBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The three keys are passed by reference straight to the DAL, with the same blank
            ' values the guard above allowed through.
            Leitor = PDal._obter(BDados, CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira)

            ' A single Read, so any further rows the DAL returns are ignored.
            If Leitor.Read() Then
                ParametroExtratoEletronicoVendaCartaoEDIBO = New ParametroExtratoEletronicoVendaCartaoEDIBO(BDados)
                With ParametroExtratoEletronicoVendaCartaoEDIBO
                    If Not Leitor("Cd_BandeiraCartao") Is DBNull.Value Then
                        .CdBandeiraCartao = Leitor("Cd_BandeiraCartao")
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If Not Leitor("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = Leitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Leitor("Dt_InicioUtilizacao") Is DBNull.Value Then
                        .DtInicioUtilizacao = Leitor("Dt_InicioUtilizacao")
                    Else
                        .DtInicioUtilizacao = Nothing
                    End If
                    If Not Leitor("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Leitor("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Leitor("Nm_AdministradoraCartao") Is DBNull.Value Then
                        .NmAdministradoraCartao = Leitor("Nm_AdministradoraCartao")
                    Else
                        .NmAdministradoraCartao = String.Empty
                    End If
                    If Not Leitor("Nm_Bandeira") Is DBNull.Value Then
                        .NmBandeira = Leitor("Nm_Bandeira")
                    Else
                        .NmBandeira = String.Empty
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
            BDados.FecharConexao()
            If Not Leitor Is Nothing Then
                Leitor.Close()
            End If
        End Try
        Return ParametroExtratoEletronicoVendaCartaoEDIBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados, so it can run on a
    ''' connection the caller already has open. Only the reader is closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NmAdministradoraCartao As String = "", Optional ByVal NmBandeira As String = "") As List(Of ParametroExtratoEletronicoVendaCartaoEDIBO)
        Dim PDal As IParametroExtratoEletronicoVendaCartaoEDIDAL = FabricaDeDados.FabricarParametroExtratoEletronicoVendaCartaoEDIDAL
        Dim Leitor As Common.DbDataReader = Nothing

        Dim Retorno As New List(Of ParametroExtratoEletronicoVendaCartaoEDIBO)

        Try

            ' The permission lookup uses BDados, so it also depends on the caller's open
            ' connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Leitor = PDal._consultar(BDados, CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira)

            Do While Leitor.Read
                Dim ParametroExtratoEletronicoVendaCartaoEDIBO As New ParametroExtratoEletronicoVendaCartaoEDIBO(BDados)
                With ParametroExtratoEletronicoVendaCartaoEDIBO
                    If Not Leitor("Cd_BandeiraCartao") Is DBNull.Value Then
                        .CdBandeiraCartao = Leitor("Cd_BandeiraCartao")
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If Not Leitor("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = Leitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Leitor("Dt_InicioUtilizacao") Is DBNull.Value Then
                        .DtInicioUtilizacao = Leitor("Dt_InicioUtilizacao")
                    Else
                        .DtInicioUtilizacao = Nothing
                    End If
                    If Not Leitor("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Leitor("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Leitor("Nm_AdministradoraCartao") Is DBNull.Value Then
                        .NmAdministradoraCartao = Leitor("Nm_AdministradoraCartao")
                    Else
                        .NmAdministradoraCartao = String.Empty
                    End If
                    If Not Leitor("Nm_Bandeira") Is DBNull.Value Then
                        .NmBandeira = Leitor("Nm_Bandeira")
                    Else
                        .NmBandeira = String.Empty
                    End If
                    If Not Leitor("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Leitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Retorno.Add(ParametroExtratoEletronicoVendaCartaoEDIBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If Not Leitor Is Nothing Then
                Leitor.Close()
            End If
        End Try
        Return Retorno
    End Function

    ''' <summary>
    ''' Single-record form of _obter for use inside the assembly. It uses the same all-blank guard
    ''' as Obter and, like _consultar, leaves the connection state to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef NmAdministradoraCartao As String, ByRef NmBandeira As String) As ParametroExtratoEletronicoVendaCartaoEDIBO
        If CdPessoaUsuaria = 0 And NmAdministradoraCartao = String.Empty And NmBandeira = String.Empty Then
            Throw New System.Exception("Erro na consulta da ParametroExtratoEletronicoVendaCartaoEDI, não foi informado o código para pesquisa")
        End If

        Dim PDal As IParametroExtratoEletronicoVendaCartaoEDIDAL = FabricaDeDados.FabricarParametroExtratoEletronicoVendaCartaoEDIDAL
        Dim Leitor As Common.DbDataReader
        Dim ParametroExtratoEletronicoVendaCartaoEDIBO As ParametroExtratoEletronicoVendaCartaoEDIBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Leitor = PDal._obter(BDados, CdPessoaUsuaria, NmAdministradoraCartao, NmBandeira)

            If Leitor.Read() Then
                ParametroExtratoEletronicoVendaCartaoEDIBO = New ParametroExtratoEletronicoVendaCartaoEDIBO(BDados)
                With ParametroExtratoEletronicoVendaCartaoEDIBO
                    If Not Leitor("Cd_BandeiraCartao") Is DBNull.Value Then
                        .CdBandeiraCartao = Leitor("Cd_BandeiraCartao")
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If Not Leitor("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = Leitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Leitor("Dt_InicioUtilizacao") Is DBNull.Value Then
                        .DtInicioUtilizacao = Leitor("Dt_InicioUtilizacao")
                    Else
                        .DtInicioUtilizacao = Nothing
                    End If
                    If Not Leitor("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Leitor("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Leitor("Nm_AdministradoraCartao") Is DBNull.Value Then
                        .NmAdministradoraCartao = Leitor("Nm_AdministradoraCartao")
                    Else
                        .NmAdministradoraCartao = String.Empty
                    End If
                    If Not Leitor("Nm_Bandeira") Is DBNull.Value Then
                        .NmBandeira = Leitor("Nm_Bandeira")
                    Else
                        .NmBandeira = String.Empty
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
        Return ParametroExtratoEletronicoVendaCartaoEDIBO
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True. Each one is bound to this BancoDeDados and
    ''' calls its own _salvar. An empty list, or a list with no updated items, completes the scope
    ''' without any writes.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroExtratoEletronicoVendaCartaoEDIBO As List(Of ParametroExtratoEletronicoVendaCartaoEDIBO))
        Try
            BDados.AbrirConexao()
            ' The permission is checked on its own connection, which is closed before the
            ' transaction starts.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' RequiresNew starts its own transaction even if the caller is already inside one.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope, where the new ambient transaction is active.
                BDados.AbrirConexao()
                For Each _ParametroExtratoEletronicoVendaCartaoEDI As ParametroExtratoEletronicoVendaCartaoEDIBO In ParametroExtratoEletronicoVendaCartaoEDIBO
                    If _ParametroExtratoEletronicoVendaCartaoEDI.FoiAtualizado Then
                        _ParametroExtratoEletronicoVendaCartaoEDI.DefinirBDados(BDados)
                        _ParametroExtratoEletronicoVendaCartaoEDI._salvar()
                    End If
                Next
                ' Reached only when every _salvar has returned. If one throws, the scope is
                ' disposed without Complete, so none of the batch's changes are committed.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item save. It follows the same sequence as the list form: permission check, close,
    ''' reopen inside a RequiresNew scope, then _salvar. It does not test FoiAtualizado, so the item
    ''' is saved whatever that flag holds.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroExtratoEletronicoVendaCartaoEDIBO As ParametroExtratoEletronicoVendaCartaoEDIBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroExtratoEletronicoVendaCartaoEDIBO.DefinirBDados(BDados)
                ParametroExtratoEletronicoVendaCartaoEDIBO._salvar()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission and returns an empty BO already bound to this BancoDeDados,
    ''' ready to be filled and passed to Incluir or Salvar. The Finally closes the connection after
    ''' the return value has been built.
    ''' </summary>
    Public Function Novo() As ParametroExtratoEletronicoVendaCartaoEDIBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ParametroExtratoEletronicoVendaCartaoEDIBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Int32 the BO's _incluir produces. This insert runs on the plain connection
    ''' with no TransactionScope, unlike Salvar and Excluir.
    ''' </summary>
    Public Function Incluir(ByRef ParametroExtratoEletronicoVendaCartaoEDI As ParametroExtratoEletronicoVendaCartaoEDIBO) As System.Int32
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ParametroExtratoEletronicoVendaCartaoEDI.DefinirBDados(BDados)
            Return ParametroExtratoEletronicoVendaCartaoEDI._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record through the BO's _alterar on the open connection, with no
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroExtratoEletronicoVendaCartaoEDI As ParametroExtratoEletronicoVendaCartaoEDIBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ParametroExtratoEletronicoVendaCartaoEDI.DefinirBDados(BDados)
            ParametroExtratoEletronicoVendaCartaoEDI._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction. If any _excluir throws, Complete is skipped and the scope is disposed without
    ''' committing the deletes.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroExtratoEletronicoVendaCartaoEDIBO As List(Of ParametroExtratoEletronicoVendaCartaoEDIBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _ParametroExtratoEletronicoVendaCartaoEDI As ParametroExtratoEletronicoVendaCartaoEDIBO In ParametroExtratoEletronicoVendaCartaoEDIBO
                    _ParametroExtratoEletronicoVendaCartaoEDI.DefinirBDados(BDados)
                    _ParametroExtratoEletronicoVendaCartaoEDI._excluir()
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
    ''' Single-item delete. It uses the same permission check, close and reopen inside a RequiresNew
    ''' scope as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroExtratoEletronicoVendaCartaoEDIBO As ParametroExtratoEletronicoVendaCartaoEDIBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroExtratoEletronicoVendaCartaoEDIBO.DefinirBDados(BDados)
                ParametroExtratoEletronicoVendaCartaoEDIBO._excluir()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission. Each of the five names listed gets True, and any
    ''' other name throws ErroGenericoException instead of returning False. The callers pass
    ''' "Consultar", "Incluir", "Alterar" and "Excluir".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Resolved through BDados, which is why each public method opens the connection before
        ' calling this check.
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Dim AcessoPermitido As Boolean = False
        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Imprimir"
                AcessoPermitido = True
            ' A misspelled operation name passed by a caller ends up here and is reported as a
            ' missing module permission.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return AcessoPermitido
    End Function

End Class
