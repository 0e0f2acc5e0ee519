' Exposes the accounts-receivable-by-revenue records through a business class that wraps an
' IContaAReceberDeReceitaDAL from FabricaDeDados and a BancoDeDados connection object. Public
' methods open the connection, run _acessoPermitido, act, and close the connection in a Finally
' block. Friend methods skip opening and closing and leave connection handling to the caller.
' Reads turn each DbDataReader row into a ContaAReceberDeReceitaBO, using a fixed default for each
' null column. Writes bind each BO to this class's BDados through DefinirBDados before calling its
' own _salvar, _incluir, _alterar or _excluir, and batch saves and deletes run inside a new
' TransactionScope.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Public Class ContaAReceberDeReceitaBP
    ''' <summary>
    ''' Connection object shared by every method and handed to each BO this class creates or writes.
    ''' It is set only by the constructors and is never replaced afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User whose identity _acessoPermitido resolves through Contexto._obterUsuario before any read
    ''' or write.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' The parameterless constructor always throws, so callers must supply a module or an existing
    ''' BancoDeDados through the other constructors.
    ''' </summary>
    Public Sub New()
        Throw New Valor.ContrutorBPSemModuloException("Chamada ao Construtor da Classe ContaAReceberDeReceitaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module with an empty second argument. ByRef is used,
    ''' but neither argument is reassigned here, so the caller's variables are left unchanged.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Each listed module maps to a BancoDeDados for that same module. A module value outside
        ' these cases matches no branch, so _BDados stays Nothing and the first call through
        ' BDados will fail.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Adm
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Adm, "")
            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.Controlador
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Controlador, "")
            Case Enumerador.ModuloSistema.Licenciador
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Licenciador, "")
            Case Enumerador.ModuloSistema.Sico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Sico, "")
            Case Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CRM, "")
            Case Enumerador.ModuloSistema.Fisco
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fisco, "")
            Case Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
            Case Enumerador.ModuloSistema.Ponto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
        End Select

        ' The user is stored whichever branch ran, including when no case matched.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados supplied by code in the same assembly instead of creating one, so this
    ''' instance and the caller work through the same connection object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoContaAReceberDeReceita(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every row the DAL's _consultar yields for the three filters, each defaulting to 0.
    ''' The list is empty, not Nothing, when no row matches. The connection is opened and closed
    ''' here, so this call must not be made while a caller relies on BDados staying open.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdContaAReceber As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoReceita As Integer = 0) As List(Of ContaAReceberDeReceitaBO)


        Dim vDAL As IContaAReceberDeReceitaDAL = FabricaDeDados.FabricarContaAReceberDeReceitaDAL
        Dim vDataReader As Data.Common.DbDataReader = Nothing
        Dim vContaAReceberDeReceitaBOs As New List(Of ContaAReceberDeReceitaBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' up the user through BDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The filters are passed unchanged. How a 0 filter is treated is decided by the DAL,
            ' not here.
            vDataReader = vDAL._consultar(Me.BDados, CdContaAReceber, CdPessoaUsuaria, NoReceita)

            ' A fresh BO is built for each row, bound to BDados so it can later save or delete
            ' itself through the same connection.
            Do While vDataReader.Read
                Dim vContaAReceberDeReceitaBO As New ContaAReceberDeReceitaBO(Me.BDados)
                With vContaAReceberDeReceitaBO

                    ' Each column follows the same rule: a database NULL becomes a fixed default
                    ' (0, False, Nothing or String.Empty). For example, a row with Vl_Saldo NULL
                    ' and Vl_Debito 150 yields VlDebito 150 and VlSaldo 0, which cannot be told
                    ' apart from a stored zero.
                    If vDataReader("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = CInt(vDataReader("Cd_ContaAReceber"))
                    Else
                        .CdContaAReceber = 0
                    End If
                    If vDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(vDataReader("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If vDataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(vDataReader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If vDataReader("No_Receita") IsNot DBNull.Value Then
                        .NoReceita = CInt(vDataReader("No_Receita"))
                    Else
                        .NoReceita = 0
                    End If
                    If vDataReader("Vl_Debito") IsNot DBNull.Value Then
                        .VlDebito = CDec(vDataReader("Vl_Debito"))
                    Else
                        .VlDebito = 0
                    End If
                    If vDataReader("Vl_Pagamentos") IsNot DBNull.Value Then
                        .VlPagamentos = CDec(vDataReader("Vl_Pagamentos"))
                    Else
                        .VlPagamentos = 0
                    End If
                    If vDataReader("Vl_Saldo") IsNot DBNull.Value Then
                        .VlSaldo = CDec(vDataReader("Vl_Saldo"))
                    Else
                        .VlSaldo = 0
                    End If
                    ' A NULL due date is mapped to Nothing rather than to a date value.
                    If vDataReader("Dt_Vencimento") IsNot DBNull.Value Then
                        .DtVencimento = CDate(vDataReader("Dt_Vencimento"))
                    Else
                        .DtVencimento = Nothing
                    End If
                    If vDataReader("Ds_TipoFaturamento") IsNot DBNull.Value Then
                        .DsTipoFaturamento = CStr(vDataReader("Ds_TipoFaturamento"))
                    Else
                        .DsTipoFaturamento = String.Empty
                    End If
                    If vDataReader("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = CStr(vDataReader("Nm_Pessoa"))
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If vDataReader("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = CStr(vDataReader("Nm_Funcionario"))
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If vDataReader("Nm_Descricao") IsNot DBNull.Value Then
                        .NmDescricao = CStr(vDataReader("Nm_Descricao"))
                    Else
                        .NmDescricao = String.Empty
                    End If
                    If vDataReader("Nm_ContaReceber") IsNot DBNull.Value Then
                        .NmContaReceber = CStr(vDataReader("Nm_ContaReceber"))
                    Else
                        .NmContaReceber = String.Empty
                    End If
                    If vDataReader("Ds_Origem") IsNot DBNull.Value Then
                        .DsOrigem = CStr(vDataReader("Ds_Origem"))
                    Else
                        .DsOrigem = String.Empty
                    End If
                    If vDataReader("Nm_CarCob") IsNot DBNull.Value Then
                        .NmCarCob = CStr(vDataReader("Nm_CarCob"))
                    Else
                        .NmCarCob = String.Empty
                    End If
                    If vDataReader("Ds_SituacaoPagamento") IsNot DBNull.Value Then
                        .DsSituacaoPagamento = CStr(vDataReader("Ds_SituacaoPagamento"))
                    Else
                        .DsSituacaoPagamento = String.Empty
                    End If
                    ' The checksum column is read as an Integer like the code columns, and NULL
                    ' becomes 0.
                    If vDataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(vDataReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                vContaAReceberDeReceitaBOs.Add(vContaAReceberDeReceitaBO)
            Loop


        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed first and the reader after it, and only when the reader was
            ' assigned. A failure in AbrirConexao or in the permission check therefore leaves
            ' vDataReader as Nothing.
            Me.BDados.FecharConexao()
            If Not vDataReader Is Nothing Then
                vDataReader.Close()
            End If
        End Try

        Return vContaAReceberDeReceitaBOs

    End Function

    ''' <summary>
    ''' Returns one BO for the given keys, or Nothing when the DAL returns no row. Unlike Consultar,
    ''' it refuses a call in which no key is given.
    ''' </summary>
    Public Function Obter(ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As ContaAReceberDeReceitaBO

        ' And evaluates all three comparisons, so the guard fires only when every key is 0. For
        ' example, (0, 0, 7) passes and reaches the DAL, while (0, 0, 0) throws before any
        ' connection is opened.
        If CdContaAReceber = 0 And CdPessoaUsuaria = 0 And NoReceita = 0 Then
            Throw New System.Exception("Erro na consulta da ContaAReceberDeReceita, não foi informado o código para pesquisa")
        End If

        Dim vDAL As IContaAReceberDeReceitaDAL = FabricaDeDados.FabricarContaAReceberDeReceitaDAL
        Dim vDataReader As Data.Common.DbDataReader = Nothing
        Dim vContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            vDataReader = vDAL._obter(Me.BDados, CdContaAReceber, CdPessoaUsuaria, NoReceita)

            ' Only the first row is read, so if the DAL returns several rows for the keys, the
            ' rest are ignored.
            If vDataReader.Read Then
                vContaAReceberDeReceitaBO = New ContaAReceberDeReceitaBO(Me.BDados)
                With vContaAReceberDeReceitaBO

                    If vDataReader("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = CInt(vDataReader("Cd_ContaAReceber"))
                    Else
                        .CdContaAReceber = 0
                    End If
                    If vDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(vDataReader("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If vDataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(vDataReader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If vDataReader("No_Receita") IsNot DBNull.Value Then
                        .NoReceita = CInt(vDataReader("No_Receita"))
                    Else
                        .NoReceita = 0
                    End If
                    If vDataReader("Vl_Debito") IsNot DBNull.Value Then
                        .VlDebito = CDec(vDataReader("Vl_Debito"))
                    Else
                        .VlDebito = 0
                    End If
                    If vDataReader("Vl_Pagamentos") IsNot DBNull.Value Then
                        .VlPagamentos = CDec(vDataReader("Vl_Pagamentos"))
                    Else
                        .VlPagamentos = 0
                    End If
                    If vDataReader("Vl_Saldo") IsNot DBNull.Value Then
                        .VlSaldo = CDec(vDataReader("Vl_Saldo"))
                    Else
                        .VlSaldo = 0
                    End If
                    If vDataReader("Dt_Vencimento") IsNot DBNull.Value Then
                        .DtVencimento = CDate(vDataReader("Dt_Vencimento"))
                    Else
                        .DtVencimento = Nothing
                    End If
                    If vDataReader("Ds_TipoFaturamento") IsNot DBNull.Value Then
                        .DsTipoFaturamento = CStr(vDataReader("Ds_TipoFaturamento"))
                    Else
                        .DsTipoFaturamento = String.Empty
                    End If
                    If vDataReader("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = CStr(vDataReader("Nm_Pessoa"))
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If vDataReader("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = CStr(vDataReader("Nm_Funcionario"))
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If vDataReader("Nm_Descricao") IsNot DBNull.Value Then
                        .NmDescricao = CStr(vDataReader("Nm_Descricao"))
                    Else
                        .NmDescricao = String.Empty
                    End If
                    If vDataReader("Nm_ContaReceber") IsNot DBNull.Value Then
                        .NmContaReceber = CStr(vDataReader("Nm_ContaReceber"))
                    Else
                        .NmContaReceber = String.Empty
                    End If
                    If vDataReader("Ds_Origem") IsNot DBNull.Value Then
                        .DsOrigem = CStr(vDataReader("Ds_Origem"))
                    Else
                        .DsOrigem = String.Empty
                    End If
                    If vDataReader("Nm_CarCob") IsNot DBNull.Value Then
                        .NmCarCob = CStr(vDataReader("Nm_CarCob"))
                    Else
                        .NmCarCob = String.Empty
                    End If
                    If vDataReader("Ds_SituacaoPagamento") IsNot DBNull.Value Then
                        .DsSituacaoPagamento = CStr(vDataReader("Ds_SituacaoPagamento"))
                    Else
                        .DsSituacaoPagamento = String.Empty
                    End If
                    If vDataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(vDataReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not vDataReader Is Nothing Then
                vDataReader.Close()
            End If
        End Try

        ' Nothing reaches the caller when no row was found, so callers must test the result before
        ' using it.
        Return vContaAReceberDeReceitaBO

    End Function

    ''' <summary>
    ''' Same filtering and row mapping as Consultar, but it neither opens nor closes BDados. The
    ''' caller must already hold the connection open, which lets the read run inside the caller's
    ''' work on the shared BancoDeDados.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdContaAReceber As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoReceita As Integer = 0) As List(Of ContaAReceberDeReceitaBO)


        Dim vDAL As IContaAReceberDeReceitaDAL = FabricaDeDados.FabricarContaAReceberDeReceitaDAL
        Dim vDataReader As Data.Common.DbDataReader = Nothing
        Dim vContaAReceberDeReceitaBOs As New List(Of ContaAReceberDeReceitaBO)

        Try

            ' The permission check still runs and reaches the database through BDados, so this too
            ' depends on the connection already being open.
            If Not _acessoPermitido("Consultar") Then
                Throw New Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            vDataReader = vDAL._consultar(Me.BDados, CdContaAReceber, CdPessoaUsuaria, NoReceita)

            Do While vDataReader.Read
                Dim vContaAReceberDeReceitaBO As New ContaAReceberDeReceitaBO(Me.BDados)
                With vContaAReceberDeReceitaBO

                    If vDataReader("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = CInt(vDataReader("Cd_ContaAReceber"))
                    Else
                        .CdContaAReceber = 0
                    End If
                    If vDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(vDataReader("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If vDataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(vDataReader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If vDataReader("No_Receita") IsNot DBNull.Value Then
                        .NoReceita = CInt(vDataReader("No_Receita"))
                    Else
                        .NoReceita = 0
                    End If
                    If vDataReader("Vl_Debito") IsNot DBNull.Value Then
                        .VlDebito = CDec(vDataReader("Vl_Debito"))
                    Else
                        .VlDebito = 0
                    End If
                    If vDataReader("Vl_Pagamentos") IsNot DBNull.Value Then
                        .VlPagamentos = CDec(vDataReader("Vl_Pagamentos"))
                    Else
                        .VlPagamentos = 0
                    End If
                    If vDataReader("Vl_Saldo") IsNot DBNull.Value Then
                        .VlSaldo = CDec(vDataReader("Vl_Saldo"))
                    Else
                        .VlSaldo = 0
                    End If
                    If vDataReader("Dt_Vencimento") IsNot DBNull.Value Then
                        .DtVencimento = CDate(vDataReader("Dt_Vencimento"))
                    Else
                        .DtVencimento = Nothing
                    End If
                    If vDataReader("Ds_TipoFaturamento") IsNot DBNull.Value Then
                        .DsTipoFaturamento = CStr(vDataReader("Ds_TipoFaturamento"))
                    Else
                        .DsTipoFaturamento = String.Empty
                    End If
                    If vDataReader("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = CStr(vDataReader("Nm_Pessoa"))
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If vDataReader("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = CStr(vDataReader("Nm_Funcionario"))
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If vDataReader("Nm_Descricao") IsNot DBNull.Value Then
                        .NmDescricao = CStr(vDataReader("Nm_Descricao"))
                    Else
                        .NmDescricao = String.Empty
                    End If
                    If vDataReader("Nm_ContaReceber") IsNot DBNull.Value Then
                        .NmContaReceber = CStr(vDataReader("Nm_ContaReceber"))
                    Else
                        .NmContaReceber = String.Empty
                    End If
                    If vDataReader("Ds_Origem") IsNot DBNull.Value Then
                        .DsOrigem = CStr(vDataReader("Ds_Origem"))
                    Else
                        .DsOrigem = String.Empty
                    End If
                    If vDataReader("Nm_CarCob") IsNot DBNull.Value Then
                        .NmCarCob = CStr(vDataReader("Nm_CarCob"))
                    Else
                        .NmCarCob = String.Empty
                    End If
                    If vDataReader("Ds_SituacaoPagamento") IsNot DBNull.Value Then
                        .DsSituacaoPagamento = CStr(vDataReader("Ds_SituacaoPagamento"))
                    Else
                        .DsSituacaoPagamento = String.Empty
                    End If
                    If vDataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(vDataReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                vContaAReceberDeReceitaBOs.Add(vContaAReceberDeReceitaBO)
            Loop


        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here, and the connection is left in whatever state the
            ' caller put it.
            If Not vDataReader Is Nothing Then
                vDataReader.Close()
            End If
        End Try

        Return vContaAReceberDeReceitaBOs

    End Function

    ''' <summary>
    ''' Friend counterpart of Obter. It applies the same all-zero key guard and the same
    ''' first-row-only mapping, and it expects BDados to be open already.
    ''' </summary>
    Friend Function _obter(ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoReceita As Integer) As ContaAReceberDeReceitaBO

        If CdContaAReceber = 0 And CdPessoaUsuaria = 0 And NoReceita = 0 Then
            Throw New System.Exception("Erro na consulta da ContaAReceberDeReceita, não foi informado o código para pesquisa")
        End If

        Dim vDAL As IContaAReceberDeReceitaDAL = FabricaDeDados.FabricarContaAReceberDeReceitaDAL
        Dim vDataReader As Data.Common.DbDataReader = Nothing
        Dim vContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The three keys are forwarded ByRef as received.
            vDataReader = vDAL._obter(Me.BDados, CdContaAReceber, CdPessoaUsuaria, NoReceita)

            If vDataReader.Read Then
                vContaAReceberDeReceitaBO = New ContaAReceberDeReceitaBO(Me.BDados)
                With vContaAReceberDeReceitaBO

                    If vDataReader("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = CInt(vDataReader("Cd_ContaAReceber"))
                    Else
                        .CdContaAReceber = 0
                    End If
                    If vDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(vDataReader("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If vDataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(vDataReader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If vDataReader("No_Receita") IsNot DBNull.Value Then
                        .NoReceita = CInt(vDataReader("No_Receita"))
                    Else
                        .NoReceita = 0
                    End If
                    If vDataReader("Vl_Debito") IsNot DBNull.Value Then
                        .VlDebito = CDec(vDataReader("Vl_Debito"))
                    Else
                        .VlDebito = 0
                    End If
                    If vDataReader("Vl_Pagamentos") IsNot DBNull.Value Then
                        .VlPagamentos = CDec(vDataReader("Vl_Pagamentos"))
                    Else
                        .VlPagamentos = 0
                    End If
                    If vDataReader("Vl_Saldo") IsNot DBNull.Value Then
                        .VlSaldo = CDec(vDataReader("Vl_Saldo"))
                    Else
                        .VlSaldo = 0
                    End If
                    If vDataReader("Dt_Vencimento") IsNot DBNull.Value Then
                        .DtVencimento = CDate(vDataReader("Dt_Vencimento"))
                    Else
                        .DtVencimento = Nothing
                    End If
                    If vDataReader("Ds_TipoFaturamento") IsNot DBNull.Value Then
                        .DsTipoFaturamento = CStr(vDataReader("Ds_TipoFaturamento"))
                    Else
                        .DsTipoFaturamento = String.Empty
                    End If
                    If vDataReader("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = CStr(vDataReader("Nm_Pessoa"))
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If vDataReader("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = CStr(vDataReader("Nm_Funcionario"))
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If vDataReader("Nm_Descricao") IsNot DBNull.Value Then
                        .NmDescricao = CStr(vDataReader("Nm_Descricao"))
                    Else
                        .NmDescricao = String.Empty
                    End If
                    If vDataReader("Nm_ContaReceber") IsNot DBNull.Value Then
                        .NmContaReceber = CStr(vDataReader("Nm_ContaReceber"))
                    Else
                        .NmContaReceber = String.Empty
                    End If
                    If vDataReader("Ds_Origem") IsNot DBNull.Value Then
                        .DsOrigem = CStr(vDataReader("Ds_Origem"))
                    Else
                        .DsOrigem = String.Empty
                    End If
                    If vDataReader("Nm_CarCob") IsNot DBNull.Value Then
                        .NmCarCob = CStr(vDataReader("Nm_CarCob"))
                    Else
                        .NmCarCob = String.Empty
                    End If
                    If vDataReader("Ds_SituacaoPagamento") IsNot DBNull.Value Then
                        .DsSituacaoPagamento = CStr(vDataReader("Ds_SituacaoPagamento"))
                    Else
                        .DsSituacaoPagamento = String.Empty
                    End If
                    If vDataReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(vDataReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If


        Catch ex As Exception
            Throw ex
        Finally
            If Not vDataReader Is Nothing Then
                vDataReader.Close()
            End If
        End Try

        Return vContaAReceberDeReceitaBO

    End Function

    ''' <summary>
    ''' Saves, inside one new transaction, only the BOs in the list that report FoiAtualizado. The
    ''' permission check runs on its own connection session before the transaction starts.
    ''' </summary>
    Public Sub Salvar(ByRef ContaAReceberDeReceitaBO As List(Of ContaAReceberDeReceitaBO))
        Try
            Me.BDados.AbrirConexao()
            ' Saving is checked against the "Alterar" permission, not a separate save permission.
            If Not _acessoPermitido("Alterar") Then
                Throw New Valor.ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closing here ends the session used for the permission check, so the writes below run
            ' on a connection reopened inside the transaction scope.
            Me.BDados.FecharConexao()
            ' RequiresNew starts its own transaction even if the caller already has one, so these
            ' saves commit or roll back independently of any outer scope.
            Dim Tscope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
            Try
                ' The connection is reopened only after the scope exists, so the saves below run
                ' inside it.
                Me.BDados.AbrirConexao()
                For Each vContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO In ContaAReceberDeReceitaBO
                    ' Unflagged items are skipped entirely and are not rebound. For example, in a
                    ' list of three where only the second has FoiAtualizado set, exactly one
                    ' _salvar call is made.
                    If vContaAReceberDeReceitaBO.FoiAtualizado Then
                        vContaAReceberDeReceitaBO.DefinirBDados(Me.BDados)
                        vContaAReceberDeReceitaBO._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar returned without throwing. If any
                ' throws, Dispose runs without Complete, and the TransactionScope rolls back every
                ' save made in this call.
                Tscope.Complete()
            Finally
                ' The scope is disposed before the outer Finally closes the connection, so the
                ' transaction ends while the connection is still open.
                Tscope.Dispose()
            End Try

        Catch ex As Exception
            Throw ex
        Finally
            ' This runs on every path and also closes the connection when the permission check
            ' itself failed.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version of the batch Salvar. It follows the same check, close, scope and reopen
    ''' sequence, but saves the item without testing FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New Valor.ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()
            Dim Tscope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
            Try
                Me.BDados.AbrirConexao()
                ContaAReceberDeReceitaBO.DefinirBDados(Me.BDados)
                ContaAReceberDeReceitaBO._salvar()

                Tscope.Complete()
            Finally
                Tscope.Dispose()
            End Try

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Incluir" permission and returns an unsaved BO bound to BDados. The connection is
    ''' closed once the method returns, so the BO is reopened later by whichever method it is passed
    ''' to.
    ''' </summary>
    Public Function Novo() As ContaAReceberDeReceitaBO
        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New Valor.ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The return value is computed before the Finally block closes the connection.
            Return New ContaAReceberDeReceitaBO(Me.BDados)


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one BO with no TransactionScope and returns whatever Integer the BO's _incluir
    ''' produces.
    ''' </summary>
    Public Function Incluir(ByRef ContaAReceberDeReceita As ContaAReceberDeReceitaBO) As Integer

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New Valor.ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ContaAReceberDeReceita.DefinirBDados(Me.BDados)
            ' DefinirBDados on the line above must run first so that _incluir uses this class's
            ' open connection.
            Return ContaAReceberDeReceita._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one BO directly on the open connection, with no TransactionScope, after checking the
    ''' "Alterar" permission.
    ''' </summary>
    Public Sub Alterar(ByRef ContaAReceberDeReceita As ContaAReceberDeReceitaBO)

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New Valor.ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ContaAReceberDeReceita.DefinirBDados(Me.BDados)
            ContaAReceberDeReceita._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every BO in the list inside one new transaction. There is no FoiAtualizado filter,
    ''' unlike the batch Salvar. The IcSincronizando argument is not read in this method.
    ''' </summary>
    Public Sub Excluir(ByRef ContaAReceberDeReceitaBO As List(Of ContaAReceberDeReceitaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New Valor.ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Dim Tscope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
            Try
                Me.BDados.AbrirConexao()
                ' Each item is rebound to BDados before deletion, so items loaded through another
                ' BancoDeDados are deleted through this one.
                For Each ContaAReceberDeReceita As ContaAReceberDeReceitaBO In ContaAReceberDeReceitaBO
                    ContaAReceberDeReceita.DefinirBDados(Me.BDados)
                    ContaAReceberDeReceita._excluir()
                Next
                ' If any _excluir throws, Complete is skipped and the deletions already made in
                ' this loop are rolled back when the scope is disposed.
                Tscope.Complete()
            Finally
                Tscope.Dispose()
            End Try
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete that follows the same check, close, RequiresNew scope and reopen sequence
    ''' as the batch version.
    ''' </summary>
    Public Sub Excluir(ByRef ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New Valor.ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Dim Tscope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
            Try
                Me.BDados.AbrirConexao()

                ContaAReceberDeReceitaBO.DefinirBDados(Me.BDados)
                ContaAReceberDeReceitaBO._excluir()


                Tscope.Complete()
            Finally
                Tscope.Dispose()
            End Try
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the user through Contexto before deciding, so any exception from that lookup
    ''' propagates to the calling method. The decision itself depends only on dsMetodo.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim acessoPermitido As Boolean = False

        ' The result of this lookup is not read by the Select Case below.
        Dim vUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Every name listed here grants access, so for these names the only ways a caller is
        ' blocked are an exception from the lookup above or from the Case Else branch.
        Select Case dsMetodo

            Case "Consultar"
                acessoPermitido = True

            Case "Incluir"
                acessoPermitido = True

            Case "Alterar"
                acessoPermitido = True

            Case "Excluir"
                acessoPermitido = True

            Case "Impremir"
                acessoPermitido = True

            Case Else
                ' An unknown method name is not answered with False but throws, with the name
                ' embedded in the message.
                Throw New Valor.ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        ' This point is reached only from a listed case, so the value returned here is always
        ' True.
        Return acessoPermitido

    End Function

End Class
