' Business-layer access to NF-e event records. It opens the connection held in a BancoDeDados,
' runs a permission gate, and then sends reads to an IEventoNFeDAL built by FabricaDeDados. Writes
' go to each EventoNFeBO's own _salvar, _incluir, _alterar or _excluir, after the BO is given the
' same BancoDeDados. Public methods open and close the connection themselves, while the Friend
' _consultar and _obter expect the caller to own an already open connection. Multi-record saves
' and deletes run inside a new TransactionScope, which opens only after the permission check has
' finished on its own short-lived connection.
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador

Public Class EventoNFeBP


    ''' <summary>
    ''' Single database handle shared by this object and every EventoNFeBO it creates or writes,
    ''' since each receives it through its constructor or DefinirBDados; all connection opening and
    ''' closing goes through it.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Event AndamentoEventoNFe(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built by choosing a module or by supplying an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EventoNFeBP sem informar o módulo do Sistema")

    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the chosen module, always with an empty second argument. A module
    ''' value not listed in the Select leaves _BDados as Nothing, and every later method then fails
    ''' at its first BDados call. The ByRef parameters are only read, never reassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Sistema_BriviLio
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sistema_BriviLio, "")
            Case Comum.Enumerador.ModuloSistema.RPFinanceiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RPFinanceiro, "")
            Case Comum.Enumerador.ModuloSistema.RPCliente
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RPCliente, "")
            Case Comum.Enumerador.ModuloSistema.RPAutomacao
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RPAutomacao, "")
            Case Comum.Enumerador.ModuloSistema.RPContadorWeb
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RPContadorWeb, "")
            Case Comum.Enumerador.ModuloSistema.ValorCRM
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCRM, "")
            Case Comum.Enumerador.ModuloSistema.ValorBI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorBI, "")
            Case Comum.Enumerador.ModuloSistema.ValorPDV
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPDV, "")
            Case Comum.Enumerador.ModuloSistema.ContabilidadeWeb
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContabilidadeWeb, "")
            Case Comum.Enumerador.ModuloSistema.ValorNFeWeb
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorNFeWeb, "")
            Case Comum.Enumerador.ModuloSistema.WinWay
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WinWay, "")

        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that another object in the same assembly already owns instead of
    ''' creating one. Together with _consultar and _obter, this lets work run on that caller's open
    ''' connection and inside its transaction.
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

    ''' <summary>
    ''' Opens the connection, checks permission, and reads every row the DAL returns for the given
    ''' user code and NSU. The DAL's other filters are passed as empty strings, Date.MinValue and
    ''' zeros. It returns an empty list when no row comes back, and each row becomes a new
    ''' EventoNFeBO bound to this object's BDados.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0, Optional NoNsu As Integer = 0) As List(Of EventoNFeBO)
        Dim _EventoNFeDAL As IEventoNFeDAL = FabricaDeDados.FabricarEventoNFeDAL
        Dim rdr As System.Data.Common.DbDataReader = Nothing
        Dim _listaEventoNFeBO As New List(Of EventoNFeBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto with the same BDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The three empty strings, four Date.MinValue values and two zeros fill the DAL's
            ' remaining filter positions; only the first two arguments come from the caller.
            rdr = _EventoNFeDAL._consultar(Me.BDados, CdPessoaUsuaria, NoNsu, "", "", "", Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, 0, 0)
            Do While rdr.Read
                ' Binding the BO to BDados here lets it be saved or deleted later without another
                ' DefinirBDados call.
                Dim _EventoNFeBO As New EventoNFeBO(Me.BDados)

                With _EventoNFeBO
                    ' Each column is checked for DBNull and replaced by a neutral default, so a
                    ' NULL in the database reaches the BO as 0, String.Empty, False or Nothing and
                    ' never as DBNull.
                    If rdr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rdr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If rdr("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = rdr("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If rdr("Ds_CnpjOuCpf") IsNot DBNull.Value Then
                        .DsCnpjOuCpf = rdr("Ds_CnpjOuCpf")
                    Else
                        .DsCnpjOuCpf = String.Empty
                    End If
                    If rdr("Ds_Evento") IsNot DBNull.Value Then
                        .DsEvento = rdr("Ds_Evento")
                    Else
                        .DsEvento = String.Empty
                    End If
                    If rdr("Ds_Protocolo") IsNot DBNull.Value Then
                        .DsProtocolo = rdr("Ds_Protocolo")
                    Else
                        .DsProtocolo = String.Empty
                    End If
                    ' The two date columns fall back to Nothing, which is the default value of
                    ' whatever type the BO property has.
                    If rdr("Hr_Autorizacao") IsNot DBNull.Value Then
                        .HrAutorizacao = rdr("Hr_Autorizacao")
                    Else
                        .HrAutorizacao = Nothing
                    End If
                    If rdr("Hr_Evento") IsNot DBNull.Value Then
                        .HrEvento = rdr("Hr_Evento")
                    Else
                        .HrEvento = Nothing
                    End If
                    ' A NULL sync flag is read as False, meaning not synchronized.
                    If rdr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rdr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If rdr("No_Nsu") IsNot DBNull.Value Then
                        .NoNsu = rdr("No_Nsu")
                    Else
                        .NoNsu = 0
                    End If
                    If rdr("No_SequenciaEvento") IsNot DBNull.Value Then
                        .NoSequenciaEvento = rdr("No_SequenciaEvento")
                    Else
                        .NoSequenciaEvento = 0
                    End If
                    If rdr("No_TipoEvento") IsNot DBNull.Value Then
                        .NoTipoEvento = rdr("No_TipoEvento")
                    Else
                        .NoTipoEvento = 0
                    End If
                    If rdr("No_VersaoLeiaute") IsNot DBNull.Value Then
                        .NoVersaoLeiaute = rdr("No_VersaoLeiaute")
                    Else
                        .NoVersaoLeiaute = 0
                    End If
                    If rdr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rdr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                _listaEventoNFeBO.Add(_EventoNFeBO)
            Loop
        Catch ex As System.Exception
            Throw ex
        Finally
            ' This runs on both success and failure, so the connection opened at the top of the
            ' method is always released.
            Me.BDados.FecharConexao()
            ' rdr starts as Nothing, so if the permission check or the DAL call throws, there is
            ' no reader to close and this guard skips it.
            If rdr IsNot Nothing Then rdr.Close()
        End Try
        Return _listaEventoNFeBO
    End Function

    ''' <summary>
    ''' Loads at most one event by user code and NSU. The request is rejected only when both are
    ''' zero: (0, 0) throws, while (7, 0) or (0, 120) reach the DAL. If the reader has no row, the
    ''' method returns Nothing instead of throwing. If it has several rows, only the first is
    ''' mapped.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoNsu As Integer) As EventoNFeBO
        If CdPessoaUsuaria = 0 And NoNsu = 0 Then Throw New System.Exception("Erro na consulta da EventoNFe, não foi informado o código para pesquisa")
        Dim _EventoNFeDAL As IEventoNFeDAL = FabricaDeDados.FabricarEventoNFeDAL
        Dim rdr As System.Data.Common.DbDataReader
        Dim _EventoNFeBO As EventoNFeBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Only the first Read is checked, so any further rows in the reader are ignored.
            rdr = _EventoNFeDAL._obter(Me.BDados, CdPessoaUsuaria, NoNsu)
            If rdr.Read Then
                _EventoNFeBO = New EventoNFeBO(Me.BDados)

                With _EventoNFeBO
                    If rdr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rdr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If rdr("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = rdr("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If rdr("Ds_CnpjOuCpf") IsNot DBNull.Value Then
                        .DsCnpjOuCpf = rdr("Ds_CnpjOuCpf")
                    Else
                        .DsCnpjOuCpf = String.Empty
                    End If
                    If rdr("Ds_Evento") IsNot DBNull.Value Then
                        .DsEvento = rdr("Ds_Evento")
                    Else
                        .DsEvento = String.Empty
                    End If
                    If rdr("Ds_Protocolo") IsNot DBNull.Value Then
                        .DsProtocolo = rdr("Ds_Protocolo")
                    Else
                        .DsProtocolo = String.Empty
                    End If
                    If rdr("Hr_Autorizacao") IsNot DBNull.Value Then
                        .HrAutorizacao = rdr("Hr_Autorizacao")
                    Else
                        .HrAutorizacao = Nothing
                    End If
                    If rdr("Hr_Evento") IsNot DBNull.Value Then
                        .HrEvento = rdr("Hr_Evento")
                    Else
                        .HrEvento = Nothing
                    End If
                    If rdr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rdr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If rdr("No_Nsu") IsNot DBNull.Value Then
                        .NoNsu = rdr("No_Nsu")
                    Else
                        .NoNsu = 0
                    End If
                    If rdr("No_SequenciaEvento") IsNot DBNull.Value Then
                        .NoSequenciaEvento = rdr("No_SequenciaEvento")
                    Else
                        .NoSequenciaEvento = 0
                    End If
                    If rdr("No_TipoEvento") IsNot DBNull.Value Then
                        .NoTipoEvento = rdr("No_TipoEvento")
                    Else
                        .NoTipoEvento = 0
                    End If
                    If rdr("No_VersaoLeiaute") IsNot DBNull.Value Then
                        .NoVersaoLeiaute = rdr("No_VersaoLeiaute")
                    Else
                        .NoVersaoLeiaute = 0
                    End If
                    If rdr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rdr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            ' If the permission check throws before the DAL call, rdr was never assigned and still
            ' holds its default Nothing, so the guard skips the Close.
            If rdr IsNot Nothing Then rdr.Close()
        End Try
        Return _EventoNFeBO
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but it never opens or closes the connection. The caller
    ''' must already have BDados open, and the permission check and DAL call both run on that
    ''' connection, which is still open when this returns.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0, Optional NoNsu As Integer = 0) As List(Of EventoNFeBO)
        Dim _EventoNFeDAL As IEventoNFeDAL = FabricaDeDados.FabricarEventoNFeDAL
        Dim rdr As System.Data.Common.DbDataReader = Nothing
        Dim _listaEventoNFeBO As New List(Of EventoNFeBO)
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            rdr = _EventoNFeDAL._consultar(Me.BDados, CdPessoaUsuaria, NoNsu, "", "", "", Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, 0, 0)
            Do While rdr.Read
                Dim _EventoNFeBO As New EventoNFeBO(Me.BDados)

                With _EventoNFeBO
                    If rdr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rdr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If rdr("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = rdr("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If rdr("Ds_CnpjOuCpf") IsNot DBNull.Value Then
                        .DsCnpjOuCpf = rdr("Ds_CnpjOuCpf")
                    Else
                        .DsCnpjOuCpf = String.Empty
                    End If
                    If rdr("Ds_Evento") IsNot DBNull.Value Then
                        .DsEvento = rdr("Ds_Evento")
                    Else
                        .DsEvento = String.Empty
                    End If
                    If rdr("Ds_Protocolo") IsNot DBNull.Value Then
                        .DsProtocolo = rdr("Ds_Protocolo")
                    Else
                        .DsProtocolo = String.Empty
                    End If
                    If rdr("Hr_Autorizacao") IsNot DBNull.Value Then
                        .HrAutorizacao = rdr("Hr_Autorizacao")
                    Else
                        .HrAutorizacao = Nothing
                    End If
                    If rdr("Hr_Evento") IsNot DBNull.Value Then
                        .HrEvento = rdr("Hr_Evento")
                    Else
                        .HrEvento = Nothing
                    End If
                    If rdr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rdr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If rdr("No_Nsu") IsNot DBNull.Value Then
                        .NoNsu = rdr("No_Nsu")
                    Else
                        .NoNsu = 0
                    End If
                    If rdr("No_SequenciaEvento") IsNot DBNull.Value Then
                        .NoSequenciaEvento = rdr("No_SequenciaEvento")
                    Else
                        .NoSequenciaEvento = 0
                    End If
                    If rdr("No_TipoEvento") IsNot DBNull.Value Then
                        .NoTipoEvento = rdr("No_TipoEvento")
                    Else
                        .NoTipoEvento = 0
                    End If
                    If rdr("No_VersaoLeiaute") IsNot DBNull.Value Then
                        .NoVersaoLeiaute = rdr("No_VersaoLeiaute")
                    Else
                        .NoVersaoLeiaute = 0
                    End If
                    If rdr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rdr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                _listaEventoNFeBO.Add(_EventoNFeBO)
            Loop
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If rdr IsNot Nothing Then rdr.Close()
        End Try
        Return _listaEventoNFeBO
    End Function

    ''' <summary>
    ''' Same lookup as Obter, including the rule that (0, 0) throws. It runs on the caller's open
    ''' connection and returns Nothing when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoNsu As Integer) As EventoNFeBO
        If CdPessoaUsuaria = 0 And NoNsu = 0 Then Throw New System.Exception("Erro na consulta da EventoNFe, não foi informado o código para pesquisa")
        Dim _EventoNFeDAL As IEventoNFeDAL = FabricaDeDados.FabricarEventoNFeDAL
        Dim rdr As System.Data.Common.DbDataReader
        Dim _EventoNFeBO As EventoNFeBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            rdr = _EventoNFeDAL._obter(Me.BDados, CdPessoaUsuaria, NoNsu)
            If rdr.Read Then
                _EventoNFeBO = New EventoNFeBO(Me.BDados)

                With _EventoNFeBO
                    If rdr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rdr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If rdr("Ds_ChaveNfe") IsNot DBNull.Value Then
                        .DsChaveNfe = rdr("Ds_ChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If
                    If rdr("Ds_CnpjOuCpf") IsNot DBNull.Value Then
                        .DsCnpjOuCpf = rdr("Ds_CnpjOuCpf")
                    Else
                        .DsCnpjOuCpf = String.Empty
                    End If
                    If rdr("Ds_Evento") IsNot DBNull.Value Then
                        .DsEvento = rdr("Ds_Evento")
                    Else
                        .DsEvento = String.Empty
                    End If
                    If rdr("Ds_Protocolo") IsNot DBNull.Value Then
                        .DsProtocolo = rdr("Ds_Protocolo")
                    Else
                        .DsProtocolo = String.Empty
                    End If
                    If rdr("Hr_Autorizacao") IsNot DBNull.Value Then
                        .HrAutorizacao = rdr("Hr_Autorizacao")
                    Else
                        .HrAutorizacao = Nothing
                    End If
                    If rdr("Hr_Evento") IsNot DBNull.Value Then
                        .HrEvento = rdr("Hr_Evento")
                    Else
                        .HrEvento = Nothing
                    End If
                    If rdr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rdr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If rdr("No_Nsu") IsNot DBNull.Value Then
                        .NoNsu = rdr("No_Nsu")
                    Else
                        .NoNsu = 0
                    End If
                    If rdr("No_SequenciaEvento") IsNot DBNull.Value Then
                        .NoSequenciaEvento = rdr("No_SequenciaEvento")
                    Else
                        .NoSequenciaEvento = 0
                    End If
                    If rdr("No_TipoEvento") IsNot DBNull.Value Then
                        .NoTipoEvento = rdr("No_TipoEvento")
                    Else
                        .NoTipoEvento = 0
                    End If
                    If rdr("No_VersaoLeiaute") IsNot DBNull.Value Then
                        .NoVersaoLeiaute = rdr("No_VersaoLeiaute")
                    Else
                        .NoVersaoLeiaute = 0
                    End If
                    If rdr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rdr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            ' The connection is left open for the caller, and only the reader is released.
            If rdr IsNot Nothing Then rdr.Close()
        End Try
        Return _EventoNFeBO
    End Function


    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all inside one new transaction. For a list
    ''' of three where only the second is unchanged, the first and third are saved and the second is
    ''' skipped. If any _salvar throws, Complete is never reached, so disposing the scope rolls back
    ''' the items already saved.
    ''' </summary>
    Public Sub Salvar(ByRef EventoNFeBO As List(Of EventoNFeBO))
        Try
            Me.BDados.AbrirConexao()
            ' The permission check finishes, and its connection is closed, before the scope
            ' exists. The connection is then opened again inside the scope, so the writes happen
            ' on a connection opened under the new ambient transaction.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any the caller has open, so this
            ' batch commits or rolls back on its own whatever happens to an outer transaction.
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each _eventoNFeBO As EventoNFeBO In EventoNFeBO
                    If _eventoNFeBO.FoiAtualizado Then
                        ' Each item is rebound to this object's BDados, so all saves use the
                        ' connection opened inside the scope even if a BO arrived holding another
                        ' handle.
                        _eventoNFeBO.DefinirBDados(Me.BDados)
                        _eventoNFeBO._salvar()
                    End If
                Next
                ' Complete is the last step, so the commit happens only when every selected item
                ' has been saved without an exception.
                _scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope; if the permission check failed,
            ' this closes the first connection instead.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record save in its own new transaction. Unlike the list overload it does not check
    ''' FoiAtualizado, so _salvar is always called.
    ''' </summary>
    Public Sub Salvar(ByRef EventoNFeBO As EventoNFeBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                EventoNFeBO.DefinirBDados(Me.BDados)
                EventoNFeBO._salvar()
                _scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection only to run the Alterar permission check, then returns an empty BO
    ''' bound to BDados. The Finally block runs after the return value is built, so the BO comes
    ''' back with a closed connection and needs one opened before use.
    ''' </summary>
    Public Function Novo() As EventoNFeBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New EventoNFeBO(Me.BDados)
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one event and returns whatever integer _incluir produces. No TransactionScope is
    ''' created here, so the insert runs under any ambient transaction the caller already has.
    ''' </summary>
    Public Function Incluir(ByRef EventoNFe As EventoNFeBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ' Rebinding makes the insert use this object's connection, which is open at this
            ' point.
            EventoNFe.DefinirBDados(Me.BDados)
            Return EventoNFe._incluir()
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one event on this object's connection, with no transaction of its own; it joins an
    ''' ambient transaction only if the caller created one.
    ''' </summary>
    Public Sub Alterar(ByRef EventoNFe As EventoNFeBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            EventoNFe.DefinirBDados(Me.BDados)
            EventoNFe._alterar()
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, whether or not it was modified, inside one new transaction.
    ''' If any _excluir throws, the scope is disposed without Complete and none of the deletes are
    ''' kept. An empty list completes the scope without touching the database.
    ''' </summary>
    Public Sub Excluir(ByRef EventoNFeBO As List(Of EventoNFeBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            ' As in Salvar, the permission check finishes on its own connection, which is closed
            ' before this scope opens; the connection used for the deletes is opened again inside
            ' the scope.
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each _EventoNFeBO As EventoNFeBO In EventoNFeBO
                    _EventoNFeBO.DefinirBDados(Me.BDados)
                    _EventoNFeBO._excluir()
                Next
                ' The commit is reached only after the loop has deleted every item.
                _scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a single event in its own new transaction, following the same check, close, scope
    ''' and reopen order as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef EventoNFeBO As EventoNFeBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using _scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                EventoNFeBO.DefinirBDados(Me.BDados)
                EventoNFeBO._excluir()
                _scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#Region "Métodos Privados"
    ''' <summary>
    ''' Loads the current user through Contexto with the open BDados, which is why every caller
    ''' opens or already owns the connection first. The loaded user does not affect the result. Each
    ''' of the five recognised names, Consultar, Incluir, Alterar, Excluir and Imprimir, returns
    ''' True, and any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _retorno As Boolean = False
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                _retorno = True
            Case "Incluir"
                _retorno = True
            Case "Alterar"
                _retorno = True
            Case "Excluir"
                _retorno = True
            Case "Imprimir"
                _retorno = True
            ' A name outside the list, such as a misspelt "Alterar", throws an
            ' ErroGenericoException whose message includes that name, so the calling method stops
            ' before reaching the DAL or the BO.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return _retorno
    End Function


#End Region

End Class
