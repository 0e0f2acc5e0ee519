' Business process for RegistroE3 records. It checks the user's permission, then reads rows
' through the data layer built by FabricaDeDados and maps each one into a RegistroE3BO, or passes
' writes on to the business objects. Every instance holds one BancoDeDados and one UsuarioVO,
' which all its methods share. Public methods open the connection themselves and close it in
' Finally. The Friend methods _consultar and _obter leave the connection to the caller. Salvar and
' Excluir check permission on one open connection, close it, then reopen it inside a new
' TransactionScope, so that every record in the call is committed together or none is.
Option Explicit On
Imports System
Imports BriviLio.Valor.Comum
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Transactions

''' <summary>
'''Business Process, que trata de todas (com ressalvas, por enquanto): as regras de negócios de RegistroE3
''' </summary>
''' <remarks>
'''A classe também é responsável pelos seguintes dados no padrão RegistroE3: consultas, salvar, novo, incluir, alterar e excluir.
''' </remarks>
Public Class RegistroE3BP
    ''' <summary>
    ''' Connection object shared by this instance, by each business object it creates or receives
    ''' (through the constructor or DefinirBDados) and by every data-layer call.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User whose cached data _acessoPermitido looks up through Contexto before each operation.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' A parameterless construction is refused at once, so every instance is built with a module or
    ''' with an existing BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RegistroE3BP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Creates a fresh BancoDeDados for the chosen module, always with an empty second argument.
    ''' Both parameters are ByRef, but neither is reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each branch passes the same enum value it matched. A module value not listed below
        ' matches no branch and leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ERP
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ERP, "")
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.ECF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ECF, "")
            Case Enumerador.ModuloSistema.Controlador
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Controlador, "")
            Case Enumerador.ModuloSistema.Cardapio
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cardapio, "")
            Case Enumerador.ModuloSistema.SWBase
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SWBase, "")
            Case Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
            Case Enumerador.ModuloSistema.OFX
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.OFX, "")
            Case Enumerador.ModuloSistema.LCPR
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.LCPR, "")
            Case Enumerador.ModuloSistema.Boleto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Boleto, "")
        End Select

        ' The user is stored as given, and _acessoPermitido reads it on every call.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns, so this instance shares that caller's
    ''' connection and its open or closed state. This is the constructor meant for the _consultar
    ''' and _obter variants, which never open or close the connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#Region "Propriedades"

    ''' <summary>
    '''Obtem as informações do banco de dados
    ''' </summary>
    ''' <value>Conexão com o banco</value>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    '''Obtem as informações do Usuário
    ''' </summary>
    ''' <value>Usuário</value>
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Eventos"
    ''' <summary>
    '''Esse evento tem o objetivo de informar o andamento do processo
    ''' </summary>
    Public Event AndamentoRegistroE3(ByVal DsAndamento As String)

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Obtem mais do que 1 objeto RegistroE3BO
    ''' <example>
    ''' Ex.:
    ''' <code>
    '''Dim BPRegistroE3 As New RegistroE3BP(NoModuloSistema, UsuarioVO)
    '''Dim lista As List(Of RegistroE3BO) = BPRegistroE3.Consultar(CdPessoaUsuaria)
    ''' </code>
    ''' </example>
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da Empresa</param>
    ''' <param name="NoSerie">Número Série</param>
    ''' <returns>Lista de objetos do RegistroE3BO</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional NoSerie As String = "") As List(Of RegistroE3BO)

        ' A new data-access object is requested on each call, and no instance of it is cached on
        ' this class.
        Dim dRegistroE3 As IRegistroE3DAL = FabricaDeDados.FabricarRegistroE3DAL()
        Dim rd As DbDataReader = Nothing
        Dim Colecao As New List(Of RegistroE3BO)

        Try
            ' The connection is opened before the permission check, because _acessoPermitido
            ' passes BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()

            ' A denied permission throws inside the Try, so Finally still closes the connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The defaults reach the data layer unchanged: an omitted CdPessoaUsuaria arrives as 0
            ' (Nothing for Int32) and an omitted NoSerie as an empty string. How these values
            ' filter the rows is decided by the data layer.
            rd = dRegistroE3._consultar(BDados, CdPessoaUsuaria, NoSerie)

            Dim oRegistroE3 As RegistroE3BO
            ' Every row read becomes one business object bound to the same BDados. With no rows
            ' the loop never runs and an empty list is returned, never Nothing.
            While rd.Read()
                oRegistroE3 = New RegistroE3BO(BDados)
                With oRegistroE3
                    ' Each column is tested for DBNull before the CType cast, because casting
                    ' DBNull.Value to Int32, String, Date or Boolean throws. A null column gets
                    ' the type's neutral value instead.
                    If Not rd("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(rd("Cd_PessoaUsuaria"), Int32)
                    Else
                        ' Nothing assigned to an Int32 stores 0, so a null code and a real code of
                        ' 0 cannot be told apart afterwards.
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not rd("Ds_MarcaECF") Is DBNull.Value Then
                        .DsMarcaECF = CType(rd("Ds_MarcaECF"), String)
                    Else
                        .DsMarcaECF = String.Empty
                    End If
                    If Not rd("Ds_MFAdicional") Is DBNull.Value Then
                        .DsMFAdicional = CType(rd("Ds_MFAdicional"), String)
                    Else
                        .DsMFAdicional = String.Empty
                    End If
                    If Not rd("Ds_ModeloECF") Is DBNull.Value Then
                        .DsModeloECF = CType(rd("Ds_ModeloECF"), String)
                    Else
                        .DsModeloECF = String.Empty
                    End If
                    If Not rd("Ds_TipoECF") Is DBNull.Value Then
                        .DsTipoECF = CType(rd("Ds_TipoECF"), String)
                    Else
                        .DsTipoECF = String.Empty
                    End If
                    If Not rd("Dt_AtualizacaoEstoque") Is DBNull.Value Then
                        .DtAtualizacaoEstoque = CType(rd("Dt_AtualizacaoEstoque"), Date)
                    Else
                        ' Nothing assigned to a Date stores Date.MinValue (1 January of year 1),
                        ' not a null date.
                        .DtAtualizacaoEstoque = Nothing
                    End If
                    If Not rd("No_ChecksumPAF") Is DBNull.Value Then
                        .NoChecksumPAF = CType(rd("No_ChecksumPAF"), Int32)
                    Else
                        .NoChecksumPAF = Nothing
                    End If
                    If Not rd("No_Serie") Is DBNull.Value Then
                        .NoSerie = CType(rd("No_Serie"), String)
                    Else
                        .NoSerie = String.Empty
                    End If
                    ' A null flag is read as False, which looks the same as a stored False.
                    If Not rd("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(rd("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not rd("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(rd("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                Colecao.Add(oRegistroE3)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs whether the read succeeded or threw, so both the connection and the
            ' reader are closed in every case.
            BDados.FecharConexao()

            If Not rd Is Nothing Then rd.Close()

        End Try
        ' The list is returned only after Finally, so the objects it holds refer to a BDados whose
        ' connection is already closed.
        Return Colecao

    End Function

    ''' <summary>
    ''' Obtem 1 objeto RegistroE3BO
    ''' <example>
    ''' Ex.:
    ''' <code>
    '''Dim BPRegistroE3 As New RegistroE3BP(NoModuloSistema, UsuarioVO)
    '''Dim oRegistroE3BO As RegistroE3BO = BPRegistroE3.Obter(CdPessoaUsuaria, NoSerie)
    ''' </code>
    ''' </example>
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da Empresa</param>
    ''' <param name="NoSerie">Número Série</param>
    ''' <returns>objeto do tipo RegistroE3BO</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef NoSerie As String) As RegistroE3BO

        ' Nothing for an Int32 is 0, so the call throws only when both keys are empty. Obter(0,
        ' "") throws, while Obter(0, "ABC") or Obter(5, "") go on to the query. The VB And
        ' evaluates both comparisons, since it does not short-circuit.
        If CdPessoaUsuaria = Nothing And NoSerie = String.Empty Then
            Throw New Exception("Erro na consulta da RegistroE3, não foi informado o código para pesquisa")
        End If

        Dim dRegistroE3 As IRegistroE3DAL = FabricaDeDados.FabricarRegistroE3DAL()
        Dim rd As DbDataReader
        Dim oRegistroE3 As RegistroE3BO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Both keys are passed ByRef and are not reassigned in this method.
            rd = dRegistroE3._obter(BDados, CdPessoaUsuaria, NoSerie)

            ' Only the first row is read. If the query returns no rows, oRegistroE3 stays Nothing
            ' and that is what the caller receives.
            If rd.Read() Then
                oRegistroE3 = New RegistroE3BO(BDados)
                With oRegistroE3
                    If Not rd("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(rd("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not rd("Ds_MarcaECF") Is DBNull.Value Then
                        .DsMarcaECF = CType(rd("Ds_MarcaECF"), String)
                    Else
                        .DsMarcaECF = String.Empty
                    End If
                    If Not rd("Ds_MFAdicional") Is DBNull.Value Then
                        .DsMFAdicional = CType(rd("Ds_MFAdicional"), String)
                    Else
                        .DsMFAdicional = String.Empty
                    End If
                    If Not rd("Ds_ModeloECF") Is DBNull.Value Then
                        .DsModeloECF = CType(rd("Ds_ModeloECF"), String)
                    Else
                        .DsModeloECF = String.Empty
                    End If
                    If Not rd("Ds_TipoECF") Is DBNull.Value Then
                        .DsTipoECF = CType(rd("Ds_TipoECF"), String)
                    Else
                        .DsTipoECF = String.Empty
                    End If
                    If Not rd("Dt_AtualizacaoEstoque") Is DBNull.Value Then
                        .DtAtualizacaoEstoque = CType(rd("Dt_AtualizacaoEstoque"), Date)
                    Else
                        .DtAtualizacaoEstoque = Nothing
                    End If
                    If Not rd("No_ChecksumPAF") Is DBNull.Value Then
                        .NoChecksumPAF = CType(rd("No_ChecksumPAF"), Int32)
                    Else
                        .NoChecksumPAF = Nothing
                    End If
                    If Not rd("No_Serie") Is DBNull.Value Then
                        .NoSerie = CType(rd("No_Serie"), String)
                    Else
                        .NoSerie = String.Empty
                    End If
                    If Not rd("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(rd("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not rd("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(rd("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

            If Not rd Is Nothing Then rd.Close()

        End Try
        ' The result is Nothing when no row was found, so callers must test it before use.
        Return oRegistroE3

    End Function

    ''' <summary>
    ''' Obtem mais do que 1 objeto RegistroE3BO, SEM FECHAR CONEXÃO AO TERMINAR
    ''' <example>
    ''' Ex.:
    ''' <code>
    '''Dim BPRegistroE3 As New RegistroE3BP(BDados, UsuarioVO)
    '''Dim lista As List(Of RegistroE3BO) = BPRegistroE3._consultar(CdPessoaUsuaria)
    ''' </code>
    ''' </example>
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da Empresa</param>
    ''' <param name="NoSerie">Número Série</param>
    ''' <returns>Lista de objetos do RegistroE3BO</returns>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional NoSerie As String = "") As List(Of RegistroE3BO)

        ' This variant neither opens nor closes BDados. The caller must have opened the
        ' connection, for example when it reaches this method inside a transaction on a shared
        ' BancoDeDados.
        Dim dRegistroE3 As IRegistroE3DAL = FabricaDeDados.FabricarRegistroE3DAL()
        Dim rd As DbDataReader = Nothing
        Dim Colecao As New List(Of RegistroE3BO)

        Try
            ' Permission is still checked, and the check uses the caller's open connection through
            ' Contexto._obterUsuario.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Arguments and null handling match Consultar. The mapping below is kept the same as
            ' Consultar's, so a column change must be made in all four read methods.
            rd = dRegistroE3._consultar(BDados, CdPessoaUsuaria, NoSerie)

            Dim oRegistroE3 As RegistroE3BO
            While rd.Read()
                oRegistroE3 = New RegistroE3BO(BDados)
                With oRegistroE3
                    If Not rd("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(rd("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not rd("Ds_MarcaECF") Is DBNull.Value Then
                        .DsMarcaECF = CType(rd("Ds_MarcaECF"), String)
                    Else
                        .DsMarcaECF = String.Empty
                    End If
                    If Not rd("Ds_MFAdicional") Is DBNull.Value Then
                        .DsMFAdicional = CType(rd("Ds_MFAdicional"), String)
                    Else
                        .DsMFAdicional = String.Empty
                    End If
                    If Not rd("Ds_ModeloECF") Is DBNull.Value Then
                        .DsModeloECF = CType(rd("Ds_ModeloECF"), String)
                    Else
                        .DsModeloECF = String.Empty
                    End If
                    If Not rd("Ds_TipoECF") Is DBNull.Value Then
                        .DsTipoECF = CType(rd("Ds_TipoECF"), String)
                    Else
                        .DsTipoECF = String.Empty
                    End If
                    If Not rd("Dt_AtualizacaoEstoque") Is DBNull.Value Then
                        .DtAtualizacaoEstoque = CType(rd("Dt_AtualizacaoEstoque"), Date)
                    Else
                        .DtAtualizacaoEstoque = Nothing
                    End If
                    If Not rd("No_ChecksumPAF") Is DBNull.Value Then
                        .NoChecksumPAF = CType(rd("No_ChecksumPAF"), Int32)
                    Else
                        .NoChecksumPAF = Nothing
                    End If
                    If Not rd("No_Serie") Is DBNull.Value Then
                        .NoSerie = CType(rd("No_Serie"), String)
                    Else
                        .NoSerie = String.Empty
                    End If
                    If Not rd("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(rd("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not rd("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(rd("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                Colecao.Add(oRegistroE3)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection stays open for the caller to go on
            ' using or to close.
            If Not rd Is Nothing Then rd.Close()
        End Try
        Return Colecao

    End Function

    ''' <summary>
    ''' Obtem 1 objeto RegistroE3BO, SEM FECHAR CONEXÃO AO TERMINAR
    ''' <example>
    ''' Ex.:
    ''' <code>
    '''Dim BPRegistroE3 As New RegistroE3BP(BDados, UsuarioVO)
    '''Dim oRegistroE3BO As RegistroE3BO = BPRegistroE3._obter(CdPessoaUsuaria, NoSerie)
    ''' </code>
    ''' </example>
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da Empresa</param>
    ''' <param name="NoSerie">Número Série</param>
    ''' <returns>objeto do tipo RegistroE3BO</returns>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef NoSerie As String) As RegistroE3BO

        ' Same rule as Obter: with both keys empty (0 and "") the call throws before touching the
        ' database.
        If CdPessoaUsuaria = Nothing And NoSerie = String.Empty Then
            Throw New Exception("Erro na consulta da RegistroE3, não foi informado o código para pesquisa")
        End If

        Dim dRegistroE3 As IRegistroE3DAL = FabricaDeDados.FabricarRegistroE3DAL()
        Dim rd As DbDataReader
        Dim oRegistroE3 As RegistroE3BO = Nothing

        Try

            ' The check runs on the connection the caller has already opened. Nothing here opens
            ' it.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rd = dRegistroE3._obter(BDados, CdPessoaUsuaria, NoSerie)

            ' Reads at most one row and returns Nothing when there is none. The connection stays
            ' open after return.
            If rd.Read() Then
                oRegistroE3 = New RegistroE3BO(BDados)
                With oRegistroE3
                    If Not rd("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(rd("Cd_PessoaUsuaria"), Int32)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not rd("Ds_MarcaECF") Is DBNull.Value Then
                        .DsMarcaECF = CType(rd("Ds_MarcaECF"), String)
                    Else
                        .DsMarcaECF = String.Empty
                    End If
                    If Not rd("Ds_MFAdicional") Is DBNull.Value Then
                        .DsMFAdicional = CType(rd("Ds_MFAdicional"), String)
                    Else
                        .DsMFAdicional = String.Empty
                    End If
                    If Not rd("Ds_ModeloECF") Is DBNull.Value Then
                        .DsModeloECF = CType(rd("Ds_ModeloECF"), String)
                    Else
                        .DsModeloECF = String.Empty
                    End If
                    If Not rd("Ds_TipoECF") Is DBNull.Value Then
                        .DsTipoECF = CType(rd("Ds_TipoECF"), String)
                    Else
                        .DsTipoECF = String.Empty
                    End If
                    If Not rd("Dt_AtualizacaoEstoque") Is DBNull.Value Then
                        .DtAtualizacaoEstoque = CType(rd("Dt_AtualizacaoEstoque"), Date)
                    Else
                        .DtAtualizacaoEstoque = Nothing
                    End If
                    If Not rd("No_ChecksumPAF") Is DBNull.Value Then
                        .NoChecksumPAF = CType(rd("No_ChecksumPAF"), Int32)
                    Else
                        .NoChecksumPAF = Nothing
                    End If
                    If Not rd("No_Serie") Is DBNull.Value Then
                        .NoSerie = CType(rd("No_Serie"), String)
                    Else
                        .NoSerie = String.Empty
                    End If
                    If Not rd("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(rd("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not rd("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(rd("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not rd Is Nothing Then rd.Close()
        End Try
        Return oRegistroE3

    End Function

    ''' <summary>
    '''  Persiste na base de dados uma coleção de objetos do tipo RegistroE3BO
    ''' <example>
    ''' Ex.:
    ''' <code>
    '''Dim BPRegistroE3 As New RegistroE3BP(NoModuloSistema, UsuarioVO)
    '''BPRegistroE3.Salvar(lista)
    ''' </code>
    ''' </example>
    ''' </summary>
    ''' <param name="RegistroE3BO">Coleção RegistroE3BO</param>
    ''' <remarks>Caso não tenha, faz o insert, tendo, faz update
    ''' </remarks>
    Public Sub Salvar(ByRef RegistroE3BO As List(Of RegistroE3BO))
        ' Persists a list of records as one unit. Permission is checked first, outside any
        ' transaction.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed before the scope starts, so
            ' the reopening below happens while the new scope is the ambient transaction.
            BDados.FecharConexao()

            ' RequiresNew always starts an independent transaction, even if the caller is already
            ' inside a TransactionScope. The caller's own transaction therefore does not control
            ' this commit.
            Using ts As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Every item receives the same BDados, so all saves in the loop run on the one
                ' connection opened inside the scope.
                For Each oRegistroE3 As RegistroE3BO In RegistroE3BO
                    ' Items whose FoiAtualizado returns False are skipped entirely. An empty list,
                    ' or one with no updated item, still completes an empty scope.
                    If oRegistroE3.FoiAtualizado() Then
                        oRegistroE3.DefinirBDados(BDados)
                        oRegistroE3._salvar()
                    End If
                Next

                ' Complete is reached only if every _salvar succeeded. An exception skips it, and
                ' the scope is disposed without committing any item of the list.
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has ended, whether it committed or threw, and closes the
            ' connection reopened inside the scope.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    '''  Persiste na base de dados um objeto do tipo RegistroE3BO
    ''' <example>
    ''' Ex.:
    ''' <code>
    '''Dim BPRegistroE3 As New RegistroE3BP(NoModuloSistema, UsuarioVO)
    '''Dim oRegistroE3BO As RegistroE3BO = BPRegistroE3.Obter(CdPessoaUsuaria, NoSerie)
    '''BPRegistroE3.Salvar(oRegistroE3BO)
    ''' </code>
    ''' </example>
    ''' </summary>
    ''' <param name="RegistroE3BO">Objeto RegistroE3BO</param>
    ''' <remarks>Caso não tenha, faz o insert, tendo, faz update
    ''' </remarks>
    Public Sub Salvar(ByRef RegistroE3BO As RegistroE3BO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' Same two-phase sequence as the list version of Salvar: check permission, close, then
            ' reopen under a RequiresNew scope.
            Using ts As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Unlike the list overload, this one calls _salvar without checking FoiAtualizado,
                ' so the object is always sent for saving.
                RegistroE3BO.DefinirBDados(BDados)

                RegistroE3BO._salvar()

                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria um novo objeto RegistroE3BO
    ''' <example>
    ''' Ex.:
    ''' <code>
    '''Dim BPRegistroE3 As New RegistroE3BP(NoModuloSistema, UsuarioVO)
    '''Dim oRegistroE3BO As RegistroE3BO = BPRegistroE3.Novo()
    ''' </code>
    ''' </example>
    ''' </summary>
    ''' <returns>objeto do tipo RegistroE3BO</returns>
    Public Function Novo() As RegistroE3BO
        ' The connection is opened only so that _acessoPermitido can run. Creating the object
        ' itself does no database work here.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The new object is bound to BDados. Return inside Try still runs Finally, so the
            ' connection is closed by the time the caller receives the object.
            Dim ONovo As New RegistroE3BO(BDados)
            Return ONovo

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    '''  Inclui um objeto RegistroE3BO 
    ''' <example>
    ''' Ex.:
    ''' <code>
    '''Dim BPRegistroE3 As New RegistroE3BP(NoModuloSistema, UsuarioVO)
    '''BPRegistroE3.Incluir(RegistroE3)
    ''' </code>
    ''' </example>
    ''' </summary>
    ''' <param name="RegistroE3">Objeto RegistroE3BO</param>
    Public Function Incluir(ByRef RegistroE3 As RegistroE3BO) As Integer
        ' Requires the "Incluir" permission. No TransactionScope is created here, unlike in Salvar
        ' and Excluir.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            RegistroE3.DefinirBDados(BDados)
            ' The integer returned comes straight from the business object's _incluir. Finally
            ' closes the connection after that value is produced.
            Return RegistroE3._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    '''  Altera um objeto RegistroE3BO na base de dados de acordo com os dados do objeto 
    ''' <example>
    ''' Ex.:
    ''' <code>
    '''Dim BPRegistroE3 As New RegistroE3BP(NoModuloSistema, UsuarioVO)
    '''BPRegistroE3.Alterar(RegistroE3)
    ''' </code>
    ''' </example>
    ''' </summary>
    ''' <param name="RegistroE3">Objeto RegistroE3BO</param>
    Public Sub Alterar(ByRef RegistroE3 As RegistroE3BO)
        ' Requires "Alterar", the same permission used by Salvar and Novo. There is no
        ' TransactionScope here either.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            RegistroE3.DefinirBDados(BDados)

            ' DefinirBDados above makes the object use this instance's freshly opened connection
            ' before _alterar runs.
            RegistroE3._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    '''  Exclui uma coleção de objetos do tipo RegistroE3BO
    ''' <example>
    ''' Ex.:
    ''' <code>
    '''Dim BPRegistroE3 As New RegistroE3BP(NoModuloSistema, UsuarioVO)
    '''BPRegistroE3.Excluir(RegistroE3BO)
    ''' </code>
    ''' </example>
    ''' </summary>
    ''' <param name="RegistroE3BO">Coleção de RegistroE3BO</param>
    Public Sub Excluir(ByRef RegistroE3BO As List(Of RegistroE3BO), Optional IcSincronizando As Boolean = False)
        ' Deletes the whole list as one unit, using the same check, close and reopen sequence as
        ' Salvar.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' RequiresNew keeps the deletions out of any transaction the caller may already have
            ' open.
            Using ts As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Every item is deleted, with no FoiAtualizado filter, and each is given the
                ' shared connection first.
                For Each oRegistroE3 As RegistroE3BO In RegistroE3BO
                    oRegistroE3.DefinirBDados(BDados)
                    oRegistroE3._excluir()
                Next

                ' If any _excluir throws, Complete is skipped and none of the list's deletions is
                ' committed.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Exclui um objeto do tipo RegistroE3BO.
    ''' <example>
    ''' Ex.:
    ''' <code>
    '''Dim BPRegistroE3 As New RegistroE3BP(NoModuloSistema, UsuarioVO)
    '''Dim oRegistroE3BO As RegistroE3BO = BPRegistroE3.Obter(CdPessoaUsuaria, NoSerie)
    '''BPRegistroE3.Excluir(oRegistroE3BO)
    ''' </code>
    ''' </example>
    ''' </summary>
    ''' <param name="RegistroE3BO">Objeto do tipo RegistroE3BO</param>
    Public Sub Excluir(ByRef RegistroE3BO As RegistroE3BO, Optional IcSincronizando As Boolean = False)
        ' Single-object form of Excluir. It follows the same permission, close and
        ' reopen-in-new-transaction sequence.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' A new independent transaction wraps the single deletion, so it commits apart from
            ' any enclosing scope.
            Using ts As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                RegistroE3BO.DefinirBDados(BDados)
                RegistroE3BO._excluir()

                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


#End Region

#Region "Funções Privadas"

    ''' <summary>
    ''' Maps an operation name to a yes or no answer. Unknown names throw rather than return False,
    ''' so callers' If Not checks only ever see True.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        _acessoPermitido = False

        ' The user is looked up through Contexto with the shared BDados, which is why every public
        ' caller opens the connection before this call. Any exception from the lookup reaches the
        ' caller.
        Dim Cache As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The answer depends only on dsMetodo. Every listed name yields True whatever user was
        ' looked up.
        Select Case dsMetodo

            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            ' The name is matched exactly as spelled here, so a caller passing any other spelling
            ' falls to Case Else and gets an exception.
            Case "Impremir"
                _acessoPermitido = True
            ' Any name outside the list, such as "Imprimir" or an empty string, throws
            ' ErroGenericoException with that name in the message.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))

        End Select

    End Function
#End Region

End Class
