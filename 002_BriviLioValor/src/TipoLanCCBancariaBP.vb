' Manages bank current-account entry types (TipoLanCCBancaria): reads their rows through a DAL
' built by FabricaDeDados, maps each row into a TipoLanCCBancariaBO, and persists BOs by binding
' them to this instance's BancoDeDados before calling their own _salvar, _incluir, _alterar or
' _excluir. Every public method opens the connection, runs _acessoPermitido, does its work and
' closes the connection in Finally, so callers never manage the connection themselves. The Friend
' _consultar and _obter skip opening and closing, leaving the connection in whatever state the
' calling code set up. The multi-step write methods reopen the connection inside a new
' TransactionScope so that their writes commit or roll back together.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' One instance holds a single BancoDeDados and a single user; every BO it creates or saves is
''' bound to that same BancoDeDados, so they all share its connection state.
''' </summary>
Public Class TipoLanCCBancariaBP

#Region "Construtores"
    ''' <summary>
    ''' Construtor da Classe TipoLanCCBancariaBP
    ''' </summary>
    Public Sub New()
        ' Always throws, so an instance can only be built with a system module or with an existing
        ' BancoDeDados plus the user.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoLanCCBancariaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor da Classe TipoLanCCBancariaBP, passo módulo do sistema
    ''' </summary>
    ''' <param name="NoModuloSistema">Número do módulo do sistema</param>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module builds a BancoDeDados for that same module; a ModuloSistema value not
        ' listed here leaves _BDados as Nothing, and the first BDados.AbrirConexao call on that
        ' instance then fails with a null reference.
        Select Case NoModuloSistema
            Case ModuloSistema.Gestor
                _BDados = New BancoDeDados(ModuloSistema.Gestor, "")
            Case ModuloSistema.Mestre
                _BDados = New BancoDeDados(ModuloSistema.Mestre, "")
            Case ModuloSistema.PDV
                _BDados = New BancoDeDados(ModuloSistema.PDV, "")
            Case ModuloSistema.PedidoCompra
                _BDados = New BancoDeDados(ModuloSistema.PedidoCompra, "")
            Case ModuloSistema.PedidoVenda
                _BDados = New BancoDeDados(ModuloSistema.PedidoVenda, "")
            Case ModuloSistema.Compra
                _BDados = New BancoDeDados(ModuloSistema.Compra, "")
            Case ModuloSistema.Faturamento
                _BDados = New BancoDeDados(ModuloSistema.Faturamento, "")
            Case ModuloSistema.WebService
                _BDados = New BancoDeDados(ModuloSistema.WebService, "")
            Case ModuloSistema.TrocaProduto
                _BDados = New BancoDeDados(ModuloSistema.TrocaProduto, "")
            Case ModuloSistema.Financeiro
                _BDados = New BancoDeDados(ModuloSistema.Financeiro, "")
            Case ModuloSistema.Estoque
                _BDados = New BancoDeDados(ModuloSistema.Estoque, "")
        End Select
        ' Kept so that _acessoPermitido can look the user up on every call.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Construtor da Classe TipoLanCCBancariaBP
    ''' </summary>
    ''' <param name="BDados">Banco de Dados</param>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        ' Stores the caller's own BancoDeDados object, so opening and closing the connection here
        ' act on the same object the caller holds.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Connection holder shared by every query, permission check and BO this instance touches; set
    ''' only by the constructors.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Retorna um banco de dados 
    ''' </summary>
    ''' <value>Um Objeto BancoDeDados</value>
    ''' <returns>Retorna um Objeto BancoDeDados com a conexão para um banco de dados</returns>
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
#End Region

#Region "Eventos"
    Public Event AndamentoTipoLanCCBancaria(ByVal DsAndamento As String)
#End Region

#Region "Consulta"
    ''' <summary>
    ''' Consulta os TipoLanCCBancaria ou um TipoLanCCBancaria específico
    ''' </summary>
    ''' <param name="CdTipoLanCCBancaria">Código do TipoLanCCBancaria</param>
    ''' <returns>Uma lista de TipoLanCCBancaria</returns>
    ''' <remarks>Caso o parâmetro CdTipoLanCCBancaria não seja informado (ou seja igual a zero) a consulta retornará todos os TipoLanCCBancaria cadastrados
    ''' Caso o parâmetro CdTipoLanCCBancaria seja informado (ou seja, maior que zero ), a consulta retornará o TipoLanCCBancaria correspondente ao código informado</remarks>
    Public Function Consultar(Optional ByVal CdTipoLanCCBancaria As Byte = 0) As List(Of TipoLanCCBancariaBO)

        ' A fresh DAL is fetched from the factory on every call; this class keeps no DAL reference
        ' of its own.
        Dim ITipoLanCCBancariaDAL As ITipoLanCCBancariaDAL = FabricaDeDados.FabricarTipoLanCCBancariaDAL
        Dim dtrReader As DbDataReader = Nothing
        Dim oTipoLanCCBancariaBO As TipoLanCCBancariaBO = Nothing

        ' Created before the query, so a query with no matching rows returns an empty list instead
        ' of Nothing.
        Dim oLista As New List(Of TipoLanCCBancariaBO)

        Try

            'Abre a conexão com o banco
            BDados.AbrirConexao()

            ' The check runs only after AbrirConexao, so the user lookup inside _acessoPermitido
            ' receives an already opened BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The code is passed to the DAL unchanged; as a Byte it can only range from 0 to 255.
            dtrReader = ITipoLanCCBancariaDAL._consultar(BDados, CdTipoLanCCBancaria)

            While dtrReader.Read

                ' Each row gets its own BO, all bound to this instance's BDados, so later saves
                ' through these BOs use the same connection holder.
                oTipoLanCCBancariaBO = New TipoLanCCBancariaBO(BDados)

                With oTipoLanCCBancariaBO
                    ' Every column follows the same rule: DBNull becomes 0 for codes and checksum,
                    ' False for flags and String.Empty for the name, so a BO never carries DBNull.
                    ' For example, a row with Fl_DigitarNumero 1 and a NULL Nm_TipoLanCCBancaria
                    ' yields FlDigitarNumero True and an empty NmTipoLanCCBancaria. Non-null
                    ' values are assigned from the reader's Object through implicit conversion, so
                    ' a value that cannot convert to the property's type raises an
                    ' InvalidCastException here.
                    If (dtrReader("Cd_ContaDespesa") IsNot DBNull.Value) Then
                        .CdContaDespesa = dtrReader("Cd_ContaDespesa")
                    Else
                        .CdContaDespesa = 0
                    End If
                    If (dtrReader("Cd_TipoLanCCBancaria") IsNot DBNull.Value) Then
                        .CdTipoLanCCBancaria = dtrReader("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If
                    If (dtrReader("Fl_DigitarNumero") IsNot DBNull.Value) Then
                        .FlDigitarNumero = dtrReader("Fl_DigitarNumero")
                    Else
                        .FlDigitarNumero = False
                    End If
                    If (dtrReader("Fl_PermitirDuplicidadeNumero") IsNot DBNull.Value) Then
                        .FlPermitirDuplicidadeNumero = dtrReader("Fl_PermitirDuplicidadeNumero")
                    Else
                        .FlPermitirDuplicidadeNumero = False
                    End If
                    If (dtrReader("Fl_PermitirFavorecido") IsNot DBNull.Value) Then
                        .FlPermitirFavorecido = dtrReader("Fl_PermitirFavorecido")
                    Else
                        .FlPermitirFavorecido = False
                    End If
                    If (dtrReader("Fl_PermitirNaoDigDt_LanConta") IsNot DBNull.Value) Then
                        .FlPermitirNaoDigDtLanConta = dtrReader("Fl_PermitirNaoDigDt_LanConta")
                    Else
                        .FlPermitirNaoDigDtLanConta = False
                    End If
                    If (dtrReader("Fl_PermitirValorNegativo") IsNot DBNull.Value) Then
                        .FlPermitirValorNegativo = dtrReader("Fl_PermitirValorNegativo")
                    Else
                        .FlPermitirValorNegativo = False
                    End If
                    If (dtrReader("Fl_PermitirValorPositivo") IsNot DBNull.Value) Then
                        .FlPermitirValorPositivo = dtrReader("Fl_PermitirValorPositivo")
                    Else
                        .FlPermitirValorPositivo = False
                    End If
                    If (dtrReader("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = dtrReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If (dtrReader("Nm_TipoLanCCBancaria") IsNot DBNull.Value) Then
                        .NmTipoLanCCBancaria = dtrReader("Nm_TipoLanCCBancaria")
                    Else
                        .NmTipoLanCCBancaria = String.Empty
                    End If
                    If (dtrReader("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = dtrReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Rows are added in the order the reader returns them; this method applies no
                ' sorting of its own.
                oLista.Add(oTipoLanCCBancariaBO)

            End While

        Catch ex As Exception
            ' The exception reaches the caller, and the Finally block below still runs first.
            Throw ex
        Finally
            ' Runs on success and on failure alike, so the connection opened above never stays
            ' open; the Nothing test on the reader covers failures that happen before the DAL
            ' returned one.
            BDados.FecharConexao()
            If dtrReader IsNot Nothing Then
                dtrReader.Close()
            End If
        End Try
        ' Holds one BO per row read, or no items when nothing matched.
        Return oLista
    End Function

    ''' <summary>
    ''' Consulta um objeto específico de TipoLanCCBancaria e o retorna para edição
    ''' </summary>
    ''' <param name="CdTipoLanCCBancaria">Código do TipoLanCCBancaria</param>
    ''' <returns>Um objeto de TipoLanCCBancaria</returns>
    ''' <remarks>Caso não seja informado o código do TipoLanCCBancaria será lançada uma exceção</remarks>
    Public Function Obter(ByRef CdTipoLanCCBancaria As Byte) As TipoLanCCBancariaBO

        ' For a Byte, comparing with Nothing means comparing with 0: Obter(0) throws here before
        ' any connection is opened, while Obter(7) goes on to the query.
        If CdTipoLanCCBancaria = Nothing Then
            Throw New Exception("Erro na consulta da TipoLanCCBancaria, não foi informado o código para pesquisa")
        End If

        Dim ITipoLanCCBancariaDAL As ITipoLanCCBancariaDAL = FabricaDeDados.FabricarTipoLanCCBancariaDAL
        Dim dtrReader As DbDataReader
        Dim oTipoLanCCBancariaBO As TipoLanCCBancariaBO = Nothing

        Try
            'Abre a conexão com o banco
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Asks the DAL for the single row that matches the code.
            dtrReader = ITipoLanCCBancariaDAL._obter(BDados, CdTipoLanCCBancaria)

            ' Only the first row is read; if the reader is empty the method returns Nothing rather
            ' than throwing.
            If dtrReader.Read Then

                ' Mapping and null defaults are the same as in Consultar, so both methods produce
                ' identical BOs for the same row.
                oTipoLanCCBancariaBO = New TipoLanCCBancariaBO(BDados)

                With oTipoLanCCBancariaBO
                    If (dtrReader("Cd_ContaDespesa") IsNot DBNull.Value) Then
                        .CdContaDespesa = dtrReader("Cd_ContaDespesa")
                    Else
                        .CdContaDespesa = 0
                    End If

                    If (dtrReader("Cd_TipoLanCCBancaria") IsNot DBNull.Value) Then
                        .CdTipoLanCCBancaria = dtrReader("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If

                    If (dtrReader("Fl_DigitarNumero") IsNot DBNull.Value) Then
                        .FlDigitarNumero = dtrReader("Fl_DigitarNumero")
                    Else
                        .FlDigitarNumero = False
                    End If

                    If (dtrReader("Fl_PermitirDuplicidadeNumero") IsNot DBNull.Value) Then
                        .FlPermitirDuplicidadeNumero = dtrReader("Fl_PermitirDuplicidadeNumero")
                    Else
                        .FlPermitirDuplicidadeNumero = False
                    End If

                    If (dtrReader("Fl_PermitirFavorecido") IsNot DBNull.Value) Then
                        .FlPermitirFavorecido = dtrReader("Fl_PermitirFavorecido")
                    Else
                        .FlPermitirFavorecido = False
                    End If

                    If (dtrReader("Fl_PermitirNaoDigDt_LanConta") IsNot DBNull.Value) Then
                        .FlPermitirNaoDigDtLanConta = dtrReader("Fl_PermitirNaoDigDt_LanConta")
                    Else
                        .FlPermitirNaoDigDtLanConta = False
                    End If

                    If (dtrReader("Fl_PermitirValorNegativo") IsNot DBNull.Value) Then
                        .FlPermitirValorNegativo = dtrReader("Fl_PermitirValorNegativo")
                    Else
                        .FlPermitirValorNegativo = False
                    End If

                    If (dtrReader("Fl_PermitirValorPositivo") IsNot DBNull.Value) Then
                        .FlPermitirValorPositivo = dtrReader("Fl_PermitirValorPositivo")
                    Else
                        .FlPermitirValorPositivo = False
                    End If

                    If (dtrReader("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = dtrReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If (dtrReader("Nm_TipoLanCCBancaria") IsNot DBNull.Value) Then
                        .NmTipoLanCCBancaria = dtrReader("Nm_TipoLanCCBancaria")
                    Else
                        .NmTipoLanCCBancaria = String.Empty
                    End If

                    If (dtrReader("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = dtrReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection in every outcome, including the permission exception and the
            ' case where no row matched.
            BDados.FecharConexao()
            If dtrReader IsNot Nothing Then
                dtrReader.Close()
            End If
        End Try
        ' Nothing when no row matched the code; callers must test for it before use.
        Return oTipoLanCCBancariaBO
    End Function
#End Region

#Region "Consulta Interna"
    ''' <summary>
    ''' Consulta os TipoLanCCBancaria ou um TipoLanCCBancaria específico (USO INTERNO)
    ''' </summary>
    ''' <param name="CdTipoLanCCBancaria">Código do TipoLanCCBancaria</param>
    ''' <returns>Uma lista de TipoLanCCBancaria</returns>
    ''' <remarks>Caso o parâmetro CdTipoLanCCBancaria não seja informado (ou seja igual a zero) a consulta retornará todos os TipoLanCCBancaria cadastrados
    ''' Caso o parâmetro CdTipoLanCCBancaria seja informado (ou seja, maior que zero ), a consulta retornará o TipoLanCCBancaria correspondente ao código informado</remarks>
    Friend Function _consultar(Optional ByVal CdTipoLanCCBancaria As Byte = 0) As List(Of TipoLanCCBancariaBO)

        ' Unlike Consultar, this never opens or closes the connection: the caller must already
        ' have BDados open and stays responsible for closing it, which lets the query run inside
        ' the caller's own connection or transaction.
        Dim ITipoLanCCBancariaDAL As ITipoLanCCBancariaDAL = FabricaDeDados.FabricarTipoLanCCBancariaDAL
        Dim dtrReader As DbDataReader = Nothing
        Dim oTipoLanCCBancariaBO As TipoLanCCBancariaBO = Nothing

        Dim oLista As New List(Of TipoLanCCBancariaBO)

        Try

            ' The permission check still runs, using whatever connection state the caller left on
            ' BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrReader = ITipoLanCCBancariaDAL._consultar(BDados, CdTipoLanCCBancaria)

            While dtrReader.Read

                oTipoLanCCBancariaBO = New TipoLanCCBancariaBO(BDados)

                With oTipoLanCCBancariaBO
                    If (dtrReader("Cd_ContaDespesa") IsNot DBNull.Value) Then
                        .CdContaDespesa = dtrReader("Cd_ContaDespesa")
                    Else
                        .CdContaDespesa = 0
                    End If

                    If (dtrReader("Cd_TipoLanCCBancaria") IsNot DBNull.Value) Then
                        .CdTipoLanCCBancaria = dtrReader("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If

                    If (dtrReader("Fl_DigitarNumero") IsNot DBNull.Value) Then
                        .FlDigitarNumero = dtrReader("Fl_DigitarNumero")
                    Else
                        .FlDigitarNumero = False
                    End If

                    If (dtrReader("Fl_PermitirDuplicidadeNumero") IsNot DBNull.Value) Then
                        .FlPermitirDuplicidadeNumero = dtrReader("Fl_PermitirDuplicidadeNumero")
                    Else
                        .FlPermitirDuplicidadeNumero = False
                    End If

                    If (dtrReader("Fl_PermitirFavorecido") IsNot DBNull.Value) Then
                        .FlPermitirFavorecido = dtrReader("Fl_PermitirFavorecido")
                    Else
                        .FlPermitirFavorecido = False
                    End If

                    If (dtrReader("Fl_PermitirNaoDigDt_LanConta") IsNot DBNull.Value) Then
                        .FlPermitirNaoDigDtLanConta = dtrReader("Fl_PermitirNaoDigDt_LanConta")
                    Else
                        .FlPermitirNaoDigDtLanConta = False
                    End If

                    If (dtrReader("Fl_PermitirValorNegativo") IsNot DBNull.Value) Then
                        .FlPermitirValorNegativo = dtrReader("Fl_PermitirValorNegativo")
                    Else
                        .FlPermitirValorNegativo = False
                    End If

                    If (dtrReader("Fl_PermitirValorPositivo") IsNot DBNull.Value) Then
                        .FlPermitirValorPositivo = dtrReader("Fl_PermitirValorPositivo")
                    Else
                        .FlPermitirValorPositivo = False
                    End If

                    If (dtrReader("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = dtrReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If (dtrReader("Nm_TipoLanCCBancaria") IsNot DBNull.Value) Then
                        .NmTipoLanCCBancaria = dtrReader("Nm_TipoLanCCBancaria")
                    Else
                        .NmTipoLanCCBancaria = String.Empty
                    End If

                    If (dtrReader("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = dtrReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                oLista.Add(oTipoLanCCBancariaBO)

            End While

        Catch ex As Exception
            ' Passes the exception up; only the reader is cleaned up below.
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left exactly as the caller had it.
            If dtrReader IsNot Nothing Then
                dtrReader.Close()
            End If
        End Try
        ' Same result shape as Consultar: an empty list when nothing matched.
        Return oLista
    End Function
    ''' <summary>
    ''' Consulta um objeto específico de TipoLanCCBancaria e o retorna para edição (USO INTERNO)
    ''' </summary>
    ''' <param name="CdTipoLanCCBancaria">Código do TipoLanCCBancaria</param>
    ''' <returns>Um objeto de TipoLanCCBancaria</returns>
    ''' <remarks>Caso não seja informado o código do TipoLanCCBancaria será lançada uma exceção</remarks>
    Friend Function _obter(ByRef CdTipoLanCCBancaria As Byte) As TipoLanCCBancariaBO
        ' The same rule as in Obter: a code of 0 throws before any query runs.
        If CdTipoLanCCBancaria = Nothing Then
            Throw New Exception("Erro na consulta da TipoLanCCBancaria, não foi informado o código para pesquisa")
        End If

        Dim ITipoLanCCBancariaDAL As ITipoLanCCBancariaDAL = FabricaDeDados.FabricarTipoLanCCBancariaDAL
        Dim dtrReader As DbDataReader
        Dim oTipoLanCCBancariaBO As TipoLanCCBancariaBO = Nothing

        Try
            ' Relies on the caller having opened BDados, since this method never opens it.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on the caller's connection, so it sees uncommitted changes made earlier inside
            ' the caller's own transaction.
            dtrReader = ITipoLanCCBancariaDAL._obter(BDados, CdTipoLanCCBancaria)

            ' Returns Nothing when no row matches; the row mapping is the same as in Obter.
            If dtrReader.Read Then

                oTipoLanCCBancariaBO = New TipoLanCCBancariaBO(BDados)

                With oTipoLanCCBancariaBO
                    If (dtrReader("Cd_ContaDespesa") IsNot DBNull.Value) Then
                        .CdContaDespesa = dtrReader("Cd_ContaDespesa")
                    Else
                        .CdContaDespesa = 0
                    End If

                    If (dtrReader("Cd_TipoLanCCBancaria") IsNot DBNull.Value) Then
                        .CdTipoLanCCBancaria = dtrReader("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If

                    If (dtrReader("Fl_DigitarNumero") IsNot DBNull.Value) Then
                        .FlDigitarNumero = dtrReader("Fl_DigitarNumero")
                    Else
                        .FlDigitarNumero = False
                    End If

                    If (dtrReader("Fl_PermitirDuplicidadeNumero") IsNot DBNull.Value) Then
                        .FlPermitirDuplicidadeNumero = dtrReader("Fl_PermitirDuplicidadeNumero")
                    Else
                        .FlPermitirDuplicidadeNumero = False
                    End If

                    If (dtrReader("Fl_PermitirFavorecido") IsNot DBNull.Value) Then
                        .FlPermitirFavorecido = dtrReader("Fl_PermitirFavorecido")
                    Else
                        .FlPermitirFavorecido = False
                    End If

                    If (dtrReader("Fl_PermitirNaoDigDt_LanConta") IsNot DBNull.Value) Then
                        .FlPermitirNaoDigDtLanConta = dtrReader("Fl_PermitirNaoDigDt_LanConta")
                    Else
                        .FlPermitirNaoDigDtLanConta = False
                    End If

                    If (dtrReader("Fl_PermitirValorNegativo") IsNot DBNull.Value) Then
                        .FlPermitirValorNegativo = dtrReader("Fl_PermitirValorNegativo")
                    Else
                        .FlPermitirValorNegativo = False
                    End If

                    If (dtrReader("Fl_PermitirValorPositivo") IsNot DBNull.Value) Then
                        .FlPermitirValorPositivo = dtrReader("Fl_PermitirValorPositivo")
                    Else
                        .FlPermitirValorPositivo = False
                    End If

                    If (dtrReader("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = dtrReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If (dtrReader("Nm_TipoLanCCBancaria") IsNot DBNull.Value) Then
                        .NmTipoLanCCBancaria = dtrReader("Nm_TipoLanCCBancaria")
                    Else
                        .NmTipoLanCCBancaria = String.Empty
                    End If

                    If (dtrReader("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = dtrReader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection stays open for the caller; only the reader is closed.
            If dtrReader IsNot Nothing Then
                dtrReader.Close()
            End If
        End Try
        Return oTipoLanCCBancariaBO
    End Function
#End Region

#Region "Persistência"

    ''' <summary>
    ''' Realiza a manutenção das TipoLanCCBancaria (inclui ou altera)
    ''' </summary>
    ''' <param name="TipoLanCCBancariaBO">Coleção contendo objetos de TipoLanCCBancaria a serem persistidas</param>
    ''' <remarks>Cada objeto contido em TipoLanCCBancariaBO será salvo se o FoiAtualizado retornar True</remarks>
    Public Sub Salvar(ByRef TipoLanCCBancariaBO As List(Of TipoLanCCBancariaBO))

        ' Permission is checked on a connection opened outside any transaction and then closed, so
        ' that the reopening inside the TransactionScope below starts fresh within that scope.
        Try
            'Abre a conexão com o banco
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            'Instancia o objeto de transação
            Using t = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' The scope uses RequiresNew, so it runs independently of any ambient transaction
                ' the caller has; opening the connection inside it is what lets a provider that
                ' auto-enlists join this new transaction.
                BDados.AbrirConexao()
                For Each TipoLanCCBancaria As TipoLanCCBancariaBO In TipoLanCCBancariaBO
                    ' Only BOs reporting FoiAtualizado are written: in a list of three where only
                    ' one is True, _salvar is called exactly once and the other two are skipped.
                    If TipoLanCCBancaria.FoiAtualizado Then
                        'Define o Banco de Dados de cada TipoLanCCBancaria
                        TipoLanCCBancaria.DefinirBDados(BDados)
                        ' Each BO is bound to this instance's BDados first, so its write goes
                        ' through the connection opened inside the scope.
                        TipoLanCCBancaria._salvar()
                    End If
                Next

                ' Reached only when every _salvar succeeded; an exception before this line leaves
                ' the scope uncompleted, and disposing it rolls back all the writes made in the
                ' loop.
                t.Complete()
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
    ''' Salva um objeto TipoLanCCBancaria, caso ela já exista será alterada, caso contrário será incluída
    ''' </summary>
    ''' <param name="TipoLanCCBancariaBO">Objeto de TipoLanCCBancaria que será salvo no banco de dados</param>
    Public Sub Salvar(ByRef TipoLanCCBancariaBO As TipoLanCCBancariaBO)

        ' Same permission check, then close and reopen sequence as the list overload, but with no
        ' FoiAtualizado test, so the BO is always written.
        Try
            'Abre a conexão com o banco
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            'Instancia o objeto de transação
            Using t = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                'Define o Banco de Dados de cada TipoLanCCBancaria
                TipoLanCCBancariaBO.DefinirBDados(BDados)
                TipoLanCCBancariaBO._salvar()
                ' Commits the single save; if _salvar throws, this line is skipped and the write
                ' is rolled back.
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria uma novo objeto de TipoLanCCBancaria em memória
    ''' </summary>
    ''' <returns>Um objeto de TipoLanCCBancaria</returns>
    Public Function Novo() As TipoLanCCBancariaBO
        ' Creating a new BO is gated by the "Alterar" permission name, not by "Incluir".
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The Finally block closes the connection after this value has been built; the BO
            ' keeps its reference to this BDados and can reopen it later on its own.
            Return New TipoLanCCBancariaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inclui um objeto de TipoLanCCBancaria
    ''' </summary>
    ''' <param name="TipoLanCCBancaria">Objeto de TipoLanCCBancaria a ser incluido no banco de dados</param>
    Public Function Incluir(ByRef TipoLanCCBancaria As TipoLanCCBancariaBO) As Integer
        ' Runs without a TransactionScope, so _incluir writes directly on the connection opened
        ' here.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TipoLanCCBancaria.DefinirBDados(BDados)
            ' Returns whatever Integer _incluir produces, unchanged.
            Return TipoLanCCBancaria._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after _incluir returns or throws.
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Altera um objeto de TipoLanCCBancaria
    ''' </summary>
    ''' <param name="TipoLanCCBancaria">Objeto de TipoLanCCBancaria a ser alterado no banco de dados</param>
    Public Sub Alterar(ByRef TipoLanCCBancaria As TipoLanCCBancariaBO)
        ' No TransactionScope and no FoiAtualizado test: the BO is bound to BDados and _alterar is
        ' called unconditionally.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TipoLanCCBancaria.DefinirBDados(BDados)
            TipoLanCCBancaria._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um conjunto de TipoLanCCBancaria
    ''' </summary>
    ''' <param name="TipoLanCCBancariaBO">Conjunto de objetos de TipoLanCCBancaria a serem excluidos no banco de dados</param>
    Public Sub Excluir(ByRef TipoLanCCBancariaBO As List(Of TipoLanCCBancariaBO), Optional ByVal IcSincronizando As Boolean = False)

        ' Every BO in the list is deleted, with no FoiAtualizado filter; all deletions share one
        ' RequiresNew transaction, so a failure on any item rolls back the earlier ones.
        Try
            'Abre a conexão com o banco
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            'Instancia o objeto de transação
            Using t = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                'Realiza a exclusão dos TipoLanCCBancaria passados como parâmetro
                For Each TipoLanCCBancaria As TipoLanCCBancariaBO In TipoLanCCBancariaBO
                    ' Binds each BO to the connection opened inside the scope before deleting it.
                    TipoLanCCBancaria.DefinirBDados(BDados)
                    TipoLanCCBancaria._excluir()
                Next

                ' Reached only after every _excluir call succeeded.
                t.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, on success and on failure.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um objeto de TipoLanCCBancaria
    ''' </summary>
    ''' <param name="TipoLanCCBancariaBO">Objeto de TipoLanCCBancaria a ser excluido no banco de dados</param>
    Public Sub Excluir(ByRef TipoLanCCBancariaBO As TipoLanCCBancariaBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Same close and reopen sequence as the list overload, applied to a single BO inside its
        ' own RequiresNew transaction.
        Try
            'Abre a conexão com o banco
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            'Instancia o objeto de transação
            Using t = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                TipoLanCCBancariaBO.DefinirBDados(BDados)
                ' If this throws, Complete below is skipped and the deletion is rolled back.
                TipoLanCCBancariaBO._excluir()

                t.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region


#Region "Metodos Privados"

    ''' <summary>
    '''  Este Metodo é responsável por retornar se o método tem acesso ou não
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Each recognised name sets True and any other name throws, so the function returns True
        ' whenever it returns at all; an unrecognised name produces an ErroGenericoException
        ' instead of False.
        Dim _fgAcessoPermitido As Boolean = False
        ' The user is looked up on every call using the stored usuarioVO and BDados, which is why
        ' the public methods open the connection before calling this check.
        Dim _oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Matching is on the exact method-name strings passed by the callers in this class
        ' ("Consultar", "Incluir", "Alterar", "Excluir"); for example "Alterar" yields True, while
        ' "Salvar" falls through to Case Else.
        Select Case dsMetodo
            Case "Consultar"
                _fgAcessoPermitido = True
            Case "Incluir"
                _fgAcessoPermitido = True
            Case "Alterar"
                _fgAcessoPermitido = True
            Case "Excluir"
                _fgAcessoPermitido = True
            Case "Impremir"
                _fgAcessoPermitido = True
            Case Else
                ' The message includes the name that was passed, which makes it clear which caller
                ' supplied an unrecognised string.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return (_fgAcessoPermitido)

    End Function

#End Region

End Class
