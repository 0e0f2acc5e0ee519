' Business-layer access to the card-sale control mode parameters. Rows are read through a DAL
' obtained from FabricaDeDados and mapped into ParametroModoControleVendaCartaoBO objects, and
' inserts, updates, saves and deletes go back through each BO's own _incluir, _alterar, _salvar
' and _excluir. One BancoDeDados held in _BDados is used by every method and handed to every BO
' this class builds or persists. Public methods open that connection, run _acessoPermitido, do
' their work and close it in Finally, while the Friend _consultar and _obter leave opening and
' closing to their caller. Salvar and Excluir check permission on a first connection, close it,
' then reopen inside a RequiresNew TransactionScope so all writes of one call commit or roll back
' together.
Imports System.Transactions

''' <summary>Classe que manipula operações dos objeto ParametroModoControleVendaCartao</summary>
''' <remarks>Nâo pode ser instanciada por usuários do Valor, já que seu construtor é Friend.
''' Pra usar as funcionalidades dessa classe, utilize o objeto agregador ModuloSistema. Segue 
''' exemplo: 
''' <code>
''' 'instancia o modulo sistema que esta amarrado o objeto Parametro...
''' Dim MSistema as ModuloSistema = new ModuloSistema(SeuUsuarioVO)
''' sua Instacia do ParametroModoControleVendaCartaoBO = MSistema.ParametroModoControleVendaCartaoBP.Consultar(var1, var2...)
''' </code>
''' </remarks>
Public Class ParametroModoControleVendaCartaoBP


#Region "Atributos"
    ''' <summary>
    ''' Connection wrapper chosen by a constructor; every method below opens and closes it, and it
    ''' is handed to each BO this class creates or persists.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User given at construction; _acessoPermitido passes it to Contexto._obterUsuario on every
    ''' permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
#End Region

#Region "Construtores"
    ''' <summary>
    ''' Construction without arguments always throws ContrutorBPSemModuloException, so an instance
    ''' has to be built from a module value or from an existing BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroModoControleVendaCartaoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module, passing the same enum value and the same second
    ''' argument in each of the ten listed cases, then keeps the user for permission checks.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Framework
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Framework, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Logistica
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Logistica, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Serial
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Serial, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Persistencia
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Persistencia, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.RetaguardaNet
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.RetaguardaNet, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PontoVendaNet
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PontoVendaNet, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.AgenteNet
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.AgenteNet, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ServidorNet
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ServidorNet, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already has instead of building one from a module; being
    ''' Friend, only code in the same assembly can call it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades Públicas"

    ''' <summary>
    ''' Every method in this class reaches the connection through this property rather than through
    ''' the field directly.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Read by _acessoPermitido when it resolves the current user.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#Region "Propriedades Friend"

#End Region

#Region "Eventos Públicos"

    Public Event AndamentoParametroModoControleVendaCartao(ByVal DsAndamento As String)

#End Region

#Region "Eventos Friend"

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Returns one BO per row of the DAL's _consultar, in reader order, filtered by the two
    ''' arguments; with no matching rows the result is an empty list, never Nothing. Both filters
    ''' default to 0, and what a 0 filter means is decided by the DAL.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                    Optional ByVal NoModoControleVendaCartao As Integer = 0) As List(Of ParametroModoControleVendaCartaoBO)
        Dim ParametroModoControleVendaCartaoDAL As IParametroModoControleVendaCartaoDAL = FabricaDeDados.FabricarParametroModoControleVendaCartaoDAL()
        Dim ParametroModoControleVendaCartaoDR As Data.Common.DbDataReader = Nothing
        Dim ParametroModoControleVendaCartaoBOList As New List(Of ParametroModoControleVendaCartaoBO)

        Try

            ' Opened before the permission check, which also receives this BancoDeDados, and
            ' closed again in Finally whatever happens.
            Me.BDados.AbrirConexao()

            ' _acessoPermitido throws by itself for an unknown operation name; this branch covers
            ' a False result.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader stays open while rows are mapped and is closed in Finally, even when a
            ' mapping step throws.
            ParametroModoControleVendaCartaoDR = ParametroModoControleVendaCartaoDAL._consultar(Me.BDados, CdPessoaUsuaria, NoModoControleVendaCartao)

            ' Each call to Read advances one row; the loop ends when the reader has no more rows,
            ' so an empty result skips the body entirely.
            While ParametroModoControleVendaCartaoDR.Read()
                ' Each BO receives this BancoDeDados, so later work on it uses the same wrapper as
                ' the query.
                Dim ParametroModoControleVendaCartaoBO As New ParametroModoControleVendaCartaoBO(Me.BDados)
                With ParametroModoControleVendaCartaoBO
                    ' Every column is checked against DBNull before assignment, because assigning
                    ' DBNull to a typed property would fail; a NULL becomes a default instead: 0
                    ' for the codes and the checksum, DateTime.MinValue for the dates, False for
                    ' the sync flag and -1 for No_BDFezAtualizacao.
                    If Not ParametroModoControleVendaCartaoDR("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = ParametroModoControleVendaCartaoDR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    ' CDate(Nothing) converts Nothing to the default Date, DateTime.MinValue, so a
                    ' NULL Dt_Final or Dt_Inicial can be recognized by comparing with that value.
                    If Not ParametroModoControleVendaCartaoDR("Dt_Final") Is DBNull.Value Then
                        .DtFinal = ParametroModoControleVendaCartaoDR("Dt_Final")
                    Else
                        .DtFinal = CDate(Nothing)
                    End If
                    If Not ParametroModoControleVendaCartaoDR("Dt_Inicial") Is DBNull.Value Then
                        .DtInicial = ParametroModoControleVendaCartaoDR("Dt_Inicial")
                    Else
                        .DtInicial = CDate(Nothing)
                    End If
                    If Not ParametroModoControleVendaCartaoDR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = ParametroModoControleVendaCartaoDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    ' -1 is used for NULL here instead of 0, so a row holding 0 in
                    ' No_BDFezAtualizacao can still be told apart from one holding no value.
                    If Not ParametroModoControleVendaCartaoDR("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = ParametroModoControleVendaCartaoDR("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not ParametroModoControleVendaCartaoDR("No_ModoControleVendaCartao") Is DBNull.Value Then
                        .NoModoControleVendaCartao = ParametroModoControleVendaCartaoDR("No_ModoControleVendaCartao")
                    Else
                        .NoModoControleVendaCartao = 0
                    End If
                    If Not ParametroModoControleVendaCartaoDR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = ParametroModoControleVendaCartaoDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The BO is added only after all seven columns are mapped; an exception mid-row
                ' leaves it out and propagates to the caller.
                ParametroModoControleVendaCartaoBOList.Add(ParametroModoControleVendaCartaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether the query succeeded or threw, so the connection opened above does not
            ' stay open; the reader is closed after it.
            Me.BDados.FecharConexao()
            If ParametroModoControleVendaCartaoDR IsNot Nothing Then
                ParametroModoControleVendaCartaoDR.Close()
            End If
        End Try

        ' Reached only when no exception escaped, so a partial list is never returned.
        Return ParametroModoControleVendaCartaoBOList
    End Function

    ''' <summary>
    ''' Maps at most one row: only the first row returned by the DAL's _obter is read, and Nothing
    ''' is returned when there is none, so callers must test for Nothing before using the result.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoModoControleVendaCartao As Integer) As ParametroModoControleVendaCartaoBO
        ' Throws only when both keys are 0; Obter(5, 0) or Obter(0, 3) still reach the DAL, so one
        ' nonzero key is enough to run the lookup.
        If CdPessoaUsuaria = 0 And NoModoControleVendaCartao = 0 Then
            Throw New Exception("Erro na consulta da ParametroModoControleVendaCartao, não foi informado o código para pesquisa")
        End If

        Dim ParametroModoControleVendaCartaoDAL As IParametroModoControleVendaCartaoDAL = FabricaDeDados.FabricarParametroModoControleVendaCartaoDAL()
        Dim ParametroModoControleVendaCartaoDR As Data.Common.DbDataReader = Nothing
        Dim ParametroModoControleVendaCartaoBO As ParametroModoControleVendaCartaoBO = Nothing

        Try

            ' Same open, check, query, close sequence as Consultar.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ParametroModoControleVendaCartaoDR = ParametroModoControleVendaCartaoDAL._obter(Me.BDados, CdPessoaUsuaria, NoModoControleVendaCartao)

            ' If instead of While: any further row the DAL returns is not read.
            If ParametroModoControleVendaCartaoDR.Read() Then
                ParametroModoControleVendaCartaoBO = New ParametroModoControleVendaCartaoBO(Me.BDados)
                With ParametroModoControleVendaCartaoBO
                    ' NULL handling matches Consultar: 0 for codes and checksum, DateTime.MinValue
                    ' for dates, False for the sync flag and -1 for No_BDFezAtualizacao.
                    If Not ParametroModoControleVendaCartaoDR("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = ParametroModoControleVendaCartaoDR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not ParametroModoControleVendaCartaoDR("Dt_Final") Is DBNull.Value Then
                        .DtFinal = ParametroModoControleVendaCartaoDR("Dt_Final")
                    Else
                        .DtFinal = CDate(Nothing)
                    End If
                    If Not ParametroModoControleVendaCartaoDR("Dt_Inicial") Is DBNull.Value Then
                        .DtInicial = ParametroModoControleVendaCartaoDR("Dt_Inicial")
                    Else
                        .DtInicial = CDate(Nothing)
                    End If
                    If Not ParametroModoControleVendaCartaoDR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = ParametroModoControleVendaCartaoDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not ParametroModoControleVendaCartaoDR("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = ParametroModoControleVendaCartaoDR("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not ParametroModoControleVendaCartaoDR("No_ModoControleVendaCartao") Is DBNull.Value Then
                        .NoModoControleVendaCartao = ParametroModoControleVendaCartaoDR("No_ModoControleVendaCartao")
                    Else
                        .NoModoControleVendaCartao = 0
                    End If
                    If Not ParametroModoControleVendaCartaoDR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = ParametroModoControleVendaCartaoDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If ParametroModoControleVendaCartaoDR IsNot Nothing Then
                ParametroModoControleVendaCartaoDR.Close()
            End If
        End Try

        ' Nothing when the reader had no row.
        Return ParametroModoControleVendaCartaoBO
    End Function

#End Region

#Region "Métodos Friend"

    ''' <summary>
    ''' Same query and mapping as Consultar but without opening or closing the connection, so it can
    ''' run inside work a caller has already started on this BancoDeDados.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                      Optional ByVal NoModoControleVendaCartao As Integer = 0) As List(Of ParametroModoControleVendaCartaoBO)
        Dim ParametroModoControleVendaCartaoDAL As IParametroModoControleVendaCartaoDAL = FabricaDeDados.FabricarParametroModoControleVendaCartaoDAL()
        Dim ParametroModoControleVendaCartaoDR As Data.Common.DbDataReader = Nothing
        Dim ParametroModoControleVendaCartaoBOList As New List(Of ParametroModoControleVendaCartaoBO)

        Try

            ' The permission check still runs on each call, with the connection in whatever state
            ' the caller left it.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ParametroModoControleVendaCartaoDR = ParametroModoControleVendaCartaoDAL._consultar(Me.BDados, CdPessoaUsuaria, NoModoControleVendaCartao)

            While ParametroModoControleVendaCartaoDR.Read()
                Dim ParametroModoControleVendaCartaoBO As New ParametroModoControleVendaCartaoBO(Me.BDados)
                With ParametroModoControleVendaCartaoBO
                    If Not ParametroModoControleVendaCartaoDR("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = ParametroModoControleVendaCartaoDR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not ParametroModoControleVendaCartaoDR("Dt_Final") Is DBNull.Value Then
                        .DtFinal = ParametroModoControleVendaCartaoDR("Dt_Final")
                    Else
                        .DtFinal = CDate(Nothing)
                    End If
                    If Not ParametroModoControleVendaCartaoDR("Dt_Inicial") Is DBNull.Value Then
                        .DtInicial = ParametroModoControleVendaCartaoDR("Dt_Inicial")
                    Else
                        .DtInicial = CDate(Nothing)
                    End If
                    If Not ParametroModoControleVendaCartaoDR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = ParametroModoControleVendaCartaoDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not ParametroModoControleVendaCartaoDR("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = ParametroModoControleVendaCartaoDR("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not ParametroModoControleVendaCartaoDR("No_ModoControleVendaCartao") Is DBNull.Value Then
                        .NoModoControleVendaCartao = ParametroModoControleVendaCartaoDR("No_ModoControleVendaCartao")
                    Else
                        .NoModoControleVendaCartao = 0
                    End If
                    If Not ParametroModoControleVendaCartaoDR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = ParametroModoControleVendaCartaoDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ParametroModoControleVendaCartaoBOList.Add(ParametroModoControleVendaCartaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If ParametroModoControleVendaCartaoDR IsNot Nothing Then
                ParametroModoControleVendaCartaoDR.Close()
            End If
        End Try

        ' An empty list when the reader had no rows.
        Return ParametroModoControleVendaCartaoBOList
    End Function

    ''' <summary>
    ''' Connection-neutral counterpart of Obter: same key rule, same single-row mapping, Nothing
    ''' when no row is read, and the connection left open or closed as the caller had it.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoModoControleVendaCartao As Integer) As ParametroModoControleVendaCartaoBO
        ' Same rule as Obter: both keys 0 throws before any database work, one nonzero key is
        ' enough.
        If CdPessoaUsuaria = 0 And NoModoControleVendaCartao = 0 Then
            Throw New Exception("Erro na consulta da ParametroModoControleVendaCartao, não foi informado o código para pesquisa")
        End If

        Dim ParametroModoControleVendaCartaoDAL As IParametroModoControleVendaCartaoDAL = FabricaDeDados.FabricarParametroModoControleVendaCartaoDAL()
        Dim ParametroModoControleVendaCartaoDR As Data.Common.DbDataReader = Nothing
        Dim ParametroModoControleVendaCartaoBO As ParametroModoControleVendaCartaoBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ParametroModoControleVendaCartaoDR = ParametroModoControleVendaCartaoDAL._obter(Me.BDados, CdPessoaUsuaria, NoModoControleVendaCartao)

            If ParametroModoControleVendaCartaoDR.Read() Then
                ParametroModoControleVendaCartaoBO = New ParametroModoControleVendaCartaoBO(Me.BDados)
                With ParametroModoControleVendaCartaoBO
                    If Not ParametroModoControleVendaCartaoDR("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = ParametroModoControleVendaCartaoDR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not ParametroModoControleVendaCartaoDR("Dt_Final") Is DBNull.Value Then
                        .DtFinal = ParametroModoControleVendaCartaoDR("Dt_Final")
                    Else
                        .DtFinal = CDate(Nothing)
                    End If
                    If Not ParametroModoControleVendaCartaoDR("Dt_Inicial") Is DBNull.Value Then
                        .DtInicial = ParametroModoControleVendaCartaoDR("Dt_Inicial")
                    Else
                        .DtInicial = CDate(Nothing)
                    End If
                    If Not ParametroModoControleVendaCartaoDR("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = ParametroModoControleVendaCartaoDR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not ParametroModoControleVendaCartaoDR("No_BDFezAtualizacao") Is DBNull.Value Then
                        .NoBDFezAtualizacao = ParametroModoControleVendaCartaoDR("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If Not ParametroModoControleVendaCartaoDR("No_ModoControleVendaCartao") Is DBNull.Value Then
                        .NoModoControleVendaCartao = ParametroModoControleVendaCartaoDR("No_ModoControleVendaCartao")
                    Else
                        .NoModoControleVendaCartao = 0
                    End If
                    If Not ParametroModoControleVendaCartaoDR("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = ParametroModoControleVendaCartaoDR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If ParametroModoControleVendaCartaoDR IsNot Nothing Then
                ParametroModoControleVendaCartaoDR.Close()
            End If
        End Try

        ' Nothing when no row was read.
        Return ParametroModoControleVendaCartaoBO
    End Function

#End Region

#Region "Métodos COM_PUBLIC"
    ''' <summary>
    ''' Saves a batch in one transaction: only BOs whose FoiAtualizado returns True are written,
    ''' each after receiving this BancoDeDados. If any _salvar throws, scope.Complete is never
    ''' reached and disposing the scope rolls back every write of the call; an empty list, or one
    ''' with no changed items, completes with nothing written.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroModoControleVendaCartaoBO As List(Of ParametroModoControleVendaCartaoBO))
        Try
            ' This first open serves only the permission check; the connection is closed again
            ' before the transaction scope is created, and reopened inside it.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'fecha a conexão iniciada acima... no escopo descarrega o banco de dados e reabre...
            Me.BDados.FecharConexao()

            ' RequiresNew starts its own transaction even when the caller is already inside one,
            ' so this batch commits or rolls back independently of any outer transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'abre conexão outra vez... agora dentro do escopo indicado
                Me.BDados.AbrirConexao()
                ' Items are processed in list order, all inside the same scope and on the same
                ' reopened connection.
                For Each Parametro As ParametroModoControleVendaCartaoBO In ParametroModoControleVendaCartaoBO
                    ' Unchanged items are skipped, so they are neither bound to this BancoDeDados
                    ' nor written.
                    If Parametro.FoiAtualizado() Then
                        ' DefinirBDados receives the wrapper whose connection was opened inside
                        ' the scope, before _salvar runs.
                        Parametro.DefinirBDados(Me.BDados)
                        Parametro._salvar()
                    End If
                Next
                ' Marks the transaction for commit when the Using block disposes the scope; if an
                ' exception skips this line, disposal rolls the work back.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, also when the permission check or
            ' any save threw.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Salvar: there is no FoiAtualizado test, so once permission passes the BO
    ''' is handed to _salvar unconditionally, inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroModoControleVendaCartaoBO As ParametroModoControleVendaCartaoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'fecha a conexão iniciada acima... no escopo descarrega o banco de dados e reabre...
            Me.BDados.FecharConexao()

            ' Same close-then-reopen pattern as the list form, so the save runs on a connection
            ' opened inside this scope.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'abre conexão outra vez... agora dentro do escopo indicado
                Me.BDados.AbrirConexao()
                ParametroModoControleVendaCartaoBO.DefinirBDados(Me.BDados)
                ParametroModoControleVendaCartaoBO._salvar()
                ' Without this call the scope's disposal rolls back what _salvar wrote.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the Alterar permission, not Incluir, and returns an unsaved BO tied to this
    ''' BancoDeDados; nothing is written. Finally runs before the caller receives the BO, so the
    ''' connection is already closed by then.
    ''' </summary>
    Public Function Novo() As ParametroModoControleVendaCartaoBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ParametroModoControleVendaCartaoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one BO and returns the Integer produced by its _incluir; unlike Salvar and Excluir
    ''' it opens no TransactionScope of its own.
    ''' </summary>
    Public Function Incluir(ByRef ParametroModoControleVendaCartao As ParametroModoControleVendaCartaoBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The BO is given this BancoDeDados, opened just above, before the insert runs.
            ParametroModoControleVendaCartao.DefinirBDados(Me.BDados)
            Return ParametroModoControleVendaCartao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one BO through _alterar on the connection opened here, without a TransactionScope of
    ''' its own; the Alterar permission is checked first.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroModoControleVendaCartao As ParametroModoControleVendaCartaoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The BO is given this BancoDeDados before _alterar, as in Incluir.
            ParametroModoControleVendaCartao.DefinirBDados(Me.BDados)
            ParametroModoControleVendaCartao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction; a failure on any item leaves Complete unreached, so all deletes of the call
    ''' roll back.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroModoControleVendaCartaoBO As List(Of ParametroModoControleVendaCartaoBO),
                        Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()
            ' Checked on a first connection that is closed before the transaction scope is
            ' created.
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            'fecha a conexão iniciada acima... no escopo descarrega o banco de dados e reabre...
            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'abre conexão outra vez... agora dentro do escopo indicado
                Me.BDados.AbrirConexao()
                ' Each BO receives the in-scope connection before _excluir, in list order.
                For Each Parametro As ParametroModoControleVendaCartaoBO In ParametroModoControleVendaCartaoBO
                    Parametro.DefinirBDados(Me.BDados)
                    Parametro._excluir()
                Next
                ' Commits all deletes together when the scope is disposed; an empty list completes
                ' with nothing deleted.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item delete using the same permission check, close-and-reopen and RequiresNew
    ''' transaction steps as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroModoControleVendaCartaoBO As ParametroModoControleVendaCartaoBO,
                        Optional ByVal IcSincronizando As Boolean = False)


        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            'fecha a conexão iniciada acima... no escopo descarrega o banco de dados e reabre...
            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                'abre conexão outra vez... agora dentro do escopo indicado
                Me.BDados.AbrirConexao()
                ' The BO is given the connection opened inside this scope before it is deleted.
                ParametroModoControleVendaCartaoBO.DefinirBDados(Me.BDados)
                ParametroModoControleVendaCartaoBO._excluir()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub
#End Region

#Region "Métodos COM_PRIVATE"

    ''' <summary>
    ''' Accepts exactly five operation names, Consultar, Incluir, Alterar, Excluir and Imprimir, and
    ''' returns True for each; any other name throws ErroGenericoException rather than returning
    ''' False. The user is looked up first on every call, with this object's user and BancoDeDados.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim ir As Boolean = False
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                ir = True
            Case "Incluir"
                ir = True
            Case "Alterar"
                ir = True
            Case "Excluir"
                ir = True
            Case "Imprimir"
                ir = True
            ' An unknown name, such as Salvar, lands here and throws with that name in the
            ' message, so callers must pass one of the five exact strings above.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return ir
    End Function

#End Region

End Class
