' Provides the business-layer entry points for DesbloqueioBicoBO records. Queries go through a DAL
' built by FabricaDeDados, and each reader row is copied into a business object. Saving,
' inserting, updating and deleting are delegated to each object's own _salvar, _incluir, _alterar
' and _excluir. Every public method opens the shared BancoDeDados connection and asks
' _acessoPermitido before doing work, then closes the connection in a Finally block. Multi-record
' writes run inside a new TransactionScope so that either all of them are written or none are,
' while the Friend query variants neither open nor close the connection and expect the caller to
' hold it open.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class DesbloqueioBicoBP

#Region " Atributos "

    ''' <summary>
    ''' Database handle shared by every operation and handed to each DesbloqueioBicoBO this class
    ''' creates or saves, so they all run on the same connection, whose opening and closing is
    ''' driven from the methods here.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#End Region

#Region " Construtores "

    ''' <summary>
    ''' Throws unconditionally, so an instance can only be obtained through a constructor that
    ''' supplies a module or an existing database handle.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe DesbloqueioBicoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument. Only the eleven
    ''' modules listed are matched; any other value leaves _BDados as Nothing, so callers must pass
    ''' one of these before using any method that touches BDados. The ByRef parameters are not
    ''' reassigned here.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.BoletoOnline
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BoletoOnline, "")
            Case Enumerador.ModuloSistema.CaixaReposicao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CaixaReposicao, "")
            Case Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Frota
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Frota, "")
            Case Enumerador.ModuloSistema.ImportacaoNotaFiscalCompra
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ImportacaoNotaFiscalCompra, "")
            Case Enumerador.ModuloSistema.GerenciadorIntegrador
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GerenciadorIntegrador, "")
            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
            Case Enumerador.ModuloSistema.EmissorNFSe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.EmissorNFSe, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a database handle already owned by other code instead of creating one. Together with
    ''' _consultar and _obter, which neither open nor close the connection, this lets a caller run
    ''' these queries on a connection it already holds open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades "

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region " Métodos Públicos "

#Region " ConsultaPorCodigo "

    ''' <summary>
    ''' Carries a progress description string to handlers subscribed to this instance.
    ''' </summary>
    Public Event AndamentoDesbloqueioBico(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every row the DAL's _consultar yields for the given filters, each copied into a new
    ''' DesbloqueioBicoBO bound to BDados. The parameters go to the DAL unchanged, including their
    ''' defaults of zero and empty string. When nothing matches, the result is an empty list, not
    ''' Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdBico As Byte = 0,
                               Optional ByVal CdDesbloqueioBico As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsIdentificacaoCartaoCliente As String = "", Optional ByVal DsIdentificacaoCartaoFrentista As String = "") As List(Of DesbloqueioBicoBO)
        Dim _DAO As IDesbloqueioBicoDAL = FabricaDeDados.FabricarDesbloqueioBicoDAL
        Dim _dr As Common.DbDataReader = Nothing
        Dim _listDesbloqueioBico As New List(Of DesbloqueioBicoBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            ' A denied check throws instead of returning an empty list, and the Finally block
            ' below still closes the connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _DAO._consultar(BDados, CdBico, CdDesbloqueioBico, CdPessoaUsuaria, DsIdentificacaoCartaoCliente, DsIdentificacaoCartaoFrentista)
            While _dr.Read
                Dim _DesbloqueioBicoBO As New DesbloqueioBicoBO(BDados)
                With _DesbloqueioBicoBO

                    ' Each column read as DBNull becomes a neutral value: 0 for codes,
                    ' String.Empty for card identifiers, and Decimal.Zero for litres and total. A
                    ' row with Qt_Litros NULL therefore yields QtLitros = 0, which cannot be told
                    ' apart from a stored zero.
                    If Not _dr.Item("Cd_Bico") Is DBNull.Value Then
                        .CdBico = _dr.Item("Cd_Bico")
                    Else
                        .CdBico = 0
                    End If

                    If Not _dr.Item("Cd_DesbloqueioBico") Is DBNull.Value Then
                        .CdDesbloqueioBico = _dr.Item("Cd_DesbloqueioBico")
                    Else
                        .CdDesbloqueioBico = 0
                    End If

                    If Not _dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not _dr.Item("Ds_IdentificacaoCartaoCliente") Is DBNull.Value Then
                        .DsIdentificacaoCartaoCliente = _dr.Item("Ds_IdentificacaoCartaoCliente")
                    Else
                        .DsIdentificacaoCartaoCliente = String.Empty
                    End If

                    If Not _dr.Item("Ds_IdentificacaoCartaoFrentista") Is DBNull.Value Then
                        .DsIdentificacaoCartaoFrentista = _dr.Item("Ds_IdentificacaoCartaoFrentista")
                    Else
                        .DsIdentificacaoCartaoFrentista = String.Empty
                    End If

                    If Not _dr.Item("Qt_Litros") Is DBNull.Value Then
                        .QtLitros = _dr.Item("Qt_Litros")
                    Else
                        .QtLitros = Decimal.Zero
                    End If

                    If Not _dr.Item("Vl_Total") Is DBNull.Value Then
                        .VlTotal = _dr.Item("Vl_Total")
                    Else
                        .VlTotal = Decimal.Zero
                    End If

                    ' No_SituacaoDesbloqueioDoBico and No_CheckSum likewise default to 0 when
                    ' NULL.
                    If Not _dr.Item("No_SituacaoDesbloqueioDoBico") Is DBNull.Value Then
                        .NoSituacaoDesbloqueioDoBico = _dr.Item("No_SituacaoDesbloqueioDoBico")
                    Else
                        .NoSituacaoDesbloqueioDoBico = 0
                    End If

                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                _listDesbloqueioBico.Add(_DesbloqueioBicoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on any exception, so the connection is closed even when the
            ' permission check or a column read throws. The reader is closed only if the DAL call
            ' got far enough to assign it.
            BDados.FecharConexao()
            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try
        Return _listDesbloqueioBico
    End Function

    ''' <summary>
    ''' Loads a single record by its own code or by the user code, and at least one of the two must
    ''' be nonzero. With CdDesbloqueioBico = 0 and CdPessoaUsuaria = 15 the check passes and the DAL
    ''' decides how to match; with both 0 it throws before any connection is opened.
    ''' </summary>
    Public Function Obter(ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer) As DesbloqueioBicoBO
        If CdDesbloqueioBico = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da DesbloqueioBico, não foi informado o código para pesquisa")
        End If
        Dim _DAO As IDesbloqueioBicoDAL = FabricaDeDados.FabricarDesbloqueioBicoDAL
        Dim _dr As Common.DbDataReader = Nothing
        Dim _DesbloqueioBicoBO As DesbloqueioBicoBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _dr = _DAO._obter(BDados, CdDesbloqueioBico, CdPessoaUsuaria)
            ' Only the first row is read; any further rows the DAL returns are ignored.
            If _dr.Read Then
                _DesbloqueioBicoBO = New DesbloqueioBicoBO(BDados)
                With _DesbloqueioBicoBO

                    If Not _dr.Item("Cd_Bico") Is DBNull.Value Then
                        .CdBico = _dr.Item("Cd_Bico")
                    Else
                        .CdBico = 0
                    End If

                    If Not _dr.Item("Cd_DesbloqueioBico") Is DBNull.Value Then
                        .CdDesbloqueioBico = _dr.Item("Cd_DesbloqueioBico")
                    Else
                        .CdDesbloqueioBico = 0
                    End If

                    If Not _dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not _dr.Item("Ds_IdentificacaoCartaoCliente") Is DBNull.Value Then
                        .DsIdentificacaoCartaoCliente = _dr.Item("Ds_IdentificacaoCartaoCliente")
                    Else
                        .DsIdentificacaoCartaoCliente = String.Empty
                    End If

                    If Not _dr.Item("Ds_IdentificacaoCartaoFrentista") Is DBNull.Value Then
                        .DsIdentificacaoCartaoFrentista = _dr.Item("Ds_IdentificacaoCartaoFrentista")
                    Else
                        .DsIdentificacaoCartaoFrentista = String.Empty
                    End If

                    If Not _dr.Item("Qt_Litros") Is DBNull.Value Then
                        .QtLitros = _dr.Item("Qt_Litros")
                    Else
                        .QtLitros = Decimal.Zero
                    End If

                    If Not _dr.Item("Vl_Total") Is DBNull.Value Then
                        .VlTotal = _dr.Item("Vl_Total")
                    Else
                        .VlTotal = Decimal.Zero
                    End If

                    If Not _dr.Item("No_SituacaoDesbloqueioDoBico") Is DBNull.Value Then
                        .NoSituacaoDesbloqueioDoBico = _dr.Item("No_SituacaoDesbloqueioDoBico")
                    Else
                        .NoSituacaoDesbloqueioDoBico = 0
                    End If

                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try
        ' Nothing when no row matched, so callers must check before using the result.
        Return _DesbloqueioBicoBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados, so the caller must
    ''' already hold the connection open, as when the instance was built with the Friend constructor
    ''' around a shared handle. The reader is still closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdBico As Byte = 0,
                               Optional ByVal CdDesbloqueioBico As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsIdentificacaoCartaoCliente As String = "", Optional ByVal DsIdentificacaoCartaoFrentista As String = "") As List(Of DesbloqueioBicoBO)
        Dim _DAO As IDesbloqueioBicoDAL = FabricaDeDados.FabricarDesbloqueioBicoDAL
        Dim _dr As Common.DbDataReader = Nothing
        Dim _listDesbloqueioBico As New List(Of DesbloqueioBicoBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _DAO._consultar(BDados, CdBico, CdDesbloqueioBico, CdPessoaUsuaria, DsIdentificacaoCartaoCliente, DsIdentificacaoCartaoFrentista)
            While _dr.Read
                Dim _DesbloqueioBicoBO As New DesbloqueioBicoBO(BDados)
                With _DesbloqueioBicoBO

                    If Not _dr.Item("Cd_Bico") Is DBNull.Value Then
                        .CdBico = _dr.Item("Cd_Bico")
                    Else
                        .CdBico = 0
                    End If

                    If Not _dr.Item("Cd_DesbloqueioBico") Is DBNull.Value Then
                        .CdDesbloqueioBico = _dr.Item("Cd_DesbloqueioBico")
                    Else
                        .CdDesbloqueioBico = 0
                    End If

                    If Not _dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not _dr.Item("Ds_IdentificacaoCartaoCliente") Is DBNull.Value Then
                        .DsIdentificacaoCartaoCliente = _dr.Item("Ds_IdentificacaoCartaoCliente")
                    Else
                        .DsIdentificacaoCartaoCliente = String.Empty
                    End If

                    If Not _dr.Item("Ds_IdentificacaoCartaoFrentista") Is DBNull.Value Then
                        .DsIdentificacaoCartaoFrentista = _dr.Item("Ds_IdentificacaoCartaoFrentista")
                    Else
                        .DsIdentificacaoCartaoFrentista = String.Empty
                    End If

                    If Not _dr.Item("Qt_Litros") Is DBNull.Value Then
                        .QtLitros = _dr.Item("Qt_Litros")
                    Else
                        .QtLitros = Decimal.Zero
                    End If

                    If Not _dr.Item("Vl_Total") Is DBNull.Value Then
                        .VlTotal = _dr.Item("Vl_Total")
                    Else
                        .VlTotal = Decimal.Zero
                    End If

                    If Not _dr.Item("No_SituacaoDesbloqueioDoBico") Is DBNull.Value Then
                        .NoSituacaoDesbloqueioDoBico = _dr.Item("No_SituacaoDesbloqueioDoBico")
                    Else
                        .NoSituacaoDesbloqueioDoBico = 0
                    End If

                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                _listDesbloqueioBico.Add(_DesbloqueioBicoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try
        Return _listDesbloqueioBico
    End Function

    ''' <summary>
    ''' Connection-agnostic twin of Obter: it applies the same zero-code check and single-row
    ''' mapping and leaves opening and closing to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdDesbloqueioBico As Integer, ByRef CdPessoaUsuaria As Integer) As DesbloqueioBicoBO
        If CdDesbloqueioBico = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da DesbloqueioBico, não foi informado o código para pesquisa")
        End If
        Dim _DAO As IDesbloqueioBicoDAL = FabricaDeDados.FabricarDesbloqueioBicoDAL
        Dim _dr As Common.DbDataReader = Nothing
        Dim _DesbloqueioBicoBO As DesbloqueioBicoBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _dr = _DAO._obter(BDados, CdDesbloqueioBico, CdPessoaUsuaria)
            If _dr.Read Then
                _DesbloqueioBicoBO = New DesbloqueioBicoBO(BDados)
                With _DesbloqueioBicoBO

                    If Not _dr.Item("Cd_Bico") Is DBNull.Value Then
                        .CdBico = _dr.Item("Cd_Bico")
                    Else
                        .CdBico = 0
                    End If

                    If Not _dr.Item("Cd_DesbloqueioBico") Is DBNull.Value Then
                        .CdDesbloqueioBico = _dr.Item("Cd_DesbloqueioBico")
                    Else
                        .CdDesbloqueioBico = 0
                    End If

                    If Not _dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not _dr.Item("Ds_IdentificacaoCartaoCliente") Is DBNull.Value Then
                        .DsIdentificacaoCartaoCliente = _dr.Item("Ds_IdentificacaoCartaoCliente")
                    Else
                        .DsIdentificacaoCartaoCliente = String.Empty
                    End If

                    If Not _dr.Item("Ds_IdentificacaoCartaoFrentista") Is DBNull.Value Then
                        .DsIdentificacaoCartaoFrentista = _dr.Item("Ds_IdentificacaoCartaoFrentista")
                    Else
                        .DsIdentificacaoCartaoFrentista = String.Empty
                    End If

                    If Not _dr.Item("Qt_Litros") Is DBNull.Value Then
                        .QtLitros = _dr.Item("Qt_Litros")
                    Else
                        .QtLitros = Decimal.Zero
                    End If

                    If Not _dr.Item("Vl_Total") Is DBNull.Value Then
                        .VlTotal = _dr.Item("Vl_Total")
                    Else
                        .VlTotal = Decimal.Zero
                    End If

                    If Not _dr.Item("No_SituacaoDesbloqueioDoBico") Is DBNull.Value Then
                        .NoSituacaoDesbloqueioDoBico = _dr.Item("No_SituacaoDesbloqueioDoBico")
                    Else
                        .NoSituacaoDesbloqueioDoBico = 0
                    End If

                    If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try
        Return _DesbloqueioBicoBO
    End Function

#End Region

#Region " Salvar "

    ''' <summary>
    ''' Saves a batch in one new transaction. Objects whose FoiAtualizado is False are skipped, and
    ''' the rest are each bound to BDados and saved. Complete is called only after the loop, so an
    ''' exception on any object discards the writes already made for the ones before it.
    ''' </summary>
    Public Sub Salvar(ByRef DesbloqueioBicoBO As List(Of DesbloqueioBicoBO))
        Try
            ' Opened here only for the permission check; it is closed again before the transaction
            ' starts.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closing now means the next open happens inside the TransactionScope, where the
            ' connection can enlist in the new ambient transaction.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller already has one, so
            ' these writes commit or roll back on their own.
            Using _Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _obj As DesbloqueioBicoBO In DesbloqueioBicoBO
                    ' FoiAtualizado lets unchanged objects in the list pass through without a
                    ' database write.
                    If _obj.FoiAtualizado Then
                        _obj.DefinirBDados(BDados)
                        _obj._salvar()
                    End If
                Next
                ' Without this call, disposing the scope at End Using rolls back everything done
                ' inside it.
                _Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, whether the transaction committed
            ' or not.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object version of the batch Salvar; the object is saved without checking
    ''' FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef DesbloqueioBicoBO As DesbloqueioBicoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using _Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                DesbloqueioBicoBO.DefinirBDados(BDados)
                DesbloqueioBicoBO._salvar()
                _Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Novo "

    ''' <summary>
    ''' Checks the Alterar permission and returns an empty DesbloqueioBicoBO bound to this BDados.
    ''' The Finally block still runs after the Return value is computed, so the object is handed
    ''' back with the connection closed.
    ''' </summary>
    Public Function Novo() As DesbloqueioBicoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New DesbloqueioBicoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region " Incluir "

    ''' <summary>
    ''' Inserts one record on the connection opened here, without a TransactionScope, and returns
    ''' the integer produced by the object's _incluir.
    ''' </summary>
    Public Function Incluir(ByRef DesbloqueioBico As DesbloqueioBicoBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            DesbloqueioBico.DefinirBDados(BDados)
            ' The value is returned from inside Try, and Finally closes the connection afterwards.
            Return DesbloqueioBico._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region " Alterar "

    ''' <summary>
    ''' Updates one record through the object's _alterar on the connection opened here, with no
    ''' surrounding TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef DesbloqueioBico As DesbloqueioBicoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            DesbloqueioBico.DefinirBDados(BDados)
            DesbloqueioBico._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Excluir "

    ''' <summary>
    ''' Deletes every object in the list inside one new transaction, with no FoiAtualizado filter; a
    ''' failure on any item rolls back the deletions already made in the scope.
    ''' </summary>
    Public Sub Excluir(ByRef DesbloqueioBicoBO As List(Of DesbloqueioBicoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using _Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each object is bound to BDados before _excluir so the deletion uses the
                ' connection opened inside the scope.
                For Each _obj As DesbloqueioBicoBO In DesbloqueioBicoBO
                    _obj.DefinirBDados(BDados)
                    _obj._excluir()
                Next
                _Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object version of the batch Excluir, following the same sequence: check, close, then
    ''' reopen inside the scope.
    ''' </summary>
    Public Sub Excluir(ByRef DesbloqueioBicoBO As DesbloqueioBicoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using _Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                DesbloqueioBicoBO.DefinirBDados(BDados)
                DesbloqueioBicoBO._excluir()
                _Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Returns True for the five known method names and throws ErroGenericoException naming the
    ''' method for any other string. A misspelled name such as "Consultra" therefore throws rather
    ''' than returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _icPermitido As Boolean = False
        ' Loads the user through BDados; the public methods open the connection before this call.
        Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                _icPermitido = True
            Case "Incluir"
                _icPermitido = True
            Case "Alterar"
                _icPermitido = True
            Case "Excluir"
                _icPermitido = True
            Case "Imprimir"
                _icPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return _icPermitido
    End Function

#End Region

#Region "Interface"

    ''' <summary>
    ''' Writes one record per AbastecimentoTWCVO in a single new transaction. For each item it
    ''' copies the current Contexto user, DsBico as CdBico, the card identifiers, the volume and the
    ''' total into one reused DesbloqueioBicoBO and calls _salvar. The return value is that object's
    ''' CdDesbloqueioBico after the loop, reflecting the last item saved; for an empty list nothing
    ''' is written and the value is whatever a freshly built object holds.
    ''' </summary>
    Public Function SalvarDesbloqueioDeBico(ByVal ListAbastecimentoTWC As List(Of AbastecimentoTWCVO)) As Integer

        ' One object serves all iterations. Each pass overwrites every property assigned below
        ' before _salvar, so no value from a previous item carries over for those fields.
        Dim _DesbloqueioBICO As New DesbloqueioBicoBO(BDados)

        Try
            ' The connection is opened only inside the scope so it can join this transaction. If
            ' any _salvar throws, Complete is skipped and the saves for earlier items are rolled
            ' back.
            Using _transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each AbastecimentoBICO As AbastecimentoTWCVO In ListAbastecimentoTWC
                    With _DesbloqueioBICO
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        ' DsBico is a string: "7" becomes 7 through CInt and then CByte. A
                        ' non-numeric string fails in CInt, and a value above 255 or below 0 fails
                        ' in CByte, which aborts the whole transaction.
                        .CdBico = CByte(CInt(AbastecimentoBICO.DsBico))
                        .CdDesbloqueioBico = AbastecimentoBICO.CdDesbloqueioBico
                        .DsIdentificacaoCartaoFrentista = AbastecimentoBICO.DsIdentificacaoRFIDFrentista
                        .DsIdentificacaoCartaoCliente = AbastecimentoBICO.DsIdentificacaoRFIDVeiculo
                        .QtLitros = AbastecimentoBICO.QtVolume
                        .VlTotal = AbastecimentoBICO.VlTotalAbastecer
                        ' _salvar runs on the same connection because the object was constructed
                        ' with BDados.
                        ._salvar()
                    End With

                Next
                _transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' Read after End Using and Finally, so the connection is already closed; the value comes
        ' from the object in memory.
        Return _DesbloqueioBICO.CdDesbloqueioBico

    End Function

#End Region

End Class
