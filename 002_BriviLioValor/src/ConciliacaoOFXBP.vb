' Acts as the business layer for OFX reconciliation records. It holds one BancoDeDados, chosen by
' system module or passed in by the caller, together with the caller's UsuarioVO. Reads go through
' the data-access object from FabricaDeDados, and each row is mapped into a ConciliacaoOFXBO.
' Writes give the entity this class's BDados and then call the entity's own _salvar, _incluir,
' _alterar or _excluir. Public methods check access through _acessoPermitido and open and close
' the connection themselves, while the Friend _consultar and _obter never touch the connection, so
' their caller must already have opened it.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.ValorNFe
Imports BriviLio.ValorCTe



Public Class ConciliacaoOFXBP
    ''' <summary>
    ''' Every method uses this database object and hands it to each ConciliacaoOFXBO it builds or
    ''' writes. It stays Nothing when the module constructor receives a value that is not in its
    ''' Select Case.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' This always throws, so an instance can only come from a constructor that supplies a module
    ''' or an existing BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ConciliacaoOFXBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module produces a new BancoDeDados for that same module with an empty second
    ''' argument. Any other module value leaves _BDados as Nothing, and the first AbrirConexao call
    ''' then fails.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.cPadrao8
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.cPadrao8, "")
            Case Enumerador.ModuloSistema.cPadrao16
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.cPadrao16, "")
            Case Enumerador.ModuloSistema.cNfe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.cNfe, "")
            Case Enumerador.ModuloSistema.cCTe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.cCTe, "")
            Case Enumerador.ModuloSistema.cRecibo
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.cRecibo, "")
            Case Enumerador.ModuloSistema.cMDFe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.cMDFe, "")
            Case Enumerador.ModuloSistema.cSerAutenticador
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.cSerAutenticador, "")
            Case Enumerador.ModuloSistema.cBoleto
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.cBoleto, "")
            Case Enumerador.ModuloSistema.cSPREDFe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.cSPREDFe, "")
            Case Enumerador.ModuloSistema.cNFCom
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.cNFCom, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' This reuses the caller's BancoDeDados instance instead of creating one, so the connection
    ''' this class opens and closes is the same object the caller holds.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoConciliacaoOFX(ByVal DsAndamento As String)

    ''' <summary>
    ''' The three filters default to 0 and are passed to the data-access query unchanged. The result
    ''' is a new list with one entity per returned row, and it is empty when no row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdConciliacaoOFX As Integer = 0,
                              Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal CdUsuario As Integer = 0) As List(Of ConciliacaoOFXBO)
        Dim ConciliacaoOFXDAL As IConciliacaoOFXDAL = FabricaDeDados.FabricarConciliacaoOFXDAL()
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim ConciliacaoOFXBOL As New List(Of ConciliacaoOFXBO)

        Try
            ' The connection opens before the access check because _acessoPermitido loads the user
            ' through Contexto with this same BDados.
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = ConciliacaoOFXDAL._consultar(Me.BDados, CdConciliacaoOFX, CdPessoaUsuaria, CdUsuario)
            While Reader.Read()
                Dim ConciliacaoOFXBO As New ConciliacaoOFXBO(Me.BDados)
                With ConciliacaoOFXBO
                    ' Each nullable column falls back to a default: 0 for the codes and checksum,
                    ' DateTime.MinValue for the date. A stored NULL therefore reads the same as a
                    ' stored 0.
                    If (Reader.Item("Cd_ConciliacaoOFX") IsNot DBNull.Value) Then
                        .CdConciliacaoOFX = CType(Reader.Item("Cd_ConciliacaoOFX"), Integer)
                    Else
                        .CdConciliacaoOFX = 0
                    End If
                    If (Reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = CType(Reader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If (Reader.Item("Cd_Usuario") IsNot DBNull.Value) Then
                        .CdUsuario = CType(Reader.Item("Cd_Usuario"), Integer)
                    Else
                        .CdUsuario = 0
                    End If
                    If (Reader.Item("Dt_Atualizacao") IsNot DBNull.Value) Then
                        .DtAtualizacao = CType(Reader.Item("Dt_Atualizacao"), DateTime)
                    Else
                        .DtAtualizacao = DateTime.MinValue
                    End If

                    If (Reader.Item("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = CType(Reader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ConciliacaoOFXBOL.Add(ConciliacaoOFXBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' This runs on success and on failure alike, closing the connection first and then the
            ' reader if the query got far enough to return one.
            Me.BDados.FecharConexao()
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try

        Return ConciliacaoOFXBOL
    End Function

    ''' <summary>
    ''' This rejects the call only when both codes are 0. For example, (5, 0) and (0, 7) go to the
    ''' query, but (0, 0) throws before any connection is opened. It returns Nothing when no row
    ''' matches.
    ''' </summary>
    Public Function Obter(ByRef CdConciliacaoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As ConciliacaoOFXBO
        If CdConciliacaoOFX = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ConciliacaoOFX, não foi informado o código para pesquisa")
        End If

        Dim ConciliacaoOFXDAL As IConciliacaoOFXDAL = FabricaDeDados.FabricarConciliacaoOFXDAL()
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim ConciliacaoOFXBO As ConciliacaoOFXBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = ConciliacaoOFXDAL._obter(Me.BDados, CdConciliacaoOFX, CdPessoaUsuaria)
            ' Only the first row is mapped; any further rows the query returns are ignored.
            If Reader.Read() Then
                ConciliacaoOFXBO = New ConciliacaoOFXBO(Me.BDados)
                With ConciliacaoOFXBO
                    If (Reader.Item("Cd_ConciliacaoOFX") IsNot DBNull.Value) Then
                        .CdConciliacaoOFX = CType(Reader.Item("Cd_ConciliacaoOFX"), Integer)
                    Else
                        .CdConciliacaoOFX = 0
                    End If
                    If (Reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = CType(Reader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If (Reader.Item("Cd_Usuario") IsNot DBNull.Value) Then
                        .CdUsuario = CType(Reader.Item("Cd_Usuario"), Integer)
                    Else
                        .CdUsuario = 0
                    End If
                    If (Reader.Item("Dt_Atualizacao") IsNot DBNull.Value) Then
                        .DtAtualizacao = CType(Reader.Item("Dt_Atualizacao"), DateTime)
                    Else
                        .DtAtualizacao = DateTime.MinValue
                    End If

                    If (Reader.Item("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = CType(Reader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
        Return ConciliacaoOFXBO
    End Function

    ''' <summary>
    ''' This does the same mapping as Consultar but neither opens nor closes the connection, so it
    ''' can run on a connection the caller already opened, such as one inside a transaction scope.
    ''' Only the reader is closed.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdConciliacaoOFX As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdUsuario As Integer = 0) As List(Of ConciliacaoOFXBO)
        Dim ConciliacaoOFXDAL As IConciliacaoOFXDAL = FabricaDeDados.FabricarConciliacaoOFXDAL()
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim ConciliacaoOFXBOL As New List(Of ConciliacaoOFXBO)

        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = ConciliacaoOFXDAL._consultar(Me.BDados, CdConciliacaoOFX, CdPessoaUsuaria, CdUsuario)
            While Reader.Read()
                Dim ConciliacaoOFXBO As New ConciliacaoOFXBO(Me.BDados)
                With ConciliacaoOFXBO
                    If (Reader.Item("Cd_ConciliacaoOFX") IsNot DBNull.Value) Then
                        .CdConciliacaoOFX = CType(Reader.Item("Cd_ConciliacaoOFX"), Integer)
                    Else
                        .CdConciliacaoOFX = 0
                    End If
                    If (Reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = CType(Reader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If (Reader.Item("Cd_Usuario") IsNot DBNull.Value) Then
                        .CdUsuario = CType(Reader.Item("Cd_Usuario"), Integer)
                    Else
                        .CdUsuario = 0
                    End If
                    If (Reader.Item("Dt_Atualizacao") IsNot DBNull.Value) Then
                        .DtAtualizacao = CType(Reader.Item("Dt_Atualizacao"), DateTime)
                    Else
                        .DtAtualizacao = DateTime.MinValue
                    End If

                    If (Reader.Item("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = CType(Reader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ConciliacaoOFXBOL.Add(ConciliacaoOFXBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try

        Return ConciliacaoOFXBOL
    End Function

    ''' <summary>
    ''' This works like Obter, with the same (0, 0) rejection and Nothing for no row, but leaves the
    ''' connection state entirely to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdConciliacaoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As ConciliacaoOFXBO
        If CdConciliacaoOFX = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ConciliacaoOFX, não foi informado o código para pesquisa")
        End If

        Dim ConciliacaoOFXDAL As IConciliacaoOFXDAL = FabricaDeDados.FabricarConciliacaoOFXDAL()
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim ConciliacaoOFXBO As ConciliacaoOFXBO = Nothing

        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' If the caller has not opened BDados, this data-access call is the point where that
            ' shows up.
            Reader = ConciliacaoOFXDAL._obter(Me.BDados, CdConciliacaoOFX, CdPessoaUsuaria)
            If Reader.Read() Then
                ConciliacaoOFXBO = New ConciliacaoOFXBO(Me.BDados)
                With ConciliacaoOFXBO
                    If (Reader.Item("Cd_ConciliacaoOFX") IsNot DBNull.Value) Then
                        .CdConciliacaoOFX = CType(Reader.Item("Cd_ConciliacaoOFX"), Integer)
                    Else
                        .CdConciliacaoOFX = 0
                    End If
                    If (Reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = CType(Reader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If (Reader.Item("Cd_Usuario") IsNot DBNull.Value) Then
                        .CdUsuario = CType(Reader.Item("Cd_Usuario"), Integer)
                    Else
                        .CdUsuario = 0
                    End If
                    If (Reader.Item("Dt_Atualizacao") IsNot DBNull.Value) Then
                        .DtAtualizacao = CType(Reader.Item("Dt_Atualizacao"), DateTime)
                    Else
                        .DtAtualizacao = DateTime.MinValue
                    End If

                    If (Reader.Item("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = CType(Reader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
        Return ConciliacaoOFXBO
    End Function

    ''' <summary>
    ''' The permission check runs on a connection that is closed again before the TransactionScope
    ''' is created. The connection is then reopened inside the scope so it can enlist in the new
    ''' transaction, and RequiresNew keeps it apart from any ambient one.
    ''' </summary>
    Public Sub Salvar(ByRef ConciliacaoOFXBO As List(Of ConciliacaoOFXBO))
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using trans As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()


                For Each Entidade As ConciliacaoOFXBO In ConciliacaoOFXBO
                    ' Only entities whose FoiAtualizado returns True are written; unchanged ones
                    ' are skipped. An empty list, or one with no changes, completes the scope
                    ' without writing anything.
                    If Entidade.FoiAtualizado() Then
                        ' Each entity is pointed at this class's BDados before saving, so every
                        ' _salvar runs on the connection opened inside the scope.
                        Entidade.DefinirBDados(Me.BDados)
                        Entidade._salvar()
                    End If
                Next

                ' This is reached only if every _salvar returned without throwing. An exception
                ' skips it, and disposing the scope at End Using then aborts the transaction.
                trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' When this runs, the Using block has already disposed the scope, so the connection is
            ' closed after the transaction has either committed or aborted.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this always calls _salvar with no FoiAtualizado check, inside its
    ''' own RequiresNew scope.
    ''' </summary>
    Public Sub Salvar(ByRef ConciliacaoOFXBO As ConciliacaoOFXBO)
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using trans As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                ConciliacaoOFXBO.DefinirBDados(Me.BDados)
                ConciliacaoOFXBO._salvar()


                trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Creating an entity requires the "Alterar" permission. The returned entity carries BDados,
    ''' but the Finally block closes the connection before the caller receives it.
    ''' </summary>
    Public Function Novo() As ConciliacaoOFXBO
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ConciliacaoOFXBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' No TransactionScope is used here, so _incluir runs on the plain connection. The code it
    ''' returns is handed back unchanged.
    ''' </summary>
    Public Function Incluir(ByRef ConciliacaoOFX As ConciliacaoOFXBO) As Integer
        Dim CdConciliacaoOFX As Integer
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ConciliacaoOFX.DefinirBDados(Me.BDados)

            ' The code comes straight from the entity's _incluir. If that throws, the exception
            ' propagates and nothing is returned.
            CdConciliacaoOFX = ConciliacaoOFX._incluir()


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

        Return CdConciliacaoOFX
    End Function

    ''' <summary>
    ''' Like Incluir, this writes without a TransactionScope, and the connection is closed in
    ''' Finally whether or not _alterar succeeds.
    ''' </summary>
    Public Sub Alterar(ByRef ConciliacaoOFX As ConciliacaoOFXBO)
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ConciliacaoOFX.DefinirBDados(Me.BDados)

            ConciliacaoOFX._alterar()


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every entity in the list is deleted, with no FoiAtualizado filter. All the deletes share one
    ''' RequiresNew scope, so Complete is reached only when each _excluir has returned.
    ''' </summary>
    Public Sub Excluir(ByRef ConciliacaoOFXBO As List(Of ConciliacaoOFXBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' The connection is closed before the scope is created, following the same pattern as
            ' Salvar, so the reopened connection belongs to the new transaction.
            Me.BDados.FecharConexao()

            Using trans As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each Entidade As ConciliacaoOFXBO In ConciliacaoOFXBO
                    Entidade.DefinirBDados(Me.BDados)

                    Entidade._excluir()
                Next

                trans.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' This runs the single-entity delete in its own RequiresNew scope, after the same
    ''' close-then-reopen sequence as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ConciliacaoOFXBO As ConciliacaoOFXBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using trans As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ConciliacaoOFXBO.DefinirBDados(Me.BDados)

                ConciliacaoOFXBO._excluir()

                trans.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Callers open the connection before this runs because it loads the user through Contexto with
    ''' BDados. For the five names in the Select Case, the result is True whatever user is loaded,
    ''' so the False branches in the callers are not reached through this method. Any other name,
    ''' for example "Salvar", throws ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar" 'Método de Consultar
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Imprimir"
                AcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return AcessoPermitido
    End Function

End Class
