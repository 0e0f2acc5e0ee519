' Business layer for daily-closing progress records: it reads rows through a data-access object
' from FabricaDeDados and maps each row into an AndamentoFechamentoDiarioBO, and it hands writes
' to the record objects themselves. Every public method opens the shared BancoDeDados connection,
' runs the permission check in _acessoPermitido, does its work and closes the connection in a
' Finally block. Save and delete of lists and single records run inside a new TransactionScope, so
' the records commit or roll back together. The Friend variants _consultar and _obter skip opening
' and closing, so they expect a caller that already holds an open connection.
Imports BriviLio.Valor.Comum

Public Class AndamentoFechamentoDiarioBP
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO

    Public Event AndamentoAndamentoFechamentoDiario(ByVal DsAndamento As String)

    ''' <summary>
    ''' Throws at once, so an instance can only come from a constructor that supplies the database
    ''' access, because every other method uses BDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AndamentoFechamentoDiarioBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument; a module value
    ''' that matches none of the cases leaves _BDados as Nothing, and the first AbrirConexao call
    ''' then fails.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.AcessoBancoDadosSqlServer
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AcessoBancoDadosSqlServer, "")
            Case Comum.Enumerador.ModuloSistema.AcessoBancoDadosFireBird
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AcessoBancoDadosFireBird, "")
            Case Comum.Enumerador.ModuloSistema.AcessoBancoDadosAccess
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AcessoBancoDadosAccess, "")
            Case Comum.Enumerador.ModuloSistema.AcessoBancoDadosMySql
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AcessoBancoDadosMySql, "")
            Case Comum.Enumerador.ModuloSistema.BancoDadosPostgreSQL
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BancoDadosPostgreSQL, "")
            Case Comum.Enumerador.ModuloSistema.Valor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.NFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.Loja
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Loja, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
        End Select
        Me._usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados owned by the caller instead of creating one, so this object shares
    ''' that caller's connection and whatever transaction it is part of.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property


    ''' <summary>
    ''' Passing 0 for either argument is forwarded to the data layer unchanged; this method applies
    ''' no filter of its own. The result is never Nothing: when no rows match, it returns an empty
    ''' list.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoSequencia As Integer = 0) As System.Collections.Generic.List(Of AndamentoFechamentoDiarioBO)
        Dim iAndamentoFechamentoDiarioDAL As IAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarAndamentoFechamentoDiarioDAL()
        Dim iDBDataReader As System.Data.Common.DbDataReader = Nothing
        Dim oListaAndamentoFechamentoDiarioBO As New System.Collections.Generic.List(Of AndamentoFechamentoDiarioBO)
        Try
            ' The connection must be open before _acessoPermitido runs, because that check loads
            ' the user through the same BancoDeDados.
            Me.BDados.AbrirConexao()


            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            iDBDataReader = iAndamentoFechamentoDiarioDAL._consultar(Me.BDados, CdPessoaUsuaria, NoSequencia)
            Do While iDBDataReader.Read()
                ' Each record object is handed this BDados so its own save or delete calls use the
                ' same database access.
                Dim oAndamentoFechamentoDiarioBO As New AndamentoFechamentoDiarioBO(Me.BDados)
                With oAndamentoFechamentoDiarioBO
                    ' A NULL column becomes 0 or String.Empty on the record, so callers cannot
                    ' tell a stored zero or empty text from a missing value.
                    If Not iDBDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(iDBDataReader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not iDBDataReader.Item("Ds_Evento") Is DBNull.Value Then
                        .DsEvento = CType(iDBDataReader.Item("Ds_Evento"), String)
                    Else
                        .DsEvento = String.Empty
                    End If

                    If Not iDBDataReader.Item("No_Sequencia") Is DBNull.Value Then
                        .NoSequencia = CType(iDBDataReader.Item("No_Sequencia"), Integer)
                    Else
                        .NoSequencia = 0
                    End If
                    If Not iDBDataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(iDBDataReader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oListaAndamentoFechamentoDiarioBO.Add(oAndamentoFechamentoDiarioBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader, and both run whether the read succeeded
            ' or threw.
            Me.BDados.FecharConexao()
            If iDBDataReader IsNot Nothing Then
                iDBDataReader.Close()
            End If
        End Try
        Return oListaAndamentoFechamentoDiarioBO

    End Function




    ''' <summary>
    ''' Returns Nothing when no row matches; only the first row the reader returns is mapped.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoSequencia As Integer) As AndamentoFechamentoDiarioBO
        ' Rejects the call only when both keys are zero; for example (5, 0) or (0, 3) passes and
        ' is left to the data layer.
        If CdPessoaUsuaria = 0 And NoSequencia = 0 Then
            Throw New Exception("Erro na consulta da AndamentoFechamentoDiario, não foi informado o código para pesquisa")
        End If
        Dim iAndamentoFechamentoDiarioDAL As IAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarAndamentoFechamentoDiarioDAL()
        Dim iDBDataReader As System.Data.Common.DbDataReader
        Dim oAndamentoFechamentoDiarioBO As AndamentoFechamentoDiarioBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            iDBDataReader = iAndamentoFechamentoDiarioDAL._obter(Me.BDados, CdPessoaUsuaria, NoSequencia)
            ' Uses If rather than a loop, so any rows after the first are ignored.
            If iDBDataReader.Read() Then
                Dim oAndamentoFechamentoDiarioBO2 As New AndamentoFechamentoDiarioBO(Me.BDados)
                With oAndamentoFechamentoDiarioBO2
                    If Not iDBDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(iDBDataReader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not iDBDataReader.Item("Ds_Evento") Is DBNull.Value Then
                        .DsEvento = CType(iDBDataReader.Item("Ds_Evento"), String)
                    Else
                        .DsEvento = String.Empty
                    End If

                    If Not iDBDataReader.Item("No_Sequencia") Is DBNull.Value Then
                        .NoSequencia = CType(iDBDataReader.Item("No_Sequencia"), Integer)
                    Else
                        .NoSequencia = 0
                    End If
                    If Not iDBDataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(iDBDataReader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oAndamentoFechamentoDiarioBO = oAndamentoFechamentoDiarioBO2
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If iDBDataReader IsNot Nothing Then
                iDBDataReader.Close()
            End If
        End Try
        Return oAndamentoFechamentoDiarioBO
    End Function
    ''' <summary>
    ''' Same mapping as Consultar but with no AbrirConexao or FecharConexao, so the caller must
    ''' already have BDados open, for example inside its own transaction. The caller's connection
    ''' stays open when this method returns.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoSequencia As Integer = 0) As System.Collections.Generic.List(Of AndamentoFechamentoDiarioBO)
        Dim iAndamentoFechamentoDiarioDAL As IAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarAndamentoFechamentoDiarioDAL()
        Dim iDBDataReader As System.Data.Common.DbDataReader = Nothing
        Dim oListaAndamentoFechamentoDiarioBO As New System.Collections.Generic.List(Of AndamentoFechamentoDiarioBO)
        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            iDBDataReader = iAndamentoFechamentoDiarioDAL._consultar(Me.BDados, CdPessoaUsuaria, NoSequencia)
            Do While iDBDataReader.Read()
                Dim oAndamentoFechamentoDiarioBO As New AndamentoFechamentoDiarioBO(Me.BDados)
                With oAndamentoFechamentoDiarioBO
                    If Not iDBDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(iDBDataReader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not iDBDataReader.Item("Ds_Evento") Is DBNull.Value Then
                        .DsEvento = CType(iDBDataReader.Item("Ds_Evento"), String)
                    Else
                        .DsEvento = String.Empty
                    End If

                    If Not iDBDataReader.Item("No_Sequencia") Is DBNull.Value Then
                        .NoSequencia = CType(iDBDataReader.Item("No_Sequencia"), Integer)
                    Else
                        .NoSequencia = 0
                    End If
                    If Not iDBDataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(iDBDataReader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oListaAndamentoFechamentoDiarioBO.Add(oAndamentoFechamentoDiarioBO)
            Loop

        Catch ex As Exception
            ' The reader is still closed in Finally, but the connection is left as the caller had
            ' it.
            Throw ex
        Finally
            If iDBDataReader IsNot Nothing Then
                iDBDataReader.Close()
            End If
        End Try
        Return oListaAndamentoFechamentoDiarioBO

    End Function

    ''' <summary>
    ''' Same as Obter without opening or closing the connection; it keeps the same guard, so both
    ''' keys being zero throws before any database access.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoSequencia As Integer) As AndamentoFechamentoDiarioBO
        If CdPessoaUsuaria = 0 And NoSequencia = 0 Then
            Throw New Exception("Erro na consulta da AndamentoFechamentoDiario, não foi informado o código para pesquisa")
        End If
        Dim iAndamentoFechamentoDiarioDAL As IAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarAndamentoFechamentoDiarioDAL()
        Dim iDBDataReader As System.Data.Common.DbDataReader
        Dim oAndamentoFechamentoDiarioBO As AndamentoFechamentoDiarioBO = Nothing
        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            iDBDataReader = iAndamentoFechamentoDiarioDAL._obter(Me.BDados, CdPessoaUsuaria, NoSequencia)
            If iDBDataReader.Read() Then
                Dim oAndamentoFechamentoDiarioBO2 As New AndamentoFechamentoDiarioBO(Me.BDados)
                With oAndamentoFechamentoDiarioBO2
                    If Not iDBDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(iDBDataReader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not iDBDataReader.Item("Ds_Evento") Is DBNull.Value Then
                        .DsEvento = CType(iDBDataReader.Item("Ds_Evento"), String)
                    Else
                        .DsEvento = String.Empty
                    End If

                    If Not iDBDataReader.Item("No_Sequencia") Is DBNull.Value Then
                        .NoSequencia = CType(iDBDataReader.Item("No_Sequencia"), Integer)
                    Else
                        .NoSequencia = 0
                    End If
                    If Not iDBDataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(iDBDataReader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oAndamentoFechamentoDiarioBO = oAndamentoFechamentoDiarioBO2
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If iDBDataReader IsNot Nothing Then
                iDBDataReader.Close()
            End If
        End Try
        Return oAndamentoFechamentoDiarioBO
    End Function

    ''' <summary>
    ''' Saves only the records whose FoiAtualizado is true, all in one new transaction. If any
    ''' _salvar throws, Complete is never reached and disposing the scope rolls the whole batch
    ''' back.
    ''' </summary>
    Public Sub Salvar(ByRef AndamentoFechamentoDiarioBO As System.Collections.Generic.List(Of AndamentoFechamentoDiarioBO))
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed here and opened again inside
            ' the scope, so that it is opened after the new transaction exists and the writes are
            ' made under it.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even if the caller is already inside one,
            ' so this batch commits or rolls back on its own.
            Using oTS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each oAndamentoFechamentoDiarioBO As AndamentoFechamentoDiarioBO In AndamentoFechamentoDiarioBO
                    If oAndamentoFechamentoDiarioBO.FoiAtualizado Then
                        ' Points each record at this object's open BDados before saving, so the
                        ' write goes through the connection opened inside the scope.
                        oAndamentoFechamentoDiarioBO.DefinirBDados(Me.BDados)
                        oAndamentoFechamentoDiarioBO._salvar()
                    End If
                Next
                oTS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Unlike the list overload, this does not check FoiAtualizado; the record's _salvar is always
    ''' called, inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef AndamentoFechamentoDiarioBO As AndamentoFechamentoDiarioBO)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using oTS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                AndamentoFechamentoDiarioBO.DefinirBDados(Me.BDados)

                AndamentoFechamentoDiarioBO._salvar()
                oTS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Needs the "Alterar" permission, not "Incluir". The new record is bound to BDados but not
    ''' stored; Finally closes the connection after the Return value has been built.
    ''' </summary>
    Public Function Novo() As AndamentoFechamentoDiarioBO

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New AndamentoFechamentoDiarioBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer produced by the record's _incluir. This method starts no
    ''' TransactionScope, so the insert runs in whatever transaction is already in effect.
    ''' </summary>
    Public Function Incluir(ByRef AndamentoFechamentoDiario As AndamentoFechamentoDiarioBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            AndamentoFechamentoDiario.DefinirBDados(Me.BDados)
            ' DefinirBDados must come before _incluir, so the insert uses the connection just
            ' opened and checked.
            Return AndamentoFechamentoDiario._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs _alterar directly on the open connection with no TransactionScope, unlike Salvar, which
    ''' wraps the same kind of write in a new transaction.
    ''' </summary>
    Public Sub Alterar(ByRef AndamentoFechamentoDiario As AndamentoFechamentoDiarioBO)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            AndamentoFechamentoDiario.DefinirBDados(Me.BDados)
            AndamentoFechamentoDiario._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every record in the list, with no FoiAtualizado filter, inside one new transaction,
    ''' so either all of the deletes commit or none do.
    ''' </summary>
    Public Sub Excluir(ByRef AndamentoFechamentoDiarioBO As System.Collections.Generic.List(Of AndamentoFechamentoDiarioBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            ' Same close-then-reopen order as Salvar, so the deletes run on a connection opened
            ' inside the new scope.
            Using oTS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each oAndamentoFechamentoDiarioBO As AndamentoFechamentoDiarioBO In AndamentoFechamentoDiarioBO
                    oAndamentoFechamentoDiarioBO.DefinirBDados(Me.BDados)
                    oAndamentoFechamentoDiarioBO._excluir()
                Next
                oTS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Single-record delete in its own new transaction; the record is bound to BDados before
    ''' _excluir, so the delete goes through this object's connection.
    ''' </summary>
    Public Sub Excluir(ByRef AndamentoFechamentoDiarioBO As AndamentoFechamentoDiarioBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using oTS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                AndamentoFechamentoDiarioBO.DefinirBDados(Me.BDados)
                AndamentoFechamentoDiarioBO._excluir()
                oTS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario with the current BDados, so the connection
    ''' must already be open; _consultar and _obter depend on their caller for that. The result is
    ''' True for the five action names listed, and any other name throws instead of returning False.
    ''' For example, "Alterar" gives True, while "Salvar" throws ErroGenericoException.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim icPermitido As Boolean = False

        Dim obterUsuarioBO As Valor.UsuarioBO = BriviLio.Valor.Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Matching is exact and case-sensitive under the default Option Compare Binary, so
        ' "consultar" in lower case falls to Case Else.
        Select Case dsMetodo
            Case "Consultar"
                icPermitido = True
            Case "Incluir"
                icPermitido = True
            Case "Alterar"
                icPermitido = True
            Case "Excluir"
                icPermitido = True
            Case "Imprimir"
                icPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return icPermitido
    End Function
End Class
