' Serves as the business-layer entry point for one kind of tax-incidence record. It reads rows
' through a DAL built by FabricaDeDados and maps them into FonteIncidenciaImpostoBO objects, and
' it hands writes to the BO's own _salvar, _incluir, _alterar and _excluir after giving each BO
' this class's BancoDeDados. The public methods open the connection, run the permission check, do
' their work and close the connection in Finally. The Friend methods _consultar and _obter use
' whatever connection state the caller set up. The batch operations, and the single Salvar and
' Excluir, run inside a TransactionScope so that several writes commit or roll back together.
Imports System.Transactions

Public Class FonteIncidenciaImpostoBP
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO

    Public Sub New()
        ' Throws every time, so a caller cannot build this class without naming a module and a
        ' user.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FonteIncidenciaImpostoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the same module value that was passed in, always with an empty
    ''' second argument. If the value matches none of the listed cases, _BDados stays Nothing, and
    ''' the first AbrirConexao call on BDados then fails.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Comum
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comum, "")
            Case Comum.Enumerador.ModuloSistema.Contabil
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabil, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.PontoDeVenda
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoDeVenda, "")
            Case Comum.Enumerador.ModuloSistema.Suprimento
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Suprimento, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscal
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscal, "")
            Case Comum.Enumerador.ModuloSistema.ConhecimentoTransporte
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ConhecimentoTransporte, "")
            Case Comum.Enumerador.ModuloSistema.FinancasGlobal
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FinancasGlobal, "")
            Case Comum.Enumerador.ModuloSistema.DocumetoFiscalEletronico
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DocumetoFiscalEletronico, "")
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets other code in the assembly share an existing BancoDeDados. Pairs naturally with
    ''' _consultar and _obter, which neither open nor close the connection.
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

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property


    'Delegate Event para retorno de andamento
    Public Delegate Sub AndamentoFonteIncidenciaImpostoEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoFonteIncidenciaImposto As AndamentoFonteIncidenciaImpostoEventHandler


    ''' <summary>
    ''' Passes the three filters unchanged to the DAL's _consultar; the defaults 0 and "" go through
    ''' as they are. The result is always a list, and it is empty when the reader yields no rows.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdFonteIncidenciaImposto As Integer = 000000,
                              Optional ByVal NmFonteIncidenciaImposto As String = "",
                              Optional ByVal NoPrioridade As Integer = 000000) As List(Of FonteIncidenciaImpostoBO)

        Dim vDAO As IFonteIncidenciaImpostoDAL = FabricaDeDados.FabricarFonteIncidenciaImpostoDAL
        Dim vDataReader As Common.DbDataReader = Nothing
        Dim voListaFonteIncidenciaImpostoBO As New List(Of FonteIncidenciaImpostoBO)

        Try
            ' The connection is opened before the permission check, because _acessoPermitido calls
            ' Contexto._obterUsuario with BDados.
            Me.BDados.AbrirConexao()

            'Verificar se o Usuário tem Acesso ao Modulo de Consultar
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            vDataReader = vDAO._consultar(BDados, CdFonteIncidenciaImposto, NmFonteIncidenciaImposto, NoPrioridade)

            ' Builds one BO per row, bound to BDados. A NULL column becomes 0 or String.Empty, so
            ' a row with NULL No_Prioridade gives NoPrioridade = 0, the same as a stored 0.
            While vDataReader.Read
                Dim vFonteIncidenciaImpostoBO As New FonteIncidenciaImpostoBO(BDados)
                With vFonteIncidenciaImpostoBO
                    If IsDBNull(vDataReader("Cd_FonteIncidenciaImposto")) = False Then
                        .CdFonteIncidenciaImposto = CType(vDataReader("Cd_FonteIncidenciaImposto"), Integer)
                    Else
                        .CdFonteIncidenciaImposto = 000000
                    End If
                    If IsDBNull(vDataReader("Nm_FonteIncidenciaImposto")) = False Then
                        .NmFonteIncidenciaImposto = CType(vDataReader("Nm_FonteIncidenciaImposto"), String)
                    Else
                        .NmFonteIncidenciaImposto = String.Empty
                    End If
                    If IsDBNull(vDataReader("No_Prioridade")) = False Then
                        .NoPrioridade = CType(vDataReader("No_Prioridade"), Integer)
                    Else
                        .NoPrioridade = 000000
                    End If
                    ' The checksum is copied into the BO together with the data columns, so the BO
                    ' carries the value read from the row.
                    If IsDBNull(vDataReader("No_CheckSum")) = False Then
                        .NoCheckSum = CType(vDataReader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 000000
                    End If
                End With

                voListaFonteIncidenciaImpostoBO.Add(vFonteIncidenciaImpostoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on both success and failure, so the connection is closed even when the
            ' permission check or the DAL call throws; the reader is closed after it, if one was
            ' obtained.
            Me.BDados.FecharConexao()
            If vDataReader IsNot Nothing Then vDataReader.Close()
        End Try

        Return voListaFonteIncidenciaImpostoBO
    End Function

    ''' <summary>
    ''' Rejects code 0 before any connection is opened. Only the first row the DAL returns is read.
    ''' Nothing is returned when there is no row, so callers must test for Nothing.
    ''' </summary>
    Public Function Obter(ByRef CdFonteIncidenciaImposto As Integer) As FonteIncidenciaImpostoBO

        If CdFonteIncidenciaImposto = 0 Then
            Throw New Exception("Erro na consulta da FonteIncidenciaImposto, não foi informado o código para pesquisa")
        End If

        Dim vDAO As IFonteIncidenciaImpostoDAL = FabricaDeDados.FabricarFonteIncidenciaImpostoDAL
        Dim vDataReader As Common.DbDataReader = Nothing
        Dim VoFonteIncidenciaImpostoBO As FonteIncidenciaImpostoBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            'Verificar se o Usuário tem Acesso ao Modulo de Consultar
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            vDataReader = vDAO._obter(BDados, CdFonteIncidenciaImposto)
            ' If is used instead of While, so any extra rows from the DAL are ignored.
            If vDataReader.Read Then
                Dim vFonteIncidenciaImpostoBO As New FonteIncidenciaImpostoBO(BDados)
                With vFonteIncidenciaImpostoBO
                    If IsDBNull(vDataReader("Cd_FonteIncidenciaImposto")) = False Then
                        .CdFonteIncidenciaImposto = CType(vDataReader("Cd_FonteIncidenciaImposto"), Integer)
                    Else
                        .CdFonteIncidenciaImposto = 000000
                    End If
                    If IsDBNull(vDataReader("Nm_FonteIncidenciaImposto")) = False Then
                        .NmFonteIncidenciaImposto = CType(vDataReader("Nm_FonteIncidenciaImposto"), String)
                    Else
                        .NmFonteIncidenciaImposto = String.Empty
                    End If
                    If IsDBNull(vDataReader("No_Prioridade")) = False Then
                        .NoPrioridade = CType(vDataReader("No_Prioridade"), Integer)
                    Else
                        .NoPrioridade = 000000
                    End If
                    If IsDBNull(vDataReader("No_CheckSum")) = False Then
                        .NoCheckSum = CType(vDataReader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 000000
                    End If
                End With

                VoFonteIncidenciaImpostoBO = vFonteIncidenciaImpostoBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If vDataReader IsNot Nothing Then vDataReader.Close()
        End Try

        Return VoFonteIncidenciaImpostoBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes BDados. The caller must already hold
    ''' an open connection, for example one shared through the Friend constructor. Only the reader
    ''' is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdFonteIncidenciaImposto As Integer = 000000,
                               Optional ByVal NmFonteIncidenciaImposto As String = "",
                               Optional ByVal NoPrioridade As Integer = 000000) As List(Of FonteIncidenciaImpostoBO)

        Dim vDAO As IFonteIncidenciaImpostoDAL = FabricaDeDados.FabricarFonteIncidenciaImpostoDAL
        Dim vDataReader As Common.DbDataReader = Nothing
        Dim voListaFonteIncidenciaImpostoBO As New List(Of FonteIncidenciaImpostoBO)

        Try

            'Verificar se o Usuário tem Acesso ao Modulo de Consultar
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            vDataReader = vDAO._consultar(BDados, CdFonteIncidenciaImposto, NmFonteIncidenciaImposto, NoPrioridade)

            While vDataReader.Read
                Dim vFonteIncidenciaImpostoBO As New FonteIncidenciaImpostoBO(BDados)
                With vFonteIncidenciaImpostoBO
                    If IsDBNull(vDataReader("Cd_FonteIncidenciaImposto")) = False Then
                        .CdFonteIncidenciaImposto = CType(vDataReader("Cd_FonteIncidenciaImposto"), Integer)
                    Else
                        .CdFonteIncidenciaImposto = 000000
                    End If
                    If IsDBNull(vDataReader("Nm_FonteIncidenciaImposto")) = False Then
                        .NmFonteIncidenciaImposto = CType(vDataReader("Nm_FonteIncidenciaImposto"), String)
                    Else
                        .NmFonteIncidenciaImposto = String.Empty
                    End If
                    If IsDBNull(vDataReader("No_Prioridade")) = False Then
                        .NoPrioridade = CType(vDataReader("No_Prioridade"), Integer)
                    Else
                        .NoPrioridade = 000000
                    End If
                    If IsDBNull(vDataReader("No_CheckSum")) = False Then
                        .NoCheckSum = CType(vDataReader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 000000
                    End If
                End With

                voListaFonteIncidenciaImpostoBO.Add(vFonteIncidenciaImpostoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If vDataReader IsNot Nothing Then vDataReader.Close()
        End Try

        Return voListaFonteIncidenciaImpostoBO
    End Function

    ''' <summary>
    ''' Same rules as Obter (code 0 throws, Nothing when no row), but the connection's open or
    ''' closed state is left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdFonteIncidenciaImposto As Integer) As FonteIncidenciaImpostoBO

        If CdFonteIncidenciaImposto = 0 Then
            Throw New Exception("Erro na consulta da FonteIncidenciaImposto, não foi informado o código para pesquisa")
        End If

        Dim vDAO As IFonteIncidenciaImpostoDAL = FabricaDeDados.FabricarFonteIncidenciaImpostoDAL
        Dim vDataReader As Common.DbDataReader = Nothing
        Dim VoFonteIncidenciaImpostoBO As FonteIncidenciaImpostoBO = Nothing

        Try

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            vDataReader = vDAO._obter(BDados, CdFonteIncidenciaImposto)
            ' Maps only the first row; if none comes back, the method returns Nothing.
            If vDataReader.Read Then
                Dim vFonteIncidenciaImpostoBO As New FonteIncidenciaImpostoBO(BDados)
                With vFonteIncidenciaImpostoBO
                    If IsDBNull(vDataReader("Cd_FonteIncidenciaImposto")) = False Then
                        .CdFonteIncidenciaImposto = CType(vDataReader("Cd_FonteIncidenciaImposto"), Integer)
                    Else
                        .CdFonteIncidenciaImposto = 000000
                    End If
                    If IsDBNull(vDataReader("Nm_FonteIncidenciaImposto")) = False Then
                        .NmFonteIncidenciaImposto = CType(vDataReader("Nm_FonteIncidenciaImposto"), String)
                    Else
                        .NmFonteIncidenciaImposto = String.Empty
                    End If
                    If IsDBNull(vDataReader("No_Prioridade")) = False Then
                        .NoPrioridade = CType(vDataReader("No_Prioridade"), Integer)
                    Else
                        .NoPrioridade = 000000
                    End If
                    If IsDBNull(vDataReader("No_CheckSum")) = False Then
                        .NoCheckSum = CType(vDataReader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 000000
                    End If
                End With

                VoFonteIncidenciaImpostoBO = vFonteIncidenciaImpostoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If vDataReader IsNot Nothing Then vDataReader.Close()
        End Try

        Return VoFonteIncidenciaImpostoBO

    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, so unchanged items in the list cost no
    ''' write. All saves share one transaction, and an empty list or one with no changed items
    ''' commits nothing.
    ''' </summary>
    Public Sub Salvar(ByRef FonteIncidenciaImpostoBO As List(Of FonteIncidenciaImpostoBO))
        Try
            ' The connection is opened just for the permission check and then closed before the
            ' transaction scope starts.
            Me.BDados.AbrirConexao()

            'Verificar se o Usuário tem Acesso ao Modulo de Alterar
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Abre a transação, é executado int o método dispose() do objeto automaticamente para comitar
            'todos os dados juntos.

            'ATENÇÃO FECHE O BANCO A SEGUNDA API VAI ABRIR A MESMA TRANSAÇÃO
            Me.BDados.FecharConexao()

            ' The connection is reopened inside the new scope so that it enlists in the ambient
            ' transaction. RequiresNew makes this an independent transaction, even when the caller
            ' is already inside one.
            Using TScope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each lObjeto As FonteIncidenciaImpostoBO In FonteIncidenciaImpostoBO
                    If lObjeto.FoiAtualizado = True Then
                        ' Each BO receives the shared BDados before _salvar, so every item writes
                        ' through the connection that is enlisted in this scope.
                        lObjeto.DefinirBDados(BDados)
                        lObjeto._salvar()
                    End If
                Next

                ' Complete only marks the scope for commit; the commit happens when End Using
                ' disposes the scope. If any _salvar throws first, Complete is skipped and
                ' disposal rolls everything back.
                TScope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path, including after a rollback.
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one saves the BO without checking FoiAtualizado. It still
    ''' wraps the single save in its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef FonteIncidenciaImpostoBO As FonteIncidenciaImpostoBO)
        Try
            Me.BDados.AbrirConexao()

            'Verificar se o Usuário tem Acesso ao Modulo de Alterar
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Abre a transação, é executado int o método dispose() do objeto automaticamente para comitar
            'todos os dados juntos.

            'ATENÇÃO FECHE O BANCO A SEGUNDA API VAI ABRIR A MESMA TRANSAÇÃO
            Me.BDados.FecharConexao()

            ' Same close-then-reopen order as the list overload, so the connection enlists in this
            ' scope.
            Using TScope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                FonteIncidenciaImpostoBO.DefinirBDados(BDados)
                FonteIncidenciaImpostoBO._salvar()

                TScope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission rather than "Incluir". The Return inside Try still runs
    ''' Finally, so the BO comes back bound to a BancoDeDados whose connection is already closed.
    ''' Incluir or Salvar later reopens the connection and rebinds the BO.
    ''' </summary>
    Public Function Novo() As FonteIncidenciaImpostoBO

        Dim voFonteIncidenciaImpostoBO As FonteIncidenciaImpostoBO
        Try

            Me.BDados.AbrirConexao()

            'Verificar se o Usuário tem Acesso ao Modulo de Alterar
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            voFonteIncidenciaImpostoBO = New FonteIncidenciaImpostoBO(BDados)

            Return voFonteIncidenciaImpostoBO

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns the Integer produced by the BO's _incluir. No TransactionScope is created, so the
    ''' insert runs on the plain connection opened here.
    ''' </summary>
    Public Function Incluir(ByRef FonteIncidenciaImposto As FonteIncidenciaImpostoBO) As Integer


        Try
            Me.BDados.AbrirConexao()

            'Verificar se o Usuário tem Acesso ao Modulo de inserir
            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The BO is rebound to this instance's BDados, so a BO created by a different BP
            ' instance writes through this one's connection.
            FonteIncidenciaImposto.DefinirBDados(BDados)
            Return FonteIncidenciaImposto._incluir

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Checks the "Alterar" permission and runs _alterar on the plain connection with no
    ''' TransactionScope, unlike Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef FonteIncidenciaImposto As FonteIncidenciaImpostoBO)
        Try
            Me.BDados.AbrirConexao()

            'Verificar se o Usuário tem Acesso ao Modulo de Alterar
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            FonteIncidenciaImposto.DefinirBDados(BDados)
            FonteIncidenciaImposto._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter. All deletes share one
    ''' RequiresNew transaction, so a failure on any item rolls back the earlier ones.
    ''' </summary>
    Public Sub Excluir(ByRef FonteIncidenciaImpostoBO As List(Of FonteIncidenciaImpostoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()

            'Verificar se o Usuário tem Acesso ao Modulo de Excluir
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'Abre a transação, é executado int o método dispose() do objeto automaticamente para comitar
            'todos os dados juntos.

            'ATENÇÃO FECHE O BANCO A SEGUNDA API VAI ABRIR A MESMA TRANSAÇÃO
            Me.BDados.FecharConexao()

            ' Same close-then-reopen order as Salvar, so the connection enlists in this scope
            ' before any _excluir runs.
            Using TScope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each lObjeto As FonteIncidenciaImpostoBO In FonteIncidenciaImpostoBO
                    lObjeto.DefinirBDados(BDados)
                    lObjeto._excluir()
                Next

                ' Reached only when every _excluir has returned; the scope's disposal then commits
                ' the deletes.
                TScope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one BO inside its own RequiresNew transaction, so it commits independently of any
    ''' transaction the caller has open.
    ''' </summary>
    Public Sub Excluir(ByRef FonteIncidenciaImpostoBO As FonteIncidenciaImpostoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            'Verificar se o Usuário tem Acesso ao Modulo de Excluir
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'Abre a transação, é executado int o método dispose() do objeto automaticamente para comitar
            'todos os dados juntos.

            'ATENÇÃO FECHE O BANCO A SEGUNDA API VAI ABRIR A MESMA TRANSAÇÃO
            Me.BDados.FecharConexao()

            ' The connection is opened inside the scope so that _excluir runs on the enlisted
            ' connection.
            Using TScope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                FonteIncidenciaImpostoBO.DefinirBDados(BDados)
                FonteIncidenciaImpostoBO._excluir()

                TScope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' The result depends only on the method name passed in. The five names used in this class
    ''' return True, and any other name throws ErroGenericoException instead of returning False, so
    ''' a misspelt name fails with an exception.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim valido As Boolean = False

        ' This user lookup runs on BDados; every public caller opens BDados before calling this
        ' method.
        Dim voUsuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                valido = True
            Case "Incluir"
                valido = True
            Case "Alterar"
                valido = True
            Case "Excluir"
                valido = True
            Case "Imprimir"
                valido = True
            Case Else
                Throw New Global.BriviLio.Valor.ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return valido

    End Function
End Class
