' Business-layer access to records keyed by CdArquivoCNAB240, CdLoteArquivoCNAB240 and
' CdPessoaUsuaria. Every method checks permission through _acessoPermitido, which needs the shared
' BancoDeDados. Reads go to a DAL built by FabricaDeDados, and each reader row becomes a
' LoteArquivoCNAB240BO bound to that same BancoDeDados. Writes inject BDados into each BO with
' DefinirBDados and then call the BO's own _salvar, _incluir, _alterar or _excluir. Public methods
' open and close the connection themselves, while the Friend _consultar and _obter expect the
' caller to have opened it already. List saves, list deletes and single saves and deletes run
' inside a TransactionScope created with RequiresNew.
Imports System.ServiceModel
Imports System.Data.Common
Imports System.Transactions

Public Class LoteArquivoCNAB240BP
    ''' <summary>
    ''' Single connection holder shared by this object and by every BO it creates or writes through;
    ''' all methods read it via the BDados property.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed, together with BDados, to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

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
    ''' Always throws, so an instance cannot exist without a module and therefore without a
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LoteArquivoCNAB240BP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module maps to a BancoDeDados for that same module with an empty second
    ''' argument. _BDados is assigned only for the modules named in the Select, so the module must
    ''' be one of these cases for the later calls on BDados to have an object.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.GestaoFinanceira
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestaoFinanceira, "")
            Case Comum.Enumerador.ModuloSistema.Estoque
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Comum.Enumerador.ModuloSistema.FaturamentoMesa
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FaturamentoMesa, "")
            Case Comum.Enumerador.ModuloSistema.PDV
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")
            Case Comum.Enumerador.ModuloSistema.FaturamentoMesaPortado
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FaturamentoMesaPortado, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscalEletronica
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscalEletronica, "")
            Case Comum.Enumerador.ModuloSistema.Cobranca
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cobranca, "")
            Case Comum.Enumerador.ModuloSistema.Administrativo
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administrativo, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, letting another business object share its
    ''' connection; this pairs with the Friend _consultar and _obter, which neither open nor close
    ''' the connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public Delegate Sub AndamentoLoteArquivoCNAB240EventHandler(ByVal DsAndamento As String)
    Public Event AndamentoLoteArquivoCNAB240 As AndamentoLoteArquivoCNAB240EventHandler

    ''' <summary>
    ''' Optional Integer parameters defaulting to Nothing arrive as 0, and those zeros are passed
    ''' unchanged to the DAL's _consultar, which decides how a zero filter is treated. The result is
    ''' an empty list, not Nothing, when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdArquivoCNAB240 As Integer = Nothing, Optional ByVal CdLoteArquivoCNAB240 As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing) As List(Of LoteArquivoCNAB240BO)
        Dim oLoteArquivoCNAB240PersonalizadoDAL As ILoteArquivoCNAB240DAL = FabricaDeDados.FabricarLoteArquivoCNAB240DAL
        Dim odrLoteArquivoCNAB240 As DbDataReader = Nothing
        Dim oListaDeLoteArquivoCNAB240 As New List(Of LoteArquivoCNAB240BO)

        Try
            ' Opened before the permission check because _acessoPermitido queries the user through
            ' BDados.
            BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'consulta 
            odrLoteArquivoCNAB240 = oLoteArquivoCNAB240PersonalizadoDAL._consultar(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria)
            ' Each row yields a fresh BO bound to the same BDados, so the BOs can later write
            ' through this connection holder.
            While (odrLoteArquivoCNAB240).Read()
                Dim oLoteArquivoCNAB240BO As New LoteArquivoCNAB240BO(BDados)
                With oLoteArquivoCNAB240BO
                    ' A DBNull column becomes Nothing, which is the default of the property's
                    ' type, so a null and a stored default value look the same on the BO.
                    If (odrLoteArquivoCNAB240("Cd_ArquivoCNAB240") IsNot DBNull.Value) Then
                        .CdArquivoCNAB240 = odrLoteArquivoCNAB240("Cd_ArquivoCNAB240")
                    Else
                        .CdArquivoCNAB240 = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("Cd_LoteArquivoCNAB240") IsNot DBNull.Value) Then
                        .CdLoteArquivoCNAB240 = odrLoteArquivoCNAB240("Cd_LoteArquivoCNAB240")
                    Else
                        .CdLoteArquivoCNAB240 = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = odrLoteArquivoCNAB240("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = odrLoteArquivoCNAB240("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_BDFezAtualizacao") IsNot DBNull.Value) Then
                        .NoBDFezAtualizacao = odrLoteArquivoCNAB240("No_BDFezAtualizacao")
                    Else
                        ' Unlike the other columns, a null here becomes -1 instead of Nothing, so
                        ' a null column stays distinguishable from a stored 0.
                        .NoBDFezAtualizacao = -1
                    End If
                    If (odrLoteArquivoCNAB240("No_FormaLancamento") IsNot DBNull.Value) Then
                        .NoFormaLancamento = odrLoteArquivoCNAB240("No_FormaLancamento")
                    Else
                        .NoFormaLancamento = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_IndicativoFormaDebito") IsNot DBNull.Value) Then
                        .NoIndicativoFormaDebito = odrLoteArquivoCNAB240("No_IndicativoFormaDebito")
                    Else
                        .NoIndicativoFormaDebito = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_TipoServico") IsNot DBNull.Value) Then
                        .NoTipoServico = odrLoteArquivoCNAB240("No_TipoServico")
                    Else
                        .NoTipoServico = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = odrLoteArquivoCNAB240("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                oListaDeLoteArquivoCNAB240.Add(oLoteArquivoCNAB240BO)
            End While

        Catch excecao As Exception
            ' The exception goes back to the caller, and the Finally block below still runs first.
            Throw excecao
        Finally
            ' Runs on success and on failure alike, so the connection is released even when the
            ' permission check throws. The reader may still be Nothing if the failure came before
            ' the DAL call, which is why it is tested before Close.
            BDados.FecharConexao()
            If (Not odrLoteArquivoCNAB240 Is Nothing) Then
                odrLoteArquivoCNAB240.Close() 'fecha DataReader
            End If
        End Try
        Return oListaDeLoteArquivoCNAB240
    End Function

    ''' <summary>
    ''' Throws only when all three codes are 0, since Nothing equals 0 for Integer. For example, (0,
    ''' 5, 0) passes the guard and (0, 0, 0) does not. Returns Nothing when the DAL yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer) As LoteArquivoCNAB240BO
        If (CdArquivoCNAB240 = Nothing And (CdLoteArquivoCNAB240 = Nothing And CdPessoaUsuaria = Nothing)) Then
            Throw New Exception("Erro na consulta da LoteArquivoCNAB240, não foi informado o código para pesquisa")
        End If

        Dim oLoteArquivoCNAB240PersonalizadoDAL As ILoteArquivoCNAB240DAL = FabricaDeDados.FabricarLoteArquivoCNAB240DAL
        ' VB starts this reference as Nothing, so the Finally test below is valid even if the DAL
        ' call is never reached.
        Dim odrLoteArquivoCNAB240 As DbDataReader
        Dim oLoteArquivoCNAB240BO As LoteArquivoCNAB240BO = Nothing

        Try
            BDados.AbrirConexao()

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'consulta 
            odrLoteArquivoCNAB240 = oLoteArquivoCNAB240PersonalizadoDAL._obter(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria)
            ' Only the first row is read; any further rows the DAL returns are ignored.
            If (odrLoteArquivoCNAB240).Read() Then
                oLoteArquivoCNAB240BO = New LoteArquivoCNAB240BO(BDados)
                With oLoteArquivoCNAB240BO
                    If (odrLoteArquivoCNAB240("Cd_ArquivoCNAB240") IsNot DBNull.Value) Then
                        .CdArquivoCNAB240 = odrLoteArquivoCNAB240("Cd_ArquivoCNAB240")
                    Else
                        .CdArquivoCNAB240 = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("Cd_LoteArquivoCNAB240") IsNot DBNull.Value) Then
                        .CdLoteArquivoCNAB240 = odrLoteArquivoCNAB240("Cd_LoteArquivoCNAB240")
                    Else
                        .CdLoteArquivoCNAB240 = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = odrLoteArquivoCNAB240("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = odrLoteArquivoCNAB240("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_BDFezAtualizacao") IsNot DBNull.Value) Then
                        .NoBDFezAtualizacao = odrLoteArquivoCNAB240("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If (odrLoteArquivoCNAB240("No_FormaLancamento") IsNot DBNull.Value) Then
                        .NoFormaLancamento = odrLoteArquivoCNAB240("No_FormaLancamento")
                    Else
                        .NoFormaLancamento = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_IndicativoFormaDebito") IsNot DBNull.Value) Then
                        .NoIndicativoFormaDebito = odrLoteArquivoCNAB240("No_IndicativoFormaDebito")
                    Else
                        .NoIndicativoFormaDebito = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_TipoServico") IsNot DBNull.Value) Then
                        .NoTipoServico = odrLoteArquivoCNAB240("No_TipoServico")
                    Else
                        .NoTipoServico = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = odrLoteArquivoCNAB240("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
            If (Not odrLoteArquivoCNAB240 Is Nothing) Then
                odrLoteArquivoCNAB240.Close() 'fecha DataReader
            End If
        End Try
        Return oLoteArquivoCNAB240BO
    End Function

    ''' <summary>
    ''' Uses the same row mapping as Consultar but never opens or closes the connection. The caller
    ''' must already have BDados open, typically through the Friend constructor, because both the
    ''' permission check and the DAL use it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdArquivoCNAB240 As Integer = Nothing, Optional ByVal CdLoteArquivoCNAB240 As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing) As List(Of LoteArquivoCNAB240BO)
        Dim oLoteArquivoCNAB240PersonalizadoDAL As ILoteArquivoCNAB240DAL = FabricaDeDados.FabricarLoteArquivoCNAB240DAL
        Dim odrLoteArquivoCNAB240 As DbDataReader = Nothing
        Dim oListaDeLoteArquivoCNAB240 As New List(Of LoteArquivoCNAB240BO)

        Try

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'consulta 
            odrLoteArquivoCNAB240 = oLoteArquivoCNAB240PersonalizadoDAL._consultar(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria)
            While (odrLoteArquivoCNAB240).Read()
                Dim oLoteArquivoCNAB240BO As New LoteArquivoCNAB240BO(BDados)
                With oLoteArquivoCNAB240BO
                    If (odrLoteArquivoCNAB240("Cd_ArquivoCNAB240") IsNot DBNull.Value) Then
                        .CdArquivoCNAB240 = odrLoteArquivoCNAB240("Cd_ArquivoCNAB240")
                    Else
                        .CdArquivoCNAB240 = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("Cd_LoteArquivoCNAB240") IsNot DBNull.Value) Then
                        .CdLoteArquivoCNAB240 = odrLoteArquivoCNAB240("Cd_LoteArquivoCNAB240")
                    Else
                        .CdLoteArquivoCNAB240 = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = odrLoteArquivoCNAB240("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = odrLoteArquivoCNAB240("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_BDFezAtualizacao") IsNot DBNull.Value) Then
                        .NoBDFezAtualizacao = odrLoteArquivoCNAB240("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If (odrLoteArquivoCNAB240("No_FormaLancamento") IsNot DBNull.Value) Then
                        .NoFormaLancamento = odrLoteArquivoCNAB240("No_FormaLancamento")
                    Else
                        .NoFormaLancamento = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_IndicativoFormaDebito") IsNot DBNull.Value) Then
                        .NoIndicativoFormaDebito = odrLoteArquivoCNAB240("No_IndicativoFormaDebito")
                    Else
                        .NoIndicativoFormaDebito = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_TipoServico") IsNot DBNull.Value) Then
                        .NoTipoServico = odrLoteArquivoCNAB240("No_TipoServico")
                    Else
                        .NoTipoServico = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = odrLoteArquivoCNAB240("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                oListaDeLoteArquivoCNAB240.Add(oLoteArquivoCNAB240BO)
            End While

        Catch excecao As Exception
            Throw excecao
        Finally
            ' Closes only the reader and leaves the connection to whoever opened it.
            If (Not odrLoteArquivoCNAB240 Is Nothing) Then
                odrLoteArquivoCNAB240.Close() 'fecha DataReader
            End If
        End Try
        Return oListaDeLoteArquivoCNAB240
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter, with the same all-zero guard and single-row read. The
    ''' connection stays under the caller's control.
    ''' </summary>
    Friend Function _obter(ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer) As LoteArquivoCNAB240BO
        If (CdArquivoCNAB240 = Nothing And (CdLoteArquivoCNAB240 = Nothing And CdPessoaUsuaria = Nothing)) Then
            Throw New Exception("Erro na consulta da LoteArquivoCNAB240, não foi informado o código para pesquisa")
        End If

        Dim oLoteArquivoCNAB240PersonalizadoDAL As ILoteArquivoCNAB240DAL = FabricaDeDados.FabricarLoteArquivoCNAB240DAL
        Dim odrLoteArquivoCNAB240 As DbDataReader
        Dim oLoteArquivoCNAB240BO As LoteArquivoCNAB240BO = Nothing

        Try

            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'consulta 
            odrLoteArquivoCNAB240 = oLoteArquivoCNAB240PersonalizadoDAL._obter(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria)
            If (odrLoteArquivoCNAB240).Read() Then
                oLoteArquivoCNAB240BO = New LoteArquivoCNAB240BO(BDados)
                With oLoteArquivoCNAB240BO
                    If (odrLoteArquivoCNAB240("Cd_ArquivoCNAB240") IsNot DBNull.Value) Then
                        .CdArquivoCNAB240 = odrLoteArquivoCNAB240("Cd_ArquivoCNAB240")
                    Else
                        .CdArquivoCNAB240 = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("Cd_LoteArquivoCNAB240") IsNot DBNull.Value) Then
                        .CdLoteArquivoCNAB240 = odrLoteArquivoCNAB240("Cd_LoteArquivoCNAB240")
                    Else
                        .CdLoteArquivoCNAB240 = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = odrLoteArquivoCNAB240("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("Ic_Sincronizado") IsNot DBNull.Value) Then
                        .IcSincronizado = odrLoteArquivoCNAB240("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_BDFezAtualizacao") IsNot DBNull.Value) Then
                        .NoBDFezAtualizacao = odrLoteArquivoCNAB240("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If (odrLoteArquivoCNAB240("No_FormaLancamento") IsNot DBNull.Value) Then
                        .NoFormaLancamento = odrLoteArquivoCNAB240("No_FormaLancamento")
                    Else
                        .NoFormaLancamento = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_IndicativoFormaDebito") IsNot DBNull.Value) Then
                        .NoIndicativoFormaDebito = odrLoteArquivoCNAB240("No_IndicativoFormaDebito")
                    Else
                        .NoIndicativoFormaDebito = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_TipoServico") IsNot DBNull.Value) Then
                        .NoTipoServico = odrLoteArquivoCNAB240("No_TipoServico")
                    Else
                        .NoTipoServico = Nothing
                    End If
                    If (odrLoteArquivoCNAB240("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = odrLoteArquivoCNAB240("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch excecao As Exception
            Throw excecao
        Finally
            If (Not odrLoteArquivoCNAB240 Is Nothing) Then
                odrLoteArquivoCNAB240.Close() 'fecha DataReader
            End If
        End Try
        Return oLoteArquivoCNAB240BO
    End Function

    ''' <summary>
    ''' Checks permission on an ordinary connection, then closes it and reopens it inside a new
    ''' TransactionScope. The reopen therefore happens while the new ambient transaction is active,
    ''' so the saves run inside that transaction.
    ''' </summary>
    Public Sub Salvar(ByRef LoteArquivoCNAB240BO As List(Of LoteArquivoCNAB240BO))
        Try
            BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Only items whose FoiAtualizado is True are written; unchanged items are skipped.
                ' An empty list completes the scope without writing anything.
                For Each oLoteArquivoCNAB240BO As LoteArquivoCNAB240BO In LoteArquivoCNAB240BO
                    'lógica de salvar
                    If oLoteArquivoCNAB240BO.FoiAtualizado Then
                        ' Each BO is pointed at the scoped connection before _salvar, overriding
                        ' whatever BancoDeDados it was created with.
                        oLoteArquivoCNAB240BO.DefinirBDados(BDados)
                        oLoteArquivoCNAB240BO._salvar()
                    End If
                Next
                ' Reached only after every _salvar returns. If one throws, the Using block
                ' disposes the scope without Complete and the transaction is rolled back.
                scope.Complete()
            End Using
        Catch excessao As Exception
            Throw excessao
        Finally
            ' The Finally block also covers the exit from inside the Using block, so the reopened
            ' connection is closed in every path.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one does not test FoiAtualizado, so the BO is saved
    ''' unconditionally.
    ''' </summary>
    Public Sub Salvar(ByRef LoteArquivoCNAB240BO As LoteArquivoCNAB240BO)
        Try
            BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LoteArquivoCNAB240BO.DefinirBDados(BDados)
                LoteArquivoCNAB240BO._salvar()
                scope.Complete()
            End Using
        Catch excessao As Exception
            Throw excessao
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Requires the "Alterar" permission rather than "Incluir". The returned BO keeps a reference
    ''' to BDados, whose connection the Finally block closes right after the return value is built;
    ''' Incluir or Salvar inject BDados again before writing.
    ''' </summary>
    Public Function Novo() As LoteArquivoCNAB240BO
        Try
            BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New LoteArquivoCNAB240BO(BDados)

        Catch excessao As Exception
            Throw excessao
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever the BO's _incluir returns. No TransactionScope is created here, so the
    ''' insert runs on the plainly opened connection, and the Finally block still closes it after
    ''' the Return.
    ''' </summary>
    Public Function Incluir(ByRef LoteArquivoCNAB240 As LoteArquivoCNAB240BO) As Integer
        Try
            BDados.AbrirConexao()

            If (_acessoPermitido("Incluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            LoteArquivoCNAB240.DefinirBDados(BDados)
            'lógica de salvar
            Return LoteArquivoCNAB240._incluir()

        Catch excessao As Exception
            Throw excessao
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same open, check and inject sequence as Incluir, also without a TransactionScope, unlike
    ''' Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef LoteArquivoCNAB240 As LoteArquivoCNAB240BO)
        Try
            BDados.AbrirConexao()

            If (_acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            LoteArquivoCNAB240.DefinirBDados(BDados)
            'lógica de salvar
            LoteArquivoCNAB240._alterar()

        Catch excessao As Exception
            Throw excessao
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, all within one RequiresNew
    ''' scope. A failure on any item leaves Complete uncalled, so the earlier deletes are rolled
    ''' back with it.
    ''' </summary>
    Public Sub Excluir(ByRef LoteArquivoCNAB240BO As List(Of LoteArquivoCNAB240BO), Optional ByVal IcSincronizando As Boolean = Nothing)
        Try

            BDados.AbrirConexao()

            If (Me._acessoPermitido("Excluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'lógica de Excluir
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The same BDados is injected into each BO so all deletes share the connection
                ' opened inside the scope.
                For Each oLoteArquivoCNAB240BO As LoteArquivoCNAB240BO In LoteArquivoCNAB240BO
                    oLoteArquivoCNAB240BO.DefinirBDados(BDados)
                    oLoteArquivoCNAB240BO._excluir()
                Next
                scope.Complete()
            End Using
        Catch excessao As Exception
            Throw excessao
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the scoped delete; the close, reopen and Complete sequence matches the
    ''' list overload.
    ''' </summary>
    Public Sub Excluir(ByRef LoteArquivoCNAB240BO As LoteArquivoCNAB240BO, Optional ByVal IcSincronizando As Boolean = Nothing)
        Try

            BDados.AbrirConexao()

            If (Me._acessoPermitido("Excluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'lógica de Excluir
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LoteArquivoCNAB240BO.DefinirBDados(BDados)
                LoteArquivoCNAB240BO._excluir()
                scope.Complete()
            End Using
        Catch excessao As Exception
            Throw excessao
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    'Interno
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' The name passed in is matched exactly against the five recognised strings, each of which
        ' yields True. Any other string, such as "Salvar", throws instead of returning False.
        ' Contexto._obterUsuario is called with usuarioVO and BDados before the match, so BDados
        ' must be usable at that point, which is why the public methods open the connection first.
        Dim flsucesso As Boolean = False

        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                flsucesso = True
            Case "Incluir"
                flsucesso = True
            Case "Alterar"
                flsucesso = True
            Case "Excluir"
                flsucesso = True
            Case "Imprimir"
                flsucesso = True
            Case Else
                ' The method name is appended to the support text before formatting, so the
                ' message reads the name followed by "procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return flsucesso

    End Function


End Class
