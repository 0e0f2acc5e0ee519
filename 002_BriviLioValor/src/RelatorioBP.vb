' Implements the business rules for report records. A data-access object from FabricaDeDados runs
' each read, and every returned row becomes a RelatorioBO bound to this instance's BancoDeDados.
' The public methods open the connection themselves, run a permission check through it and close
' it in a Finally block, while the Friend _consultar and _obter expect a connection that whoever
' supplied the BancoDeDados has already opened. Multi-step writes (Salvar and Excluir) close the
' connection after the permission check and reopen it inside a TransactionScope created with
' RequiresNew. Incluir and Alterar call the object's own method directly on the connection opened
' for the check, after DefinirBDados hands it this instance's database object.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports System.Data.Common

''' <summary>
''' Holds one BancoDeDados and one UsuarioVO for its whole lifetime, and every method below reads or
''' writes through that pair, so one instance serves a single module database and a single user.
''' </summary>
Public Class RelatorioBP

    ''' <summary>
    ''' Contrutor da Classe de Regra do Relatorio
    ''' </summary>
    Public Sub New()
        ' The parameterless constructor always throws ContrutorBPSemModuloException, so an
        ' instance can only be built from a module value and a user, or from an existing
        ' BancoDeDados through the Friend constructor.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RelatorioBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Contrutor da Classe de Regra do Relatorio
    ''' </summary>
    ''' <param name="NoModuloSistema">Módulo do Sistema</param>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Each listed module gets its own BancoDeDados, built with that same module value and an
        ' empty second argument. A module value not listed here matches no Case, so _BDados stays
        ' Nothing and the BDados property returns Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Portal : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Portal, "")
            Case Enumerador.ModuloSistema.RecursosHumano : _BDados = New BancoDeDados(Enumerador.ModuloSistema.RecursosHumano, "")
            Case Enumerador.ModuloSistema.Controladoria : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Controladoria, "")
            Case Enumerador.ModuloSistema.GestãoComercial : _BDados = New BancoDeDados(Enumerador.ModuloSistema.GestãoComercial, "")
            Case Enumerador.ModuloSistema.PatrimônioPessoal : _BDados = New BancoDeDados(Enumerador.ModuloSistema.PatrimônioPessoal, "")
            Case Enumerador.ModuloSistema.DocumentoFiscal : _BDados = New BancoDeDados(Enumerador.ModuloSistema.DocumentoFiscal, "")
            Case Enumerador.ModuloSistema.Boleto : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Boleto, "")
            Case Enumerador.ModuloSistema.Contrato : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contrato, "")
            Case Enumerador.ModuloSistema.SSP : _BDados = New BancoDeDados(Enumerador.ModuloSistema.SSP, "")
            Case Enumerador.ModuloSistema.NotaFiscal : _BDados = New BancoDeDados(Enumerador.ModuloSistema.NotaFiscal, "")
            Case Enumerador.ModuloSistema.Indicadores : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Indicadores, "")
        End Select

        ' The user is kept for _acessoPermitido, which passes it to Contexto._obterUsuario on
        ' every permission check.
        _usuarioVO = UsuarioVO

    End Sub


    ''' <summary>
    ''' Reuses a BancoDeDados supplied by code in the same assembly, so this object and the supplier
    ''' share one connection object. The Friend _consultar and _obter rely on that shared connection
    ''' already being open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shared by every method here and handed to each RelatorioBO that is created, read or saved,
    ''' so all of them work through the same connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Exposes the shared database object read-only, so code in this assembly can open its
    ''' connection before calling _consultar or _obter.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Set once by a constructor and read by _acessoPermitido for every operation.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Consulta de Relatorio
    ''' </summary>    
    ''' <returns> List(Of RelatorioBO) </returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdRelatorio As Integer = 0, Optional ByVal CdUsuario As Integer = 0, Optional ByVal DsAgrupamento As String = "", Optional ByVal DsAplicacao As String = "", Optional ByVal DsRelatorio As String = "", Optional ByVal IcAtivo As Integer = -1, Optional ByVal NmArquivoRelatorio As String = "", Optional ByVal DsLocalRelatorio As String = "", Optional ByVal IcUtilizadoSistema01 As Boolean = False, Optional ByVal IcUtilizadoSistema05 As Boolean = False) As List(Of RelatorioBO)
        ' A new data-access object is obtained from FabricaDeDados on each call; it returns the
        ' DbDataReader that this method drains and then closes.
        Dim oDaRelatorio As IRelatorioDAL = FabricaDeDados.FabricarRelatorioDAL
        ' Starts as Nothing so the Finally block can tell whether a reader was ever obtained, for
        ' example when the permission check throws before the query runs.
        Dim drRelatorio As DbDataReader = Nothing
        Dim lstRetorno As New List(Of RelatorioBO)
        Try
            ' The connection opens before the permission check because _acessoPermitido reads the
            ' current user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Every filter argument is passed to the data layer unchanged, including the defaults:
            ' 0 for codes, empty strings for text, -1 for IcAtivo and False for the two flags. How
            ' each value narrows the query is decided there.
            drRelatorio = oDaRelatorio._consultar(BDados, CdPessoaUsuaria, CdRelatorio, CdUsuario, DsAgrupamento, DsAplicacao, DsRelatorio, IcAtivo, NmArquivoRelatorio, DsLocalRelatorio, IcUtilizadoSistema01, IcUtilizadoSistema05)
            ' Builds one RelatorioBO per row. When the query returns no rows the loop never runs
            ' and an empty list, not Nothing, is returned.
            While (drRelatorio.Read())
                ' Each object is constructed with this instance's BancoDeDados, so later calls on
                ' it work against the same database object.
                Dim RelatorioBO As New RelatorioBO(BDados)
                With RelatorioBO
                    ' Columns are read by name, so the data layer's result set must contain every
                    ' column listed here or the lookup throws. A DBNull becomes 0 for codes and
                    ' numbers, String.Empty for text and False for flags; any other value is
                    ' converted implicitly to the property's type, so an unconvertible value
                    ' raises an InvalidCastException.
                    If Not drRelatorio("Cd_FiltroRelatorio") Is DBNull.Value Then : .CdFiltroRelatorio = drRelatorio("Cd_FiltroRelatorio") : Else : .CdFiltroRelatorio = 0 : End If
                    If Not drRelatorio("Cd_PessoaUsuaria") Is DBNull.Value Then : .CdPessoaUsuaria = drRelatorio("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = 0 : End If
                    If Not drRelatorio("Cd_Relatorio") Is DBNull.Value Then : .CdRelatorio = drRelatorio("Cd_Relatorio") : Else : .CdRelatorio = 0 : End If
                    If Not drRelatorio("Ds_Agrupamento") Is DBNull.Value Then : .DsAgrupamento = drRelatorio("Ds_Agrupamento") : Else : .DsAgrupamento = String.Empty : End If
                    If Not drRelatorio("Ds_Aplicacao") Is DBNull.Value Then : .DsAplicacao = drRelatorio("Ds_Aplicacao") : Else : .DsAplicacao = String.Empty : End If
                    If Not drRelatorio("Ds_Relatorio") Is DBNull.Value Then : .DsRelatorio = drRelatorio("Ds_Relatorio") : Else : .DsRelatorio = String.Empty : End If
                    ' Ic_Ativo is read into a Boolean property, while the IcAtivo filter argument
                    ' of this method is an Integer with a default of -1.
                    If Not drRelatorio("Ic_Ativo") Is DBNull.Value Then : .IcAtivo = drRelatorio("Ic_Ativo") : Else : .IcAtivo = False : End If
                    If Not drRelatorio("Ic_Sincronizado") Is DBNull.Value Then : .IcSincronizado = drRelatorio("Ic_Sincronizado") : Else : .IcSincronizado = False : End If
                    If Not drRelatorio("Ic_AlertarSobreFechamentoDiarioAtrasado") Is DBNull.Value Then : .IcAlertarSobreFechamentoDiarioAtrasado = drRelatorio("Ic_AlertarSobreFechamentoDiarioAtrasado") : Else : .IcAlertarSobreFechamentoDiarioAtrasado = False : End If
                    If Not drRelatorio("Nm_ArquivoRelatorio") Is DBNull.Value Then : .NmArquivoRelatorio = drRelatorio("Nm_ArquivoRelatorio") : Else : .NmArquivoRelatorio = String.Empty : End If
                    If Not drRelatorio("Ds_LocalRelatorio") Is DBNull.Value Then : .DsLocalRelatorio = drRelatorio("Ds_LocalRelatorio") : Else : .DsLocalRelatorio = String.Empty : End If
                    If Not drRelatorio("No_ExecutarAntesChamadaRelatorio") Is DBNull.Value Then : .NoExecutarAntesChamadaRelatorio = drRelatorio("No_ExecutarAntesChamadaRelatorio") : Else : .NoExecutarAntesChamadaRelatorio = 0 : End If
                    If Not drRelatorio("Ds_FiltroRelatorio") Is DBNull.Value Then : .DsFiltroRelatorio = drRelatorio("Ds_FiltroRelatorio") : Else : .DsFiltroRelatorio = String.Empty : End If
                    If Not drRelatorio("Ic_IncluirOuExcluirRelatorioDoFavorito") Is DBNull.Value Then : .IcIncluirOuExcluirRelatorioDoFavorito = drRelatorio("Ic_IncluirOuExcluirRelatorioDoFavorito") : Else : .IcIncluirOuExcluirRelatorioDoFavorito = False : End If
                    If Not drRelatorio("Ds_CamposFiltrosDesabilitar") Is DBNull.Value Then : .DsCamposFiltrosDesabilitar = drRelatorio("Ds_CamposFiltrosDesabilitar") : Else : .DsCamposFiltrosDesabilitar = String.Empty : End If
                    If Not drRelatorio("Ic_UtilizadoSistema01") Is DBNull.Value Then : .IcUtilizadoSistema01 = drRelatorio("Ic_UtilizadoSistema01") : Else : .IcUtilizadoSistema01 = False : End If
                    If Not drRelatorio("Ic_UtilizadoSistema05") Is DBNull.Value Then : .IcUtilizadoSistema05 = drRelatorio("Ic_UtilizadoSistema05") : Else : .IcUtilizadoSistema05 = False : End If
                    If Not drRelatorio("Ic_ExigirSincronizacao") Is DBNull.Value Then : .IcExigirSincronizacao = drRelatorio("Ic_ExigirSincronizacao") : Else : .IcExigirSincronizacao = False : End If
                    If Not drRelatorio("Ds_CamposFiltrosObrigatorio") Is DBNull.Value Then : .DsCamposFiltrosObrigatorio = drRelatorio("Ds_CamposFiltrosObrigatorio") : Else : .DsCamposFiltrosObrigatorio = String.Empty : End If
                    If Not drRelatorio("Ds_CampoFiltroNaoAtribuirParametro") Is DBNull.Value Then : .DsCampoFiltroNaoAtribuirParametro = drRelatorio("Ds_CampoFiltroNaoAtribuirParametro") : Else : .DsCampoFiltroNaoAtribuirParametro = String.Empty : End If
                    If Not drRelatorio("No_CheckSum") Is DBNull.Value Then : .NoCheckSum = drRelatorio("No_CheckSum") : Else : .NoCheckSum = 0 : End If
                End With
                ' Objects are appended in reader order, so the list keeps whatever ordering the
                ' query produced.
                lstRetorno.Add(RelatorioBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, so the connection and the reader are closed
            ' even when the permission check, the query or a column conversion throws.
            BDados.FecharConexao()
            If drRelatorio IsNot Nothing Then drRelatorio.Close()
        End Try
        Return lstRetorno
    End Function

    ''' <summary>
    ''' Retorna o Relatorio desejado para alteração
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Cd_PessoaUsuaria</param>
    ''' <param name="CdRelatorio">Cd_Relatorio</param>
    ''' <returns>RelatorioBO</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer) As RelatorioBO
        ' Uses And, so only the pair (0, 0) is rejected. For example, (0, 15) or (7, 0) passes the
        ' check, and the zero is sent to the data layer as given.
        If CdPessoaUsuaria = 0 And
      CdRelatorio = 0 Then
            Throw New Exception("Erro na consulta da Relatorio, não foi informado o código para pesquisa")
        End If

        Dim oDaRelatorio As IRelatorioDAL = FabricaDeDados.FabricarRelatorioDAL
        Dim drRelatorio As DbDataReader
        Dim lstRetorno As RelatorioBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The two codes go to the data layer's _obter, which returns the reader this method
            ' consumes.
            drRelatorio = oDaRelatorio._obter(BDados, CdPessoaUsuaria, CdRelatorio)
            ' Only the first row is read. If the query returns none, lstRetorno stays Nothing and
            ' Nothing is returned; any further rows are ignored.
            If drRelatorio.Read Then
                Dim RelatorioBO As New RelatorioBO(BDados)
                With RelatorioBO
                    ' Applies the same null-to-default mapping as Consultar to the single row, so
                    ' both methods produce identical objects for the same record.
                    If Not drRelatorio("Cd_FiltroRelatorio") Is DBNull.Value Then : .CdFiltroRelatorio = drRelatorio("Cd_FiltroRelatorio") : Else : .CdFiltroRelatorio = 0 : End If
                    If Not drRelatorio("Cd_PessoaUsuaria") Is DBNull.Value Then : .CdPessoaUsuaria = drRelatorio("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = 0 : End If
                    If Not drRelatorio("Cd_Relatorio") Is DBNull.Value Then : .CdRelatorio = drRelatorio("Cd_Relatorio") : Else : .CdRelatorio = 0 : End If
                    If Not drRelatorio("Ds_Agrupamento") Is DBNull.Value Then : .DsAgrupamento = drRelatorio("Ds_Agrupamento") : Else : .DsAgrupamento = String.Empty : End If
                    If Not drRelatorio("Ds_Aplicacao") Is DBNull.Value Then : .DsAplicacao = drRelatorio("Ds_Aplicacao") : Else : .DsAplicacao = String.Empty : End If
                    If Not drRelatorio("Ds_Relatorio") Is DBNull.Value Then : .DsRelatorio = drRelatorio("Ds_Relatorio") : Else : .DsRelatorio = String.Empty : End If
                    If Not drRelatorio("Ic_Ativo") Is DBNull.Value Then : .IcAtivo = drRelatorio("Ic_Ativo") : Else : .IcAtivo = False : End If
                    If Not drRelatorio("Ic_Sincronizado") Is DBNull.Value Then : .IcSincronizado = drRelatorio("Ic_Sincronizado") : Else : .IcSincronizado = False : End If
                    If Not drRelatorio("Ic_AlertarSobreFechamentoDiarioAtrasado") Is DBNull.Value Then : .IcAlertarSobreFechamentoDiarioAtrasado = drRelatorio("Ic_AlertarSobreFechamentoDiarioAtrasado") : Else : .IcAlertarSobreFechamentoDiarioAtrasado = False : End If
                    If Not drRelatorio("Nm_ArquivoRelatorio") Is DBNull.Value Then : .NmArquivoRelatorio = drRelatorio("Nm_ArquivoRelatorio") : Else : .NmArquivoRelatorio = String.Empty : End If
                    If Not drRelatorio("Ds_LocalRelatorio") Is DBNull.Value Then : .DsLocalRelatorio = drRelatorio("Ds_LocalRelatorio") : Else : .DsLocalRelatorio = String.Empty : End If
                    If Not drRelatorio("No_ExecutarAntesChamadaRelatorio") Is DBNull.Value Then : .NoExecutarAntesChamadaRelatorio = drRelatorio("No_ExecutarAntesChamadaRelatorio") : Else : .NoExecutarAntesChamadaRelatorio = 0 : End If
                    If Not drRelatorio("Ds_FiltroRelatorio") Is DBNull.Value Then : .DsFiltroRelatorio = drRelatorio("Ds_FiltroRelatorio") : Else : .DsFiltroRelatorio = String.Empty : End If
                    If Not drRelatorio("Ic_IncluirOuExcluirRelatorioDoFavorito") Is DBNull.Value Then : .IcIncluirOuExcluirRelatorioDoFavorito = drRelatorio("Ic_IncluirOuExcluirRelatorioDoFavorito") : Else : .IcIncluirOuExcluirRelatorioDoFavorito = False : End If
                    If Not drRelatorio("Ds_CamposFiltrosDesabilitar") Is DBNull.Value Then : .DsCamposFiltrosDesabilitar = drRelatorio("Ds_CamposFiltrosDesabilitar") : Else : .DsCamposFiltrosDesabilitar = String.Empty : End If
                    If Not drRelatorio("Ic_UtilizadoSistema01") Is DBNull.Value Then : .IcUtilizadoSistema01 = drRelatorio("Ic_UtilizadoSistema01") : Else : .IcUtilizadoSistema01 = False : End If
                    If Not drRelatorio("Ic_UtilizadoSistema05") Is DBNull.Value Then : .IcUtilizadoSistema05 = drRelatorio("Ic_UtilizadoSistema05") : Else : .IcUtilizadoSistema05 = False : End If
                    If Not drRelatorio("Ic_ExigirSincronizacao") Is DBNull.Value Then : .IcExigirSincronizacao = drRelatorio("Ic_ExigirSincronizacao") : Else : .IcExigirSincronizacao = False : End If
                    If Not drRelatorio("Ds_CamposFiltrosObrigatorio") Is DBNull.Value Then : .DsCamposFiltrosObrigatorio = drRelatorio("Ds_CamposFiltrosObrigatorio") : Else : .DsCamposFiltrosObrigatorio = String.Empty : End If
                    If Not drRelatorio("Ds_CampoFiltroNaoAtribuirParametro") Is DBNull.Value Then : .DsCampoFiltroNaoAtribuirParametro = drRelatorio("Ds_CampoFiltroNaoAtribuirParametro") : Else : .DsCampoFiltroNaoAtribuirParametro = String.Empty : End If
                    If Not drRelatorio("No_CheckSum") Is DBNull.Value Then : .NoCheckSum = drRelatorio("No_CheckSum") : Else : .NoCheckSum = 0 : End If
                End With
                lstRetorno = RelatorioBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection and the reader whether a row was found, none was found or an
            ' exception was raised.
            BDados.FecharConexao()
            If drRelatorio IsNot Nothing Then drRelatorio.Close()
        End Try

        Return lstRetorno
    End Function

    ''' <summary>
    ''' Consulta de Relatorio
    ''' </summary>    
    ''' <returns> List(Of RelatorioBO) </returns>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdRelatorio As Integer = 0, Optional ByVal CdUsuario As Integer = 0, Optional ByVal DsAgrupamento As String = "", Optional ByVal DsAplicacao As String = "", Optional ByVal DsRelatorio As String = "", Optional ByVal IcAtivo As Integer = -1, Optional ByVal NmArquivoRelatorio As String = "", Optional ByVal DsLocalRelatorio As String = "", Optional ByVal IcUtilizadoSistema01 As Boolean = False, Optional ByVal IcUtilizadoSistema05 As Boolean = False) As List(Of RelatorioBO)
        ' Performs the same query and mapping as Consultar but never opens or closes the
        ' connection. The caller must have BDados open, because both the permission check and the
        ' query use it.
        Dim oDaRelatorio As IRelatorioDAL = FabricaDeDados.FabricarRelatorioDAL
        Dim drRelatorio As DbDataReader = Nothing
        Dim lstRetorno As New List(Of RelatorioBO)
        Try
            ' The permission check still runs here and reads the user through BDados, which is one
            ' more reason the connection must already be open.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drRelatorio = oDaRelatorio._consultar(BDados, CdPessoaUsuaria, CdRelatorio, CdUsuario, DsAgrupamento, DsAplicacao, DsRelatorio, IcAtivo, NmArquivoRelatorio, DsLocalRelatorio, IcUtilizadoSistema01, IcUtilizadoSistema05)
            While (drRelatorio.Read())
                Dim RelatorioBO As New RelatorioBO(BDados)
                With RelatorioBO
                    ' Column names and null defaults match Consultar line for line, so a column
                    ' added to one mapping has to be added to all four mappings in this class.
                    If Not drRelatorio("Cd_FiltroRelatorio") Is DBNull.Value Then : .CdFiltroRelatorio = drRelatorio("Cd_FiltroRelatorio") : Else : .CdFiltroRelatorio = 0 : End If
                    If Not drRelatorio("Cd_PessoaUsuaria") Is DBNull.Value Then : .CdPessoaUsuaria = drRelatorio("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = 0 : End If
                    If Not drRelatorio("Cd_Relatorio") Is DBNull.Value Then : .CdRelatorio = drRelatorio("Cd_Relatorio") : Else : .CdRelatorio = 0 : End If
                    If Not drRelatorio("Ds_Agrupamento") Is DBNull.Value Then : .DsAgrupamento = drRelatorio("Ds_Agrupamento") : Else : .DsAgrupamento = String.Empty : End If
                    If Not drRelatorio("Ds_Aplicacao") Is DBNull.Value Then : .DsAplicacao = drRelatorio("Ds_Aplicacao") : Else : .DsAplicacao = String.Empty : End If
                    If Not drRelatorio("Ds_Relatorio") Is DBNull.Value Then : .DsRelatorio = drRelatorio("Ds_Relatorio") : Else : .DsRelatorio = String.Empty : End If
                    If Not drRelatorio("Ic_Ativo") Is DBNull.Value Then : .IcAtivo = drRelatorio("Ic_Ativo") : Else : .IcAtivo = False : End If
                    If Not drRelatorio("Ic_Sincronizado") Is DBNull.Value Then : .IcSincronizado = drRelatorio("Ic_Sincronizado") : Else : .IcSincronizado = False : End If
                    If Not drRelatorio("Ic_AlertarSobreFechamentoDiarioAtrasado") Is DBNull.Value Then : .IcAlertarSobreFechamentoDiarioAtrasado = drRelatorio("Ic_AlertarSobreFechamentoDiarioAtrasado") : Else : .IcAlertarSobreFechamentoDiarioAtrasado = False : End If
                    If Not drRelatorio("Nm_ArquivoRelatorio") Is DBNull.Value Then : .NmArquivoRelatorio = drRelatorio("Nm_ArquivoRelatorio") : Else : .NmArquivoRelatorio = String.Empty : End If
                    If Not drRelatorio("Ds_LocalRelatorio") Is DBNull.Value Then : .DsLocalRelatorio = drRelatorio("Ds_LocalRelatorio") : Else : .DsLocalRelatorio = String.Empty : End If
                    If Not drRelatorio("No_ExecutarAntesChamadaRelatorio") Is DBNull.Value Then : .NoExecutarAntesChamadaRelatorio = drRelatorio("No_ExecutarAntesChamadaRelatorio") : Else : .NoExecutarAntesChamadaRelatorio = 0 : End If
                    If Not drRelatorio("Ds_FiltroRelatorio") Is DBNull.Value Then : .DsFiltroRelatorio = drRelatorio("Ds_FiltroRelatorio") : Else : .DsFiltroRelatorio = String.Empty : End If
                    If Not drRelatorio("Ic_IncluirOuExcluirRelatorioDoFavorito") Is DBNull.Value Then : .IcIncluirOuExcluirRelatorioDoFavorito = drRelatorio("Ic_IncluirOuExcluirRelatorioDoFavorito") : Else : .IcIncluirOuExcluirRelatorioDoFavorito = False : End If
                    If Not drRelatorio("Ds_CamposFiltrosDesabilitar") Is DBNull.Value Then : .DsCamposFiltrosDesabilitar = drRelatorio("Ds_CamposFiltrosDesabilitar") : Else : .DsCamposFiltrosDesabilitar = String.Empty : End If
                    If Not drRelatorio("Ic_UtilizadoSistema01") Is DBNull.Value Then : .IcUtilizadoSistema01 = drRelatorio("Ic_UtilizadoSistema01") : Else : .IcUtilizadoSistema01 = False : End If
                    If Not drRelatorio("Ic_UtilizadoSistema05") Is DBNull.Value Then : .IcUtilizadoSistema05 = drRelatorio("Ic_UtilizadoSistema05") : Else : .IcUtilizadoSistema05 = False : End If
                    If Not drRelatorio("Ic_ExigirSincronizacao") Is DBNull.Value Then : .IcExigirSincronizacao = drRelatorio("Ic_ExigirSincronizacao") : Else : .IcExigirSincronizacao = False : End If
                    If Not drRelatorio("Ds_CamposFiltrosObrigatorio") Is DBNull.Value Then : .DsCamposFiltrosObrigatorio = drRelatorio("Ds_CamposFiltrosObrigatorio") : Else : .DsCamposFiltrosObrigatorio = String.Empty : End If
                    If Not drRelatorio("Ds_CampoFiltroNaoAtribuirParametro") Is DBNull.Value Then : .DsCampoFiltroNaoAtribuirParametro = drRelatorio("Ds_CampoFiltroNaoAtribuirParametro") : Else : .DsCampoFiltroNaoAtribuirParametro = String.Empty : End If
                    If Not drRelatorio("No_CheckSum") Is DBNull.Value Then : .NoCheckSum = drRelatorio("No_CheckSum") : Else : .NoCheckSum = 0 : End If
                End With
                lstRetorno.Add(RelatorioBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection stays in whatever state the caller left
            ' it, so the caller can run more work on it afterwards.
            If drRelatorio IsNot Nothing Then drRelatorio.Close()
        End Try
        Return lstRetorno
    End Function

    ''' <summary>
    ''' Retorna o Relatorio desejado para alteração
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Cd_PessoaUsuaria</param>
    ''' <param name="CdRelatorio">Cd_Relatorio</param>
    ''' <returns>RelatorioBO</returns>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer) As RelatorioBO
        ' Rejects only the pair (0, 0), as Obter does. Like _consultar, it uses the caller's open
        ' connection without opening or closing it.
        If CdPessoaUsuaria = 0 And
      CdRelatorio = 0 Then
            Throw New Exception("Erro na consulta da Relatorio, não foi informado o código para pesquisa")
        End If

        Dim oDaRelatorio As IRelatorioDAL = FabricaDeDados.FabricarRelatorioDAL
        Dim drRelatorio As DbDataReader
        Dim lstRetorno As RelatorioBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drRelatorio = oDaRelatorio._obter(BDados, CdPessoaUsuaria, CdRelatorio)
            ' Produces at most one RelatorioBO; no row gives Nothing.
            If drRelatorio.Read Then
                Dim RelatorioBO As New RelatorioBO(BDados)
                With RelatorioBO
                    If Not drRelatorio("Cd_FiltroRelatorio") Is DBNull.Value Then : .CdFiltroRelatorio = drRelatorio("Cd_FiltroRelatorio") : Else : .CdFiltroRelatorio = 0 : End If
                    If Not drRelatorio("Cd_PessoaUsuaria") Is DBNull.Value Then : .CdPessoaUsuaria = drRelatorio("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = 0 : End If
                    If Not drRelatorio("Cd_Relatorio") Is DBNull.Value Then : .CdRelatorio = drRelatorio("Cd_Relatorio") : Else : .CdRelatorio = 0 : End If
                    If Not drRelatorio("Ds_Agrupamento") Is DBNull.Value Then : .DsAgrupamento = drRelatorio("Ds_Agrupamento") : Else : .DsAgrupamento = String.Empty : End If
                    If Not drRelatorio("Ds_Aplicacao") Is DBNull.Value Then : .DsAplicacao = drRelatorio("Ds_Aplicacao") : Else : .DsAplicacao = String.Empty : End If
                    If Not drRelatorio("Ds_Relatorio") Is DBNull.Value Then : .DsRelatorio = drRelatorio("Ds_Relatorio") : Else : .DsRelatorio = String.Empty : End If
                    If Not drRelatorio("Ic_Ativo") Is DBNull.Value Then : .IcAtivo = drRelatorio("Ic_Ativo") : Else : .IcAtivo = False : End If
                    If Not drRelatorio("Ic_Sincronizado") Is DBNull.Value Then : .IcSincronizado = drRelatorio("Ic_Sincronizado") : Else : .IcSincronizado = False : End If
                    If Not drRelatorio("Ic_AlertarSobreFechamentoDiarioAtrasado") Is DBNull.Value Then : .IcAlertarSobreFechamentoDiarioAtrasado = drRelatorio("Ic_AlertarSobreFechamentoDiarioAtrasado") : Else : .IcAlertarSobreFechamentoDiarioAtrasado = False : End If
                    If Not drRelatorio("Nm_ArquivoRelatorio") Is DBNull.Value Then : .NmArquivoRelatorio = drRelatorio("Nm_ArquivoRelatorio") : Else : .NmArquivoRelatorio = String.Empty : End If
                    If Not drRelatorio("Ds_LocalRelatorio") Is DBNull.Value Then : .DsLocalRelatorio = drRelatorio("Ds_LocalRelatorio") : Else : .DsLocalRelatorio = String.Empty : End If
                    If Not drRelatorio("No_ExecutarAntesChamadaRelatorio") Is DBNull.Value Then : .NoExecutarAntesChamadaRelatorio = drRelatorio("No_ExecutarAntesChamadaRelatorio") : Else : .NoExecutarAntesChamadaRelatorio = 0 : End If
                    If Not drRelatorio("Ds_FiltroRelatorio") Is DBNull.Value Then : .DsFiltroRelatorio = drRelatorio("Ds_FiltroRelatorio") : Else : .DsFiltroRelatorio = String.Empty : End If
                    If Not drRelatorio("Ic_IncluirOuExcluirRelatorioDoFavorito") Is DBNull.Value Then : .IcIncluirOuExcluirRelatorioDoFavorito = drRelatorio("Ic_IncluirOuExcluirRelatorioDoFavorito") : Else : .IcIncluirOuExcluirRelatorioDoFavorito = False : End If
                    If Not drRelatorio("Ds_CamposFiltrosDesabilitar") Is DBNull.Value Then : .DsCamposFiltrosDesabilitar = drRelatorio("Ds_CamposFiltrosDesabilitar") : Else : .DsCamposFiltrosDesabilitar = String.Empty : End If
                    If Not drRelatorio("Ic_UtilizadoSistema01") Is DBNull.Value Then : .IcUtilizadoSistema01 = drRelatorio("Ic_UtilizadoSistema01") : Else : .IcUtilizadoSistema01 = False : End If
                    If Not drRelatorio("Ic_UtilizadoSistema05") Is DBNull.Value Then : .IcUtilizadoSistema05 = drRelatorio("Ic_UtilizadoSistema05") : Else : .IcUtilizadoSistema05 = False : End If
                    If Not drRelatorio("Ic_ExigirSincronizacao") Is DBNull.Value Then : .IcExigirSincronizacao = drRelatorio("Ic_ExigirSincronizacao") : Else : .IcExigirSincronizacao = False : End If
                    If Not drRelatorio("Ds_CamposFiltrosObrigatorio") Is DBNull.Value Then : .DsCamposFiltrosObrigatorio = drRelatorio("Ds_CamposFiltrosObrigatorio") : Else : .DsCamposFiltrosObrigatorio = String.Empty : End If
                    If Not drRelatorio("Ds_CampoFiltroNaoAtribuirParametro") Is DBNull.Value Then : .DsCampoFiltroNaoAtribuirParametro = drRelatorio("Ds_CampoFiltroNaoAtribuirParametro") : Else : .DsCampoFiltroNaoAtribuirParametro = String.Empty : End If
                    If Not drRelatorio("No_CheckSum") Is DBNull.Value Then : .NoCheckSum = drRelatorio("No_CheckSum") : Else : .NoCheckSum = 0 : End If
                End With
                lstRetorno = RelatorioBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader only, leaving the caller's connection open.
            If drRelatorio IsNot Nothing Then drRelatorio.Close()
        End Try

        Return lstRetorno
    End Function

    ''' <summary>
    ''' Grava a lista de Relatorio
    ''' </summary>
    ''' <param name="RelatorioBO">Lista de Relatorio</param>
    Public Sub Salvar(ByRef RelatorioBO As List(Of RelatorioBO))
        ' Checks the Alterar permission on a short-lived connection, then closes it so the save
        ' runs on a connection opened inside the new transaction scope.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even when the caller already has one, so
            ' this batch commits or rolls back independently of the caller's work.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Objects whose FoiAtualizado is False are skipped. Each changed object is first
                ' bound to this instance's BancoDeDados, so its _salvar writes through the
                ' connection opened inside the scope.
                For Each o As RelatorioBO In RelatorioBO
                    If o.FoiAtualizado Then
                        o.DefinirBDados(BDados)
                        o._salvar()
                    End If
                Next
                ' Complete is reached only after every changed object has saved. If any _salvar
                ' throws, the scope is disposed without Complete and the whole batch is rolled
                ' back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, whether it committed or
            ' not.
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Grava o Relatorio
    ''' </summary>
    ''' <param name="RelatorioBO">Relatorio</param>
    Public Sub Salvar(ByRef RelatorioBO As RelatorioBO)
        ' Follows the same sequence as the list overload for a single object, which is saved
        ' without checking FoiAtualizado.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' The connection is reopened only after the scope exists, so the save runs under the
            ' scope's new transaction rather than on the connection used for the check.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RelatorioBO.DefinirBDados(BDados)
                RelatorioBO._salvar()
                ' Without this call, disposing the scope rolls back the save.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Função utilizada para retornar uma nova classe de Relatorio para ser adicionada
    ''' </summary>
    ''' <returns>RelatorioBO</returns>
    Public Function Novo() As RelatorioBO
        ' Requires the Alterar permission rather than Incluir. The connection is needed only for
        ' that check and is closed by the Finally before the caller receives the object.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new object is bound to this instance's BancoDeDados, but nothing is written to
            ' the database yet; Incluir or Salvar must be called to persist it.
            Dim o As New RelatorioBO(BDados)
            Return o
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Grava uma nova Relatorio
    ''' </summary>
    ''' <param name="Relatorio">Relatorio para gravar na base de dados</param>
    Public Function Incluir(ByRef Relatorio As RelatorioBO) As Integer
        ' Unlike Salvar and Excluir, this method creates no TransactionScope. The insert runs on
        ' the connection opened for the permission check, which stays open until the Finally.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Relatorio.DefinirBDados(BDados)
            ' The Integer produced by _incluir is returned as is, and the Finally still closes the
            ' connection after that value is computed.
            Return Relatorio._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Altera um Relatorio
    ''' </summary>
    ''' <param name="Relatorio">Relatorio para alterar</param>
    Public Sub Alterar(ByRef Relatorio As RelatorioBO)
        ' Requires the Alterar permission and updates the object through _alterar on the
        ' connection used for the check, without a transaction scope.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Relatorio.DefinirBDados(BDados)
            Relatorio._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Apaga uma lista de Relatorio
    ''' </summary>
    ''' <param name="RelatorioBO">Relatorios a serem apagados</param>
    Public Sub Excluir(ByRef RelatorioBO As List(Of RelatorioBO), Optional IcSincronizando As Boolean = False)
        ' Checks the Excluir permission, then deletes every object in the list inside one
        ' RequiresNew scope. Unlike the list form of Salvar, there is no FoiAtualizado filter.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each object is bound to this instance's BancoDeDados before _excluir. If any
                ' deletion throws, Complete is skipped and none of the deletions in this batch are
                ' committed.
                For Each o As RelatorioBO In RelatorioBO
                    o.DefinirBDados(BDados)
                    o._excluir()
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
    ''' Apaga uma Relatorio
    ''' </summary>
    ''' <param name="RelatorioBO">Relatorio a ser apagado</param>
    Public Sub Excluir(ByRef RelatorioBO As RelatorioBO, Optional IcSincronizando As Boolean = False)
        ' Single-object form of the list deletion, using the same check, close and
        ' reopen-inside-scope sequence.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RelatorioBO.DefinirBDados(BDados)
                RelatorioBO._excluir()
                ' The deletion is committed only here; an exception from _excluir leaves the scope
                ' incomplete, so the deletion is rolled back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Recognizes five operation names (Consultar, Incluir, Alterar, Excluir and Imprimir) and
    ''' returns True for each. Contexto._obterUsuario is called with usuarioVO and BDados before the
    ''' name is matched, so an exception it raises surfaces from every public operation.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim tbAcessoPermitido As Boolean = False

        ' Recupera o usuário logado
        Dim ousuarioRELATORIOBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Verifica se tem permissão para o método
        Select Case dsMetodo
            ' Names are matched as exact string constants, so callers must pass one of these five
            ' spellings.
            Case "Consultar"
                tbAcessoPermitido = True
            Case "Incluir"
                tbAcessoPermitido = True
            Case "Alterar"
                tbAcessoPermitido = True
            Case "Excluir"
                tbAcessoPermitido = True
            Case "Imprimir"
                tbAcessoPermitido = True
            Case Else
                ' An unrecognized name, for example "Consulta", raises this exception instead of
                ' returning False. The message appends the name and a request to contact support.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return tbAcessoPermitido
    End Function

    ''' <summary>
    ''' Declares an event with one String argument; handlers attached with AddHandler or WithEvents
    ''' receive that argument as DsAndamento whenever the event is raised.
    ''' </summary>
    Public Event AndamentoRelatorio(DsAndamento As String)

End Class
