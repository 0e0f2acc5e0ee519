' Provides the business operations for cash-divergence records: it queries them, fetches one,
' creates, inserts, updates, saves and deletes DivergenciaCaixaBO objects. Each instance holds one
' BancoDeDados and the logged-in UsuarioVO. The BancoDeDados is either built for a system module
' or handed in. Every operation first runs _acessoPermitido. Public methods open the BancoDeDados
' connection themselves and close it in Finally, while the Friend _consultar and _obter use
' whatever connection state their caller has set up. Reads go through the DAL from FabricaDeDados
' and copy reader columns into new BOs, and writes hand BDados to each BO before calling its own
' _salvar, _incluir, _alterar or _excluir.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum
Public Class DivergenciaCaixaBP

    ''' <summary>
    ''' Database handle used by every operation and passed to each BO built or saved here; only the
    ''' constructors assign it, so it never changes for the life of the instance.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario by _acessoPermitido before each operation.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    ''' <summary>
    ''' Contrutor do Business Process, 
    ''' </summary>
    Public Sub New()
        ' Always throws, so an instance can only be built through a constructor that supplies
        ' either the module or an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe DivergenciaCaixaBP sem informar o módulo do Sistema")
    End Sub

    '<param name="NoModuloSistema">Modulo de referencia desta classe</param>
    '<param name="UsuarioVO">Usuário logado no sistema</param>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets a BancoDeDados built for that same module; a module value not
        ' listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.AdministracaoContas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AdministracaoContas)
            Case Enumerador.ModuloSistema.ContasPagar
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContasPagar)
            Case Enumerador.ModuloSistema.ContasReceber
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContasReceber)
            Case Enumerador.ModuloSistema.ContabilidadeGerencial
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContabilidadeGerencial)
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal)
            Case Enumerador.ModuloSistema.Pessoas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Pessoas)
            Case Enumerador.ModuloSistema.ProcessosRotinas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ProcessosRotinas)
            Case Enumerador.ModuloSistema.Reembolso
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Reembolso)
            Case Enumerador.ModuloSistema.Cotacoes
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cotacoes)
            Case Enumerador.ModuloSistema.Producao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Producao)
            Case Enumerador.ModuloSistema.Varejo
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Varejo)
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend overload that reuses a BancoDeDados the caller already holds, so this process works
    ''' through the same object instead of building one per module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Retorna o banco de dados do Business Process
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Retorna o usuário atual da instancia do Business Process
    ''' </summary>
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Evento gerado que mostra o andamento do processo
    ''' </summary>
    Public Shadows Event AndamentoDivergenciaCaixa(DsAndamento As String)

    ''' <summary>
    ''' Returns one BO per row the DAL yields for the filters; no rows gives an empty list, never
    ''' Nothing. Omitted filters arrive as 0, because Nothing for an Integer is 0, and
    ''' DAL._consultar decides what 0 means.
    ''' </summary>
    Public Function Consultar(Optional CdCaixa As Integer = Nothing, _
                              Optional CdTipoDivergenciaCaixa As Integer = Nothing) As List(Of DivergenciaCaixaBO)
        Dim DAL As IDivergenciaCaixaDAL = FabricaDeDados.FabricarDivergenciaCaixaDAL()
        Dim DRDivergenciaCaixaVO As DbDataReader = Nothing
        Dim listaDivergenciaCaixaBO As New List(Of DivergenciaCaixaBO)
        Try
            ' The connection is opened before the access check, which passes BDados to
            ' Contexto._obterUsuario, and it stays open while the reader is consumed.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            
            DRDivergenciaCaixaVO = DAL._consultar(BDados, CdCaixa, CdTipoDivergenciaCaixa)

            ' Each row becomes a fresh BO bound to this BDados, so a later save through the BO
            ' uses the same database handle.
            While DRDivergenciaCaixaVO.Read()
                    Dim DivergenciaCaixaBO As New DivergenciaCaixaBO(BDados)
                    With DivergenciaCaixaBO

                            ' A DBNull column is mapped to Nothing, which gives the property
                            ' type's default value, for example 0 for a numeric property.
                            If Not DRDivergenciaCaixaVO("Cd_Caixa") Is DBNull.Value Then
                                ' The reader returns Object and the assignment converts it
                                ' implicitly to the property's type, so a value that cannot
                                ' convert throws here and aborts the whole query.
                                .CdCaixa = DRDivergenciaCaixaVO("Cd_Caixa")
                            Else
                                .CdCaixa = Nothing
                            End If

                            If Not DRDivergenciaCaixaVO("Cd_TipoDivergenciaCaixa") Is DBNull.Value Then
                                .CdTipoDivergenciaCaixa = DRDivergenciaCaixaVO("Cd_TipoDivergenciaCaixa")
                            Else
                                .CdTipoDivergenciaCaixa = Nothing
                            End If

                            If Not DRDivergenciaCaixaVO("Ds_Divergencia") Is DBNull.Value Then
                                .DsDivergencia = DRDivergenciaCaixaVO("Ds_Divergencia")
                            Else
                                ' Ds_Divergencia is the one column mapped to String.Empty rather
                                ' than Nothing, so callers always get non-null text.
                                .DsDivergencia = String.Empty
                            End If

                            If Not DRDivergenciaCaixaVO("Ic_Sincronizado") Is DBNull.Value Then
                                .IcSincronizado = DRDivergenciaCaixaVO("Ic_Sincronizado")
                            Else
                                .IcSincronizado = Nothing
                            End If

                            If Not DRDivergenciaCaixaVO("Vl_Divergencia") Is DBNull.Value Then
                                .VlDivergencia = DRDivergenciaCaixaVO("Vl_Divergencia")
                            Else
                                .VlDivergencia = Nothing
                            End If

                            If Not DRDivergenciaCaixaVO("Cd_CaixaOrigem") Is DBNull.Value Then
                                .CdCaixaOrigem = DRDivergenciaCaixaVO("Cd_CaixaOrigem")
                            Else
                                .CdCaixaOrigem = Nothing
                            End If

                            If Not DRDivergenciaCaixaVO("No_CheckSum") Is DBNull.Value Then
                                .NoCheckSum = DRDivergenciaCaixaVO("No_CheckSum")
                            Else
                                .NoCheckSum = Nothing
                            End If

                    End With

                    listaDivergenciaCaixaBO.Add(DivergenciaCaixaBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader; if the failure came before the DAL call,
            ' the reader is still Nothing and the guard skips Close.
            BDados.FecharConexao()
            If Not (DRDivergenciaCaixaVO Is Nothing) Then DRDivergenciaCaixaVO.Close()
        End Try
        Return listaDivergenciaCaixaBO
    End Function


    ''' <summary>
    ''' Loads one record by the pair of codes and returns Nothing when the reader has no row; if
    ''' several rows match, only the first is read.
    ''' </summary>
    Public Function Obter( ByRef CdCaixa As integer, _
                           ByRef CdTipoDivergenciaCaixa As integer) As DivergenciaCaixaBO
        ' An Integer equals Nothing when it is 0, so this guard rejects only the pair (0, 0); for
        ' example (5, 0) or (0, 3) passes on to the DAL.
        If CdCaixa = Nothing And CdTipoDivergenciaCaixa = Nothing Then
            Throw New Exception("Erro na consulta da DivergenciaCaixa, não foi informado o código para pesquisa")
        End If
        Dim DAL As IDivergenciaCaixaDAL = FabricaDeDados.FabricarDivergenciaCaixaDAL()
        Dim DRDivergenciaCaixaVO As DbDataReader
        Dim DivergenciaCaixaBO As DivergenciaCaixaBO = Nothing
        Try
			BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            
            DRDivergenciaCaixaVO = DAL._obter(BDados, CdCaixa, CdTipoDivergenciaCaixa)

            ' The field mapping is the same as in Consultar, including String.Empty for a null
            ' Ds_Divergencia.
            If DRDivergenciaCaixaVO.Read() Then
                DivergenciaCaixaBO = New DivergenciaCaixaBO(BDados)
                With DivergenciaCaixaBO

                        If Not DRDivergenciaCaixaVO("Cd_Caixa") Is DBNull.Value Then
                            .CdCaixa = DRDivergenciaCaixaVO("Cd_Caixa")
                        Else
                            .CdCaixa = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("Cd_TipoDivergenciaCaixa") Is DBNull.Value Then
                            .CdTipoDivergenciaCaixa = DRDivergenciaCaixaVO("Cd_TipoDivergenciaCaixa")
                        Else
                            .CdTipoDivergenciaCaixa = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("Ds_Divergencia") Is DBNull.Value Then
                            .DsDivergencia = DRDivergenciaCaixaVO("Ds_Divergencia")
                        Else
                            .DsDivergencia = String.Empty
                        End If

                        If Not DRDivergenciaCaixaVO("Ic_Sincronizado") Is DBNull.Value Then
                            .IcSincronizado = DRDivergenciaCaixaVO("Ic_Sincronizado")
                        Else
                            .IcSincronizado = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("Vl_Divergencia") Is DBNull.Value Then
                            .VlDivergencia = DRDivergenciaCaixaVO("Vl_Divergencia")
                        Else
                            .VlDivergencia = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("Cd_CaixaOrigem") Is DBNull.Value Then
                            .CdCaixaOrigem = DRDivergenciaCaixaVO("Cd_CaixaOrigem")
                        Else
                            .CdCaixaOrigem = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("No_CheckSum") Is DBNull.Value Then
                            .NoCheckSum = DRDivergenciaCaixaVO("No_CheckSum")
                        Else
                            .NoCheckSum = Nothing
                        End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
			BDados.FecharConexao()
            If Not (DRDivergenciaCaixaVO Is Nothing) Then DRDivergenciaCaixaVO.Close()
        End Try
        Return DivergenciaCaixaBO
    End Function

    ''' <summary>
    ''' Runs the same query and mapping as Consultar but neither opens nor closes the connection:
    ''' the caller must have BDados ready, and only the reader is closed here, leaving the
    ''' connection as the caller set it.
    ''' </summary>
    Friend Function _consultar(Optional CdCaixa As Integer = Nothing, _
                               Optional CdTipoDivergenciaCaixa As Integer = Nothing) As List(Of DivergenciaCaixaBO)
        Dim DAL As IDivergenciaCaixaDAL = FabricaDeDados.FabricarDivergenciaCaixaDAL()
        Dim DRDivergenciaCaixaVO As DbDataReader = Nothing
        Dim listaDivergenciaCaixaBO As New List(Of DivergenciaCaixaBO)
        Try
            ' The access check still runs here, so Friend callers get the same exception path as
            ' public ones.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            

          DRDivergenciaCaixaVO = DAL._consultar(BDados, CdCaixa, CdTipoDivergenciaCaixa)

          While DRDivergenciaCaixaVO.Read()
                Dim DivergenciaCaixaBO As New DivergenciaCaixaBO(BDados)
                With DivergenciaCaixaBO

                        If Not DRDivergenciaCaixaVO("Cd_Caixa") Is DBNull.Value Then
                            .CdCaixa = DRDivergenciaCaixaVO("Cd_Caixa")
                        Else
                            .CdCaixa = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("Cd_TipoDivergenciaCaixa") Is DBNull.Value Then
                            .CdTipoDivergenciaCaixa = DRDivergenciaCaixaVO("Cd_TipoDivergenciaCaixa")
                        Else
                            .CdTipoDivergenciaCaixa = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("Ds_Divergencia") Is DBNull.Value Then
                            .DsDivergencia = DRDivergenciaCaixaVO("Ds_Divergencia")
                        Else
                            .DsDivergencia = String.Empty
                        End If

                        If Not DRDivergenciaCaixaVO("Ic_Sincronizado") Is DBNull.Value Then
                            .IcSincronizado = DRDivergenciaCaixaVO("Ic_Sincronizado")
                        Else
                            .IcSincronizado = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("Vl_Divergencia") Is DBNull.Value Then
                            .VlDivergencia = DRDivergenciaCaixaVO("Vl_Divergencia")
                        Else
                            .VlDivergencia = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("Cd_CaixaOrigem") Is DBNull.Value Then
                            .CdCaixaOrigem = DRDivergenciaCaixaVO("Cd_CaixaOrigem")
                        Else
                            .CdCaixaOrigem = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("No_CheckSum") Is DBNull.Value Then
                            .NoCheckSum = DRDivergenciaCaixaVO("No_CheckSum")
                        Else
                            .NoCheckSum = Nothing
                        End If

                End With

                listaDivergenciaCaixaBO.Add(DivergenciaCaixaBO)

          End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not (DRDivergenciaCaixaVO Is Nothing) Then DRDivergenciaCaixaVO.Close()
        End Try
        Return listaDivergenciaCaixaBO
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter with the same (0, 0) guard and single-row mapping; it relies on
    ''' the caller for the connection state and closes only the reader.
    ''' </summary>
    Friend Function _obter( ByRef CdCaixa As integer, _
                            ByRef CdTipoDivergenciaCaixa As integer) As DivergenciaCaixaBO
        If CdCaixa = Nothing And CdTipoDivergenciaCaixa = Nothing Then
            Throw New Exception("Erro na consulta da DivergenciaCaixa, não foi informado o código para pesquisa")
        End If
        Dim DAL As IDivergenciaCaixaDAL = FabricaDeDados.FabricarDivergenciaCaixaDAL()
        Dim DRDivergenciaCaixaVO As DbDataReader
        Dim DivergenciaCaixaBO As DivergenciaCaixaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            
            DRDivergenciaCaixaVO = DAL._obter(BDados, CdCaixa, CdTipoDivergenciaCaixa)

            If DRDivergenciaCaixaVO.Read() Then
                DivergenciaCaixaBO = New DivergenciaCaixaBO(BDados)
                With DivergenciaCaixaBO

                        If Not DRDivergenciaCaixaVO("Cd_Caixa") Is DBNull.Value Then
                            .CdCaixa = DRDivergenciaCaixaVO("Cd_Caixa")
                        Else
                            .CdCaixa = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("Cd_TipoDivergenciaCaixa") Is DBNull.Value Then
                            .CdTipoDivergenciaCaixa = DRDivergenciaCaixaVO("Cd_TipoDivergenciaCaixa")
                        Else
                            .CdTipoDivergenciaCaixa = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("Ds_Divergencia") Is DBNull.Value Then
                            .DsDivergencia = DRDivergenciaCaixaVO("Ds_Divergencia")
                        Else
                            .DsDivergencia = String.Empty
                        End If

                        If Not DRDivergenciaCaixaVO("Ic_Sincronizado") Is DBNull.Value Then
                            .IcSincronizado = DRDivergenciaCaixaVO("Ic_Sincronizado")
                        Else
                            .IcSincronizado = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("Vl_Divergencia") Is DBNull.Value Then
                            .VlDivergencia = DRDivergenciaCaixaVO("Vl_Divergencia")
                        Else
                            .VlDivergencia = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("Cd_CaixaOrigem") Is DBNull.Value Then
                            .CdCaixaOrigem = DRDivergenciaCaixaVO("Cd_CaixaOrigem")
                        Else
                            .CdCaixaOrigem = Nothing
                        End If

                        If Not DRDivergenciaCaixaVO("No_CheckSum") Is DBNull.Value Then
                            .NoCheckSum = DRDivergenciaCaixaVO("No_CheckSum")
                        Else
                            .NoCheckSum = Nothing
                        End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not (DRDivergenciaCaixaVO Is Nothing) Then DRDivergenciaCaixaVO.Close()
        End Try
        Return DivergenciaCaixaBO
    End Function

    ''' <summary>
    ''' Saves only the BOs whose FoiAtualizado is True, all in one new transaction. Either every
    ''' changed item is written, or, if any _salvar throws, none is committed. An empty list, or one
    ''' with no changed items, completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(byRef DivergenciaCaixaBO As List(Of DivergenciaCaixaBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the access check is closed so that the next open happens
            ' inside the TransactionScope, where System.Transactions enlists it in the new ambient
            ' transaction.
            BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even when the caller is already inside
            ' one, so once Complete runs a rollback by the caller does not undo these writes.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each MyDivergenciaCaixaBO As DivergenciaCaixaBO In DivergenciaCaixaBO
                    ' Unchanged items are skipped entirely and are not handed this BDados.
                    If MyDivergenciaCaixaBO.FoiAtualizado Then
                        MyDivergenciaCaixaBO.DefinirBDados(BDados)
                        MyDivergenciaCaixaBO._salvar()
                    End If
                Next
                ' If an exception skips Complete, disposing the scope at End Using rolls back
                ' everything written in this loop.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, and also on every failure
            ' path, including a failed access check.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same close, then reopen inside a new scope, sequence as the list overload, but
    ''' the item is saved whether or not FoiAtualizado is set.
    ''' </summary>
    Public Sub Salvar(byRef DivergenciaCaixaBO As DivergenciaCaixaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The BO receives this process's BDados right before _salvar, so its write goes
                ' through the connection opened inside the scope.
                DivergenciaCaixaBO.DefinirBDados(BDados)
                DivergenciaCaixaBO._salvar()
                Scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Retorna um objeto ja inicializado com o BancoDeDados
    ''' </summary>
    Public Function Novo() As DivergenciaCaixaBO
		' Requires the Incluir permission only to hand out an empty BO; no data is written.
		Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The Finally block still closes the connection after this Return, so the new BO holds
            ' BDados with its connection closed until a save method here reopens it.
            Return New DivergenciaCaixaBO(BDados)
		Catch ex As Exception
			Throw ex
		Finally
            BDados.FecharConexao()
		End Try
    End Function


    ''' <summary>
    ''' Inserts one BO on a plain open connection with no TransactionScope and returns the Integer
    ''' that _incluir produces; Finally closes the connection after that value is taken.
    ''' </summary>
    Public Function Incluir(byRef DivergenciaCaixa As DivergenciaCaixaBO) As Integer
		Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            DivergenciaCaixa.DefinirBDados(BDados)
            Return DivergenciaCaixa._incluir()
		Catch ex As Exception
			Throw ex
		Finally
            BDados.FecharConexao()
		End Try
    End Function

    ''' <summary>
    ''' Updates one BO on a plain open connection with no TransactionScope, so a failure inside
    ''' _alterar is not rolled back by this method.
    ''' </summary>
    Public Sub Alterar(byRef DivergenciaCaixa As DivergenciaCaixaBO)
		Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            DivergenciaCaixa.DefinirBDados(BDados)
            DivergenciaCaixa._alterar()
		Catch ex As Exception
			Throw ex
		Finally
            BDados.FecharConexao()
		End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list in one new transaction, with no FoiAtualizado filter as there
    ''' is in the list Salvar; if any _excluir throws, Complete is skipped and the whole batch rolls
    ''' back.
    ''' </summary>
    Public Sub Excluir(byRef DivergenciaCaixaBO As List(Of DivergenciaCaixaBO), _
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' Reopening inside the scope enlists the connection, as in Salvar, so all deletes
            ' share one commit.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each MyDivergenciaCaixaBO As DivergenciaCaixaBO In DivergenciaCaixaBO
                    MyDivergenciaCaixaBO.DefinirBDados(BDados)
                    MyDivergenciaCaixaBO._excluir()
                Next
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete that uses the same sequence as the list overload: check access, close,
    ''' then reopen and delete inside a new RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(byRef DivergenciaCaixaBO As DivergenciaCaixaBO, _
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                DivergenciaCaixaBO.DefinirBDados(BDados)
                DivergenciaCaixaBO._excluir()
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the current user through Contexto._obterUsuario and then maps the operation name:
    ''' each of the five names in the Select returns True, and any other name throws instead of
    ''' returning False. Names are compared exactly as written, so a different spelling falls to
    ''' Case Else.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim excetorEmitido As Boolean = False
        ' Every public caller opens BDados before this call, while the Friend readers call it on
        ' whatever connection state their caller set.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                excetorEmitido = True
            Case "Incluir"
                excetorEmitido = True
            Case "Alterar"
                excetorEmitido = True
            Case "Excluir"
                excetorEmitido = True
            Case "Impremir"
                excetorEmitido = True
            Case Else
                ' The message joins the name and the support hint; for dsMetodo "Listar" it reads
                ' "O usuário não tem permissão para modulo  : Listar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return excetorEmitido
    End Function

End Class
