' Loads, saves, creates and deletes discount-loyalty-administrator exit-note records, each
' represented as a DescontoFidelidadeAdministradoraNotaSaidaBO. Every public method opens the
' shared BancoDeDados connection, runs the _acessoPermitido check, does its work and closes the
' connection in a Finally block. Reads come from a data reader returned by a DAL that
' FabricaDeDados builds, and each row is copied field by field into a new BO bound to the same
' BancoDeDados. Multi-item saves and deletes run inside a new TransactionScope, so either every
' item is written or none is. The Friend _consultar and _obter variants skip opening and closing
' the connection and leave that to the caller.
Option Strict On
Imports System.Transactions
Imports System.Math

Public Class DescontoFidelidadeAdministradoraNotaSaidaBP

    ''' <summary>
    ''' Connection wrapper shared by this class and by every BO it creates or is handed through
    ''' DefinirBDados. It stays Nothing if the module passed to the public constructor is not one of
    ''' the cases listed there.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identity handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module, or with an existing
    ''' BancoDeDados through the Friend constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe DescontoFidelidadeAdministradoraNotaSaidaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module, always with an empty second argument. Any module
    ''' value not listed leaves _BDados as Nothing, and a later call through BDados then throws.
    ''' Both parameters are ByRef but are only read.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        MyBase.New()
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.AcessoLivreAdministrador
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AcessoLivreAdministrador, "")
            Case Comum.Enumerador.ModuloSistema.AcessoLivreAlunos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AcessoLivreAlunos, "")
            Case Comum.Enumerador.ModuloSistema.CorretoraSeguros
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CorretoraSeguros, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.Comum
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comum, "")
            Case Comum.Enumerador.ModuloSistema.NFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.SBS
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SBS, "")
            Case Comum.Enumerador.ModuloSistema.NFCe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFCe, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Comum.Enumerador.ModuloSistema.Gesplan
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Gesplan, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a caller's BancoDeDados instead of creating one. Code holding an open connection,
    ''' possibly inside a transaction, can share it with this class and with the Friend
    ''' _consultar/_obter methods.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoDescontoFidelidadeAdministradoraNotaSaida(ByVal DsAndamento As String)


    ''' <summary>
    ''' Returns every matching row as a BO list. Each filter goes to the DAL unchanged, and 0 is the
    ''' value used for any filter the caller omits.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdDescontoFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoNota As Integer = 0) As List(Of DescontoFidelidadeAdministradoraNotaSaidaBO)
        Dim FabricaDeDadosDAL As IDescontoFidelidadeAdministradoraNotaSaidaDAL
        FabricaDeDadosDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL()
        Dim drDescontoFidelidadeAdministradoraNotaSaida As Common.DbDataReader = Nothing
        Dim DescontoFidelidadeAdministradoraNotaSaidaListBO As New List(Of DescontoFidelidadeAdministradoraNotaSaidaBO)
        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through BDados.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drDescontoFidelidadeAdministradoraNotaSaida = FabricaDeDadosDAL._consultar(Me.BDados, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota)
            ' Builds one BO per row. The BO receives BDados so it can later save or delete itself
            ' over the same connection.
            Do While drDescontoFidelidadeAdministradoraNotaSaida.Read()
                Dim DescontoFidelidadeAdministradoraNotaSaidaBO As New DescontoFidelidadeAdministradoraNotaSaidaBO(Me.BDados)
                With DescontoFidelidadeAdministradoraNotaSaidaBO
                    ' A DBNull column is stored as Nothing, which for Integer and Byte properties
                    ' is 0. A NULL in the database and a stored 0 therefore produce the same BO
                    ' value.
                    If drDescontoFidelidadeAdministradoraNotaSaida("Cd_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = CType(drDescontoFidelidadeAdministradoraNotaSaida("Cd_DescontoFidelidadeAdministradora"), Integer)
                    Else
                        .CdDescontoFidelidadeAdministradora = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(drDescontoFidelidadeAdministradoraNotaSaida("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(drDescontoFidelidadeAdministradoraNotaSaida("Cd_TipoNF"), Byte)
                    Else
                        .CdTipoNF = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CType(drDescontoFidelidadeAdministradoraNotaSaida("No_Nota"), Integer)
                    Else
                        .NoNota = Nothing
                    End If

                    ' The checksum column is copied along with the key fields, so the BO carries
                    ' whatever the DAL returned for it.
                    If drDescontoFidelidadeAdministradoraNotaSaida("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(drDescontoFidelidadeAdministradoraNotaSaida("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                DescontoFidelidadeAdministradoraNotaSaidaListBO.Add(DescontoFidelidadeAdministradoraNotaSaidaBO)
            Loop
        Catch exc As Exception
            Throw exc
        Finally
            ' The Finally block runs on success and on any exception. The connection is closed
            ' first and the reader after it, and the reader is closed only when the DAL call got
            ' far enough to return one.
            Me.BDados.FecharConexao()
            If drDescontoFidelidadeAdministradoraNotaSaida IsNot Nothing Then
                drDescontoFidelidadeAdministradoraNotaSaida.Close()
            End If
        End Try
        ' With no matching rows the result is an empty list, never Nothing.
        Return DescontoFidelidadeAdministradoraNotaSaidaListBO
    End Function

    ''' <summary>
    ''' Fetches a single record by the three key values and returns Nothing when the DAL yields no
    ''' row. The parameters are ByRef but are only read.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As DescontoFidelidadeAdministradoraNotaSaidaBO
        ' And is not short-circuiting, so all three comparisons are evaluated. The call is
        ' rejected only when all three keys are 0. For example, (5, 0, 0) passes and is sent to
        ' the DAL as given.
        If CdPessoaUsuaria = Nothing And CdTipoNF = Nothing And NoNota = Nothing Then
            Throw New Exception("Erro na consulta da DescontoFidelidadeAdministradoraNotaSaida, não foi informado o código para pesquisa")
        End If

        Dim FabricaDeDadosDAL As IDescontoFidelidadeAdministradoraNotaSaidaDAL
        FabricaDeDadosDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL()
        Dim drDescontoFidelidadeAdministradoraNotaSaida As Common.DbDataReader = Nothing
        Dim DescontoFidelidadeAdministradoraNotaSaidaBO As DescontoFidelidadeAdministradoraNotaSaidaBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drDescontoFidelidadeAdministradoraNotaSaida = FabricaDeDadosDAL._obter(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            ' Only the first row is read, and any further rows the reader holds are ignored.
            If drDescontoFidelidadeAdministradoraNotaSaida.Read() Then

                DescontoFidelidadeAdministradoraNotaSaidaBO = New DescontoFidelidadeAdministradoraNotaSaidaBO(Me.BDados)
                With DescontoFidelidadeAdministradoraNotaSaidaBO
                    If drDescontoFidelidadeAdministradoraNotaSaida("Cd_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = CType(drDescontoFidelidadeAdministradoraNotaSaida("Cd_DescontoFidelidadeAdministradora"), Integer)
                    Else
                        .CdDescontoFidelidadeAdministradora = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(drDescontoFidelidadeAdministradoraNotaSaida("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(drDescontoFidelidadeAdministradoraNotaSaida("Cd_TipoNF"), Byte)
                    Else
                        .CdTipoNF = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CType(drDescontoFidelidadeAdministradoraNotaSaida("No_Nota"), Integer)
                    Else
                        .NoNota = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(drDescontoFidelidadeAdministradoraNotaSaida("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If
        Catch exc As Exception
            Throw exc
        Finally
            Me.BDados.FecharConexao()
            If drDescontoFidelidadeAdministradoraNotaSaida IsNot Nothing Then
                drDescontoFidelidadeAdministradoraNotaSaida.Close()
            End If
        End Try
        Return DescontoFidelidadeAdministradoraNotaSaidaBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, except that it never opens or closes the connection. The caller
    ''' must already have BDados open, for example inside its own transaction, before calling. The
    ''' permission check still runs and needs that open connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdDescontoFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoNota As Integer = 0) As List(Of DescontoFidelidadeAdministradoraNotaSaidaBO)
        Dim FabricaDeDadosDAL As IDescontoFidelidadeAdministradoraNotaSaidaDAL
        FabricaDeDadosDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL()
        Dim drDescontoFidelidadeAdministradoraNotaSaida As Common.DbDataReader = Nothing
        Dim DescontoFidelidadeAdministradoraNotaSaidaListBO As New List(Of DescontoFidelidadeAdministradoraNotaSaidaBO)
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drDescontoFidelidadeAdministradoraNotaSaida = FabricaDeDadosDAL._consultar(Me.BDados, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota)
            Do While drDescontoFidelidadeAdministradoraNotaSaida.Read()
                Dim DescontoFidelidadeAdministradoraNotaSaidaBO As New DescontoFidelidadeAdministradoraNotaSaidaBO(Me.BDados)
                With DescontoFidelidadeAdministradoraNotaSaidaBO
                    If drDescontoFidelidadeAdministradoraNotaSaida("Cd_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = CType(drDescontoFidelidadeAdministradoraNotaSaida("Cd_DescontoFidelidadeAdministradora"), Integer)
                    Else
                        .CdDescontoFidelidadeAdministradora = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(drDescontoFidelidadeAdministradoraNotaSaida("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(drDescontoFidelidadeAdministradoraNotaSaida("Cd_TipoNF"), Byte)
                    Else
                        .CdTipoNF = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CType(drDescontoFidelidadeAdministradoraNotaSaida("No_Nota"), Integer)
                    Else
                        .NoNota = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(drDescontoFidelidadeAdministradoraNotaSaida("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                DescontoFidelidadeAdministradoraNotaSaidaListBO.Add(DescontoFidelidadeAdministradoraNotaSaidaBO)
            Loop
        Catch exc As Exception
            Throw exc
        Finally
            ' Only the reader is closed here, and the connection is left in the state the caller
            ' opened it.
            If drDescontoFidelidadeAdministradoraNotaSaida IsNot Nothing Then
                drDescontoFidelidadeAdministradoraNotaSaida.Close()
            End If
        End Try
        Return DescontoFidelidadeAdministradoraNotaSaidaListBO
    End Function

    ''' <summary>
    ''' Same lookup as Obter, with the same all-zero rejection and single-row read. The caller owns
    ''' the connection's opening and closing.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As DescontoFidelidadeAdministradoraNotaSaidaBO
        If CdPessoaUsuaria = Nothing And CdTipoNF = Nothing And NoNota = Nothing Then
            Throw New Exception("Erro na consulta da DescontoFidelidadeAdministradoraNotaSaida, não foi informado o código para pesquisa")
        End If

        Dim FabricaDeDadosDAL As IDescontoFidelidadeAdministradoraNotaSaidaDAL
        FabricaDeDadosDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL()
        Dim drDescontoFidelidadeAdministradoraNotaSaida As Common.DbDataReader = Nothing
        Dim DescontoFidelidadeAdministradoraNotaSaidaBO As DescontoFidelidadeAdministradoraNotaSaidaBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drDescontoFidelidadeAdministradoraNotaSaida = FabricaDeDadosDAL._obter(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            If drDescontoFidelidadeAdministradoraNotaSaida.Read() Then

                DescontoFidelidadeAdministradoraNotaSaidaBO = New DescontoFidelidadeAdministradoraNotaSaidaBO(Me.BDados)
                With DescontoFidelidadeAdministradoraNotaSaidaBO
                    If drDescontoFidelidadeAdministradoraNotaSaida("Cd_DescontoFidelidadeAdministradora") IsNot DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = CType(drDescontoFidelidadeAdministradoraNotaSaida("Cd_DescontoFidelidadeAdministradora"), Integer)
                    Else
                        .CdDescontoFidelidadeAdministradora = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(drDescontoFidelidadeAdministradoraNotaSaida("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = CType(drDescontoFidelidadeAdministradoraNotaSaida("Cd_TipoNF"), Byte)
                    Else
                        .CdTipoNF = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("No_Nota") IsNot DBNull.Value Then
                        .NoNota = CType(drDescontoFidelidadeAdministradoraNotaSaida("No_Nota"), Integer)
                    Else
                        .NoNota = Nothing
                    End If

                    If drDescontoFidelidadeAdministradoraNotaSaida("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(drDescontoFidelidadeAdministradoraNotaSaida("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If
        Catch exc As Exception
            Throw exc
        Finally
            If drDescontoFidelidadeAdministradoraNotaSaida IsNot Nothing Then
                drDescontoFidelidadeAdministradoraNotaSaida.Close()
            End If
        End Try
        Return DescontoFidelidadeAdministradoraNotaSaidaBO
    End Function

    ''' <summary>
    ''' Saves a batch atomically. Only items that report FoiAtualizado are written, and all of them
    ''' are written in one transaction.
    ''' </summary>
    Public Sub Salvar(ByRef DescontoFidelidadeAdministradoraNotaSaidaBO As List(Of DescontoFidelidadeAdministradoraNotaSaidaBO))
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed before the scope starts.
            ' Reopening it inside the scope at the next step lets it enlist in the new ambient
            ' transaction.
            Me.BDados.FecharConexao()
            ' RequiresNew gives this batch its own transaction, independent of any transaction
            ' already active on the calling thread.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each DescontoFidelidadeAdministradoraNotaSaida As DescontoFidelidadeAdministradoraNotaSaidaBO In DescontoFidelidadeAdministradoraNotaSaidaBO
                    ' Items that were not changed are skipped entirely, so they are neither
                    ' rebound to BDados nor saved.
                    If DescontoFidelidadeAdministradoraNotaSaida.FoiAtualizado() Then
                        ' Rebinds the BO to this class's connection, since it may have been
                        ' created or loaded through a different BancoDeDados.
                        DescontoFidelidadeAdministradoraNotaSaida.DefinirBDados(Me.BDados)
                        DescontoFidelidadeAdministradoraNotaSaida._salvar()
                    End If
                Next
                ' Complete is reached only when every _salvar succeeded. If any item throws, the
                ' scope is disposed without Complete and the writes already made in it are rolled
                ' back.
                ts.Complete()
            End Using
        Catch exc As Exception
            Throw exc
        Finally
            ' Closes the connection opened inside the scope, after the scope has been disposed. On
            ' the permission-failure path it closes the check's connection instead.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves one BO in its own new transaction. Unlike the list overload, it does not consult
    ''' FoiAtualizado and always calls _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef DescontoFidelidadeAdministradoraNotaSaidaBO As DescontoFidelidadeAdministradoraNotaSaidaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                DescontoFidelidadeAdministradoraNotaSaidaBO.DefinirBDados(Me.BDados)
                DescontoFidelidadeAdministradoraNotaSaidaBO._salvar()
                ts.Complete()
            End Using
        Catch exc As Exception
            Throw exc
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty BO bound to BDados after the "Alterar" permission check. The Finally block
    ''' still runs after Return, so the connection is closed by the time the caller receives the BO.
    ''' </summary>
    Public Function Novo() As DescontoFidelidadeAdministradoraNotaSaidaBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New DescontoFidelidadeAdministradoraNotaSaidaBO(Me.BDados)
        Catch exc As Exception
            Throw exc
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record and passes back whatever Integer _incluir returns. No TransactionScope is
    ''' created here, so the insert joins any ambient transaction the caller already has.
    ''' </summary>
    Public Function Incluir(ByRef DescontoFidelidadeAdministradoraNotaSaida As DescontoFidelidadeAdministradoraNotaSaidaBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            DescontoFidelidadeAdministradoraNotaSaida.DefinirBDados(Me.BDados)
            Return DescontoFidelidadeAdministradoraNotaSaida._incluir()
        Catch exc As Exception
            Throw exc
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record over this class's connection, without creating a transaction of its own.
    ''' </summary>
    Public Sub Alterar(ByRef DescontoFidelidadeAdministradoraNotaSaida As DescontoFidelidadeAdministradoraNotaSaidaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            DescontoFidelidadeAdministradoraNotaSaida.DefinirBDados(Me.BDados)
            DescontoFidelidadeAdministradoraNotaSaida._alterar()
        Catch exc As Exception
            Throw exc
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction, with no FoiAtualizado filter. A
    ''' failure on any item rolls back the deletes already made in the scope.
    ''' </summary>
    Public Sub Excluir(ByRef DescontoFidelidadeAdministradoraNotaSaidaBO As List(Of DescontoFidelidadeAdministradoraNotaSaidaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            ' Same sequence as the batch Salvar: the check's connection is closed, then reopened
            ' inside the scope so the deletes enlist in it.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each DescontoFidelidadeAdministradoraNotaSaida As DescontoFidelidadeAdministradoraNotaSaidaBO In DescontoFidelidadeAdministradoraNotaSaidaBO
                    DescontoFidelidadeAdministradoraNotaSaida.DefinirBDados(Me.BDados)
                    DescontoFidelidadeAdministradoraNotaSaida._excluir()
                Next
                ts.Complete()
            End Using
        Catch exc As Exception
            Throw exc
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one record in its own new transaction, with the same open, check, close and reopen
    ''' sequence as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef DescontoFidelidadeAdministradoraNotaSaidaBO As DescontoFidelidadeAdministradoraNotaSaidaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                DescontoFidelidadeAdministradoraNotaSaidaBO.DefinirBDados(Me.BDados)
                DescontoFidelidadeAdministradoraNotaSaidaBO._excluir()
                ts.Complete()
            End Using
        Catch exc As Exception
            Throw exc
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the user through Contexto._obterUsuario using BDados, so BDados must be open before
    ''' this is called. Each of the five recognized operation names returns True. Any other name
    ''' throws ErroGenericoException instead of returning False, so a misspelled name such as
    ''' "Consulta" surfaces as an error rather than as a denial. No method in this class passes
    ''' "Imprimir".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim icPermitir As Boolean = False
        Dim UsuarioBO As UsuarioBO
        UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)


        Select Case dsMetodo
            Case "Consultar"
                icPermitir = True
            Case "Incluir"
                icPermitir = True
            Case "Alterar"
                icPermitir = True
            Case "Excluir"
                icPermitir = True
            Case "Imprimir"
                icPermitir = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return icPermitir
    End Function

End Class
