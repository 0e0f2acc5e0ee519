' Loads and stores BicosComQuebraContinuidadeEncerrantesBO records. Read calls get a DbDataReader
' from the DAL built by FabricaDeDados, copy its columns into new BO objects and return them.
' Write calls hand each BO this instance's BancoDeDados and let the BO's own _salvar, _incluir,
' _alterar or _excluir do the work. Each public method opens the BancoDeDados it works on and
' closes it in a Finally block. Most operations first pass through _acessoPermitido, and batch
' saves and deletes run inside a new TransactionScope. The Friend _consultar and _obter variants
' never open or close the connection and rely on one the caller already holds.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Utilitarios
Imports System.Data.Common
Imports System.Transactions

Public Class BicosComQuebraContinuidadeEncerrantesBP

    ''' <summary>
    ''' Database handle shared by every call on this instance and passed into each BO created or
    ''' saved here; only the constructors assign it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity handed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Private _idConexaoCarregada As Integer

    Public Event AndamentoBicosComQuebraContinuidadeEncerrantes(ByVal DsAndamento As String)

#Region "Construtores"

#Region "Propriedades"
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Always throws, so an instance can only be built from a module and user, or from an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BicosComQuebraContinuidadeEncerrantesBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the chosen module, passing an empty second argument in every
    ''' case. A module not listed in the Select Case leaves _BDados as Nothing, and any later call
    ''' that opens the connection would then fail. The user is stored as given for later permission
    ''' checks.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ForcaVenda
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ForcaVenda, "")
            Case Enumerador.ModuloSistema.Posto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Posto, "")
            Case Enumerador.ModuloSistema.Sede
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Sede, "")
            Case Enumerador.ModuloSistema.ControleDeColeta
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleDeColeta, "")
            Case Enumerador.ModuloSistema.LerVendas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.LerVendas, "")
            Case Enumerador.ModuloSistema.CadastroUnificacao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CadastroUnificacao, "")
            Case Enumerador.ModuloSistema.ControleProdutos
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleProdutos, "")
            Case Enumerador.ModuloSistema.ControleAbastecimento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleAbastecimento, "")
            Case Enumerador.ModuloSistema.ControleEncerrantes
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleEncerrantes, "")
            Case Enumerador.ModuloSistema.ControleTanque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleTanque, "")
            Case Enumerador.ModuloSistema.CadastroDePostos
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CadastroDePostos, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend overload that takes a BancoDeDados created elsewhere instead of building one, so this
    ''' instance works on that same connection; this suits the Friend _consultar and _obter methods,
    ''' which expect the connection to be open already.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Returns one BO per row yielded by the DAL's _consultar, in reader order. When there are no
    ''' rows the result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar() As List(Of BicosComQuebraContinuidadeEncerrantesBO)
        Dim objIBicosComQuebraContinuidadeEncerrantesDAL As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
        Dim dtbResultados As DbDataReader = Nothing
        Dim ObjBicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO
        Dim lstBicosComQuebraContinuidadeEncerrantesBO As New List(Of BicosComQuebraContinuidadeEncerrantesBO)

        Try
            BDados.AbrirConexao()
            ' The connection is opened before this check because _acessoPermitido looks the user
            ' up through BDados. If the check throws, Finally still closes the connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dtbResultados = objIBicosComQuebraContinuidadeEncerrantesDAL._consultar(BDados)
            ' Each row gets a new BO constructed with this instance's BDados.
            While dtbResultados.Read
                ObjBicosComQuebraContinuidadeEncerrantesBO = New BicosComQuebraContinuidadeEncerrantesBO(BDados)
                With ObjBicosComQuebraContinuidadeEncerrantesBO
                    ' A column is copied only when it is not DBNull, and nulls become zero: 0 for
                    ' the code, sequence and checksum fields, and 0D for the encerrante and sale
                    ' fields. A row with a NULL Qt_Venda therefore yields QtVenda = 0D, which
                    ' looks the same as a recorded zero sale.
                    If Not dtbResultados("Cd_Bico") Is DBNull.Value Then .CdBico = dtbResultados("Cd_Bico") Else .CdBico = 0
                    If Not dtbResultados("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dtbResultados("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dtbResultados("No_EncerranteFinal") Is DBNull.Value Then .NoEncerranteFinal = dtbResultados("No_EncerranteFinal") Else .NoEncerranteFinal = 0D
                    If Not dtbResultados("No_EncerranteInicial") Is DBNull.Value Then .NoEncerranteInicial = dtbResultados("No_EncerranteInicial") Else .NoEncerranteInicial = 0D
                    If Not dtbResultados("No_SequenciaDeEncerrante") Is DBNull.Value Then .NoSequenciaDeEncerrante = dtbResultados("No_SequenciaDeEncerrante") Else .NoSequenciaDeEncerrante = 0
                    If Not dtbResultados("Qt_Venda") Is DBNull.Value Then .QtVenda = dtbResultados("Qt_Venda") Else .QtVenda = 0D
                    If Not dtbResultados("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dtbResultados("No_CheckSum") Else .NoCheckSum = 0
                End With
                lstBicosComQuebraContinuidadeEncerrantesBO.Add(ObjBicosComQuebraContinuidadeEncerrantesBO)
            End While

        Catch e As Exception
            ' Rethrows the caught exception; the Finally block still runs before it leaves the
            ' method.
            Throw e
        Finally
            ' Runs on success and on error. The connection is closed first and the reader
            ' afterwards, and the reader is closed only if the DAL call got far enough to return
            ' one.
            BDados.FecharConexao()
            If dtbResultados IsNot Nothing Then
                dtbResultados.Close()
            End If
        End Try
        Return lstBicosComQuebraContinuidadeEncerrantesBO
    End Function

    ''' <summary>
    ''' Reads at most the first row from the DAL's _obter and returns it as a BO. If the reader has
    ''' no rows the result is Nothing, so callers must test for it.
    ''' </summary>
    Public Function Obter() As BicosComQuebraContinuidadeEncerrantesBO
        Dim objIBicosComQuebraContinuidadeEncerrantesDAL As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
        Dim dtbResultados As DbDataReader
        Dim ObjBicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dtbResultados = objIBicosComQuebraContinuidadeEncerrantesDAL._obter(BDados)
            ' Only one Read is made; any further rows the query returns are ignored.
            If dtbResultados.Read Then
                ObjBicosComQuebraContinuidadeEncerrantesBO = New BicosComQuebraContinuidadeEncerrantesBO(BDados)
                With ObjBicosComQuebraContinuidadeEncerrantesBO
                    If Not dtbResultados("Cd_Bico") Is DBNull.Value Then .CdBico = dtbResultados("Cd_Bico") Else .CdBico = 0
                    If Not dtbResultados("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dtbResultados("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dtbResultados("No_EncerranteFinal") Is DBNull.Value Then .NoEncerranteFinal = dtbResultados("No_EncerranteFinal") Else .NoEncerranteFinal = 0D
                    If Not dtbResultados("No_EncerranteInicial") Is DBNull.Value Then .NoEncerranteInicial = dtbResultados("No_EncerranteInicial") Else .NoEncerranteInicial = 0D
                    If Not dtbResultados("No_SequenciaDeEncerrante") Is DBNull.Value Then .NoSequenciaDeEncerrante = dtbResultados("No_SequenciaDeEncerrante") Else .NoSequenciaDeEncerrante = 0
                    If Not dtbResultados("Qt_Venda") Is DBNull.Value Then .QtVenda = dtbResultados("Qt_Venda") Else .QtVenda = 0D
                    If Not dtbResultados("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dtbResultados("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
            If dtbResultados IsNot Nothing Then
                dtbResultados.Close()
            End If
        End Try
        Return ObjBicosComQuebraContinuidadeEncerrantesBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing BDados. The caller must have the
    ''' connection open beforehand, and it stays open afterwards; only the reader is closed here.
    ''' </summary>
    Friend Function _consultar() As List(Of BicosComQuebraContinuidadeEncerrantesBO)
        Dim objIBicosComQuebraContinuidadeEncerrantesDAL As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
        Dim dtbResultados As DbDataReader = Nothing
        Dim ObjBicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO
        Dim lstBicosComQuebraContinuidadeEncerrantesBO As New List(Of BicosComQuebraContinuidadeEncerrantesBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dtbResultados = objIBicosComQuebraContinuidadeEncerrantesDAL._consultar(BDados)
            While dtbResultados.Read
                ObjBicosComQuebraContinuidadeEncerrantesBO = New BicosComQuebraContinuidadeEncerrantesBO(BDados)
                With ObjBicosComQuebraContinuidadeEncerrantesBO
                    If Not dtbResultados("Cd_Bico") Is DBNull.Value Then .CdBico = dtbResultados("Cd_Bico") Else .CdBico = 0
                    If Not dtbResultados("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dtbResultados("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dtbResultados("No_EncerranteFinal") Is DBNull.Value Then .NoEncerranteFinal = dtbResultados("No_EncerranteFinal") Else .NoEncerranteFinal = 0D
                    If Not dtbResultados("No_EncerranteInicial") Is DBNull.Value Then .NoEncerranteInicial = dtbResultados("No_EncerranteInicial") Else .NoEncerranteInicial = 0D
                    If Not dtbResultados("No_SequenciaDeEncerrante") Is DBNull.Value Then .NoSequenciaDeEncerrante = dtbResultados("No_SequenciaDeEncerrante") Else .NoSequenciaDeEncerrante = 0
                    If Not dtbResultados("Qt_Venda") Is DBNull.Value Then .QtVenda = dtbResultados("Qt_Venda") Else .QtVenda = 0D
                    If Not dtbResultados("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dtbResultados("No_CheckSum") Else .NoCheckSum = 0
                End With
                lstBicosComQuebraContinuidadeEncerrantesBO.Add(ObjBicosComQuebraContinuidadeEncerrantesBO)
            End While

        Catch e As Exception
            Throw e
        Finally
            If dtbResultados IsNot Nothing Then
                dtbResultados.Close()
            End If
        End Try
        Return lstBicosComQuebraContinuidadeEncerrantesBO
    End Function

    ''' <summary>
    ''' Connection-neutral twin of Obter. It expects BDados to be open, returns Nothing when no row
    ''' is read, and closes only the reader.
    ''' </summary>
    Friend Function _obter() As BicosComQuebraContinuidadeEncerrantesBO
        Dim objIBicosComQuebraContinuidadeEncerrantesDAL As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
        Dim dtbResultados As DbDataReader
        Dim ObjBicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dtbResultados = objIBicosComQuebraContinuidadeEncerrantesDAL._obter(BDados)
            If dtbResultados.Read Then
                ObjBicosComQuebraContinuidadeEncerrantesBO = New BicosComQuebraContinuidadeEncerrantesBO(BDados)
                With ObjBicosComQuebraContinuidadeEncerrantesBO
                    If Not dtbResultados("Cd_Bico") Is DBNull.Value Then .CdBico = dtbResultados("Cd_Bico") Else .CdBico = 0
                    If Not dtbResultados("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dtbResultados("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dtbResultados("No_EncerranteFinal") Is DBNull.Value Then .NoEncerranteFinal = dtbResultados("No_EncerranteFinal") Else .NoEncerranteFinal = 0D
                    If Not dtbResultados("No_EncerranteInicial") Is DBNull.Value Then .NoEncerranteInicial = dtbResultados("No_EncerranteInicial") Else .NoEncerranteInicial = 0D
                    If Not dtbResultados("No_SequenciaDeEncerrante") Is DBNull.Value Then .NoSequenciaDeEncerrante = dtbResultados("No_SequenciaDeEncerrante") Else .NoSequenciaDeEncerrante = 0
                    If Not dtbResultados("Qt_Venda") Is DBNull.Value Then .QtVenda = dtbResultados("Qt_Venda") Else .QtVenda = 0D
                    If Not dtbResultados("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dtbResultados("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch e As Exception
            Throw e
        Finally
            If dtbResultados IsNot Nothing Then
                dtbResultados.Close()
            End If
        End Try
        Return ObjBicosComQuebraContinuidadeEncerrantesBO
    End Function

    ''' <summary>
    ''' Saves a batch inside one new transaction. Items whose FoiAtualizado is False are skipped, so
    ''' for a list of three where only the second changed, a single _salvar is issued.
    ''' </summary>
    Public Sub Salvar(ByRef BicosComQuebraContinuidadeEncerrantesBO As List(Of BicosComQuebraContinuidadeEncerrantesBO))

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed before the scope starts. The
            ' next open then happens while the new scope is the ambient transaction.
            BDados.FecharConexao()
            '====================================================================

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' RequiresNew starts a transaction independent of any the caller may hold. A
                ' rollback by the caller does not undo these writes, and they commit only through
                ' scope.Complete below.
                BDados.AbrirConexao()

                For Each objBicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO In BicosComQuebraContinuidadeEncerrantesBO
                    If objBicosComQuebraContinuidadeEncerrantesBO.FoiAtualizado Then

                        ' Each BO is pointed at this instance's connection before saving, so its
                        ' _salvar runs on the connection opened inside the scope.
                        objBicosComQuebraContinuidadeEncerrantesBO.DefinirBDados(BDados)
                        objBicosComQuebraContinuidadeEncerrantesBO._salvar()

                    End If
                Next

                ' Reached only when every _salvar returned without throwing. If any item throws,
                ' the Using block disposes the scope without Complete and the transaction is not
                ' committed.
                scope.Complete()
            End Using
        Catch e As System.Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Salvar. It saves the BO without looking at FoiAtualizado, inside its own
    ''' new transaction, using the same close-then-reopen order.
    ''' </summary>
    Public Sub Salvar(ByRef BicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            '====================================================================
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                BicosComQuebraContinuidadeEncerrantesBO.DefinirBDados(BDados)
                BicosComQuebraContinuidadeEncerrantesBO._salvar()

                ' As in the batch form, an exception from _salvar skips Complete and leaves the
                ' change uncommitted.
                scope.Complete()
            End Using
        Catch e As System.Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty BO bound to BDados after the Incluir permission check. Finally runs after
    ''' the Return value is built, so the connection is already closed when the caller receives the
    ''' object.
    ''' </summary>
    Public Function Novo() As BicosComQuebraContinuidadeEncerrantesBO

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New BicosComQuebraContinuidadeEncerrantesBO(BDados)
        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one BO and returns the Integer produced by its _incluir. No TransactionScope is used
    ''' here; the insert runs on the plain open connection, which Finally closes once the value has
    ''' been computed.
    ''' </summary>
    Public Function Incluir(ByRef BicosComQuebraContinuidadeEncerrantes As BicosComQuebraContinuidadeEncerrantesBO) As Integer

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            BicosComQuebraContinuidadeEncerrantes.DefinirBDados(BDados)
            Return BicosComQuebraContinuidadeEncerrantes._incluir()
        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one BO through its _alterar on this instance's connection, also without a
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef BicosComQuebraContinuidadeEncerrantes As BicosComQuebraContinuidadeEncerrantesBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            BicosComQuebraContinuidadeEncerrantes.DefinirBDados(BDados)
            BicosComQuebraContinuidadeEncerrantes._alterar()
        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' 	Este método é responsavel por excluir uma BicosComQuebraContinuidadeEncerrantes no BD
    ''' </summary>
    ''' <param name="BicosComQuebraContinuidadeEncerrantesBO"> </param>
    Public Sub Excluir(ByRef BicosComQuebraContinuidadeEncerrantesBO As List(Of BicosComQuebraContinuidadeEncerrantesBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes every BO in the list, with no FoiAtualizado filter, inside one new transaction.
        ' If any _excluir throws, Complete is skipped and none of the deletes commit.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            '====================================================================

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each objBicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO In BicosComQuebraContinuidadeEncerrantesBO
                    objBicosComQuebraContinuidadeEncerrantesBO.DefinirBDados(BDados)
                    objBicosComQuebraContinuidadeEncerrantesBO._excluir()
                Next
                scope.Complete()
            End Using
        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' 	Este método é responsavel por excluir uma BicosComQuebraContinuidadeEncerrantes no BD
    ''' </summary>
    ''' <param name="BicosComQuebraContinuidadeEncerrantesBO"> </param>
    Public Sub Excluir(ByRef BicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-item delete. It closes the permission-check connection and reopens it inside its
        ' own new transaction, the same pattern as the batch form.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            '====================================================================

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                BicosComQuebraContinuidadeEncerrantesBO.DefinirBDados(BDados)
                BicosComQuebraContinuidadeEncerrantesBO._excluir()
                scope.Complete()
            End Using
        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Maps an operation name to a permission. Each of the five recognised names (Consultar,
    ''' Incluir, Alterar, Excluir, Impremir) yields True, so with these cases the callers'
    ''' no-permission branches are not taken. Any other name throws ErroGenericoException naming the
    ''' operation. The user lookup goes through BDados, which is why callers open the connection
    ''' before calling this.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim blnAcessoPermitido As Boolean = False
        Dim objUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                blnAcessoPermitido = True
            Case "Incluir"
                blnAcessoPermitido = True
            Case "Alterar"
                blnAcessoPermitido = True
            Case "Excluir"
                blnAcessoPermitido = True
            Case "Impremir"
                blnAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return blnAcessoPermitido
    End Function

#End Region

#Region "Novos Métodos"
    ''' <summary>
    ''' Works on the BancoDeDados passed in, not on _BDados, for opening, the DAL query, the new BOs
    ''' and closing, and makes no permission check. Only Cd_PessoaUsuaria and Cd_Bico are copied, so
    ''' the other BO fields keep whatever the BO constructor gives them.
    ''' </summary>
    Public Function ObterBicosComQuebraContinuidadeEncerrantes(ByRef BDados As BancoDeDados) As List(Of BicosComQuebraContinuidadeEncerrantesBO)
        Dim objIBicosComQuebraContinuidadeEncerrantesDAL As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
        Dim dtbResultados As DbDataReader
        Dim ObjBicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO
        Dim lstBicosComQuebraContinuidadeEncerrantesBO As New List(Of BicosComQuebraContinuidadeEncerrantesBO)

        Try
            BDados.AbrirConexao()
            dtbResultados = objIBicosComQuebraContinuidadeEncerrantesDAL._obterBicosComQuebraContinuidadeEncerrantes(BDados)
            While dtbResultados.Read
                ObjBicosComQuebraContinuidadeEncerrantesBO = New BicosComQuebraContinuidadeEncerrantesBO(BDados)
                With ObjBicosComQuebraContinuidadeEncerrantesBO
                    If Not dtbResultados("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dtbResultados("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dtbResultados("Cd_Bico") Is DBNull.Value Then .CdBico = dtbResultados("Cd_Bico") Else .CdBico = 0
                End With
                lstBicosComQuebraContinuidadeEncerrantesBO.Add(ObjBicosComQuebraContinuidadeEncerrantesBO)
            End While
        Catch e As Exception
            Throw e
        Finally
            ' Here the reader is closed before the connection, the reverse of the order in
            ' Consultar.
            If dtbResultados IsNot Nothing Then
                dtbResultados.Close()
            End If
            BDados.FecharConexao()
        End Try
        Return lstBicosComQuebraContinuidadeEncerrantesBO
    End Function

    ''' <summary>
    ''' True when the value from the DAL's _existeBicosComQuebraContinuidadeEncerrantes is above
    ''' zero: a result of 3 gives True, and 0 or a negative gives False. No permission check is
    ''' made, and Finally closes the connection even after a Return.
    ''' </summary>
    Public Function ExisteBicosComQuebraContinuidadeEncerrantes() As Boolean
        Dim objIBicosComQuebraContinuidadeEncerrantesDAL As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
        Try
            BDados.AbrirConexao()
            If objIBicosComQuebraContinuidadeEncerrantesDAL._existeBicosComQuebraContinuidadeEncerrantes(BDados) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Lists the rows the DAL returns for one CdPessoaUsuaria, passed straight to
    ''' _bicoComQuebraContinuidadeEncerrantes, without a permission check. Five columns are copied
    ''' with the same DBNull-to-zero rule. CdPessoaUsuaria and NoCheckSum are not set on the
    ''' returned BOs.
    ''' </summary>
    Public Function VicoComQuebraContinuidadeEncerrantes(ByVal CdPessoaUsuaria As Integer) As List(Of BicosComQuebraContinuidadeEncerrantesBO)
        Dim objIBicosComQuebraContinuidadeEncerrantesDAL As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
        Dim dtbResultados As DbDataReader = Nothing
        Dim ObjBicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO
        Dim lstBicosComQuebraContinuidadeEncerrantesBO As New List(Of BicosComQuebraContinuidadeEncerrantesBO)

        Try
            BDados.AbrirConexao()
            dtbResultados = objIBicosComQuebraContinuidadeEncerrantesDAL._bicoComQuebraContinuidadeEncerrantes(BDados, CdPessoaUsuaria)
            While dtbResultados.Read
                ObjBicosComQuebraContinuidadeEncerrantesBO = New BicosComQuebraContinuidadeEncerrantesBO(BDados)
                With ObjBicosComQuebraContinuidadeEncerrantesBO
                    If Not dtbResultados("Cd_Bico") Is DBNull.Value Then .CdBico = dtbResultados("Cd_Bico") Else .CdBico = 0
                    If Not dtbResultados("No_SequenciaDeEncerrante") Is DBNull.Value Then .NoSequenciaDeEncerrante = dtbResultados("No_SequenciaDeEncerrante") Else .NoSequenciaDeEncerrante = 0
                    If Not dtbResultados("No_EncerranteInicial") Is DBNull.Value Then .NoEncerranteInicial = dtbResultados("No_EncerranteInicial") Else .NoEncerranteInicial = 0D
                    If Not dtbResultados("No_EncerranteFinal") Is DBNull.Value Then .NoEncerranteFinal = dtbResultados("No_EncerranteFinal") Else .NoEncerranteFinal = 0D
                    If Not dtbResultados("Qt_Venda") Is DBNull.Value Then .QtVenda = dtbResultados("Qt_Venda") Else .QtVenda = 0D
                End With
                lstBicosComQuebraContinuidadeEncerrantesBO.Add(ObjBicosComQuebraContinuidadeEncerrantesBO)
            End While

        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
            If dtbResultados IsNot Nothing Then
                dtbResultados.Close()
            End If
        End Try
        Return lstBicosComQuebraContinuidadeEncerrantesBO
    End Function

#End Region

End Class
