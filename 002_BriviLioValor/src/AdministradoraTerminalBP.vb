' Reads, saves, inserts, updates and deletes AdministradoraTerminal records for one system module.
' Data-reader rows become AdministradoraTerminalBO objects, SQL goes through the DAL from
' FabricaDeDados, and persistence is delegated to each BO. Each public method opens the shared
' BancoDeDados connection, runs _acessoPermitido, does its work and closes the connection in
' Finally, so callers need not manage it. Batch saves and deletes close the connection after the
' permission check and reopen it inside a new TransactionScope, so a list of BOs is written as one
' unit. The Friend _consultar and _obter never open or close the connection, for callers that
' already hold it.
Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' Holds one BancoDeDados and one user for its whole life; each BO it creates, loads or saves is
''' given that same BancoDeDados through its constructor or DefinirBDados.
''' </summary>
Public Class AdministradoraTerminalBP

    ''' <summary>
    ''' Connection wrapper shared by every method and passed to the DAL and to each BO; it is set
    ''' only by a constructor and never replaced afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User whose context _acessoPermitido loads before each operation through
    ''' Contexto._obterUsuario.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <exclude />
    Public Sub New()
        ' The parameterless constructor always throws, so an instance can only come from a
        ' constructor that fixes the module or supplies a BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AdministradoraTerminalBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets a BancoDeDados for that same module with an empty second
        ' argument, and no connection is opened yet. A module value not listed leaves _BDados as
        ' Nothing, so the first call to AbrirConexao would then raise a NullReferenceException.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Caixa : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Caixa, "")
            Case Comum.Enumerador.ModuloSistema.Contabilidade : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabilidade, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Frota : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Frota, "")
            Case Comum.Enumerador.ModuloSistema.LojaVirtual : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.LojaVirtual, "")
            Case Comum.Enumerador.ModuloSistema.Suprimento : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Suprimento, "")
            Case Comum.Enumerador.ModuloSistema.Organizador : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Organizador, "")
            Case Comum.Enumerador.ModuloSistema.Tecnologia : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Tecnologia, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscalEletronicaConsumidor : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscalEletronicaConsumidor, "")
            Case Comum.Enumerador.ModuloSistema.ValorGym : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorGym, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscalEletronicaTransporte : _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscalEletronicaTransporte, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend constructor for code in the same assembly that already owns a BancoDeDados, so this
    ''' class works on that caller's connection; this suits _consultar and _obter, which never open
    ''' or close it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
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


    Public Event AndamentoAdministradoraTerminal(DsAndamento As String)


    ''' <summary>
    ''' A zero for either code is passed to the DAL unchanged, and how zero filters is decided by
    ''' ADL._consultar. Returns an empty list, not Nothing, when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAdministradoraTerminal As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of AdministradoraTerminalBO)

        Dim ADL As IAdministradoraTerminalDAL
        ADL = FabricaDeDados.FabricarAdministradoraTerminalDAL
        Dim Reader As DbDataReader = Nothing
        Dim lista As New List(Of AdministradoraTerminalBO)

        Try


            ' Opened before the permission check because _acessoPermitido loads the user through
            ' this same BancoDeDados.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")


            Reader = ADL._consultar(Me.BDados, CdAdministradoraTerminal, CdPessoaUsuaria)
            While Reader.Read


                Dim AdministradoraTerminal As New AdministradoraTerminalBO(Me.BDados)
                With AdministradoraTerminal
                    ' Each column is tested for DBNull before the cast, since CType of
                    ' DBNull.Value to Integer throws. A NULL code becomes 0, a NULL name
                    ' String.Empty and a NULL checksum 0.
                    If Reader.Item("Cd_AdministradoraTerminal") IsNot DBNull.Value Then
                        .CdAdministradoraTerminal = CType(Reader.Item("Cd_AdministradoraTerminal"), Integer)
                    Else
                        .CdAdministradoraTerminal = 0
                    End If
                    If Reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(Reader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(Reader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        ' Nothing here assigns the default value of the property's type.
                        .IcSincronizado = Nothing
                    End If
                    If Reader.Item("Nm_AdministradoraTerminal") IsNot DBNull.Value Then
                        .NmAdministradoraTerminal = CType(Reader.Item("Nm_AdministradoraTerminal"), String)
                    Else
                        .NmAdministradoraTerminal = String.Empty
                    End If
                    If Reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(Reader.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Each row yields its own BO bound to BDados, added in the order the reader
                ' returns the rows.
                lista.Add(AdministradoraTerminal)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection is closed even when the permission
            ' check, the DAL call or a cast throws.
            Me.BDados.FecharConexao()
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
        Return lista
    End Function


    ''' <summary>
    ''' At least one code must be non-zero; with codes (5, 0) the check passes and the DAL decides
    ''' the match. Only the first row read is mapped, and with no row the result is Nothing.
    ''' </summary>
    Public Function Obter(ByRef CdAdministradoraTerminal As Integer,
                          ByRef CdPessoaUsuaria As Integer) As AdministradoraTerminalBO


        ' And evaluates both sides, and the exception is raised only when both codes are zero.
        If CdAdministradoraTerminal = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da AdministradoraTerminal, não foi informado o código para pesquisa")
        End If


        Dim ADL As IAdministradoraTerminalDAL
        ADL = FabricaDeDados.FabricarAdministradoraTerminalDAL

        Dim Reader As DbDataReader
        Dim Resultado As AdministradoraTerminalBO = Nothing

        Try

            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")


            Reader = ADL._obter(Me.BDados, CdAdministradoraTerminal, CdPessoaUsuaria)
            ' If the DAL returns more than one row, the extra rows are ignored.
            If Reader.Read Then
                Dim AdministradoraTerminal As New AdministradoraTerminalBO(Me.BDados)
                With AdministradoraTerminal
                    If Reader.Item("Cd_AdministradoraTerminal") IsNot DBNull.Value Then
                        .CdAdministradoraTerminal = CType(Reader.Item("Cd_AdministradoraTerminal"), Integer)
                    Else
                        .CdAdministradoraTerminal = 0
                    End If
                    If Reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(Reader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(Reader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Reader.Item("Nm_AdministradoraTerminal") IsNot DBNull.Value Then
                        .NmAdministradoraTerminal = CType(Reader.Item("Nm_AdministradoraTerminal"), String)
                    Else
                        .NmAdministradoraTerminal = String.Empty
                    End If
                    If Reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(Reader.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                Resultado = AdministradoraTerminal
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try

        Return Resultado
    End Function


    ''' <summary>
    ''' Uses the same row mapping as Consultar, but the caller must have BDados open before calling
    ''' and must close it afterwards. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAdministradoraTerminal As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of AdministradoraTerminalBO)

        Dim ADL As IAdministradoraTerminalDAL
        ADL = FabricaDeDados.FabricarAdministradoraTerminalDAL
        Dim Reader As DbDataReader = Nothing
        Dim lista As New List(Of AdministradoraTerminalBO)

        Try

            ' Still checks permission, which loads the user through the caller's already open
            ' connection.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")


            Reader = ADL._consultar(Me.BDados, CdAdministradoraTerminal, CdPessoaUsuaria)
            While Reader.Read


                Dim AdministradoraTerminal As New AdministradoraTerminalBO(Me.BDados)
                With AdministradoraTerminal
                    If Reader.Item("Cd_AdministradoraTerminal") IsNot DBNull.Value Then
                        .CdAdministradoraTerminal = CType(Reader.Item("Cd_AdministradoraTerminal"), Integer)
                    Else
                        .CdAdministradoraTerminal = 0
                    End If
                    If Reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(Reader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(Reader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Reader.Item("Nm_AdministradoraTerminal") IsNot DBNull.Value Then
                        .NmAdministradoraTerminal = CType(Reader.Item("Nm_AdministradoraTerminal"), String)
                    Else
                        .NmAdministradoraTerminal = String.Empty
                    End If
                    If Reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(Reader.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                lista.Add(AdministradoraTerminal)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
        Return lista
    End Function


    ''' <summary>
    ''' Same rules as Obter (both codes zero throws, first row only, Nothing when no row), but it
    ''' runs on a connection the caller has already opened and will close.
    ''' </summary>
    Friend Function _obter(ByRef CdAdministradoraTerminal As Integer,
                          ByRef CdPessoaUsuaria As Integer) As AdministradoraTerminalBO


        If CdAdministradoraTerminal = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da AdministradoraTerminal, não foi informado o código para pesquisa")
        End If


        Dim ADL As IAdministradoraTerminalDAL
        ADL = FabricaDeDados.FabricarAdministradoraTerminalDAL

        Dim Reader As DbDataReader
        Dim Resultado As AdministradoraTerminalBO = Nothing

        Try

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")


            Reader = ADL._obter(Me.BDados, CdAdministradoraTerminal, CdPessoaUsuaria)
            If Reader.Read Then
                Dim AdministradoraTerminal As New AdministradoraTerminalBO(Me.BDados)
                With AdministradoraTerminal
                    If Reader.Item("Cd_AdministradoraTerminal") IsNot DBNull.Value Then
                        .CdAdministradoraTerminal = CType(Reader.Item("Cd_AdministradoraTerminal"), Integer)
                    Else
                        .CdAdministradoraTerminal = 0
                    End If
                    If Reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(Reader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(Reader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Reader.Item("Nm_AdministradoraTerminal") IsNot DBNull.Value Then
                        .NmAdministradoraTerminal = CType(Reader.Item("Nm_AdministradoraTerminal"), String)
                    Else
                        .NmAdministradoraTerminal = String.Empty
                    End If
                    If Reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(Reader.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                Resultado = AdministradoraTerminal
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try

        Return Resultado
    End Function


    ''' <summary>
    ''' Saves only the BOs whose FoiAtualizado is True; unchanged ones are skipped without a
    ''' database call. An empty list still opens and completes a transaction that writes nothing.
    ''' </summary>
    Public Sub Salvar(ByRef AdministradoraTerminalBO As List(Of AdministradoraTerminalBO))


        Try

            Me.BDados.AbrirConexao()

            ' Permission is checked outside the transaction, on a plain connection.
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' Closed so that the reopening below happens inside the TransactionScope, where the
            ' writes run while the scope's transaction is ambient.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even when the caller is already inside
            ' another scope, so this batch commits or rolls back independently of it.
            Using TrxScp As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                With AdministradoraTerminalBO

                    For Each AdministradoraTerminal In AdministradoraTerminalBO
                        If AdministradoraTerminal.FoiAtualizado Then
                            With AdministradoraTerminal
                                ' Rebinds each BO to this class's BancoDeDados, so a BO loaded by
                                ' another instance still saves through the connection opened in
                                ' this scope.
                                .DefinirBDados(Me.BDados)
                                AdministradoraTerminal._salvar()

                            End With
                        End If
                    Next
                End With


                ' Reached only when every _salvar returned. If any call throws, the Using disposes
                ' the scope without Complete, and the batch's earlier writes in the scope are
                ' rolled back.
                TrxScp.Complete()


            End Using


        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, or the one from the permission
            ' check if that check threw.
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Single-object form of Salvar: the BO is saved whatever its FoiAtualizado value, inside its
    ''' own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef AdministradoraTerminalBO As AdministradoraTerminalBO)


        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()

            Using TrxScp As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                With AdministradoraTerminalBO
                    .DefinirBDados(Me.BDados)
                    AdministradoraTerminalBO._salvar()

                End With


                TrxScp.Complete()


            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Checks the Incluir permission and returns an unsaved BO bound to BDados; nothing is written.
    ''' </summary>
    Public Function Novo() As AdministradoraTerminalBO

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ' The Finally block still runs after this Return, so the connection is closed before
            ' the caller receives the BO.
            Return New AdministradoraTerminalBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function


    ''' <summary>
    ''' Inserts through the BO's _incluir and returns the Integer it yields. Unlike Salvar, no
    ''' TransactionScope is created here.
    ''' </summary>
    Public Function Incluir(ByRef AdministradoraTerminal As AdministradoraTerminalBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")


            With AdministradoraTerminal

                .DefinirBDados(Me.BDados)
                Return AdministradoraTerminal._incluir()

            End With

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Updates through the BO's _alterar on this class's connection, with no TransactionScope of
    ''' its own.
    ''' </summary>
    Public Sub Alterar(ByRef AdministradoraTerminal As AdministradoraTerminalBO)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")


            With AdministradoraTerminal

                .DefinirBDados(Me.BDados)
                AdministradoraTerminal._alterar()

            End With

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Deletes every BO in the list, with no FoiAtualizado filter, as one transaction: if any
    ''' _excluir throws, none of the deletes is completed.
    ''' </summary>
    Public Sub Excluir(ByRef AdministradoraTerminalBO As List(Of AdministradoraTerminalBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()


            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()


            Using TrxScp As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                With AdministradoraTerminalBO
                    For Each AdministradoraTerminal In AdministradoraTerminalBO

                        With AdministradoraTerminal
                            .DefinirBDados(Me.BDados)
                            AdministradoraTerminal._excluir()
                        End With

                    Next
                End With

                TrxScp.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Single-object delete with the same open, check, close and reopen-in-scope order as the list
    ''' form.
    ''' </summary>
    Public Sub Excluir(ByRef AdministradoraTerminalBO As AdministradoraTerminalBO, Optional ByVal IcSincronizando As Boolean = False)


        Try

            Me.BDados.AbrirConexao()


            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()


            Using TrxScp As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()


                With AdministradoraTerminalBO
                    .DefinirBDados(Me.BDados)
                    AdministradoraTerminalBO._excluir()


                End With

                TrxScp.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally

            Me.BDados.FecharConexao()


        End Try


    End Sub


    ''' <summary>
    ''' Returns True for the five names Consultar, Incluir, Alterar, Excluir and Impremir. Any other
    ''' name throws ErroGenericoException, so a caller passing an unknown name gets an exception,
    ''' not False.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean

        Dim Permissao As Boolean = False

        Dim usuario As UsuarioBO
        ' Loads the user through BDados, so the connection must be usable when this runs; each
        ' public method calls it right after AbrirConexao.
        usuario = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)


        ' A caller must pass one of these names exactly as spelled here, Impremir included.
        Select Case dsMetodo
            Case "Consultar"
                Permissao = True
            Case "Incluir"
                Permissao = True

            Case "Alterar"
                Permissao = True

            Case "Excluir"
                Permissao = True

            Case "Impremir"
                Permissao = True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return Permissao

    End Function


End Class
