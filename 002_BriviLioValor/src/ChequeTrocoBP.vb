' Runs the business operations for cheque troco records. It queries, saves and deletes them, and
' moves a check through supply, return and delivery while keeping the related receipts,
' bank-account entries and nota records in step. Each operation gets an IChequeTrocoDAL from
' FabricaDeDados, and DbDataReader rows are copied field by field into ChequeTrocoBO objects bound
' to the shared BancoDeDados. The basic query and save methods open that connection, pass
' _acessoPermitido, do the work and close it in Finally, while the Friend query twins expect the
' caller to have opened it. Batch saves, deletes and the workflow methods run inside a
' TransactionScope created with RequiresNew and commit only when Complete is reached.
Imports BriviLio.Valor.Comum

Public Class ChequeTrocoBP
    ''' <summary>
    ''' Connection shared by every method here and handed to each BO and helper BP they create. It
    ''' stays Nothing when the module given to the public constructor matches none of its cases,
    ''' because the Select Case has no Case Else, and a later call such as BDados.AbrirConexao then
    ''' fails on a null reference.
    ''' </summary>
    Private _BDados As BancoDeDados = Nothing
    ''' <summary>
    ''' User passed to Contexto._obterUsuario during permission checks and to the RecebimentoBP,
    ''' LanCcBancariaBP and FechamentoDiarioBP instances built by the private factory functions.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Always throws ContrutorBPSemModuloException, so an instance can only be obtained through a
    ''' constructor that supplies a module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ChequeTrocoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module builds a new BancoDeDados from that same module value and the same second
    ''' argument, so ModuloSistema.ESTOQUE yields a connection built with ESTOQUE. The parameters
    ''' are declared ByRef but are only read, never reassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FECHA_CAIXA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FECHA_CAIXA, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.JURIDICO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.JURIDICO, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FINANCEIRO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FINANCEIRO, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ESTOQUE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ESTOQUE, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ADM
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ADM, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CALL_CENTER
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CALL_CENTER, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CLIENTE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CLIENTE, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FINANCEIRO_RESPONSAVEL
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FINANCEIRO_RESPONSAVEL, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.RESERVA_HOTEL
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.RESERVA_HOTEL, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.TELE_ENTREGA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TELE_ENTREGA, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ROTA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ROTA, "")
        End Select
        ' The user is stored whether or not a module case matched.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Friend overload that adopts an existing BancoDeDados instead of mapping a module, so code in
    ''' the same assembly can run this class's methods on a connection it already holds, including
    ''' one opened inside its own TransactionScope.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    Public Event AndamentoChequeTroco(ByVal DsAndamento As String)

#Region "Comportamento"
    ''' <summary>
    ''' Returns one ChequeTrocoBO per row that the DAL's _consultar yields for the six filter
    ''' values, in reader order. When no row matches, the result is an empty list rather than
    ''' Nothing. All six filters default to 0 and are passed to the DAL unchanged.
    ''' </summary>
    Public Overloads Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0 _
                                        , Optional ByVal NoLanCcBancaria As Integer = 0 _
                                        , Optional ByVal CdBanco As Integer = 0 _
                                        , Optional ByVal CdAgencia As Integer = 0 _
                                        , Optional ByVal CdConta As Integer = 0 _
                                        , Optional ByVal IdLancamento As Integer = 0 _
                                        ) As List(Of ChequeTrocoBO)
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        ' Starts as Nothing so the Finally block can skip Close when the failure happened before
        ' the DAL call returned a reader.
        Dim rst As Common.DbDataReader = Nothing
        Dim ListaDeChequeTroco As New List(Of ChequeTrocoBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto._obterUsuario with BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rst = ChequeTrocoDAL._consultar(BDados, CdPessoaUsuaria, NoLanCcBancaria, CdBanco, CdAgencia, CdConta, IdLancamento)

            ' Every column is tested for DBNull first because converting DBNull.Value to a typed
            ' property in Visual Basic throws an InvalidCastException.
            Do While rst.Read
                Dim ChequeTrocoBO As New ChequeTrocoBO(BDados)

                With ChequeTrocoBO
                    ' If the property is value-typed, DBNull maps to Nothing, which becomes that
                    ' type's default (0 for numbers, False for Boolean). After the copy, a NULL
                    ' code cannot be told apart from a stored zero.
                    If rst("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = rst("Cd_Funcionario")
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If rst("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rst("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If rst("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = rst("Dt_Inclusao")
                    Else
                        .DtInclusao = Nothing
                    End If
                    If rst("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rst("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If rst("No_Estado") IsNot DBNull.Value Then
                        .NoEstado = rst("No_Estado")
                    Else
                        .NoEstado = Nothing
                    End If
                    If rst("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = rst("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If rst("No_LoteChequeTroco") IsNot DBNull.Value Then
                        .NoLoteChequeTroco = rst("No_LoteChequeTroco")
                    Else
                        .NoLoteChequeTroco = Nothing
                    End If
                    If rst("No_RecebimentoSuprimento") IsNot DBNull.Value Then
                        .NoRecebimentoSuprimento = rst("No_RecebimentoSuprimento")
                    Else
                        .NoRecebimentoSuprimento = Nothing
                    End If
                    If rst("No_RecebimentoTroco") IsNot DBNull.Value Then
                        .NoRecebimentoTroco = rst("No_RecebimentoTroco")
                    Else
                        .NoRecebimentoTroco = Nothing
                    End If
                    ' Text columns fall back to String.Empty instead of Nothing, so callers can
                    ' use DsEstado, NmFuncionario and the two Ds_Extenso lines without a null
                    ' check.
                    If rst("Ds_Estado") IsNot DBNull.Value Then
                        .DsEstado = rst("Ds_Estado")
                    Else
                        .DsEstado = String.Empty
                    End If
                    If rst("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = rst("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If rst("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = rst("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If rst("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = rst("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If rst("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = rst("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If rst("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = rst("Id_Lancamento")
                    Else
                        .IdLancamento = Nothing
                    End If
                    If rst("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = rst("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If rst("No_SequenciaHistoricoChequeTroco") IsNot DBNull.Value Then
                        .NoSequenciaHistoricoChequeTroco = rst("No_SequenciaHistoricoChequeTroco")
                    Else
                        .NoSequenciaHistoricoChequeTroco = Nothing
                    End If
                    If rst("Ds_Extenso1") IsNot DBNull.Value Then
                        .DsExtenso1 = rst("Ds_Extenso1")
                    Else
                        .DsExtenso1 = String.Empty
                    End If
                    If rst("Ds_Extenso2") IsNot DBNull.Value Then
                        .DsExtenso2 = rst("Ds_Extenso2")
                    Else
                        .DsExtenso2 = String.Empty
                    End If
                    If rst("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rst("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ListaDeChequeTroco.Add(ChequeTrocoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and failure alike, so a failed permission check or read still
            ' releases the connection and the reader.
            BDados.FecharConexao()
            If rst IsNot Nothing Then rst.Close()
        End Try

        Return ListaDeChequeTroco
    End Function
    ''' <summary>
    ''' Fetches at most one record by its two keys. The guard compares Integers with Nothing, which
    ''' means 0, and rejects only the call where both are 0: (7, 0) or (0, 12) reaches the DAL, (0,
    ''' 0) throws. Returns Nothing when the reader has no row; if it has several, only the first is
    ''' copied.
    ''' </summary>
    Public Overloads Function Obter(ByRef CdPessoaUsuaria As Integer _
                                    , ByRef NoLanCcBancaria As Integer _
                                    ) As ChequeTrocoBO
        If CdPessoaUsuaria = Nothing And NoLanCcBancaria = Nothing Then
            Throw New Exception("Erro na consulta da ChequeTroco, não foi informado o código para pesquisa")
        End If

        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim rst As Common.DbDataReader
        Dim ChequeTrocoBO As ChequeTrocoBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Same open-then-check order as Consultar; both keys reach the DAL's _obter exactly as
            ' given.
            rst = ChequeTrocoDAL._obter(BDados, CdPessoaUsuaria, NoLanCcBancaria)
            If rst.Read Then
                ChequeTrocoBO = New ChequeTrocoBO(BDados)
                With ChequeTrocoBO
                    If rst("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = rst("Cd_Funcionario")
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If rst("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rst("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If rst("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = rst("Dt_Inclusao")
                    Else
                        .DtInclusao = Nothing
                    End If
                    If rst("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rst("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If rst("No_Estado") IsNot DBNull.Value Then
                        .NoEstado = rst("No_Estado")
                    Else
                        .NoEstado = Nothing
                    End If
                    If rst("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = rst("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If rst("No_LoteChequeTroco") IsNot DBNull.Value Then
                        .NoLoteChequeTroco = rst("No_LoteChequeTroco")
                    Else
                        .NoLoteChequeTroco = Nothing
                    End If
                    If rst("No_RecebimentoSuprimento") IsNot DBNull.Value Then
                        .NoRecebimentoSuprimento = rst("No_RecebimentoSuprimento")
                    Else
                        .NoRecebimentoSuprimento = Nothing
                    End If
                    If rst("No_RecebimentoTroco") IsNot DBNull.Value Then
                        .NoRecebimentoTroco = rst("No_RecebimentoTroco")
                    Else
                        .NoRecebimentoTroco = Nothing
                    End If
                    If rst("Ds_Estado") IsNot DBNull.Value Then
                        .DsEstado = rst("Ds_Estado")
                    Else
                        .DsEstado = String.Empty
                    End If
                    If rst("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = rst("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If rst("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = rst("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If rst("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = rst("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If rst("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = rst("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If rst("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = rst("Id_Lancamento")
                    Else
                        .IdLancamento = Nothing
                    End If
                    If rst("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = rst("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If rst("No_SequenciaHistoricoChequeTroco") IsNot DBNull.Value Then
                        .NoSequenciaHistoricoChequeTroco = rst("No_SequenciaHistoricoChequeTroco")
                    Else
                        .NoSequenciaHistoricoChequeTroco = Nothing
                    End If
                    If rst("Ds_Extenso1") IsNot DBNull.Value Then
                        .DsExtenso1 = rst("Ds_Extenso1")
                    Else
                        .DsExtenso1 = String.Empty
                    End If
                    If rst("Ds_Extenso2") IsNot DBNull.Value Then
                        .DsExtenso2 = rst("Ds_Extenso2")
                    Else
                        .DsExtenso2 = String.Empty
                    End If
                    If rst("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rst("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If rst IsNot Nothing Then rst.Close()
        End Try

        Return ChequeTrocoBO
    End Function

    ''' <summary>
    ''' Friend twin of Consultar that neither opens nor closes BDados, so the caller must hold an
    ''' open connection, and any transaction, around it; only the reader is closed here. It still
    ''' calls _acessoPermitido, which runs on that same open connection.
    ''' </summary>
    Friend Overloads Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0 _
                                        , Optional ByVal NoLanCcBancaria As Integer = 0 _
                                        , Optional ByVal CdBanco As Integer = 0 _
                                        , Optional ByVal CdAgencia As Integer = 0 _
                                        , Optional ByVal CdConta As Integer = 0 _
                                        , Optional ByVal IdLancamento As Integer = 0 _
                                        ) As List(Of ChequeTrocoBO)
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim rst As Common.DbDataReader = Nothing
        Dim ListaDeChequeTroco As New List(Of ChequeTrocoBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rst = ChequeTrocoDAL._consultar(BDados, CdPessoaUsuaria, NoLanCcBancaria, CdBanco, CdAgencia, CdConta, IdLancamento)

            Do While rst.Read
                Dim ChequeTrocoBO As New ChequeTrocoBO(BDados)

                With ChequeTrocoBO
                    If rst("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = rst("Cd_Funcionario")
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If rst("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rst("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If rst("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = rst("Dt_Inclusao")
                    Else
                        .DtInclusao = Nothing
                    End If
                    If rst("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rst("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If rst("No_Estado") IsNot DBNull.Value Then
                        .NoEstado = rst("No_Estado")
                    Else
                        .NoEstado = Nothing
                    End If
                    If rst("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = rst("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If rst("No_LoteChequeTroco") IsNot DBNull.Value Then
                        .NoLoteChequeTroco = rst("No_LoteChequeTroco")
                    Else
                        .NoLoteChequeTroco = Nothing
                    End If
                    If rst("No_RecebimentoSuprimento") IsNot DBNull.Value Then
                        .NoRecebimentoSuprimento = rst("No_RecebimentoSuprimento")
                    Else
                        .NoRecebimentoSuprimento = Nothing
                    End If
                    If rst("No_RecebimentoTroco") IsNot DBNull.Value Then
                        .NoRecebimentoTroco = rst("No_RecebimentoTroco")
                    Else
                        .NoRecebimentoTroco = Nothing
                    End If
                    If rst("Ds_Estado") IsNot DBNull.Value Then
                        .DsEstado = rst("Ds_Estado")
                    Else
                        .DsEstado = String.Empty
                    End If
                    If rst("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = rst("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If rst("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = rst("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If rst("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = rst("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If rst("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = rst("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If rst("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = rst("Id_Lancamento")
                    Else
                        .IdLancamento = Nothing
                    End If
                    If rst("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = rst("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If rst("No_SequenciaHistoricoChequeTroco") IsNot DBNull.Value Then
                        .NoSequenciaHistoricoChequeTroco = rst("No_SequenciaHistoricoChequeTroco")
                    Else
                        .NoSequenciaHistoricoChequeTroco = Nothing
                    End If
                    If rst("Ds_Extenso1") IsNot DBNull.Value Then
                        .DsExtenso1 = rst("Ds_Extenso1")
                    Else
                        .DsExtenso1 = String.Empty
                    End If
                    If rst("Ds_Extenso2") IsNot DBNull.Value Then
                        .DsExtenso2 = rst("Ds_Extenso2")
                    Else
                        .DsExtenso2 = String.Empty
                    End If
                    If rst("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rst("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ListaDeChequeTroco.Add(ChequeTrocoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If rst IsNot Nothing Then rst.Close()
        End Try

        Return ListaDeChequeTroco
    End Function
    ''' <summary>
    ''' Friend twin of Obter with the same (0, 0) rejection and first-row-only result. It leaves the
    ''' connection state to the caller and closes only the reader.
    ''' </summary>
    Friend Overloads Function _obter(ByRef CdPessoaUsuaria As Integer _
                                    , ByRef NoLanCcBancaria As Integer _
                                    ) As ChequeTrocoBO
        If CdPessoaUsuaria = Nothing And NoLanCcBancaria = Nothing Then
            Throw New Exception("Erro na consulta da ChequeTroco, não foi informado o código para pesquisa")
        End If

        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim rst As Common.DbDataReader
        Dim ChequeTrocoBO As ChequeTrocoBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rst = ChequeTrocoDAL._obter(BDados, CdPessoaUsuaria, NoLanCcBancaria)
            If rst.Read Then
                ChequeTrocoBO = New ChequeTrocoBO(BDados)
                With ChequeTrocoBO
                    If rst("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = rst("Cd_Funcionario")
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If rst("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rst("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If rst("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = rst("Dt_Inclusao")
                    Else
                        .DtInclusao = Nothing
                    End If
                    If rst("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rst("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If rst("No_Estado") IsNot DBNull.Value Then
                        .NoEstado = rst("No_Estado")
                    Else
                        .NoEstado = Nothing
                    End If
                    If rst("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = rst("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If rst("No_LoteChequeTroco") IsNot DBNull.Value Then
                        .NoLoteChequeTroco = rst("No_LoteChequeTroco")
                    Else
                        .NoLoteChequeTroco = Nothing
                    End If
                    If rst("No_RecebimentoSuprimento") IsNot DBNull.Value Then
                        .NoRecebimentoSuprimento = rst("No_RecebimentoSuprimento")
                    Else
                        .NoRecebimentoSuprimento = Nothing
                    End If
                    If rst("No_RecebimentoTroco") IsNot DBNull.Value Then
                        .NoRecebimentoTroco = rst("No_RecebimentoTroco")
                    Else
                        .NoRecebimentoTroco = Nothing
                    End If
                    If rst("Ds_Estado") IsNot DBNull.Value Then
                        .DsEstado = rst("Ds_Estado")
                    Else
                        .DsEstado = String.Empty
                    End If
                    If rst("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = rst("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If rst("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = rst("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If rst("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = rst("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If rst("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = rst("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If rst("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = rst("Id_Lancamento")
                    Else
                        .IdLancamento = Nothing
                    End If
                    If rst("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = rst("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If rst("No_SequenciaHistoricoChequeTroco") IsNot DBNull.Value Then
                        .NoSequenciaHistoricoChequeTroco = rst("No_SequenciaHistoricoChequeTroco")
                    Else
                        .NoSequenciaHistoricoChequeTroco = Nothing
                    End If
                    If rst("Ds_Extenso1") IsNot DBNull.Value Then
                        .DsExtenso1 = rst("Ds_Extenso1")
                    Else
                        .DsExtenso1 = String.Empty
                    End If
                    If rst("Ds_Extenso2") IsNot DBNull.Value Then
                        .DsExtenso2 = rst("Ds_Extenso2")
                    Else
                        .DsExtenso2 = String.Empty
                    End If
                    If rst("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rst("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If rst IsNot Nothing Then rst.Close()
        End Try

        Return ChequeTrocoBO
    End Function
    ''' <summary>
    ''' Saves only the items whose FoiAtualizado returns True; the others are skipped without
    ''' touching the database. The permission check runs on a connection that is closed again before
    ''' the scope starts and reopened inside it, so all saves share one transaction. If any _salvar
    ''' throws, Complete is never reached and disposing the scope rolls back every save made in this
    ''' call.
    ''' </summary>
    Public Overloads Sub Salvar(ByRef ChequeTrocoBO As List(Of ChequeTrocoBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed so that it is opened again only once the new ambient transaction is current.
            BDados.FecharConexao()

            Using Trans As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each _Item As ChequeTrocoBO In ChequeTrocoBO
                    If _Item.FoiAtualizado() Then
                        ' Rebinds the item to this class's connection before saving, so a BO
                        ' obtained elsewhere writes on the connection opened inside this scope.
                        _Item.DefinirBDados(BDados)
                        _Item._salvar()
                    End If
                Next

                ' Reached only if every selected item saved without throwing. An empty list, or
                ' one with no updated items, commits a transaction in which nothing was written.
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, so the connection is closed only
            ' after the commit or rollback.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item version. Unlike the list overload it does not consult FoiAtualizado, so _salvar
    ''' runs on every call within its own RequiresNew transaction.
    ''' </summary>
    Public Overloads Sub Salvar(ByRef ChequeTrocoBO As ChequeTrocoBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using Trans As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ChequeTrocoBO.DefinirBDados(BDados)
                ChequeTrocoBO._salvar()

                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new, unsaved ChequeTrocoBO bound to BDados. The connection is opened only for the
    ''' permission check and is closed before the caller receives the object, so any later database
    ''' call made through the BO depends on BDados being opened again.
    ''' </summary>
    Public Overloads Function Novo() As ChequeTrocoBO
        Dim ChequeTrocoBO As ChequeTrocoBO

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ChequeTrocoBO = New ChequeTrocoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return ChequeTrocoBO
    End Function
    ''' <summary>
    ''' Inserts one record without creating a TransactionScope of its own and returns the Integer
    ''' that the BO's _incluir produces.
    ''' </summary>
    Public Overloads Function Incluir(ByRef ChequeTroco As ChequeTrocoBO) As Integer
        Dim Ret As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ChequeTroco.DefinirBDados(BDados)
            Ret = ChequeTroco._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return Ret
    End Function
    ''' <summary>
    ''' Updates one record without a TransactionScope of its own. DefinirBDados binds the BO to this
    ''' connection first, so _alterar runs on the connection just opened.
    ''' </summary>
    Public Overloads Sub Alterar(ByRef ChequeTroco As ChequeTrocoBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ChequeTroco.DefinirBDados(BDados)
            ChequeTroco._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item of the list in one RequiresNew transaction, with no FoiAtualizado filter.
    ''' A failure on any item leaves Complete unreached, so deletions already made in this call are
    ''' rolled back.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef ChequeTrocoBO As List(Of ChequeTrocoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using Trans As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _Item As ChequeTrocoBO In ChequeTrocoBO
                    _Item.DefinirBDados(BDados)
                    _Item._excluir()
                Next

                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-record delete with the same check, close and reopen sequence as the list overload.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef ChequeTrocoBO As ChequeTrocoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using Trans As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ChequeTrocoBO.DefinirBDados(BDados)
                ChequeTrocoBO._excluir()
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a RecebimentoBP on this instance's connection and user, so the receipt searches in
    ''' the cheque troco workflows share the current connection.
    ''' </summary>
    Private Function _recebimentoBP() As RecebimentoBP
        Return _
            New RecebimentoBP(BDados, usuarioVO)
    End Function
    ''' <summary>
    ''' Same pattern for LanCcBancariaBP; AlterarChequeTroco uses it for its pre-check of bank
    ''' entries.
    ''' </summary>
    Private Function _LanCCBancariaBP() As LanCcBancariaBP
        Return _
            New LanCcBancariaBP(BDados, usuarioVO)
    End Function
    ''' <summary>
    ''' Same pattern for FechamentoDiarioBP, used by IncluirChequeTrocoEmLote to get the date passed
    ''' to the balance update.
    ''' </summary>
    Private Function _fechamentoDiarioBP() As FechamentoDiarioBP
        Return New FechamentoDiarioBP(BDados, usuarioVO)
    End Function
    ''' <summary>
    ''' First fetches the UsuarioBO for usuarioVO, which needs BDados open, then decides from
    ''' dsMetodo alone. Each of the five listed names returns True and any other name throws
    ''' ErroGenericoException. Names are matched exactly, including the spelling 'Impremir', so a
    ''' differently spelled name throws instead of returning.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Ret As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                Ret = True
            Case "Incluir"
                Ret = True
            Case "Alterar"
                Ret = True
            Case "Excluir"
                Ret = True
            Case "Impremir"
                Ret = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return Ret
    End Function
#End Region

#Region "Viagem"
    ''' <summary>
    ''' Lists employees tied to cheque troco in supply for one user and cash register. Each BO
    ''' carries only CdFuncionario and NmFuncionario; every other property keeps the value a new
    ''' ChequeTrocoBO starts with.
    ''' </summary>
    Public Function FuncionarioComChequeTrocoEmSuprimento(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As List(Of ChequeTrocoBO)
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim rst As Common.DbDataReader = Nothing
        Dim ListaChequeTrocoBO As New List(Of ChequeTrocoBO)

        Try
            BDados.AbrirConexao()

            rst = ChequeTrocoDAL._funcionarioComChequeTrocoEmSuprimento(BDados, CdPessoaUsuaria, CdCaixa)

            Do While rst.Read
                Dim ChequeTrocoBO As New ChequeTrocoBO(BDados)

                With ChequeTrocoBO
                    If rst("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = rst("Cd_Funcionario")
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If rst("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = rst("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                End With

                ListaChequeTrocoBO.Add(ChequeTrocoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If rst IsNot Nothing Then rst.Close()
        End Try

        Return ListaChequeTrocoBO
    End Function
    ''' <summary>
    ''' Returns the checks held in supply by one employee. Each BO is filled only with the bank
    ''' entry number, bank, agency, account, NoCheque and VlCheque.
    ''' </summary>
    Public Function ChequesTrocoEmSuprimento(ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer) As List(Of ChequeTrocoBO)
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim rst As Common.DbDataReader = Nothing
        Dim ListaChequeTrocoBO As New List(Of ChequeTrocoBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rst = ChequeTrocoDAL._chequesTrocoEmSuprimento(BDados, CdPessoaUsuaria, CdFuncionario)

            Do While rst.Read
                Dim ChequeTrocoBO As New ChequeTrocoBO(BDados)

                With ChequeTrocoBO
                    If rst("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = rst("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If rst("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = rst("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If rst("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = rst("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If rst("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = rst("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If rst("No_Cheque") IsNot DBNull.Value Then
                        .NoCheque = rst("No_Cheque")
                    Else
                        .NoCheque = Nothing
                    End If
                    If rst("Vl_Cheque") IsNot DBNull.Value Then
                        .VlCheque = rst("Vl_Cheque")
                    Else
                        .VlCheque = Nothing
                    End If
                End With

                ListaChequeTrocoBO.Add(ChequeTrocoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If rst IsNot Nothing Then rst.Close()
        End Try

        Return ListaChequeTrocoBO
    End Function
    ''' <summary>
    ''' Forwards every argument unchanged to the DAL's _transferirChequeTroco inside a RequiresNew
    ''' transaction. How the range NoChequeInicial to NoChequeFinal, QtCheque and the new employee
    ''' and register are applied is decided by that DAL call.
    ''' </summary>
    Public Sub TransferirChequeTroco(ByVal CdPessoaUsuaria As Integer _
                                     , ByVal CdBanco As Integer _
                                     , ByVal NoChequeInicial As Integer _
                                     , ByVal NoChequeFinal As Integer _
                                     , ByVal QtCheque As Integer _
                                     , ByVal VlCheque As Decimal _
                                     , ByVal CdFuncionarioAntigo As Integer _
                                     , ByVal CdFuncionarioNovo As Integer _
                                     , ByVal CdCaixaNovo As Integer _
                                     )
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Try
            ' The connection is opened only after the scope exists, so the DAL call runs while the
            ' new ambient transaction is current. If the call throws, Complete is skipped and the
            ' transfer is rolled back when the scope is disposed.
            Using Trans As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ChequeTrocoDAL._transferirChequeTroco(BDados _
                                                      , CdPessoaUsuaria _
                                                      , CdBanco _
                                                      , NoChequeInicial _
                                                      , NoChequeFinal _
                                                      , QtCheque _
                                                      , VlCheque _
                                                      , CdFuncionarioAntigo _
                                                      , CdFuncionarioNovo _
                                                      , CdCaixaNovo _
                                                      )

                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Looks up one check by bank, agency, account and check number through the general DAL
    ''' _consultar. It passes 0 in the NoLanCcBancaria position and NoCheque in the IdLancamento
    ''' position. Only the first row is copied, and Nothing comes back when no row matches.
    ''' </summary>
    Public Function ObterChequeTroco(ByVal CdPessoaUsuaria As Integer _
                                     , ByVal CdBanco As Integer _
                                     , ByVal CdAgencia As Integer _
                                     , ByVal CdConta As Integer _
                                     , ByVal NoCheque As Integer _
                                     ) As ChequeTrocoBO
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim rst As Common.DbDataReader
        Dim _ChequeTrocoBO As ChequeTrocoBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rst = ChequeTrocoDAL._consultar(BDados _
                                            , CdPessoaUsuaria _
                                            , 0 _
                                            , CdBanco _
                                            , CdAgencia _
                                            , CdConta _
                                            , NoCheque _
                                            )

            If rst.Read Then
                ' The Ds_Extenso columns are not copied in this lookup, so DsExtenso1 and
                ' DsExtenso2 keep the values of a freshly built ChequeTrocoBO.
                Dim ChequeTrocoBO As New ChequeTrocoBO(BDados)
                With ChequeTrocoBO
                    If rst("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = rst("Cd_Funcionario")
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If rst("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rst("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If rst("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = rst("Dt_Inclusao")
                    Else
                        .DtInclusao = Nothing
                    End If
                    If rst("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rst("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If rst("No_Estado") IsNot DBNull.Value Then
                        .NoEstado = rst("No_Estado")
                    Else
                        .NoEstado = Nothing
                    End If
                    If rst("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = rst("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If rst("No_LoteChequeTroco") IsNot DBNull.Value Then
                        .NoLoteChequeTroco = rst("No_LoteChequeTroco")
                    Else
                        .NoLoteChequeTroco = Nothing
                    End If
                    If rst("No_RecebimentoSuprimento") IsNot DBNull.Value Then
                        .NoRecebimentoSuprimento = rst("No_RecebimentoSuprimento")
                    Else
                        .NoRecebimentoSuprimento = Nothing
                    End If
                    If rst("No_RecebimentoTroco") IsNot DBNull.Value Then
                        .NoRecebimentoTroco = rst("No_RecebimentoTroco")
                    Else
                        .NoRecebimentoTroco = Nothing
                    End If
                    If rst("Ds_Estado") IsNot DBNull.Value Then
                        .DsEstado = rst("Ds_Estado")
                    Else
                        .DsEstado = String.Empty
                    End If
                    If rst("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = rst("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If rst("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = rst("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If rst("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = rst("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If rst("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = rst("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If rst("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = rst("Id_Lancamento")
                    Else
                        .IdLancamento = Nothing
                    End If
                    If rst("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = rst("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If rst("No_SequenciaHistoricoChequeTroco") IsNot DBNull.Value Then
                        .NoSequenciaHistoricoChequeTroco = rst("No_SequenciaHistoricoChequeTroco")
                    Else
                        .NoSequenciaHistoricoChequeTroco = Nothing
                    End If
                    If rst("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rst("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ' The result is assigned only after every field was copied, so an exception while
                ' mapping leaves the function without a partial object.
                _ChequeTrocoBO = ChequeTrocoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If rst IsNot Nothing Then rst.Close()
        End Try

        Return _ChequeTrocoBO
    End Function
    ''' <summary>
    ''' Deletes a cheque troco together with its bank entry and receipt, and refuses when the bank
    ''' entry has been reconciled. The returned BO is the record as loaded just before the deletion,
    ''' so the caller can still show what was removed. On any exception the scope is not completed
    ''' and nothing is deleted.
    ''' </summary>
    Public Function ExcluirChequeTroco(ByVal CdPessoaUsuaria As Integer _
                                       , ByVal NoLanCcBancaria As Integer _
                                       , ByVal CdBanco As Integer _
                                       , ByVal CdAgencia As Integer _
                                       , ByVal CdConta As Integer _
                                       ) As ChequeTrocoBO
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim ChequeTrocoBO As ChequeTrocoBO = Nothing
        Try
            Using Trans As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Reconciliation is checked before any write. The message names the entry number
                ' and its DtLanRealizado formatted as dd/MM/yyyy.
                Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .NoLanCcBancaria = NoLanCcBancaria
                    ._consultar()
                    If (.IcConciliado) Then
                        Throw New Exception("Alteração não permitida, o lançamento: " & NoLanCcBancaria.ToString & " foi conciliado em " & Format(.DtLanRealizado, "dd/MM/yyyy"))
                    End If
                End With

                ' Loads the check by the given keys before deleting it. The delete then takes
                ' CdPessoaUsuaria and NoLanCcBancaria from this BO after its _consultar, not
                ' straight from the arguments.
                Dim ChequeTrocoBOAux As New ChequeTrocoBO(BDados)
                With ChequeTrocoBOAux
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdBanco = CdBanco
                    .CdAgencia = CdAgencia
                    .CdConta = CdConta
                    .NoLanCcBancaria = NoLanCcBancaria
                    ._consultar()

                    _excluirChequeTrocoLancamentoBancarioERecebimento(BDados, .CdPessoaUsuaria, .NoLanCcBancaria)
                End With
                ' Assigned only after the combined delete returned, and the value reaches the
                ' caller only if Complete also ran.
                ChequeTrocoBO = ChequeTrocoBOAux
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return ChequeTrocoBO
    End Function

    ''' <summary>
    ''' Returns a cheque troco held in supply from a cash register, in one RequiresNew transaction.
    ''' Nothing is written unless the receipt's type has FleChequeTroco. In that case the check
    ''' record is validated and marked, the supply receipt is zeroed, and the check is marked again
    ''' as returned by the cashier. A failure at any step, validations included, prevents Complete
    ''' and undoes the earlier writes.
    ''' </summary>
    Public Sub DevolverSuprimentoChequeTroco(ByVal RecebimentoBO As RecebimentoBO _
                                             , ByVal ChequeTrocoBO As ChequeTrocoBO _
                                             , ByVal CdFuncionarioFechandoCaixa As Integer _
                                             , ByVal CdFuncionarioCaixa As Integer _
                                             , ByVal DtAbertura As Date _
                                             , ByVal NoSequencial As Integer _
                                             )
        ' Msg collects numbered error lines such as '01) Consta que o cheque:...'. Each validation
        ' is one branch of a single If/ElseIf chain, so at most one line is added before it is
        ' thrown.
        Dim Msg As String = String.Empty
        Dim I As Integer
        Try
            Using Trans As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                If RecebimentoBO._obterTipoRecebimento(False).FleChequeTroco Then
                    ' The check is located through the receipt's bank, agency, account and bank
                    ' entry number, so these must be filled on the RecebimentoBO argument.
                    Dim ChequeTrocoBOAUX As New ChequeTrocoBO(BDados)
                    With ChequeTrocoBOAUX
                        .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
                        .CdBanco = RecebimentoBO.CdBancoRec
                        .CdAgencia = RecebimentoBO.CdAgenciaRec
                        .CdConta = RecebimentoBO.CdContaRec
                        .NoLanCcBancaria = RecebimentoBO.NoLanCcBancaria
                        ._consultar()
                        ' The state values are read through the messages they raise: 1 means
                        ' already returned by the cashier, 4 already handed to a customer as
                        ' change, 2 no supply recorded. The last test requires state 3 on the
                        ' ChequeTrocoBO argument.
                        If .NoEstado = 1 Then
                            If Msg <> "" Then Msg += "," & vbCr
                            I += 1
                            Msg += Format(I, "00") + ") Consta que o cheque:" & .IdLancamento.ToString & " já foi devolvido pelo caixa"
                        ElseIf .NoEstado = 4 Then
                            If Msg <> "" Then Msg += "," & vbCr
                            I += 1
                            Msg += Format(I, "00") + ") Consta que o cheque:" & .IdLancamento.ToString & " já foi entregue a cliente para troco"
                        ElseIf .NoEstado = 2 Then
                            If Msg <> "" Then Msg += "," & vbCr
                            I += 1
                            Msg += Format(I, "00") + ") Não Consta suprimento para que o cheque:" & .IdLancamento.ToString
                        ElseIf ChequeTrocoBO.NoEstado <> 3 Then
                            If Msg <> "" Then Msg += "," & vbCr
                            I += 1
                            Msg += Format(I, "00") + ") Pemitido devolução somente se o cheque estiver em suprimento"
                        End If
                        If Msg <> "" Then Throw New Exception(Msg)

                        ' Before the receipt is touched, the record gets NoEstado 2 and
                        ' NoRecebimentoTroco 0. A history text is written naming the employee
                        ' closing the register, the cashier, the opening date as dd/MM/yyyy and
                        ' the sequence, with 3 as the first argument to _alterarChequeTroco.
                        .CdFuncionario = CdFuncionarioFechandoCaixa
                        .NoRecebimentoTroco = 0
                        .NoEstado = 2
                        ._alterarChequeTroco(3, "DEVOLVIDO AO FUNCIONÁRIO: " & CdFuncionarioFechandoCaixa.ToString _
                                             & ", PELO CAIXA FUNCIONÁRIO: " & CdFuncionarioCaixa.ToString _
                                             & ", ABERTO EM:" & Format(DtAbertura, "dd/MM/yyyy") _
                                             & ", SEQUENCIA:" & NoSequencial.ToString)
                    End With

                    Dim RecebimentoBOAUX As RecebimentoBO = RecebimentoBO

                    ' The receipt is reloaded and must be a supply of cheque troco type. If it is
                    ' not, the throws below abandon the scope, which also undoes the state change
                    ' just written to the check.
                    With RecebimentoBOAUX
                        'Consultar
                        ._consultar()
                        'Validar 
                        If Not (.IcSuprimento) Then
                            Throw New Exception("Permitido Zerar somente ser for suprimento")
                        End If
                        If Not (._obterTipoRecebimento(False).FleChequeTroco) Then
                            Throw New Exception("Permitido Zerar somente ser for 'Cheque Troco'")
                        End If

                        'Acertar
                        .VlRecebimento = 0
                        ' Value, amortization and interest are all set to 0 and saved with
                        ' _alterarRecebimento, so the supply receipt stays on record carrying 0 in
                        ' all three amounts.
                        .VlAmortizacao = 0
                        .VlJurosRec = 0
                        'Salvar
                        ._alterarRecebimento()
                    End With

                    ' Second pass over the same BO. It is reloaded through the receipt's bank data
                    ' with NoLanCcBancaria still set from the first pass, then gets IdLancamento
                    ' from the receipt's document and NoEstado 1. A later call for the same check
                    ' therefore stops at the state 1 message 'já foi devolvido pelo caixa'.
                    With ChequeTrocoBOAUX
                        .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
                        .CdBanco = RecebimentoBO.CdBancoRec
                        .CdAgencia = RecebimentoBO.CdAgenciaRec
                        ' Unlike the first pass, the account goes through Val and CInt. Val reads
                        ' the leading number of its text, so '1234-5' gives 1234, and CInt turns
                        ' that into an Integer.
                        .CdConta = CInt(Val(RecebimentoBO.CdContaRec))
                        ._consultar()
                        .IdLancamento = RecebimentoBO.NmIdDocumentoRec
                        .NoEstado = 1
                        ._alterarChequeTroco(1, "DEVOLVIDO PELO CAIXA, RECEBIMENTO:" & RecebimentoBO.NoRecebimento.ToString)
                    End With
                End If
                ' Also reached when the receipt type is not cheque troco, committing a transaction
                ' in which nothing was written.
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Registers a cheque troco in supply as delivered to a customer as change during cash register
    ''' checking. Returns True only after the full path completes. Returns False without writing
    ''' when the receipt type is not cheque troco or the ChequeTrocoBO argument is not in state 3.
    ''' Throws when the receipt value is 0 or no suitable change receipt exists.
    ''' </summary>
    Public Function RegistrarTrocoChequeTroco(ByVal RecebimentoBO As RecebimentoBO _
                                              , ByVal ChequeTrocoBO As ChequeTrocoBO _
                                              , ByVal CdFuncionarioFechandoCaixa As Integer _
                                              , ByVal CdFuncionarioCaixa As Integer _
                                              , ByVal DtAbertura As Date _
                                              , ByVal NoSequencial As Integer _
                                              ) As Boolean
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim ChequeTrocoBOAUX As ChequeTrocoBO = Nothing
        Dim ret As Boolean
        Try
            Using Trans As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' RecebimentoBOAUX and NotaSaidaBO are loaded only when a change receipt is found.
                ' RecebimentoNotaSaidaBO starts as Nothing and is set ByRef by the search below.
                Dim RecebimentoBOAUX As RecebimentoBO = New RecebimentoBO(BDados)
                Dim TransacaoTEFBO As TransacaoTEFBO = New TransacaoTEFBO(BDados)
                Dim RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO = Nothing
                Dim NotaSaidaBO As NotaSaidaBO = New NotaSaidaBO(BDados)
                Dim Msg As String = String.Empty
                Dim I As Integer


                If RecebimentoBO._obterTipoRecebimento(False).FleChequeTroco Then
                    ' A Decimal compared with Nothing is compared with 0, so a zero-valued receipt
                    ' stops here with 'Não existe cheque troco pendente'.
                    If RecebimentoBO.VlRecebimento = Nothing Then
                        Throw New Exception("Não existe cheque troco pendente para registrar troco")
                    Else

                        ' Only a check in state 3 goes on. Any other state skips all work, and the
                        ' method ends with ret still False.
                        If ChequeTrocoBO.NoEstado = 3 Then

                            'Receber este Troco
                            If _obterRecebimentoParaRegistrarChequeTroco(RecebimentoBO.VlRecebimento _
                                                                , RecebimentoBO.CdPessoaUsuaria _
                                                                , RecebimentoBO.CdCaixa _
                                                                , RecebimentoNotaSaidaBO _
                                                                ) Then

                                'Saida
                                If RecebimentoNotaSaidaBO IsNot Nothing Then
                                    ' A change receipt covering the check's value was found. A
                                    ' positive and negative pair of cheque troco receipts is
                                    ' therefore added on a nota taken from this register's
                                    ' receipts. The returned RecebimentoNotaSaidaBO identifies the
                                    ' negative one and is used to load RecebimentoBOAUX and
                                    ' NotaSaidaBO.
                                    RecebimentoNotaSaidaBO = _incluirRecebimentoDeNotaParaRegistrarChequeTroco(RecebimentoBO.CdPessoaUsuaria _
                                                                                                               , RecebimentoBO.CdCaixa _
                                                                                                               , RecebimentoBO.VlRecebimento _
                                                                                                               , RecebimentoBO.DtRecebimento _
                                                                                                               )

                                    If RecebimentoNotaSaidaBO Is Nothing Then
                                        Throw New Exception("É necessário um troco para estorno, não encontrado troco com valor superior ao cheque troco")
                                    Else
                                        'Recebimento do Troco
                                        With RecebimentoBOAUX
                                            .CdPessoaUsuaria = RecebimentoNotaSaidaBO.CdPessoaUsuaria
                                            .NoRecebimento = RecebimentoNotaSaidaBO.NoRecebimento
                                            ._consultar()
                                        End With

                                        'Nota do Troco
                                        With NotaSaidaBO
                                            .CdPessoaUsuaria = RecebimentoNotaSaidaBO.CdPessoaUsuaria
                                            .CdTipoNF = RecebimentoNotaSaidaBO.CdTipoNF
                                            .NoNota = RecebimentoNotaSaidaBO.NoNota
                                            ._consultar()
                                        End With

                                    End If
                                End If

                                'Cheque Troco
                                Dim ChequeTrocoBOAUX2 As New ChequeTrocoBO(BDados)
                                ' The stored record is read again by NoLanCcBancaria, so the first
                                ' three state tests use the state now in the database. The
                                ' messages quote the argument's IdLancamento.
                                With ChequeTrocoBOAUX2
                                    .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
                                    .NoLanCcBancaria = RecebimentoBO.NoLanCcBancaria
                                    ._obter()
                                    If .NoEstado = 1 Then
                                        If Msg <> "" Then Msg += "," & vbCr
                                        I += 1
                                        Msg += Format(I, "00") + ") Consta que o cheque:" & ChequeTrocoBO.IdLancamento & " já foi devolvido pelo caixa"
                                    ElseIf .NoEstado = 4 Then
                                        If Msg <> "" Then Msg += "," & vbCr
                                        I += 1
                                        Msg += Format(I, "00") + ") Consta que o cheque:" & ChequeTrocoBO.IdLancamento & " já foi entregue a cliente para troco"
                                    ElseIf .NoEstado = 2 Then
                                        If Msg <> "" Then Msg += "," & vbCr
                                        I += 1
                                        Msg += Format(I, "00") + ") Não Consta suprimento para que o cheque:" & ChequeTrocoBO.IdLancamento
                                    ElseIf ChequeTrocoBO.NoEstado <> 3 Then
                                        If Msg <> "" Then Msg += "," & vbCr
                                        I += 1
                                        Msg += Format(I, "00") + ") Pemitido devolução somente se o cheque estiver em suprimento"
                                    End If
                                    If Msg <> "" Then Throw New Exception(Msg)

                                    ' State 4, which the messages call 'entregue a cliente para
                                    ' troco', is written with a history saying the delivery was
                                    ' recorded during cash register checking.
                                    .NoEstado = 4
                                    ._alterarChequeTroco(4, "REGISTRO COMO ENTREGUE, NA CONFERENCIA DO CAIXA")

                                End With

                                ' Marks the delivery against the nota and adds a receipt carrying
                                ' the check's bank data, number and value, through
                                ' _gravarTrocoChequeTrocoDeNotaSaida.
                                If RecebimentoNotaSaidaBO IsNot Nothing Then
                                    _gravarTrocoChequeTrocoDeNotaSaida(RecebimentoBO _
                                                                       , NotaSaidaBO _
                                                                       , CdFuncionarioCaixa _
                                                                       , DtAbertura _
                                                                       , NoSequencial _
                                                                       , ChequeTrocoBO.CdBanco _
                                                                       , ChequeTrocoBO.CdAgencia _
                                                                       , ChequeTrocoBO.CdConta _
                                                                       , ChequeTrocoBO.IdLancamento _
                                                                       , ChequeTrocoBO.VlLancamento _
                                                                       , False _
                                                                       )
                                End If


                                ' The check's value is taken off the loaded change receipt, and
                                ' amortization is reduced by the same amount. For example 80 - 30
                                ' leaves 50 and the receipt is updated with _alterar. 50 - 50
                                ' leaves 0, so the receipt is reloaded, unlinked through
                                ' TransacaoTEFBO and deleted.
                                With RecebimentoBOAUX
                                    .VlRecebimento -= ChequeTrocoBO.VlLancamento
                                    .VlAmortizacao -= ChequeTrocoBO.VlLancamento
                                    If .VlRecebimento = Nothing Then
                                        ._consultar()
                                        TransacaoTEFBO._desvincularRecebimento()
                                        ._excluirRecebimento()
                                    Else
                                        ._alterar()
                                    End If
                                End With
                                ret = True
                            Else
                                ' Reached when the search found no type 5 receipt with a nota
                                ' whose negated value covers the check's value.
                                Throw New Exception("É necessário um troco para estorno, não encontrado troco com valor superior ao cheque troco")
                            End If
                        End If

                    End If
                End If
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' Changes a cheque troco's amount from the receipt's VlRecebimento to its VlNovoValor. It
    ''' updates the bank entry and every receipt linked to the check, and posts the difference once
    ''' as an adjustment receipt on a nota. VlAjuste is new minus old: 100 to 120 gives 20, 100 to
    ''' 80 gives -20.
    ''' </summary>
    Public Sub AlterarChequeTroco(ByVal RecebimentoBO As RecebimentoBO)
        Dim RecebimentoBOAnterior As New RecebimentoBO(BDados)
        Dim RecebimentoBONovo As New RecebimentoBO(BDados)
        Dim RecebimentoNotaSaidaBO As New RecebimentoNotaSaidaBO(BDados)
        Dim NoLanCcBancaria As Integer = RecebimentoBO.NoLanCcBancaria
        Dim VlReceb As Decimal = RecebimentoBO.VlRecebimento
        Dim VlNovoReceb As Decimal = RecebimentoBO.VlNovoValor
        Dim VlAjuste As Decimal = VlNovoReceb - VlReceb
        If Not IsNumeric(RecebimentoBO.NoLanCcBancaria) Then
            Throw New Exception("Não foi informado uma número válido para o lançamento da conta bancária")
        End If

        ' Queried through a LanCcBancariaBP built on this connection, before any TransactionScope
        ' exists.
        Dim ListaDeLanCCBancaria As List(Of LanCcBancariaBO) = _
            _LanCCBancariaBP().Consultar(RecebimentoBO.CdPessoaUsuaria _
                                             , RecebimentoBO.NoLanCcBancaria _
                                             , Nothing _
                                             , Nothing _
                                             )

        ' Zero entries, or more than two, throw before anything is written; three entries give
        ' '... existem 3 lançamentos'. One or two entries, the supply and the change, let the
        ' method continue.
        If ListaDeLanCCBancaria.Count = 0 Then
            Throw New Exception("Não foi encontrado cheque troco relacionado ao lançamento bancário " & RecebimentoBO.NoLanCcBancaria.ToString)
        ElseIf ListaDeLanCCBancaria.Count > 2 Then
            Throw New Exception("São previsto até no máximo 2 recebimentos para cheque troco: suprimento e troco" _
                                & ", para o lançamento " & RecebimentoBO.NoLanCcBancaria.ToString _
                                & " existem " & ListaDeLanCCBancaria.Count.ToString & " lançamentos")
        End If
        Dim Lista As List(Of ChequeTrocoBO)
        Try
            Using Trans As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                'Consultar os recebimentos associados ao cheque
                Lista = New List(Of ChequeTrocoBO)
                ' Receipts tied to the bank entry, each with state, receipt number, receipt and
                ' entry values, nota, emission date and register. They are loaded on the
                ' connection opened just above, since _consultarLancamentoChequeTroco does not
                ' open one.
                Lista = _consultarLancamentoChequeTroco(RecebimentoBO.CdPessoaUsuaria _
                                                                    , RecebimentoBO.CdCaixa _
                                                                    , RecebimentoBO.NoLanCcBancaria _
                                                                        )
                'LanCCBancariaBO
                Dim LanCCBancariaBO As New LanCcBancariaBO(BDados)
                ' The bank entry is refused if reconciled. Otherwise it takes the receipt's bank,
                ' agency, account and document, and the new value negated, so 120 is stored as
                ' -120.
                With LanCCBancariaBO
                    .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
                    .NoLanCcBancaria = RecebimentoBO.NoLanCcBancaria
                    ._consultar()

                    If (LanCCBancariaBO.IcConciliado) Then
                        Throw New Exception("Alteração não permitida, o lançamento: " & LanCCBancariaBO.NoLanCcBancaria.ToString _
                                                & " foi conciliado em " & Format(LanCCBancariaBO.DtLanRealizado, "dd/MM/yyyy") & ".")
                    End If

                    .CdBanco = RecebimentoBO.CdBancoRec
                    .CdAgencia = RecebimentoBO.CdAgenciaRec
                    .CdConta = RecebimentoBO.CdContaRec
                    .IdLancamento = RecebimentoBO.NmIdDocumentoRec
                    .VlLancamento = VlNovoReceb * (-1)
                    ._alterar()

                End With

                'Os recebimentos vão sofrer acertos
                For Each _ChequeTrocoBO As ChequeTrocoBO In Lista
                    ' Each linked entry must equal the old value in absolute terms, so an entry of
                    ' -100 passes for VlReceb 100. A mismatch throws, abandoning the scope and
                    ' undoing the bank entry update above.
                    If VlReceb <> Math.Abs(_ChequeTrocoBO.VlLancamento) Then
                        Throw New Exception("O valor do recebimento (antes da alteração) " & Format(VlReceb, "###,###,##0.00") _
                                            & " está diferente do lançamento bancário " & Format(_ChequeTrocoBO.VlLancamento, "###,###,##0.00"))
                    Else
                        'Alterar o valor do recebimento ChequeTroco
                        With RecebimentoBOAnterior
                            ' The same RecebimentoBOAnterior instance is reloaded for each linked
                            ' receipt and gets the new bank data. Its sign is kept, so with a new
                            ' value of 120 a receipt at -100 becomes -120 and one at 100 becomes
                            ' 120.
                            .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
                            .NoRecebimento = _ChequeTrocoBO.NoRecebimento
                            ._consultar()
                            .CdBancoRec = RecebimentoBO.CdBancoRec
                            .CdAgenciaRec = RecebimentoBO.CdAgenciaRec
                            .CdContaRec = RecebimentoBO.CdContaRec
                            .NmIdDocumentoRec = RecebimentoBO.NmIdDocumentoRec
                            If .VlRecebimento < 0 Then
                                .VlRecebimento = VlNovoReceb * (-1)
                                .VlAmortizacao = VlNovoReceb * (-1)
                            Else
                                .VlRecebimento = VlNovoReceb
                                .VlAmortizacao = VlNovoReceb
                            End If
                            ._alterar()
                        End With

                        ' One adjustment receipt of VlAjuste is posted on the first linked receipt
                        ' that has a nota. VlAjuste is then set to Nothing, meaning 0, so later
                        ' passes skip this block. If no linked receipt has a nota, or VlAjuste is
                        ' 0, no adjustment is posted.
                        With RecebimentoBONovo
                            'Incluir outro recebimento para fechamento e checkSun - em caso de incluir
                            If VlAjuste <> 0 Then
                                If _ChequeTrocoBO.NoNota > 0 Then
                                    .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
                                    .DtRecebimento = RecebimentoBO.DtRecebimento
                                    .TpDocDebito = 20 'Nota
                                    .CdTipoRecebimento = 5 'Cheque Troco
                                    .NmIdDocumentoRec = "AJUSTE CH TROCO"
                                    .VlRecebimento = VlAjuste
                                    .VlAmortizacao = VlAjuste
                                    .DtLancamento = Now
                                    .CdCaixa = RecebimentoBO.CdCaixa
                                    .CdTipoNF = 104 'NFC-e
                                    .NoNota = _ChequeTrocoBO.NoNota
                                    ._incluir()

                                    VlAjuste = Nothing
                                End If
                            End If
                        End With
                    End If
                Next
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Lists the checks that the DAL's _consultarChequeTroco returns for the given IdLancamento
    ''' text, each with bank, agency, account, number, value and bank name. Other properties keep a
    ''' new BO's values. The connection is closed in Finally whether or not the read succeeds.
    ''' </summary>
    Public Function ConsultarChequeTroco(ByVal CdPessoaUsuaria As Integer _
                                       , ByVal IdLancamento As String _
                                       ) As List(Of ChequeTrocoBO)
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim rst As Common.DbDataReader = Nothing
        Dim ListaDeChequeTroco As New List(Of ChequeTrocoBO)

        Try
            BDados.AbrirConexao()

            rst = ChequeTrocoDAL._consultarChequeTroco(BDados _
                                                       , CdPessoaUsuaria _
                                                       , IdLancamento _
                                                       )

            Do While rst.Read
                Dim ChequeTrocoBO As New ChequeTrocoBO(BDados)
                With ChequeTrocoBO

                    If rst("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = rst("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If rst("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = rst("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If rst("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = rst("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If rst("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = rst("Id_Lancamento")
                    Else
                        .IdLancamento = Nothing
                    End If
                    If rst("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = rst("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If rst("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = rst("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If rst("Nm_Banco") IsNot DBNull.Value Then
                        .NmBanco = rst("Nm_Banco")
                    Else
                        .NmBanco = String.Empty
                    End If
                End With
                ListaDeChequeTroco.Add(ChequeTrocoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If rst IsNot Nothing Then rst.Close()
        End Try

        Return ListaDeChequeTroco
    End Function
    ''' <summary>
    ''' Lists the checks of one lot with the same fields as ConsultarChequeTroco plus DtLanPrevisto.
    ''' Returns an empty list when the lot has no rows.
    ''' </summary>
    Public Function ConsultarLoteChequeTroco(ByVal CdPessoaUsuaria As Integer _
                                           , ByVal NoLoteChequeTroco As String _
                                           ) As List(Of ChequeTrocoBO)
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim rst As Common.DbDataReader = Nothing
        Dim ListaDeChequeTroco As New List(Of ChequeTrocoBO)

        Try
            BDados.AbrirConexao()

            rst = ChequeTrocoDAL._consultarLoteChequeTroco(BDados _
                                                           , CdPessoaUsuaria _
                                                           , NoLoteChequeTroco _
                                                           )

            Do While rst.Read
                Dim ChequeTrocoBO As New ChequeTrocoBO(BDados)
                With ChequeTrocoBO

                    If rst("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = rst("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If rst("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = rst("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If rst("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = rst("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If rst("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = rst("Id_Lancamento")
                    Else
                        .IdLancamento = Nothing
                    End If
                    If rst("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = rst("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If rst("Nm_Banco") IsNot DBNull.Value Then
                        .NmBanco = rst("Nm_Banco")
                    Else
                        .NmBanco = String.Empty
                    End If
                    If rst("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = rst("Dt_LanPrevisto")
                    Else
                        .DtLanPrevisto = Nothing
                    End If
                End With
                ListaDeChequeTroco.Add(ChequeTrocoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If rst IsNot Nothing Then rst.Close()
        End Try

        Return ListaDeChequeTroco
    End Function
    ''' <summary>
    ''' Issues QtCheques consecutive cheque troco records in one new lot and returns the lot number.
    ''' Numbers run upward from the argument's IdLancamento: 1001 with QtCheques 3 yields 1001, 1002
    ''' and 1003, each with its own bank entry. With QtCheques 0 the loop does nothing, yet the lot
    ''' number is still taken, the balance refreshed and the number returned. Any exception abandons
    ''' the scope and undoes every entry and record added.
    ''' </summary>
    Public Function IncluirChequeTrocoEmLote(ByVal ChequeTrocoBO As ChequeTrocoBO) As Integer
        Dim No As Integer
        Dim SimulacaoId As Integer
        ' Captured before the loop because each pass overwrites ChequeTrocoBO.IdLancamento. The
        ' offsets are added to this starting value, not to the last value written.
        Dim IdLancamento As Integer = ChequeTrocoBO.IdLancamento
        Try
            Using Trans As New Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Taken inside the transaction, so the lot number is obtained on the same
                ' connection and transaction as the inserts.
                No = _consultarIdentificadorChequeTroco()

                For SimulacaoId = 0 To ChequeTrocoBO.QtCheques - 1
                    Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
                    Dim NoLanCcBancaria As Integer
                    Dim IdLancamentoAux As Integer = IdLancamento + SimulacaoId
                    ' One bank entry per check, dated with the check's DtEmissao and flagged as
                    ' made by the system. DsHistorico is assigned twice and the entry keeps
                    ' 'CHEQUE TROCO'. The number returned by _incluir links the check record to
                    ' this entry.
                    With LanCcBancariaBO
                        .CdPessoaUsuaria = ChequeTrocoBO.CdPessoaUsuaria
                        .CdBanco = ChequeTrocoBO.CdBanco
                        .CdAgencia = ChequeTrocoBO.CdAgencia
                        .CdConta = ChequeTrocoBO.CdConta
                        .CdTipoLanCCBancaria = ChequeTrocoBO.CdTipoLanCCBancaria
                        .DsHistorico = ChequeTrocoBO.DsHistorico
                        .VlLancamento = ChequeTrocoBO.VlLancamento
                        .DtLanPrevisto = ChequeTrocoBO.DtEmissao
                        .DsHistorico = "CHEQUE TROCO"
                        .IdLancamento = IdLancamentoAux
                        .IcLancamentoFeitoPeloSistema = True
                        NoLanCcBancaria = ._incluir()
                    End With

                    ' The same ChequeTrocoBO is reused for every check in the lot; only the lot,
                    ' bank entry number and check number change between passes.
                    With ChequeTrocoBO
                        .NoLoteChequeTroco = No
                        .NoLanCcBancaria = NoLanCcBancaria
                        .IdLancamento = IdLancamentoAux
                        ' Checked after the bank entry was added. A duplicate throws 'Este cheque
                        ' já foi lançado', and the scope's rollback removes that entry along with
                        ' the rest.
                        If (._existe()) Then
                            Throw New Exception("Este cheque já foi lançado")
                        End If
                        ' Fills DsExtenso1 and DsExtenso2 before _incluir, so the two
                        ' amount-in-words lines are stored with the record.
                        _escreverPorExtenso(ChequeTrocoBO)
                        ._incluir()

                        ._incluirHistoricoChequeTroco(2 _
                                                      , .DsHistorico _
                                                      , 1 _
                                                      )
                    End With
                Next

                ' After all inserts the account balance is recomputed through ConBanBO, from the
                ' date returned by FechamentoDiarioBP._obterDataDoUltimoFechamentoGerencial for
                ' the user.
                Dim ConBanBO As New ConBanBO(BDados)

                With ConBanBO
                    ._AtualizaSaldoConBan(ChequeTrocoBO.CdPessoaUsuaria _
                                          , ChequeTrocoBO.CdBanco _
                                          , ChequeTrocoBO.CdAgencia _
                                          , ChequeTrocoBO.CdConta _
                                          , _fechamentoDiarioBP()._obterDataDoUltimoFechamentoGerencial(ChequeTrocoBO.CdPessoaUsuaria) _
                                          )
                End With
                Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return No
    End Function
    ''' <summary>
    ''' Breaks the amount in words into two lines and places words whole. Words go to the first line
    ''' while that line plus a space plus the word stays within 58 characters. From the first word
    ''' that does not fit onward, every word goes to the second line.
    ''' </summary>
    Private Sub _escreverPorExtenso(ByRef ChequeTrocoBO As ChequeTrocoBO)
        Dim NumeroPorExtenso As String = String.Empty

        ' The stored value is negated before conversion, so a VlLancamento of -150.00 is written
        ' as the words for 150.00.
        NumeroPorExtenso = BriviLio.Valor.Comum.NumeroPorExtenso.EscreverNumero(Decimal.Parse(ChequeTrocoBO.VlLancamento * -1))
        Dim Tamanho As Integer
        Dim PalavrasSeparadas As String() = Split(NumeroPorExtenso, " ")
        Dim PalavraMaxTamanhoLinha1 As Integer = 58
        Dim PalavraMaxTamanhoLinha2 As Integer = 58
        Dim Linha1PorExtenso As String = ""
        Dim Linha2PorExtenso As String = ""
        For Each Palavra As String In PalavrasSeparadas
            If Linha2PorExtenso = String.Empty Then
                Tamanho = (Linha1PorExtenso + " " + Palavra).Length
                If Not Tamanho > PalavraMaxTamanhoLinha1 Then
                    If Linha1PorExtenso = String.Empty Then
                        Linha1PorExtenso = Palavra
                    Else
                        Linha1PorExtenso = Linha1PorExtenso + " " + Palavra
                    End If
                Else
                    Linha2PorExtenso = Palavra
                End If
            Else
                If Linha2PorExtenso = String.Empty Then
                    Linha2PorExtenso = Palavra
                End If
                Linha2PorExtenso = Linha2PorExtenso + " " + Palavra
            End If
        Next
        If Linha2PorExtenso = String.Empty Then
            If Linha1PorExtenso.Length < PalavraMaxTamanhoLinha1 Then
                Linha1PorExtenso = Linha1PorExtenso + " "
                Linha1PorExtenso = Linha1PorExtenso.PadRight(PalavraMaxTamanhoLinha1, "X"c)
                Linha2PorExtenso = Linha2PorExtenso.PadRight(PalavraMaxTamanhoLinha2, "X"c)
            End If
        Else
            If Linha2PorExtenso.Length < PalavraMaxTamanhoLinha2 Then
                Linha2PorExtenso = Linha2PorExtenso + " "
                Linha2PorExtenso = Linha2PorExtenso.PadRight(PalavraMaxTamanhoLinha2, "X"c)
            End If
        End If
        ChequeTrocoBO.DsExtenso1 = Linha1PorExtenso
        ChequeTrocoBO.DsExtenso2 = Linha2PorExtenso
    End Sub
    ''' <summary>
    ''' The combined delete of the check, its bank entry and its receipt is done by the DAL on the
    ''' connection passed in. ExcluirChequeTroco supplies that connection while its transaction is
    ''' open.
    ''' </summary>
    Private Sub _excluirChequeTrocoLancamentoBancarioERecebimento(ByRef BDados As BancoDeDados _
                                                                 , ByVal CdPessoaUsuaria As Integer _
                                                                 , ByVal NoLanCcBancaria As Integer _
                                                                 )
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        ChequeTrocoDAL._excluirChequeTrocoLancamentoBancarioERecebimento(BDados, CdPessoaUsuaria, NoLanCcBancaria)
    End Sub
    ''' <summary>
    ''' Searches this register's receipts for one of type 5 that is tied to a nota (NoNota &gt; 0)
    ''' and whose negated value covers the check. On the first match it loads that receipt's
    ''' RecebimentoNotaSaidaBO into the ByRef argument and returns True. With a check of 50, a
    ''' receipt of -30, or one of -80 without a nota, is passed over; one of -80 with a nota
    ''' matches. With no match it returns False and leaves the argument unchanged.
    ''' </summary>
    Private Function _obterRecebimentoParaRegistrarChequeTroco(ByVal VlChequeTroco As Decimal _
                                                               , ByVal CdPessoaUsuaria As Integer _
                                                               , ByVal CdCaixa As Integer _
                                                               , ByRef RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO
                                                               ) As Boolean
        Dim Ret As Boolean
        ' The loop stops at the first match, so the order of this list decides which qualifying
        ' receipt is used.
        Dim ListaRecebimentoBO As List(Of RecebimentoBO) = _recebimentoBP()._consultar(CdCaixa _
                                                                                        , "" _
                                                                                        , 0 _
                                                                                        , CdPessoaUsuaria _
                                                                                        , 0 _
                                                                                        , 0 _
                                                                                        , Nothing _
                                                                                        , Nothing _
                                                                                        , Nothing _
                                                                                        , Nothing _
                                                                                        , 0 _
                                                                                        , 0 _
                                                                                        , 0 _
                                                                                        , "" _
                                                                                        , 0 _
                                                                                        , "" _
                                                                                        , 0 _
                                                                                        , False _
                                                                                        , -1 _
                                                                                        , 0 _
                                                                                        , "Vl_Recebimento" _
                                                                                        )

        For Each RecebimentoBO As RecebimentoBO In ListaRecebimentoBO
            If RecebimentoBO.CdTipoRecebimento = 5 Then
                If (RecebimentoBO.VlRecebimento * -1) >= VlChequeTroco Then
                    If RecebimentoBO.NoNota > 0 Then
                        Dim RecebimentoNotaSaidaBOAux As New RecebimentoNotaSaidaBO(BDados)
                        With RecebimentoNotaSaidaBOAux
                            .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
                            .CdTipoNF = RecebimentoBO.CdTipoNF
                            .NoNota = RecebimentoBO.NoNota
                            .NoRecebimento = RecebimentoBO.NoRecebimento
                            ._consultar()
                        End With
                        Ret = True
                        RecebimentoNotaSaidaBO = RecebimentoNotaSaidaBOAux

                        Exit For
                    Else
                        Ret = False
                    End If
                End If
            End If
        Next

        Return Ret
    End Function
    ''' <summary>
    ''' Adds a pair of cheque troco receipts on a nota of the register, one of VlChequeTroco and one
    ''' of its negation, so 50 and -50 cancel out. It returns the RecebimentoNotaSaidaBO of the
    ''' negative one. The nota comes from the first receipt in the list; with an empty list
    ''' RecebimentoNotaSaidaBO stays Nothing and reading its CdTipoNF throws. The date argument
    ''' becomes DtRecebimento of both receipts.
    ''' </summary>
    Private Function _incluirRecebimentoDeNotaParaRegistrarChequeTroco(ByVal CdPessoaUsuaria As Integer _
                                                                            , ByVal CdCaixa As Integer _
                                                                            , ByVal VlChequeTroco As Decimal _
                                                                            , ByVal DtAbertura As Date _
                                                                            ) As RecebimentoNotaSaidaBO
        Dim RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO = Nothing
        Dim RecebimentoNotaSaidaBO1 As RecebimentoNotaSaidaBO
        Dim ListaRecebimentoBO As List(Of RecebimentoBO) = _recebimentoBP()._consultar(CdCaixa _
                                                                                        , "" _
                                                                                        , 0 _
                                                                                        , CdPessoaUsuaria _
                                                                                        , 0 _
                                                                                        , 0 _
                                                                                        , Nothing _
                                                                                        , Nothing _
                                                                                        , Nothing _
                                                                                        , Nothing _
                                                                                        , 0 _
                                                                                        , 0 _
                                                                                        , 0 _
                                                                                        , "" _
                                                                                        , 0 _
                                                                                        , "" _
                                                                                        , 0 _
                                                                                        , False _
                                                                                        , -1 _
                                                                                        , 0 _
                                                                                        , "Vl_Recebimento" _
                                                                                        )
        If ListaRecebimentoBO.Count > 0 Then

            RecebimentoNotaSaidaBO = New RecebimentoNotaSaidaBO(BDados)
            With RecebimentoNotaSaidaBO
                .CdPessoaUsuaria = ListaRecebimentoBO(0).CdPessoaUsuaria
                .CdTipoNF = ListaRecebimentoBO(0).CdTipoNF
                .NoNota = ListaRecebimentoBO(0).NoNota
                .NoRecebimento = ListaRecebimentoBO(0).NoRecebimento
                ._consultar()
            End With
        End If

        'Recebimento de Troco 
        Dim RecebimentoBOTroco As New RecebimentoBO(BDados)
        ' Positive half of the pair: marked as received, not a supply and with NoSangria 0;
        ' DtLancamento is today's date.
        With RecebimentoBOTroco
            .CdPessoaUsuaria = CdPessoaUsuaria
            .TpDocDebito = 20 'Nota
            .CdTipoRecebimento = 5 'Cheque Troco
            .DtRecebimento = DtAbertura
            .VlRecebimento = VlChequeTroco
            .VlAmortizacao = VlChequeTroco
            .VlJurosRec = 0
            .TxMoraRec = 0
            .DtLancamento = Now.Date
            .CdCaixa = CdCaixa
            .NoSangria = 0
            .IcSuprimento = False
            .IcAjusteTipoRecebimento = False
            .IcRecebido = True
            .CdTipoNF = RecebimentoNotaSaidaBO.CdTipoNF
            .NoNota = RecebimentoNotaSaidaBO.NoNota
            ._incluir()
        End With

        'Incluir no recebimento como saida
        Dim RecebimentoBOSaida As New RecebimentoBO(BDados)
        ' Negative half with the same fields and the value negated. The nota and number of this
        ' receipt identify the RecebimentoNotaSaidaBO that is returned.
        With RecebimentoBOSaida

            .CdPessoaUsuaria = CdPessoaUsuaria
            .TpDocDebito = 20 'Nota
            .CdTipoRecebimento = 5 'Cheque Troco
            .DtRecebimento = DtAbertura
            .VlRecebimento = VlChequeTroco * (-1)
            .VlAmortizacao = VlChequeTroco * (-1)
            .VlJurosRec = 0
            .TxMoraRec = 0
            .DtLancamento = Now.Date
            .CdCaixa = CdCaixa
            .NoSangria = 0
            .IcSuprimento = False
            .IcAjusteTipoRecebimento = False
            .IcRecebido = True
            .CdTipoNF = RecebimentoNotaSaidaBO.CdTipoNF
            .NoNota = RecebimentoNotaSaidaBO.NoNota
            ._incluir()
        End With

        'Incluir a saida de cheque troco 
        RecebimentoNotaSaidaBO1 = New RecebimentoNotaSaidaBO(BDados)
        ' Looks up the nota link of the negative receipt just inserted, keyed by its user, nota
        ' type, nota number and receipt number.
        With RecebimentoNotaSaidaBO1
            .CdPessoaUsuaria = RecebimentoBOSaida.CdPessoaUsuaria
            .CdTipoNF = RecebimentoBOSaida.CdTipoNF
            .NoNota = RecebimentoBOSaida.NoNota
            .NoRecebimento = RecebimentoBOSaida.NoRecebimento
            ._consultar()
        End With


        Return RecebimentoNotaSaidaBO1
    End Function
    ''' <summary>
    ''' Marks a check as delivered on a nota and adds a receipt for it on that nota. When the nota's
    ''' receipt chain is of cheque troco type, the check must exist for the given bank, agency,
    ''' account and number, or a numbered 'Não existe registro do cheque troco' message is thrown.
    ''' The check is then set to state 4 with a history naming the nota, the cashier, the opening
    ''' date and the sequence.
    ''' </summary>
    Private Sub _gravarTrocoChequeTrocoDeNotaSaida(ByRef RecebimentoBO As RecebimentoBO _
                                                   , ByRef NotaSaidaBO As NotaSaidaBO _
                                                   , ByVal CdFuncionarioCaixa As Integer _
                                                   , ByVal DtAbertura As Date _
                                                   , ByVal NoSequencial As Integer _
                                                   , ByVal CdBanco As Integer _
                                                   , ByVal CdAgencia As Integer _
                                                   , ByVal CdConta As Integer _
                                                   , ByVal NmIdDocumento As String _
                                                   , ByVal VlRecebimento As Decimal _
                                                   , ByVal IcSuprimentoDeTrocoNaoExisteDeveraIncluir As Boolean
                                                   )
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim Msg As String = String.Empty
        Dim I As Integer
        Dim ChequeTrocoBOAux As New ChequeTrocoBO(BDados)
        ' Follows the nota to its receipt-of-nota record, then to that receipt and its type,
        ' passing False at each step, and tests FleChequeTroco on the type.
        If _
            NotaSaidaBO._obterRecebimentoNotaSaida(False)._obterRecebimento(False)._obterTipoRecebimento(False).FleChequeTroco Then

            With ChequeTrocoBOAux
                .CdPessoaUsuaria = RecebimentoBO.CdPessoaUsuaria
                .CdBanco = CdBanco
                .CdAgencia = CdAgencia
                .CdConta = CdConta
                .IdLancamento = NmIdDocumento
                ' _existe is tested before _consultar, so a missing check is reported by its
                ' number instead of loading an empty record.
                If Not ._existe() Then
                    If Msg <> "" Then Msg += "," & vbCr
                    I += 1
                    Msg += Format(I, "00") + ") Não existe registro do cheque troco:" & ChequeTrocoBOAux.IdLancamento
                End If
                If Msg <> "" Then Throw New Exception(Msg)

                ._consultar()
                .NoEstado = 4
                ._alterarChequeTroco(4 _
                                    , "ENTREGUE AO CLIENTE NA NOTA:" & RecebimentoBO.NoNota & ", CAIXA DO FUNCIONÁRIO:" & CdFuncionarioCaixa.ToString _
                                                     & ", ABERTO EM:" & Format(DtAbertura, "dd/MM/yyyy") _
                                                     & ", SEQUENCIA:" & NoSequencial.ToString)
            End With
        End If

        ' Added in every call that gets this far: a receipt on the nota with the check's bank
        ' data, document and value, plus the cashier and register. DtRecebimento is assigned twice
        ' and keeps Now.Date. NoLanCcBancaria is copied only when the given receipt's type is
        ' cheque troco, and that BO was loaded only if the nota's chain passed the test above.
        Dim RecebimentoBONovo As New RecebimentoBO(BDados)
        With RecebimentoBONovo
            .CdPessoaUsuaria = NotaSaidaBO.CdPessoaUsuaria
            .NoRecebimento = 0
            .NoImpressora = 0
            .CdTipoNF = NotaSaidaBO.CdTipoNF
            .NoNota = NotaSaidaBO.NoNota
            .DtRecebimento = NotaSaidaBO.dtEmissao
            .TpDocDebito = 20
            .CdContaAReceber = 0
            .CdBancoRec = CdBanco
            .CdAgenciaRec = CdAgencia
            .CdContaRec = CdConta
            .CdTipoRecebimento = RecebimentoBO.CdTipoRecebimento
            .NmIdDocumentoRec = NmIdDocumento
            .DtRecebimento = Now.Date
            .VlRecebimento = VlRecebimento
            .VlAmortizacao = VlRecebimento
            .VlJurosRec = 0
            .DtLancamento = Now.Date
            .CdFuncionario = CdFuncionarioCaixa
            .CdCaixa = RecebimentoBO.CdCaixa
            If RecebimentoBO._obterTipoRecebimento(False).FleChequeTroco Then
                .NoLanCcBancaria = ChequeTrocoBOAux.NoLanCcBancaria
            End If
            ._incluir()
        End With
    End Sub
    ''' <summary>
    ''' Does not open or close BDados; AlterarChequeTroco calls it inside its transaction with the
    ''' connection already open. It maps state, receipt number and value, entry value, nota,
    ''' emission date and register, the fields AlterarChequeTroco uses to adjust each receipt.
    ''' </summary>
    Private Overloads Function _consultarLancamentoChequeTroco(ByVal CdPessoaUsuaria As Integer _
                                                               , ByVal CdCaixa As Integer _
                                                               , ByVal NoLanCcBancaria As Integer _
                                                               ) As List(Of ChequeTrocoBO)
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim rst As Common.DbDataReader = Nothing
        Dim ListaDeChequeTroco As New List(Of ChequeTrocoBO)

        Try
            rst = ChequeTrocoDAL._consultarLancamentoChequeTroco(BDados _
                                                                 , CdPessoaUsuaria _
                                                                 , NoLanCcBancaria _
                                                                 )

            Do While rst.Read
                Dim ChequeTrocoBO As New ChequeTrocoBO(BDados)
                With ChequeTrocoBO
                    If rst("No_Estado") IsNot DBNull.Value Then
                        .NoEstado = rst("No_Estado")
                    Else
                        .NoEstado = Nothing
                    End If
                    If rst("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = rst("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If
                    If rst("Vl_Recebimento") IsNot DBNull.Value Then
                        .VlRecebimento = rst("Vl_Recebimento")
                    Else
                        .VlRecebimento = Nothing
                    End If
                    If rst("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = rst("Vl_Lancamento")
                    Else
                        .VlLancamento = Nothing
                    End If
                    If rst("No_Nota") IsNot DBNull.Value Then
                        .NoNota = rst("No_Nota")
                    Else
                        .NoNota = Nothing
                    End If
                    If rst("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = rst("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If rst("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = rst("Cd_Caixa")
                    Else
                        .CdCaixa = Nothing
                    End If
                End With

                ListaDeChequeTroco.Add(ChequeTrocoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If rst IsNot Nothing Then rst.Close()
        End Try

        Return ListaDeChequeTroco
    End Function
    ''' <summary>
    ''' Asks the DAL for a lot identifier on the current connection. IncluirChequeTrocoEmLote calls
    ''' it inside its transaction, so the number and the inserts share one transaction.
    ''' </summary>
    Private Function _consultarIdentificadorChequeTroco() As Integer
        Dim ChequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim IdentificadorChequeTroco As Integer = ChequeTrocoDAL._consultarIdentificador(BDados)

        Return IdentificadorChequeTroco
    End Function
#End Region

End Class
