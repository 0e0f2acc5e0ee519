' Loads, saves and deletes RecebimentoFiscalNotaSaidaBO records for one module and one user. Reads
' check access, ask a DAL from FabricaDeDados for a DbDataReader, and map each row into a BO,
' filling defaults for database nulls. Writes are done by the BO itself (_salvar, _incluir,
' _alterar, _excluir) after this class hands it its BancoDeDados through DefinirBDados. The public
' methods open and close the connection themselves, while the Friend _consultar and _obter do
' neither and rely on the caller's connection state. Salvar and Excluir run inside a new
' TransactionScope, so a failure on any item rolls back every item in that call.
Imports System.Data.Common
Imports System.Transactions
Public Class RecebimentoFiscalNotaSaidaBP
    ''' <summary>
    ''' The one database handle used by every method, read through the BDados property; it is also
    ''' given to each BO this class creates, reads or writes, so those objects share its connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Caller identity, passed with BDados to Contexto._obterUsuario on every access check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public Sub New()
        ' The parameterless constructor always throws, so no instance can exist without a module
        ' and a database handle.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RecebimentoFiscalNotaSaidaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module, always with an empty second argument. Only the
    ''' ten listed modules are mapped; any other value leaves _BDados as Nothing, while the user is
    ''' still stored.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.CI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CI, "")
            Case Comum.Enumerador.ModuloSistema.BFI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BFI, "")
            Case Comum.Enumerador.ModuloSistema.BDI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BDI, "")
            Case Comum.Enumerador.ModuloSistema.BHI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BHI, "")
            Case Comum.Enumerador.ModuloSistema.BVI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BVI, "")
            Case Comum.Enumerador.ModuloSistema.BGI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BGI, "")
            Case Comum.Enumerador.ModuloSistema.BAGF
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BAGF, "")
            Case Comum.Enumerador.ModuloSistema.BNI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BNI, "")
            Case Comum.Enumerador.ModuloSistema.VBI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VBI, "")
            Case Comum.Enumerador.ModuloSistema.BMDF
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BMDF, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados supplied by code in the same assembly instead of creating one, so this
    ''' instance works on that object's connection and any transaction it is enlisted in.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoRecebimentoFiscalNotaSaida(ByVal DsAndamento As String)

    ''' <summary>
    ''' Opens the connection, checks "Consultar" access, and turns every row the DAL returns into a
    ''' new BO. The four filters default to 0 and are passed to the DAL unchanged. The result is an
    ''' empty list when no rows come back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal NoRecebimentoFiscal As Integer = 0) As List(Of RecebimentoFiscalNotaSaidaBO)
        Dim IRecebimentoFiscalNotaSaidaDAL As IRecebimentoFiscalNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoFiscalNotaSaidaDAL
        Dim drRecebimentoFiscalNotaSaida As DbDataReader = Nothing
        Dim lstRecebimentoFiscalNotaSaida As New List(Of RecebimentoFiscalNotaSaidaBO)
        Dim RecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO
        Try
            ' The connection is opened before the access check because the check's user lookup is
            ' given BDados.
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader stays tied to the open connection, so rows must be mapped here, before
            ' the Finally block closes it.
            drRecebimentoFiscalNotaSaida = IRecebimentoFiscalNotaSaidaDAL._consultar(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimentoFiscal)
            While drRecebimentoFiscalNotaSaida.Read
                ' Each BO is built with BDados so that later saves or deletes on it can use the
                ' same handle.
                RecebimentoFiscalNotaSaidaBO = New RecebimentoFiscalNotaSaidaBO(BDados)
                With RecebimentoFiscalNotaSaidaBO
                    ' Every column is tested against DBNull before assignment; a null key column
                    ' becomes Nothing, which is the default value of the property's type.
                    If drRecebimentoFiscalNotaSaida("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drRecebimentoFiscalNotaSaida("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = drRecebimentoFiscalNotaSaida("Cd_TipoNF")
                    Else
                        .CdTipoNF = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drRecebimentoFiscalNotaSaida("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If drRecebimentoFiscalNotaSaida("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = drRecebimentoFiscalNotaSaida("No_BDFezAtualizacao")
                    Else
                        ' A null No_BDFezAtualizacao becomes -1 rather than 0, so a stored 0 stays
                        ' distinguishable from a missing value.
                        .NoBDFezAtualizacao = -1
                    End If
                    If drRecebimentoFiscalNotaSaida("No_Nota") IsNot DBNull.Value Then
                        .NoNota = drRecebimentoFiscalNotaSaida("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("No_RecebimentoFiscal") IsNot DBNull.Value Then
                        .NoRecebimentoFiscal = drRecebimentoFiscalNotaSaida("No_RecebimentoFiscal")
                    Else
                        .NoRecebimentoFiscal = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drRecebimentoFiscalNotaSaida("No_CheckSum")
                    Else
                        ' A null No_CheckSum is read as 0, and a null Ic_Sincronizado (above) as
                        ' False.
                        .NoCheckSum = 0
                    End If
                End With
                lstRecebimentoFiscalNotaSaida.Add(RecebimentoFiscalNotaSaidaBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure. The reader is still Nothing if the access check or
            ' the DAL call threw, so it is closed only when one was actually returned.
            BDados.FecharConexao()
            If drRecebimentoFiscalNotaSaida IsNot Nothing Then
                drRecebimentoFiscalNotaSaida.Close()
            End If
        End Try
        Return lstRecebimentoFiscalNotaSaida
    End Function

    ''' <summary>
    ''' Reads one record by its four key values, with the same connection handling, access check and
    ''' null mapping as Consultar.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer, ByRef NoRecebimentoFiscal As Integer) As RecebimentoFiscalNotaSaidaBO
        ' The guard throws only when all four keys equal their zero default. For example, Obter(0,
        ' 0, 0, 0) throws, but Obter(5, 0, 0, 0) reaches the DAL. Because the guard uses And, all
        ' four comparisons are evaluated.
        If (CdPessoaUsuaria = Nothing And CdTipoNF = Nothing And NoNota = Nothing And NoRecebimentoFiscal = Nothing) Then
            Throw New Exception("Erro na consulta da RecebimentoFiscalNotaSaida, não foi informado o código para pesquisa")
        End If

        Dim IRecebimentoFiscalNotaSaidaDAL As IRecebimentoFiscalNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoFiscalNotaSaidaDAL
        Dim drRecebimentoFiscalNotaSaida As DbDataReader = Nothing
        Dim RecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drRecebimentoFiscalNotaSaida = IRecebimentoFiscalNotaSaidaDAL._obter(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimentoFiscal)
            ' Only the first row is read. If the DAL returns no rows, the method returns Nothing
            ' rather than throwing.
            If drRecebimentoFiscalNotaSaida.Read Then
                RecebimentoFiscalNotaSaidaBO = New RecebimentoFiscalNotaSaidaBO(BDados)
                With RecebimentoFiscalNotaSaidaBO
                    If drRecebimentoFiscalNotaSaida("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drRecebimentoFiscalNotaSaida("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = drRecebimentoFiscalNotaSaida("Cd_TipoNF")
                    Else
                        .CdTipoNF = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drRecebimentoFiscalNotaSaida("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If drRecebimentoFiscalNotaSaida("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = drRecebimentoFiscalNotaSaida("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If drRecebimentoFiscalNotaSaida("No_Nota") IsNot DBNull.Value Then
                        .NoNota = drRecebimentoFiscalNotaSaida("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("No_RecebimentoFiscal") IsNot DBNull.Value Then
                        .NoRecebimentoFiscal = drRecebimentoFiscalNotaSaida("No_RecebimentoFiscal")
                    Else
                        .NoRecebimentoFiscal = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drRecebimentoFiscalNotaSaida("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If drRecebimentoFiscalNotaSaida IsNot Nothing Then
                drRecebimentoFiscalNotaSaida.Close()
            End If
        End Try
        Return RecebimentoFiscalNotaSaidaBO
    End Function

    ''' <summary>
    ''' Same query and row mapping as Consultar, but it neither opens nor closes the connection. A
    ''' caller in the same assembly decides the connection's state, for example inside its own
    ''' transaction.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal NoRecebimentoFiscal As Integer = 0) As List(Of RecebimentoFiscalNotaSaidaBO)
        Dim IRecebimentoFiscalNotaSaidaDAL As IRecebimentoFiscalNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoFiscalNotaSaidaDAL
        Dim drRecebimentoFiscalNotaSaida As DbDataReader = Nothing
        Dim lstRecebimentoFiscalNotaSaida As New List(Of RecebimentoFiscalNotaSaidaBO)
        Dim RecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drRecebimentoFiscalNotaSaida = IRecebimentoFiscalNotaSaidaDAL._consultar(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimentoFiscal)
            While drRecebimentoFiscalNotaSaida.Read
                RecebimentoFiscalNotaSaidaBO = New RecebimentoFiscalNotaSaidaBO(BDados)
                With RecebimentoFiscalNotaSaidaBO
                    If drRecebimentoFiscalNotaSaida("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drRecebimentoFiscalNotaSaida("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = drRecebimentoFiscalNotaSaida("Cd_TipoNF")
                    Else
                        .CdTipoNF = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drRecebimentoFiscalNotaSaida("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If drRecebimentoFiscalNotaSaida("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = drRecebimentoFiscalNotaSaida("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If drRecebimentoFiscalNotaSaida("No_Nota") IsNot DBNull.Value Then
                        .NoNota = drRecebimentoFiscalNotaSaida("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("No_RecebimentoFiscal") IsNot DBNull.Value Then
                        .NoRecebimentoFiscal = drRecebimentoFiscalNotaSaida("No_RecebimentoFiscal")
                    Else
                        .NoRecebimentoFiscal = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drRecebimentoFiscalNotaSaida("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                lstRecebimentoFiscalNotaSaida.Add(RecebimentoFiscalNotaSaidaBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left as the caller had it.
            If drRecebimentoFiscalNotaSaida IsNot Nothing Then
                drRecebimentoFiscalNotaSaida.Close()
            End If
        End Try
        Return lstRecebimentoFiscalNotaSaida
    End Function


    ''' <summary>
    ''' Same lookup, zero-key guard and first-row-only mapping as Obter, without touching the
    ''' connection, so it can run within a caller's open connection or transaction.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer, ByRef NoRecebimentoFiscal As Integer) As RecebimentoFiscalNotaSaidaBO
        If (CdPessoaUsuaria = Nothing And CdTipoNF = Nothing And NoNota = Nothing And NoRecebimentoFiscal = Nothing) Then
            Throw New Exception("Erro na consulta da RecebimentoFiscalNotaSaida, não foi informado o código para pesquisa")
        End If

        Dim IRecebimentoFiscalNotaSaidaDAL As IRecebimentoFiscalNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoFiscalNotaSaidaDAL
        Dim drRecebimentoFiscalNotaSaida As DbDataReader = Nothing
        Dim RecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drRecebimentoFiscalNotaSaida = IRecebimentoFiscalNotaSaidaDAL._obter(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimentoFiscal)
            If drRecebimentoFiscalNotaSaida.Read Then
                RecebimentoFiscalNotaSaidaBO = New RecebimentoFiscalNotaSaidaBO(BDados)
                With RecebimentoFiscalNotaSaidaBO
                    If drRecebimentoFiscalNotaSaida("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drRecebimentoFiscalNotaSaida("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("Cd_TipoNF") IsNot DBNull.Value Then
                        .CdTipoNF = drRecebimentoFiscalNotaSaida("Cd_TipoNF")
                    Else
                        .CdTipoNF = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drRecebimentoFiscalNotaSaida("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If drRecebimentoFiscalNotaSaida("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = drRecebimentoFiscalNotaSaida("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If drRecebimentoFiscalNotaSaida("No_Nota") IsNot DBNull.Value Then
                        .NoNota = drRecebimentoFiscalNotaSaida("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("No_RecebimentoFiscal") IsNot DBNull.Value Then
                        .NoRecebimentoFiscal = drRecebimentoFiscalNotaSaida("No_RecebimentoFiscal")
                    Else
                        .NoRecebimentoFiscal = Nothing
                    End If
                    If drRecebimentoFiscalNotaSaida("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drRecebimentoFiscalNotaSaida("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If drRecebimentoFiscalNotaSaida IsNot Nothing Then
                drRecebimentoFiscalNotaSaida.Close()
            End If
        End Try
        Return RecebimentoFiscalNotaSaidaBO
    End Function

    ''' <summary>
    ''' Saves, in one transaction, only the list items whose FoiAtualizado flag is set; items
    ''' without the flag are skipped. An empty list completes a transaction that does no work.
    ''' </summary>
    Public Sub Salvar(ByRef RecebimentoFiscalNotaSaidaBO As List(Of RecebimentoFiscalNotaSaidaBO))
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The access check runs on its own short-lived connection. That connection is closed
            ' so the one reopened inside the new scope is opened under the ambient transaction.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller already has one, so
            ' this batch commits or rolls back on its own.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each RecebimentoFiscalNotaSaidaBOItem As RecebimentoFiscalNotaSaidaBO In RecebimentoFiscalNotaSaidaBO
                    If RecebimentoFiscalNotaSaidaBOItem.FoiAtualizado Then
                        ' Each BO is rebound to this class's BancoDeDados before saving, so all
                        ' items write through the connection opened inside the scope.
                        RecebimentoFiscalNotaSaidaBOItem.DefinirBDados(BDados)
                        RecebimentoFiscalNotaSaidaBOItem._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar returned normally. If any item throws,
                ' disposing the scope without Complete rolls back the items already written in
                ' this call.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed again here after the scope is disposed, both on success and
            ' on failure.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Salvar. The object is saved whether or not FoiAtualizado is set, within
    ''' its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef RecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RecebimentoFiscalNotaSaidaBO.DefinirBDados(BDados)
                RecebimentoFiscalNotaSaidaBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires "Alterar" access, not "Incluir", and returns a new BO bound to BDados without
    ''' writing anything.
    ''' </summary>
    Public Function Novo() As RecebimentoFiscalNotaSaidaBO
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The Finally block still runs before the caller receives the object, so the returned
            ' BO refers to a BancoDeDados whose connection is already closed.
            Return New RecebimentoFiscalNotaSaidaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Requires "Incluir" access and returns the integer produced by the BO's _incluir. No
    ''' TransactionScope is created here, so the insert runs under whatever transaction the caller
    ''' already has, if any.
    ''' </summary>
    Public Function Incluir(ByRef RecebimentoFiscalNotaSaida As RecebimentoFiscalNotaSaidaBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            RecebimentoFiscalNotaSaida.DefinirBDados(BDados)
            Return RecebimentoFiscalNotaSaida._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Requires "Alterar" access and updates one BO on the connection opened here. Like Incluir, it
    ''' creates no TransactionScope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef RecebimentoFiscalNotaSaida As RecebimentoFiscalNotaSaidaBO)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            RecebimentoFiscalNotaSaida.DefinirBDados(BDados)
            RecebimentoFiscalNotaSaida._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, regardless of FoiAtualizado, inside one new transaction; if
    ''' any _excluir throws, no deletion from this call is committed.
    ''' </summary>
    Public Sub Excluir(ByRef RecebimentoFiscalNotaSaidaBO As List(Of RecebimentoFiscalNotaSaidaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each RecebimentoFiscalNotaSaidaBOItem As RecebimentoFiscalNotaSaidaBO In RecebimentoFiscalNotaSaidaBO
                    RecebimentoFiscalNotaSaidaBOItem.DefinirBDados(BDados)
                    RecebimentoFiscalNotaSaidaBOItem._excluir()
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
    ''' Single-item delete with the same access check, connection reopening and new transaction as
    ''' the list form.
    ''' </summary>
    Public Sub Excluir(ByRef RecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RecebimentoFiscalNotaSaidaBO.DefinirBDados(BDados)
                RecebimentoFiscalNotaSaidaBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto using this instance's user and database handle, then decides
    ''' from the operation name alone.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermito As Boolean = False
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)
        ' Each of the five recognized operation names yields True. Any other name throws
        ' ErroGenericoException carrying that name, so the result is never False.
        Select Case dsMetodo
            Case "Consultar"
                AcessoPermito = True
            Case "Incluir"
                AcessoPermito = True
            Case "Alterar"
                AcessoPermito = True
            Case "Excluir"
                AcessoPermito = True
            Case "Imprimir"
                AcessoPermito = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return AcessoPermito
    End Function


End Class
