' Business-layer controller for cheque-consultation records. It reads records through the
' IConsultaChequeDAL from FabricaDeDados and maps each row into a ConsultaChequeBO. It writes
' records back, inside TransactionScope blocks for batch saves and deletes. It also decides
' whether a cheque may be accepted by checking the issuer's or third party's client record, credit
' situation and limit. Each public method opens and closes the shared BancoDeDados connection
' itself, while the Friend _consultar/_obter variants expect the caller to hold it open.
' IncluirConsultaCheque runs one of the two _liberadoRecebimentoCheque functions, which report
' their verdict both as a returned message and through the icChequeliberado field, then saves a
' copy of the given record with that verdict.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports System.Transactions

''' <summary>
''' Controladora de regras de negocio para ConsultaCheque
''' </summary>
Public Class ConsultaChequeBP
    ''' <summary>
    ''' Connection wrapper shared by every method here. It is handed to each ConsultaChequeBO
    ''' through its constructor or DefinirBDados, and to the ClienteBP and RecebimentoBP helpers, so
    ''' all nested work in one call runs on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Current user. It is passed to Contexto._obterUsuario during every permission check and
    ''' forwarded to the helper BPs built by _clienteBP and _recebimentoBP.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    ''' <summary>
    ''' Verdict of the most recent _liberadoRecebimentoCheque call on this instance. Every return
    ''' path of both functions writes it: False on each rejection, True only after all checks pass.
    ''' IncluirConsultaCheque reads it right after calling them, so it acts as a second return
    ''' value.
    ''' </summary>
    Private icChequeliberado As Boolean

    ''' <summary>
    ''' Inicia uma nova instância da classe para ConsultaCheque
    ''' </summary>
    Public Sub New()
        ' Always throws, so an instance can only be built with a module and a user, or, inside the
        ' assembly, with an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ConsultaChequeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Inicia uma nova instância da classe para BP com o modulo do sistema informado pela camada de negocio utilizadora.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets a fresh BancoDeDados for that same module with an empty second
        ' argument. A module value not listed here matches no Case, so _BDados stays Nothing while
        ' _usuarioVO is still stored.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ProjetosImplantacao : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ProjetosImplantacao, "")
            Case Enumerador.ModuloSistema.Cadastro : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cadastro, "")
            Case Enumerador.ModuloSistema.Estoque : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
            Case Enumerador.ModuloSistema.Faturamento : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento, "")
            Case Enumerador.ModuloSistema.Financeiro : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Administracao : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Administracao, "")
            Case Enumerador.ModuloSistema.ManutencaoWEB : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ManutencaoWEB, "")
            Case Enumerador.ModuloSistema.CaixaFrontLoja : _BDados = New BancoDeDados(Enumerador.ModuloSistema.CaixaFrontLoja, "")
            Case Enumerador.ModuloSistema.FaturamentoIntegracaoSSIS : _BDados = New BancoDeDados(Enumerador.ModuloSistema.FaturamentoIntegracaoSSIS, "")
            Case Enumerador.ModuloSistema.FiscalPR : _BDados = New BancoDeDados(Enumerador.ModuloSistema.FiscalPR, "")
            Case Enumerador.ModuloSistema.FaturamentoRusso : _BDados = New BancoDeDados(Enumerador.ModuloSistema.FaturamentoRusso, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets code in the same assembly reuse a BancoDeDados it already holds, so this BP works on
    ''' that connection instead of creating its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Read-only: the connection is fixed at construction and every method below goes through this
    ''' property.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property


    Public Event AndamentoConsultaCheque(ByVal DsAndamento As String)

    ''' <summary>
    ''' Opens the connection, checks the "Consultar" permission, passes all filters unchanged to the
    ''' DAL's _consultar, and turns every row of the returned reader into a ConsultaChequeBO bound
    ''' to this BDados. Unset filters keep their declared defaults: 0 for the integers, "" for the
    ''' strings and DateTime.MinValue for the dates; how those are treated is decided by the DAL. No
    ''' matching rows gives an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAgencia As Integer = Nothing, Optional ByVal CdBanco As Integer = Nothing, Optional ByVal CdCgcCpf0 As String = "", Optional ByVal CdCgcCpf1 As String = "", Optional ByVal CdCmc7 As String = "", Optional ByVal CdConta As String = "", Optional ByVal DtConsulta As DateTime = Nothing, Optional ByVal DtVencimentoInicial As DateTime = Nothing, Optional ByVal DtVencimentoFinal As DateTime = Nothing, Optional ByVal NmIdDocumento As String = "") As List(Of ConsultaChequeBO)
        Dim DAConsultaCheque As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL
        Dim drConsultaCheque As DbDataReader = Nothing
        Dim ConsultaChequeBO As List(Of ConsultaChequeBO) = New List(Of ConsultaChequeBO)

        Try

            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through Contexto using this connection.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drConsultaCheque = DAConsultaCheque._consultar(Me.BDados, CdAgencia, CdBanco, CdCgcCpf0, CdCgcCpf1, CdCmc7, CdConta, DtConsulta, DtVencimentoInicial, DtVencimentoFinal, NmIdDocumento)
            ' Each column is read by name, so a renamed or missing column makes the indexer throw.
            ' A NULL becomes a default instead of DBNull: Nothing (the type's default) for
            ' numeric, byte, date and flag fields, String.Empty for text fields, and 0 for
            ' NoCheckSum. For example, a row with NULL Cd_Agencia and NULL Cd_Conta yields
            ' CdAgencia = 0 and CdConta = "".
            While drConsultaCheque.Read()
                Dim DSConsultaChequeBO As New ConsultaChequeBO(Me.BDados)
                With DSConsultaChequeBO
                    If Not (drConsultaCheque("Cd_Agencia") Is DBNull.Value) Then
                        ' CInt throws if the stored value cannot be converted or is outside
                        ' Integer range; the exception leaves the loop and reaches the caller
                        ' after Finally runs.
                        .CdAgencia = CInt(drConsultaCheque("Cd_Agencia"))
                    Else
                        .CdAgencia = Nothing
                    End If

                    If Not drConsultaCheque("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = CInt(drConsultaCheque("Cd_Banco"))
                    Else
                        .CdBanco = Nothing
                    End If

                    If Not drConsultaCheque("Cd_CgcCpf0") Is DBNull.Value Then
                        .CdCgcCpf0 = CStr(drConsultaCheque("Cd_CgcCpf0"))
                    Else
                        .CdCgcCpf0 = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_CgcCpf1") Is DBNull.Value Then
                        .CdCgcCpf1 = CStr(drConsultaCheque("Cd_CgcCpf1"))
                    Else
                        .CdCgcCpf1 = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_Cmc7") Is DBNull.Value Then
                        .CdCmc7 = CStr(drConsultaCheque("Cd_Cmc7"))
                    Else
                        .CdCmc7 = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_Conta") Is DBNull.Value Then
                        .CdConta = CStr(drConsultaCheque("Cd_Conta"))
                    Else
                        .CdConta = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_Tipo0") Is DBNull.Value Then
                        ' CByte accepts only 0 to 255, so a larger stored code raises an
                        ' OverflowException and aborts the whole query.
                        .CdTipo0 = CByte(drConsultaCheque("Cd_Tipo0"))
                    Else
                        .CdTipo0 = Nothing
                    End If

                    If Not drConsultaCheque("Cd_Tipo1") Is DBNull.Value Then
                        .CdTipo1 = CByte(drConsultaCheque("Cd_Tipo1"))
                    Else
                        .CdTipo1 = Nothing
                    End If

                    If Not drConsultaCheque("Dt_Consulta") Is DBNull.Value Then
                        ' From here on, columns are assigned straight from the reader's Object
                        ' value, relying on Visual Basic's implicit conversion to each property's
                        ' type. A type mismatch therefore surfaces as a cast exception at this
                        ' assignment.
                        .DtConsulta = drConsultaCheque("Dt_Consulta")
                    Else
                        .DtConsulta = Nothing
                    End If

                    If Not drConsultaCheque("Dt_Vencimento") Is DBNull.Value Then
                        .DtVencimento = drConsultaCheque("Dt_Vencimento")
                    Else
                        .DtVencimento = Nothing
                    End If

                    If Not drConsultaCheque("Fl_Consultado") Is DBNull.Value Then
                        .FlConsultado = drConsultaCheque("Fl_Consultado")
                    Else
                        .FlConsultado = Nothing
                    End If

                    If Not drConsultaCheque("Fl_ReceberCheque") Is DBNull.Value Then
                        .FlReceberCheque = drConsultaCheque("Fl_ReceberCheque")
                    Else
                        .FlReceberCheque = Nothing
                    End If

                    If Not drConsultaCheque("Hr_Consulta") Is DBNull.Value Then
                        .HrConsulta = drConsultaCheque("Hr_Consulta")
                    Else
                        ' A NULL consultation time becomes an empty string rather than Nothing,
                        ' like the other text columns.
                        .HrConsulta = String.Empty
                    End If

                    If Not drConsultaCheque("Ic_LiberadoComRestricoes") Is DBNull.Value Then
                        .IcLiberadoComRestricoes = drConsultaCheque("Ic_LiberadoComRestricoes")
                    Else
                        .IcLiberadoComRestricoes = Nothing
                    End If

                    If Not drConsultaCheque("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drConsultaCheque("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not drConsultaCheque("Nm_IdDocumento") Is DBNull.Value Then
                        .NmIdDocumento = drConsultaCheque("Nm_IdDocumento")
                    Else
                        .NmIdDocumento = String.Empty
                    End If

                    If Not drConsultaCheque("Nm_ResConsulta0") Is DBNull.Value Then
                        .NmResConsulta0 = drConsultaCheque("Nm_ResConsulta0")
                    Else
                        .NmResConsulta0 = String.Empty
                    End If

                    If Not drConsultaCheque("Nm_ResConsulta1") Is DBNull.Value Then
                        .NmResConsulta1 = drConsultaCheque("Nm_ResConsulta1")
                    Else
                        .NmResConsulta1 = String.Empty
                    End If

                    If Not drConsultaCheque("No_DDD0") Is DBNull.Value Then
                        .NoDDD0 = drConsultaCheque("No_DDD0")
                    Else
                        .NoDDD0 = Nothing
                    End If

                    If Not drConsultaCheque("No_DDD1") Is DBNull.Value Then
                        .NoDDD1 = drConsultaCheque("No_DDD1")
                    Else
                        .NoDDD1 = Nothing
                    End If

                    If Not drConsultaCheque("No_DigitoDocumento") Is DBNull.Value Then
                        .NoDigitoDocumento = drConsultaCheque("No_DigitoDocumento")
                    Else
                        .NoDigitoDocumento = String.Empty
                    End If

                    If Not drConsultaCheque("No_Maquina") Is DBNull.Value Then
                        .NoMaquina = drConsultaCheque("No_Maquina")
                    Else
                        .NoMaquina = Nothing
                    End If

                    If Not drConsultaCheque("No_Telefone0") Is DBNull.Value Then
                        .NoTelefone0 = drConsultaCheque("No_Telefone0")
                    Else
                        .NoTelefone0 = Nothing
                    End If

                    If Not drConsultaCheque("No_Telefone1") Is DBNull.Value Then
                        .NoTelefone1 = drConsultaCheque("No_Telefone1")
                    Else
                        .NoTelefone1 = Nothing
                    End If

                    If Not drConsultaCheque("No_TipoConsulta0") Is DBNull.Value Then
                        .NoTipoConsulta0 = drConsultaCheque("No_TipoConsulta0")
                    Else
                        .NoTipoConsulta0 = Nothing
                    End If

                    If Not drConsultaCheque("No_TipoConsulta1") Is DBNull.Value Then
                        .NoTipoConsulta1 = drConsultaCheque("No_TipoConsulta1")
                    Else
                        .NoTipoConsulta1 = Nothing
                    End If

                    If Not drConsultaCheque("Tp_Consulta0") Is DBNull.Value Then
                        .TpConsulta0 = drConsultaCheque("Tp_Consulta0")
                    Else
                        .TpConsulta0 = String.Empty
                    End If

                    If Not drConsultaCheque("Tp_Consulta1") Is DBNull.Value Then
                        .TpConsulta1 = drConsultaCheque("Tp_Consulta1")
                    Else
                        .TpConsulta1 = String.Empty
                    End If

                    If Not drConsultaCheque("Tp_Operacao") Is DBNull.Value Then
                        .TpOperacao = drConsultaCheque("Tp_Operacao")
                    Else
                        .TpOperacao = Nothing
                    End If

                    If Not drConsultaCheque("Vl_Cheque") Is DBNull.Value Then
                        .VlCheque = drConsultaCheque("Vl_Cheque")
                    Else
                        .VlCheque = Nothing
                    End If

                    If Not drConsultaCheque("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drConsultaCheque("No_CheckSum")
                    Else
                        ' NoCheckSum is the one field whose NULL default is written as a literal
                        ' 0.
                        .NoCheckSum = 0
                    End If

                End With
                ' Records are appended in the order the reader returns them; no sorting happens
                ' here.
                ConsultaChequeBO.Add(DSConsultaChequeBO)
            End While
        Catch ex As Exception
            ' Any failure, including the permission exception, propagates to the caller; the
            ' Finally block below still runs first.
            Throw ex
        Finally
            ' Runs on success and failure alike. The reader is Nothing when the failure happened
            ' before the DAL call, for example when the permission check throws, so it is closed
            ' only when it exists.
            Me.BDados.FecharConexao()
            If drConsultaCheque IsNot Nothing Then drConsultaCheque.Close()

        End Try
        Return ConsultaChequeBO
    End Function

    ''' <summary>
    ''' Loads at most one record by agency, bank, account and document id, opening and closing the
    ''' connection itself. It returns Nothing when the DAL's _obter yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdConta As String, ByRef NmIdDocumento As String) As ConsultaChequeBO
        ' Rejects the call only when all four keys are empty at once. For example, 0, 0, "", ""
        ' throws, while 0, 0, "", "123" goes on to the DAL. Using And evaluates all four
        ' comparisons.
        If CdAgencia = Nothing And CdBanco = Nothing And CdConta = String.Empty And NmIdDocumento = String.Empty Then
            Throw New Exception("Erro na consulta da ConsultaCheque, não foi informado o código para pesquisa")
        End If

        Dim DAConsultaCheque As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL
        Dim drConsultaCheque As DbDataReader = Nothing
        Dim ConsultaChequeBO As ConsultaChequeBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            ' Same permission rule as Consultar; the connection is already open, as
            ' _acessoPermitido requires.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drConsultaCheque = DAConsultaCheque._obter(Me.BDados, CdAgencia, CdBanco, CdConta, NmIdDocumento)

            ' Only the first row is read; any further rows in the reader are ignored.
            If drConsultaCheque.Read Then
                Dim DSConsultaChequeBO As New ConsultaChequeBO(Me.BDados)
                With DSConsultaChequeBO
                    ' Same column-to-property mapping and NULL defaults as in Consultar; all four
                    ' read methods repeat this block, so a new column has to be added to each of
                    ' them.
                    If Not (drConsultaCheque("Cd_Agencia") Is DBNull.Value) Then
                        .CdAgencia = CInt(drConsultaCheque("Cd_Agencia"))
                    Else
                        .CdAgencia = Nothing
                    End If

                    If Not drConsultaCheque("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = CInt(drConsultaCheque("Cd_Banco"))
                    Else
                        .CdBanco = Nothing
                    End If

                    If Not drConsultaCheque("Cd_CgcCpf0") Is DBNull.Value Then
                        .CdCgcCpf0 = CStr(drConsultaCheque("Cd_CgcCpf0"))
                    Else
                        .CdCgcCpf0 = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_CgcCpf1") Is DBNull.Value Then
                        .CdCgcCpf1 = CStr(drConsultaCheque("Cd_CgcCpf1"))
                    Else
                        .CdCgcCpf1 = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_Cmc7") Is DBNull.Value Then
                        .CdCmc7 = CStr(drConsultaCheque("Cd_Cmc7"))
                    Else
                        .CdCmc7 = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_Conta") Is DBNull.Value Then
                        .CdConta = CStr(drConsultaCheque("Cd_Conta"))
                    Else
                        .CdConta = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_Tipo0") Is DBNull.Value Then
                        .CdTipo0 = CByte(drConsultaCheque("Cd_Tipo0"))
                    Else
                        .CdTipo0 = Nothing
                    End If

                    If Not drConsultaCheque("Cd_Tipo1") Is DBNull.Value Then
                        .CdTipo1 = CByte(drConsultaCheque("Cd_Tipo1"))
                    Else
                        .CdTipo1 = Nothing
                    End If

                    If Not drConsultaCheque("Dt_Consulta") Is DBNull.Value Then
                        .DtConsulta = drConsultaCheque("Dt_Consulta")
                    Else
                        .DtConsulta = Nothing
                    End If

                    If Not drConsultaCheque("Dt_Vencimento") Is DBNull.Value Then
                        .DtVencimento = drConsultaCheque("Dt_Vencimento")
                    Else
                        .DtVencimento = Nothing
                    End If

                    If Not drConsultaCheque("Fl_Consultado") Is DBNull.Value Then
                        .FlConsultado = drConsultaCheque("Fl_Consultado")
                    Else
                        .FlConsultado = Nothing
                    End If

                    If Not drConsultaCheque("Fl_ReceberCheque") Is DBNull.Value Then
                        .FlReceberCheque = drConsultaCheque("Fl_ReceberCheque")
                    Else
                        .FlReceberCheque = Nothing
                    End If

                    If Not drConsultaCheque("Hr_Consulta") Is DBNull.Value Then
                        .HrConsulta = drConsultaCheque("Hr_Consulta")
                    Else
                        .HrConsulta = String.Empty
                    End If

                    If Not drConsultaCheque("Ic_LiberadoComRestricoes") Is DBNull.Value Then
                        .IcLiberadoComRestricoes = drConsultaCheque("Ic_LiberadoComRestricoes")
                    Else
                        .IcLiberadoComRestricoes = Nothing
                    End If

                    If Not drConsultaCheque("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drConsultaCheque("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not drConsultaCheque("Nm_IdDocumento") Is DBNull.Value Then
                        .NmIdDocumento = drConsultaCheque("Nm_IdDocumento")
                    Else
                        .NmIdDocumento = String.Empty
                    End If

                    If Not drConsultaCheque("Nm_ResConsulta0") Is DBNull.Value Then
                        .NmResConsulta0 = drConsultaCheque("Nm_ResConsulta0")
                    Else
                        .NmResConsulta0 = String.Empty
                    End If

                    If Not drConsultaCheque("Nm_ResConsulta1") Is DBNull.Value Then
                        .NmResConsulta1 = drConsultaCheque("Nm_ResConsulta1")
                    Else
                        .NmResConsulta1 = String.Empty
                    End If

                    If Not drConsultaCheque("No_DDD0") Is DBNull.Value Then
                        .NoDDD0 = drConsultaCheque("No_DDD0")
                    Else
                        .NoDDD0 = Nothing
                    End If

                    If Not drConsultaCheque("No_DDD1") Is DBNull.Value Then
                        .NoDDD1 = drConsultaCheque("No_DDD1")
                    Else
                        .NoDDD1 = Nothing
                    End If

                    If Not drConsultaCheque("No_DigitoDocumento") Is DBNull.Value Then
                        .NoDigitoDocumento = drConsultaCheque("No_DigitoDocumento")
                    Else
                        .NoDigitoDocumento = String.Empty
                    End If

                    If Not drConsultaCheque("No_Maquina") Is DBNull.Value Then
                        .NoMaquina = drConsultaCheque("No_Maquina")
                    Else
                        .NoMaquina = Nothing
                    End If

                    If Not drConsultaCheque("No_Telefone0") Is DBNull.Value Then
                        .NoTelefone0 = drConsultaCheque("No_Telefone0")
                    Else
                        .NoTelefone0 = Nothing
                    End If

                    If Not drConsultaCheque("No_Telefone1") Is DBNull.Value Then
                        .NoTelefone1 = drConsultaCheque("No_Telefone1")
                    Else
                        .NoTelefone1 = Nothing
                    End If

                    If Not drConsultaCheque("No_TipoConsulta0") Is DBNull.Value Then
                        .NoTipoConsulta0 = drConsultaCheque("No_TipoConsulta0")
                    Else
                        .NoTipoConsulta0 = Nothing
                    End If

                    If Not drConsultaCheque("No_TipoConsulta1") Is DBNull.Value Then
                        .NoTipoConsulta1 = drConsultaCheque("No_TipoConsulta1")
                    Else
                        .NoTipoConsulta1 = Nothing
                    End If

                    If Not drConsultaCheque("Tp_Consulta0") Is DBNull.Value Then
                        .TpConsulta0 = drConsultaCheque("Tp_Consulta0")
                    Else
                        .TpConsulta0 = String.Empty
                    End If

                    If Not drConsultaCheque("Tp_Consulta1") Is DBNull.Value Then
                        .TpConsulta1 = drConsultaCheque("Tp_Consulta1")
                    Else
                        .TpConsulta1 = String.Empty
                    End If

                    If Not drConsultaCheque("Tp_Operacao") Is DBNull.Value Then
                        .TpOperacao = drConsultaCheque("Tp_Operacao")
                    Else
                        .TpOperacao = Nothing
                    End If

                    If Not drConsultaCheque("Vl_Cheque") Is DBNull.Value Then
                        .VlCheque = drConsultaCheque("Vl_Cheque")
                    Else
                        .VlCheque = Nothing
                    End If

                    If Not drConsultaCheque("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drConsultaCheque("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' The result is assigned only after every column mapped without error, so a failed
                ' conversion leaves it Nothing and the exception reaches the caller.
                ConsultaChequeBO = DSConsultaChequeBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Connection and reader are released even when no row was found or the mapping failed.
            Me.BDados.FecharConexao()
            If drConsultaCheque IsNot Nothing Then drConsultaCheque.Close()
        End Try
        Return ConsultaChequeBO
    End Function

#Region "Métodos e Atributos usados quando a chamada ao BP é executada pela rotinas de negócio"
    ''' <summary>
    ''' Consultar (com Filtro de pesquisa) sem controle de conexão com o Banco de Dados (Utilizado para coleção embutida de outras BPs)
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAgencia As Integer = Nothing, Optional ByVal CdBanco As Integer = Nothing, Optional ByVal CdCgcCpf0 As String = "", Optional ByVal CdCgcCpf1 As String = "", Optional ByVal CdCmc7 As String = "", Optional ByVal CdConta As String = "", Optional ByVal DtConsulta As DateTime = Nothing, Optional ByVal DtVencimentoInicial As DateTime = Nothing, Optional ByVal DtVencimentoFinal As DateTime = Nothing, Optional ByVal NmIdDocumento As String = "") As List(Of ConsultaChequeBO)
        ' Same query and mapping as Consultar, but without opening or closing the connection.
        ' BDados must already be open, because both the permission check and the DAL use it, and
        ' the caller remains responsible for closing it.
        Dim DAConsultaCheque As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL
        Dim drConsultaCheque As DbDataReader = Nothing
        Dim ConsultaChequeBO As List(Of ConsultaChequeBO) = New List(Of ConsultaChequeBO)

        Try

            ' The permission is still checked here, so embedding this call in another BP's work
            ' does not skip the "Consultar" rule.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drConsultaCheque = DAConsultaCheque._consultar(Me.BDados, CdAgencia, CdBanco, CdCgcCpf0, CdCgcCpf1, CdCmc7, CdConta, DtConsulta, DtVencimentoInicial, DtVencimentoFinal, NmIdDocumento)
            While drConsultaCheque.Read()
                Dim DSConsultaChequeBO As New ConsultaChequeBO(Me.BDados)
                With DSConsultaChequeBO
                    ' Mapping identical to Consultar; NULLs become Nothing, String.Empty or 0 as
                    ' described there.
                    If Not (drConsultaCheque("Cd_Agencia") Is DBNull.Value) Then
                        .CdAgencia = CInt(drConsultaCheque("Cd_Agencia"))
                    Else
                        .CdAgencia = Nothing
                    End If

                    If Not drConsultaCheque("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = CInt(drConsultaCheque("Cd_Banco"))
                    Else
                        .CdBanco = Nothing
                    End If

                    If Not drConsultaCheque("Cd_CgcCpf0") Is DBNull.Value Then
                        .CdCgcCpf0 = CStr(drConsultaCheque("Cd_CgcCpf0"))
                    Else
                        .CdCgcCpf0 = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_CgcCpf1") Is DBNull.Value Then
                        .CdCgcCpf1 = CStr(drConsultaCheque("Cd_CgcCpf1"))
                    Else
                        .CdCgcCpf1 = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_Cmc7") Is DBNull.Value Then
                        .CdCmc7 = CStr(drConsultaCheque("Cd_Cmc7"))
                    Else
                        .CdCmc7 = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_Conta") Is DBNull.Value Then
                        .CdConta = CStr(drConsultaCheque("Cd_Conta"))
                    Else
                        .CdConta = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_Tipo0") Is DBNull.Value Then
                        .CdTipo0 = CByte(drConsultaCheque("Cd_Tipo0"))
                    Else
                        .CdTipo0 = Nothing
                    End If

                    If Not drConsultaCheque("Cd_Tipo1") Is DBNull.Value Then
                        .CdTipo1 = CByte(drConsultaCheque("Cd_Tipo1"))
                    Else
                        .CdTipo1 = Nothing
                    End If

                    If Not drConsultaCheque("Dt_Consulta") Is DBNull.Value Then
                        .DtConsulta = drConsultaCheque("Dt_Consulta")
                    Else
                        .DtConsulta = Nothing
                    End If

                    If Not drConsultaCheque("Dt_Vencimento") Is DBNull.Value Then
                        .DtVencimento = drConsultaCheque("Dt_Vencimento")
                    Else
                        .DtVencimento = Nothing
                    End If

                    If Not drConsultaCheque("Fl_Consultado") Is DBNull.Value Then
                        .FlConsultado = drConsultaCheque("Fl_Consultado")
                    Else
                        .FlConsultado = Nothing
                    End If

                    If Not drConsultaCheque("Fl_ReceberCheque") Is DBNull.Value Then
                        .FlReceberCheque = drConsultaCheque("Fl_ReceberCheque")
                    Else
                        .FlReceberCheque = Nothing
                    End If

                    If Not drConsultaCheque("Hr_Consulta") Is DBNull.Value Then
                        .HrConsulta = drConsultaCheque("Hr_Consulta")
                    Else
                        .HrConsulta = String.Empty
                    End If

                    If Not drConsultaCheque("Ic_LiberadoComRestricoes") Is DBNull.Value Then
                        .IcLiberadoComRestricoes = drConsultaCheque("Ic_LiberadoComRestricoes")
                    Else
                        .IcLiberadoComRestricoes = Nothing
                    End If

                    If Not drConsultaCheque("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drConsultaCheque("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not drConsultaCheque("Nm_IdDocumento") Is DBNull.Value Then
                        .NmIdDocumento = drConsultaCheque("Nm_IdDocumento")
                    Else
                        .NmIdDocumento = String.Empty
                    End If

                    If Not drConsultaCheque("Nm_ResConsulta0") Is DBNull.Value Then
                        .NmResConsulta0 = drConsultaCheque("Nm_ResConsulta0")
                    Else
                        .NmResConsulta0 = String.Empty
                    End If

                    If Not drConsultaCheque("Nm_ResConsulta1") Is DBNull.Value Then
                        .NmResConsulta1 = drConsultaCheque("Nm_ResConsulta1")
                    Else
                        .NmResConsulta1 = String.Empty
                    End If

                    If Not drConsultaCheque("No_DDD0") Is DBNull.Value Then
                        .NoDDD0 = drConsultaCheque("No_DDD0")
                    Else
                        .NoDDD0 = Nothing
                    End If

                    If Not drConsultaCheque("No_DDD1") Is DBNull.Value Then
                        .NoDDD1 = drConsultaCheque("No_DDD1")
                    Else
                        .NoDDD1 = Nothing
                    End If

                    If Not drConsultaCheque("No_DigitoDocumento") Is DBNull.Value Then
                        .NoDigitoDocumento = drConsultaCheque("No_DigitoDocumento")
                    Else
                        .NoDigitoDocumento = String.Empty
                    End If

                    If Not drConsultaCheque("No_Maquina") Is DBNull.Value Then
                        .NoMaquina = drConsultaCheque("No_Maquina")
                    Else
                        .NoMaquina = Nothing
                    End If

                    If Not drConsultaCheque("No_Telefone0") Is DBNull.Value Then
                        .NoTelefone0 = drConsultaCheque("No_Telefone0")
                    Else
                        .NoTelefone0 = Nothing
                    End If

                    If Not drConsultaCheque("No_Telefone1") Is DBNull.Value Then
                        .NoTelefone1 = drConsultaCheque("No_Telefone1")
                    Else
                        .NoTelefone1 = Nothing
                    End If

                    If Not drConsultaCheque("No_TipoConsulta0") Is DBNull.Value Then
                        .NoTipoConsulta0 = drConsultaCheque("No_TipoConsulta0")
                    Else
                        .NoTipoConsulta0 = Nothing
                    End If

                    If Not drConsultaCheque("No_TipoConsulta1") Is DBNull.Value Then
                        .NoTipoConsulta1 = drConsultaCheque("No_TipoConsulta1")
                    Else
                        .NoTipoConsulta1 = Nothing
                    End If

                    If Not drConsultaCheque("Tp_Consulta0") Is DBNull.Value Then
                        .TpConsulta0 = drConsultaCheque("Tp_Consulta0")
                    Else
                        .TpConsulta0 = String.Empty
                    End If

                    If Not drConsultaCheque("Tp_Consulta1") Is DBNull.Value Then
                        .TpConsulta1 = drConsultaCheque("Tp_Consulta1")
                    Else
                        .TpConsulta1 = String.Empty
                    End If

                    If Not drConsultaCheque("Tp_Operacao") Is DBNull.Value Then
                        .TpOperacao = drConsultaCheque("Tp_Operacao")
                    Else
                        .TpOperacao = Nothing
                    End If

                    If Not drConsultaCheque("Vl_Cheque") Is DBNull.Value Then
                        .VlCheque = drConsultaCheque("Vl_Cheque")
                    Else
                        .VlCheque = Nothing
                    End If

                    If Not drConsultaCheque("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drConsultaCheque("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ConsultaChequeBO.Add(DSConsultaChequeBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left open for the caller, which keeps
            ' using it.
            If drConsultaCheque IsNot Nothing Then drConsultaCheque.Close()
        End Try
        Return ConsultaChequeBO
    End Function

    ''' <summary>
    ''' Obter um objeto (ConsultaCheque) sem controle de conexão com o Banco de Dados
    ''' </summary>
    Friend Function _obter(ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdConta As String, ByRef NmIdDocumento As String) As ConsultaChequeBO
        ' Same all-keys-empty guard as Obter; it runs before anything touches the connection.
        If CdAgencia = Nothing And CdBanco = Nothing And CdConta = String.Empty And NmIdDocumento = String.Empty Then
            Throw New Exception("Erro na consulta da ConsultaCheque, não foi informado o código para pesquisa")
        End If

        Dim DAConsultaCheque As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL
        Dim drConsultaCheque As DbDataReader = Nothing
        Dim ConsultaChequeBO As ConsultaChequeBO = Nothing

        Try
            ' Requires an open BDados from the caller, like _consultar.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drConsultaCheque = DAConsultaCheque._obter(Me.BDados, CdAgencia, CdBanco, CdConta, NmIdDocumento)

            If drConsultaCheque.Read Then
                Dim DSConsultaChequeBO As New ConsultaChequeBO(Me.BDados)
                With DSConsultaChequeBO
                    ' Mapping identical to Obter; only the first row becomes the result.
                    If Not (drConsultaCheque("Cd_Agencia") Is DBNull.Value) Then
                        .CdAgencia = CInt(drConsultaCheque("Cd_Agencia"))
                    Else
                        .CdAgencia = Nothing
                    End If

                    If Not drConsultaCheque("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = CInt(drConsultaCheque("Cd_Banco"))
                    Else
                        .CdBanco = Nothing
                    End If

                    If Not drConsultaCheque("Cd_CgcCpf0") Is DBNull.Value Then
                        .CdCgcCpf0 = CStr(drConsultaCheque("Cd_CgcCpf0"))
                    Else
                        .CdCgcCpf0 = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_CgcCpf1") Is DBNull.Value Then
                        .CdCgcCpf1 = CStr(drConsultaCheque("Cd_CgcCpf1"))
                    Else
                        .CdCgcCpf1 = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_Cmc7") Is DBNull.Value Then
                        .CdCmc7 = CStr(drConsultaCheque("Cd_Cmc7"))
                    Else
                        .CdCmc7 = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_Conta") Is DBNull.Value Then
                        .CdConta = CStr(drConsultaCheque("Cd_Conta"))
                    Else
                        .CdConta = String.Empty
                    End If

                    If Not drConsultaCheque("Cd_Tipo0") Is DBNull.Value Then
                        .CdTipo0 = CByte(drConsultaCheque("Cd_Tipo0"))
                    Else
                        .CdTipo0 = Nothing
                    End If

                    If Not drConsultaCheque("Cd_Tipo1") Is DBNull.Value Then
                        .CdTipo1 = CByte(drConsultaCheque("Cd_Tipo1"))
                    Else
                        .CdTipo1 = Nothing
                    End If

                    If Not drConsultaCheque("Dt_Consulta") Is DBNull.Value Then
                        .DtConsulta = drConsultaCheque("Dt_Consulta")
                    Else
                        .DtConsulta = Nothing
                    End If

                    If Not drConsultaCheque("Dt_Vencimento") Is DBNull.Value Then
                        .DtVencimento = drConsultaCheque("Dt_Vencimento")
                    Else
                        .DtVencimento = Nothing
                    End If

                    If Not drConsultaCheque("Fl_Consultado") Is DBNull.Value Then
                        .FlConsultado = drConsultaCheque("Fl_Consultado")
                    Else
                        .FlConsultado = Nothing
                    End If

                    If Not drConsultaCheque("Fl_ReceberCheque") Is DBNull.Value Then
                        .FlReceberCheque = drConsultaCheque("Fl_ReceberCheque")
                    Else
                        .FlReceberCheque = Nothing
                    End If

                    If Not drConsultaCheque("Hr_Consulta") Is DBNull.Value Then
                        .HrConsulta = drConsultaCheque("Hr_Consulta")
                    Else
                        .HrConsulta = String.Empty
                    End If

                    If Not drConsultaCheque("Ic_LiberadoComRestricoes") Is DBNull.Value Then
                        .IcLiberadoComRestricoes = drConsultaCheque("Ic_LiberadoComRestricoes")
                    Else
                        .IcLiberadoComRestricoes = Nothing
                    End If

                    If Not drConsultaCheque("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = drConsultaCheque("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not drConsultaCheque("Nm_IdDocumento") Is DBNull.Value Then
                        .NmIdDocumento = drConsultaCheque("Nm_IdDocumento")
                    Else
                        .NmIdDocumento = String.Empty
                    End If

                    If Not drConsultaCheque("Nm_ResConsulta0") Is DBNull.Value Then
                        .NmResConsulta0 = drConsultaCheque("Nm_ResConsulta0")
                    Else
                        .NmResConsulta0 = String.Empty
                    End If

                    If Not drConsultaCheque("Nm_ResConsulta1") Is DBNull.Value Then
                        .NmResConsulta1 = drConsultaCheque("Nm_ResConsulta1")
                    Else
                        .NmResConsulta1 = String.Empty
                    End If

                    If Not drConsultaCheque("No_DDD0") Is DBNull.Value Then
                        .NoDDD0 = drConsultaCheque("No_DDD0")
                    Else
                        .NoDDD0 = Nothing
                    End If

                    If Not drConsultaCheque("No_DDD1") Is DBNull.Value Then
                        .NoDDD1 = drConsultaCheque("No_DDD1")
                    Else
                        .NoDDD1 = Nothing
                    End If

                    If Not drConsultaCheque("No_DigitoDocumento") Is DBNull.Value Then
                        .NoDigitoDocumento = drConsultaCheque("No_DigitoDocumento")
                    Else
                        .NoDigitoDocumento = String.Empty
                    End If

                    If Not drConsultaCheque("No_Maquina") Is DBNull.Value Then
                        .NoMaquina = drConsultaCheque("No_Maquina")
                    Else
                        .NoMaquina = Nothing
                    End If

                    If Not drConsultaCheque("No_Telefone0") Is DBNull.Value Then
                        .NoTelefone0 = drConsultaCheque("No_Telefone0")
                    Else
                        .NoTelefone0 = Nothing
                    End If

                    If Not drConsultaCheque("No_Telefone1") Is DBNull.Value Then
                        .NoTelefone1 = drConsultaCheque("No_Telefone1")
                    Else
                        .NoTelefone1 = Nothing
                    End If

                    If Not drConsultaCheque("No_TipoConsulta0") Is DBNull.Value Then
                        .NoTipoConsulta0 = drConsultaCheque("No_TipoConsulta0")
                    Else
                        .NoTipoConsulta0 = Nothing
                    End If

                    If Not drConsultaCheque("No_TipoConsulta1") Is DBNull.Value Then
                        .NoTipoConsulta1 = drConsultaCheque("No_TipoConsulta1")
                    Else
                        .NoTipoConsulta1 = Nothing
                    End If

                    If Not drConsultaCheque("Tp_Consulta0") Is DBNull.Value Then
                        .TpConsulta0 = drConsultaCheque("Tp_Consulta0")
                    Else
                        .TpConsulta0 = String.Empty
                    End If

                    If Not drConsultaCheque("Tp_Consulta1") Is DBNull.Value Then
                        .TpConsulta1 = drConsultaCheque("Tp_Consulta1")
                    Else
                        .TpConsulta1 = String.Empty
                    End If

                    If Not drConsultaCheque("Tp_Operacao") Is DBNull.Value Then
                        .TpOperacao = drConsultaCheque("Tp_Operacao")
                    Else
                        .TpOperacao = Nothing
                    End If

                    If Not drConsultaCheque("Vl_Cheque") Is DBNull.Value Then
                        .VlCheque = drConsultaCheque("Vl_Cheque")
                    Else
                        .VlCheque = Nothing
                    End If

                    If Not drConsultaCheque("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drConsultaCheque("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ConsultaChequeBO = DSConsultaChequeBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader only and leaves the caller's connection open.
            If drConsultaCheque IsNot Nothing Then drConsultaCheque.Close()
        End Try
        Return ConsultaChequeBO
    End Function

#End Region

#Region "Métodos e Atributos usados quando a chamada ao BP é executada externamente"
    ''' <summary>
    ''' Saves a batch. It checks the "Alterar" permission on a plain connection, then closes it and
    ''' reopens it inside a new transaction scope, so all writes happen within that scope. Only
    ''' items whose FoiAtualizado is True are written; the rest are skipped untouched.
    ''' </summary>
    Public Sub Salvar(ByRef ConsultaChequeBO As List(Of ConsultaChequeBO))
        Try

            Me.BDados.AbrirConexao()
            ' The permission is checked before the transaction scope exists, so the user lookup
            ' done by the check is not part of the transaction.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' Controle de verificação salvar / incluir ou alterar
            ' Caso exista algum processamento da BO na criação do objeto, favor cuidar adicionalmentes as referências ao SetAdicionado()
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one, so this batch
            ' commits or rolls back on its own regardless of an outer scope.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each d As ConsultaChequeBO In ConsultaChequeBO
                    ' Unchanged items are skipped, so passing a whole loaded list only writes the
                    ' ones that were modified.
                    If d.FoiAtualizado Then
                        ' Rebinds the item to this BP's connection, which may differ from the one
                        ' it was created or loaded with.
                        d.DefinirBDados(Me.BDados)
                        d._salvar()
                    End If
                Next
                ' Complete is reached only after every modified item saved. If any _salvar throws,
                ' disposing the scope without Complete rolls back, so either all changes are kept
                ' or none.
                ts.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, on success and failure
            ' alike.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Salvar um objeto (ConsultaCheque)
    ''' </summary>
    Public Sub Salvar(ByRef ConsultaChequeBO As ConsultaChequeBO)
        Try

            ' Same flow as the list overload: permission check, close, then reopen inside a new
            ' transaction.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' Controle de verificação salvar / incluir ou alterar
            ' Caso exista algum processamento da BO na criação do objeto, favor cuidar adicionalmentes as referências ao SetAdicionado()
            Me.BDados.FecharConexao()
            ' Unlike the list overload, the object is saved without checking FoiAtualizado.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ConsultaChequeBO.DefinirBDados(Me.BDados)
                ConsultaChequeBO._salvar()
                ' Without this call, leaving the Using block rolls the save back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Devolve um New do objeto(ConsultaCheque)
    ''' </summary>
    Public Function Novo() As ConsultaChequeBO
        Try
            ' The connection is opened only for the "Incluir" permission check. The returned
            ' object holds this BDados but nothing is persisted until it is saved, and the Finally
            ' closes the connection after the return value is built.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New ConsultaChequeBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Método de gravação direta de dados
    ''' </summary>
    Public Function Incluir(ByRef ConsultaCheque As ConsultaChequeBO) As Integer
        Try
            ' Writes directly with _incluir: there is no TransactionScope and no FoiAtualizado
            ' check, and the Integer result of _incluir is returned unchanged.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ConsultaCheque.DefinirBDados(Me.BDados)
            Return ConsultaCheque._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Método de gravação direta de dados
    ''' </summary>
    Public Sub Alterar(ByRef ConsultaCheque As ConsultaChequeBO)
        Try
            ' Writes directly with _alterar on the open connection, without a transaction scope,
            ' whether or not the object reports changes.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ConsultaCheque.DefinirBDados(Me.BDados)
            ConsultaCheque._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Excluir um objeto (ConsultaCheque) no banco de dados
    ''' </summary>
    Public Sub Excluir(ByRef ConsultaChequeBO As List(Of ConsultaChequeBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            ' Deletes a batch: permission check first, then the connection is closed and reopened
            ' inside a new transaction scope so all deletes belong to one transaction.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Every item is deleted, with no FoiAtualizado filter. If any _excluir throws,
                ' Complete is skipped and all deletes in the batch are rolled back.
                For Each d As ConsultaChequeBO In ConsultaChequeBO
                    d.DefinirBDados(Me.BDados)
                    d._excluir()
                Next

                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Excluir um objeto (ConsultaCheque) no banco de dados
    ''' </summary>
    Public Sub Excluir(ByRef ConsultaChequeBO As ConsultaChequeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            ' Single-object delete with the same permission, close, reopen-in-scope sequence as
            ' the list overload.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ConsultaChequeBO.DefinirBDados(Me.BDados)
                ConsultaChequeBO._excluir()
                ' Commits the single delete; an exception from _excluir skips this line and the
                ' scope rolls back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Each call builds a new ClienteBP on the same BDados and user, so client lookups made during
    ''' a cheque check run on the connection already opened by IncluirConsultaCheque.
    ''' </summary>
    Private Function _clienteBP() As ClienteBP
        Return New ClienteBP(Me.BDados, Me.usuarioVO)
    End Function

    ''' <summary>
    ''' Same pattern for RecebimentoBP, used to read the accumulated cheque receipts on the current
    ''' connection.
    ''' </summary>
    Private Function _recebimentoBP() As RecebimentoBP
        Return New RecebimentoBP(Me.BDados, Me.usuarioVO)
    End Function

    ''' <summary>
    ''' Grants each of the five listed method names, including "Impremir" spelled as shown. Any
    ''' other name throws ErroGenericoException with that name in the message, so this function
    ''' never returns False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim fl_Acesso As Boolean = False

        ' Loads the user through Contexto with the current connection, which is why every caller
        ' opens BDados before calling this.
        Dim usuBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                fl_Acesso = True
            Case "Incluir"
                fl_Acesso = True
            Case "Alterar"
                fl_Acesso = True
            Case "Excluir"
                fl_Acesso = True
            Case "Impremir"
                fl_Acesso = True
            Case Else
                Throw New ErroGenericoException("O usuário não tem permissão para modulo  : " & dsMetodo & " procure o suporte técnico")
        End Select

        Return fl_Acesso

    End Function


    ''' <summary>
    ''' Builds a fresh ConsultaChequeBO on this connection and copies the identification, value,
    ''' dates and documents from the given one. It then runs the issuer or third-party acceptance
    ''' check, stores the resulting text and verdict, and saves the new object. It performs no
    ''' permission check and uses no transaction scope. When it returns, it returns True; failures
    ''' surface only as exceptions.
    ''' </summary>
    Public Function IncluirConsultaCheque(ConsultarChequeBO As ConsultaChequeBO) As Boolean

        Dim DAConsultaCheque As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL
        Dim fl_Incluido As Boolean = True

        Try
            ' The connection stays open through the copy, the credit checks (which query clients
            ' and receipts through the helper BPs) and the save.
            Me.BDados.AbrirConexao()
            Dim ConsultaChequeBO As New ConsultaChequeBO(Me.BDados)
            With ConsultaChequeBO
                .CdAgencia = ConsultarChequeBO.CdAgencia
                .CdBanco = ConsultarChequeBO.CdBanco
                .CdConta = ConsultarChequeBO.CdConta
                .NmIdDocumento = ConsultarChequeBO.NmIdDocumento
                .CdCmc7 = ConsultarChequeBO.CdCmc7
                .TpOperacao = ConsultarChequeBO.TpOperacao
                .VlCheque = ConsultarChequeBO.VlCheque
                .DtConsulta = ConsultarChequeBO.DtConsulta
                .HrConsulta = ConsultarChequeBO.HrConsulta
                .DtVencimento = ConsultarChequeBO.DtVencimento
                .NoDigitoDocumento = ConsultarChequeBO.NoDigitoDocumento
                .TpConsulta0 = ConsultarChequeBO.TpConsulta0
                .TpConsulta1 = ConsultarChequeBO.TpConsulta1
                .FlConsultado = ConsultarChequeBO.FlConsultado
                .FlReceberCheque = ConsultaChequeBO.FlReceberCheque
                .CdTipo0 = ConsultarChequeBO.CdTipo0
                .CdCgcCpf0 = ConsultarChequeBO.CdCgcCpf0
                ' The phone and area code are copied together only when the phone is above 0. For
                ' example, NoTelefone0 = 0 with NoDDD0 = 11 leaves both at the new object's
                ' defaults, so an area code without a phone is dropped.
                If ConsultarChequeBO.NoTelefone0 > 0 Then
                    .NoTelefone0 = ConsultarChequeBO.NoTelefone0
                    .NoDDD0 = ConsultarChequeBO.NoDDD0
                End If
                .CdTipo1 = ConsultarChequeBO.CdTipo1
                .CdCgcCpf1 = ConsultarChequeBO.CdCgcCpf1
                ' Same rule for the second phone and area code.
                If ConsultarChequeBO.NoTelefone1 > 0 Then
                    .NoTelefone1 = ConsultarChequeBO.NoTelefone1
                    .NoDDD1 = ConsultarChequeBO.NoDDD1
                End If
                ' Resets the shared flag so a verdict from an earlier call on this instance cannot
                ' reach this record when neither check runs.
                icChequeliberado = False
                ' The issuer check runs only when there is no third-party document and the issuer
                ' document is filled; its message goes to NmResConsulta0. When both documents are
                ' filled, this line does nothing and NmResConsulta0 is left as the new object's
                ' default.
                If .CdCgcCpf1 = String.Empty AndAlso .CdCgcCpf0 <> String.Empty Then .NmResConsulta0 = _liberadoRecebimentoChequeEmitente(.CdCgcCpf0, .DtConsulta, .VlCheque)
                ' Whenever a third-party document is present, only the third-party check runs, and
                ' its message goes to NmResConsulta1.
                If .CdCgcCpf1 <> String.Empty Then .NmResConsulta1 = _liberadoRecebimentoChequeTerceiro(.CdCgcCpf1, .DtConsulta, .VlCheque)
                ' icChequeliberado is written as a side effect by the check functions above,
                ' so this line must stay after them. If neither document is filled in, no
                ' check runs and the flag stays False.
                .FlReceberCheque = icChequeliberado
                ' The new object, not the one passed in, is what gets saved, on the connection
                ' opened above.
                ._salvar()
            End With
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return (fl_Incluido)
    End Function

    ''' <summary>
    ''' Opens the connection, asks the DAL's _existe for this agency, bank, account and document,
    ''' and returns its answer. There is no permission check, and Finally closes the connection
    ''' after the return value is computed.
    ''' </summary>
    Public Function VerificaSeJaExisteConsultaCheque(CdAgencia As Integer, CdBanco As Integer, CdConta As String, ByRef NmIdDocumento As String) As Boolean

        Dim DAConsultaCheque As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL
        Dim colConsultaCheque As New List(Of ConsultaChequeBO)

        Try
            Me.BDados.AbrirConexao()
            Return DAConsultaCheque._existe(Me.BDados, CdAgencia, CdBanco, CdConta, NmIdDocumento)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Same open, delegate, close pattern: the decision comes entirely from the DAL's
    ''' _verificarSePodeReceberCheque, with no permission check.
    ''' </summary>
    Public Function VerificaSePodeReceberCheque(CdAgencia As Integer, CdBanco As Integer, CdConta As String, ByRef NmIdDocumento As String) As Boolean

        Dim DAConsultaCheque As IConsultaChequeDAL = FabricaDeDados.FabricarConsultaChequeDAL
        Try
            Me.BDados.AbrirConexao()
            Return DAConsultaCheque._verificarSePodeReceberCheque(Me.BDados, CdAgencia, CdBanco, CdConta, NmIdDocumento)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Checks a cheque from the issuer in this order: registered client, pre-dated permission,
    ''' credit situation, permission to pay by cheque, then the credit limit. The first failing
    ''' check returns its message with icChequeliberado False. Passing all checks sets it True and
    ''' returns ",LIMITE DE CRÉDITO (... FORA CH)".
    ''' </summary>
    Friend Function _liberadoRecebimentoChequeEmitente(CdCgcCpf As String, DtDeposito As DateTime, VlCheque As Decimal) As String
        Dim mensagem As String
        Dim vlLimiteCliente, vlAcumuloRecebimento As Decimal
        Dim ClienteBO As New ClienteBO(Me.BDados)
        mensagem = ""

        ' The lookup is by CGC/CPF document through a new ClienteBP; Nothing means no client is
        ' registered with that document, and replaces the ClienteBO created above.
        ClienteBO = _clienteBP._obterClientePeloCgcCpf(CdCgcCpf)
        ' Cleared on entry, so every early return below leaves it False.
        icChequeliberado = False

        ' An unregistered issuer is never accepted. The message "CLIENTE NÃO CADASTRADO" is
        ' returned only when the company does not accept unauthorized clients; otherwise an empty
        ' message is returned, but the flag is still False.
        If ClienteBO Is Nothing Then
            If Not Contexto.EmpresaUsuariaBO.IcAceitarChClienteNaoAutorizado Then mensagem = "CLIENTE NÃO CADASTRADO"
            vlLimiteCliente = Contexto.EmpresaUsuariaBO.VlPadraoLimiteCreditoCliente 'Se não existir o Cliente, tento contruir um novo limite default
            icChequeliberado = False
            Return mensagem
        End If

        ' From here on ClienteBO is known to be present, and its own limit is the one compared
        ' below.
        vlLimiteCliente = ClienteBO.VlLimite

        ' The cheque counts as pre-dated when DtDeposito is later than midnight of today. A value
        ' dated today with a time after 00:00 also compares as later.
        If DtDeposito > Now.Date Then
            ' Cheque PRÉ
            If ClienteBO Is Nothing Then
                If Not Contexto.EmpresaUsuariaBO.IcAceitarChPreClienteNaoCadastrado Then
                    mensagem = "NÃO É PERMITIDO CHEQUE PRÉ-DATADO PARA CLIENTE NÃO CADASTRADO"
                    icChequeliberado = False
                    Return mensagem
                End If
            Else
                ' A client whose FlChequeEmissaoPreDatado is 0 may not pay with a pre-dated
                ' cheque.
                If ClienteBO.FlChequeEmissaoPreDatado = 0 Then
                    mensagem = "CLIENTE NÃO AUTORIZADO A PAGAR COM CHEQUE PRÉ-DATADO"
                    icChequeliberado = False
                    Return mensagem
                End If
            End If
        End If

        'Verificar SituacaoCredito
        If ClienteBO IsNot Nothing Then
            ' Situation 1, which the message calls "A DEFINIR", is rejected unless the company
            ' flag IcAceitarChClienteCreditoADefinir is set. When it is accepted, the Liberado
            ' comparison is skipped and checking moves on. Any other value that is not Liberado is
            ' rejected.
            If ClienteBO.NoSituacaoCredito = 1 Then
                If Not Contexto.EmpresaUsuariaBO.IcAceitarChClienteCreditoADefinir Then
                    mensagem = "CLIENTE ESTÁ COM SITUAÇÃO DO CRÉDITO 'A DEFINIR'"
                    icChequeliberado = False
                    Return mensagem
                End If
            ElseIf ClienteBO.NoSituacaoCredito <> Enumerador.SituacaoCredito.Liberado Then
                mensagem = "CLIENTE NÃO ESTÁ COM CRÉDITO LIBERADO"
                icChequeliberado = False
                Return mensagem
            End If
        End If

        ' A client whose FlChequeEmissao is 0 may not pay with their own cheques at all, whatever
        ' their limit.
        If ClienteBO IsNot Nothing Then
            'Verificar Forma Pagamento Cheque
            If ClienteBO.FlChequeEmissao = 0 Then
                mensagem = "CLIENTE NÃO AUTORIZADO A PAGAR COM CHEQUE"
                icChequeliberado = False
                Return mensagem
            End If
        End If

        If ClienteBO IsNot Nothing Then
            If ClienteBO.FlSempreConsultarCheque = 1 Then
                'Temporariamente eu deixo passar para depois glosar...
            End If
        End If

        ' Accumulated cheque receipts for this document as issuer (first argument, third-party
        ' argument empty) for the deposit date, as computed by RecebimentoBP.
        vlAcumuloRecebimento = _recebimentoBP._obterAcumulosRecebimentoEmCheque(CdCgcCpf, String.Empty, DtDeposito)

        ' The cheque must fit in what remains of the limit. For example, limit 1000 and
        ' accumulated 700 leave 300: a cheque of 300 passes, while 300.01 is rejected with a
        ' message showing the limit and the accumulated amount.
        If VlCheque > vlLimiteCliente - vlAcumuloRecebimento Then  ' Cliente autorizado mas acumulos maior do que o limite de crédito
            mensagem = "LIMITE DE CRÉDITO =  " & Format(vlLimiteCliente, "###,###,###.#00") & " , ACUMULO: " & Format(vlAcumuloRecebimento, "###,###,###.#00")
            icChequeliberado = False
            Return mensagem
        Else
            ' The message is still empty at this point, so the text returned on success starts
            ' with a comma.
            mensagem += ",LIMITE DE CRÉDITO (" & Format(vlLimiteCliente, "###,###,###.#00") & " FORA CH)"
        End If

        ' Reached only after every check above passed.
        icChequeliberado = True
        Return mensagem
    End Function

    ''' <summary>
    ''' Same sequence as the issuer check, with these differences: situation 1 gets no company
    ''' exception, so any non-Liberado situation is rejected; FlChequeTerceiro is required instead
    ''' of FlChequeEmissao; and the accumulation is looked up with the document as third party. The
    ''' flag is not cleared on entry, but every return path sets it.
    ''' </summary>
    Friend Function _liberadoRecebimentoChequeTerceiro(CdCgcCpf As String, DtDeposito As DateTime, VlCheque As Decimal) As String
        Dim mensagem As String
        Dim vlLimiteCliente, vlAcumuloRecebimento As Decimal
        Dim ClienteBO As New ClienteBO(Me.BDados)
        mensagem = ""

        ' Looks up the third party's client record by document through a new ClienteBP.
        ClienteBO = _clienteBP._obterClientePeloCgcCpf(CdCgcCpf)

        ' As with the issuer, an unregistered third party always leaves the flag False. The
        ' message is filled only when the company does not accept unauthorized clients.
        If ClienteBO Is Nothing Then
            If Not Contexto.EmpresaUsuariaBO.IcAceitarChClienteNaoAutorizado Then mensagem = "CLIENTE NÃO CADASTRADO"
            vlLimiteCliente = Contexto.EmpresaUsuariaBO.VlPadraoLimiteCreditoCliente 'Se não existir o Cliente, tento contruir um novo limite default
            'Não permite o reconhecimento do cheque de buscar crédito para o terceiro
            icChequeliberado = False
            Return mensagem
        End If

        vlLimiteCliente = ClienteBO.VlLimite

        ' Same pre-dated rule as the issuer check: a deposit date later than midnight today
        ' requires FlChequeEmissaoPreDatado other than 0.
        If DtDeposito > Now.Date Then
            ' Cheque PRÉ
            If ClienteBO.FlChequeEmissaoPreDatado = 0 Then
                mensagem = "CLIENTE NÃO AUTORIZADO A PAGAR COM CHEQUE PRÉ-DATADO"

                icChequeliberado = False
                Return mensagem
            End If
        End If

        If ClienteBO IsNot Nothing Then
            ' Only Liberado passes here; situation 1 is rejected like any other.
            If ClienteBO.NoSituacaoCredito <> Enumerador.SituacaoCredito.Liberado Then
                mensagem = "CLIENTE NÃO ESTÁ COM CRÉDITO LIBERADO"
                icChequeliberado = False
                Return mensagem
            End If
        End If

        ' A client whose FlChequeTerceiro is 0 may not pay with third-party cheques.
        If ClienteBO IsNot Nothing Then
            'Verificar Forma Pagamento Cheque
            If ClienteBO.FlChequeTerceiro = 0 Then
                mensagem = "CLIENTE NÃO AUTORIZADO A PAGAR COM CHEQUE TERCEIRO"
                icChequeliberado = False
                Return mensagem
            End If
        End If

        If Contexto.EmpresaUsuariaBO.FlSempreConsultarCheque = 1 Then
            'Temporariamente eu deixo passar para depois glosar...
        End If

        ' The document goes in the second argument here, so receipts are accumulated for it as
        ' third party rather than as issuer.
        vlAcumuloRecebimento = _recebimentoBP._obterAcumulosRecebimentoEmCheque(String.Empty, CdCgcCpf, DtDeposito)
        ' Same remaining-limit rule as the issuer check. For example, limit 500 and accumulated
        ' 450 reject a cheque of 60; the rejection message separates the values with spaces
        ' instead of a comma.
        If VlCheque > vlLimiteCliente - vlAcumuloRecebimento Then  ' Cliente autorizado mas acumulos maior do que o limite de crédito
            mensagem = "LIMITE DE CRÉDITO =  " & Format(vlLimiteCliente, "###,###,###.#00") & "  ACUMULO: " & Format(vlAcumuloRecebimento, "###,###,###.#00")
            icChequeliberado = False
            Return mensagem
        Else
            ' The message is empty here, so the success text begins with a comma, as in the issuer
            ' check.
            mensagem += ",LIMITE DE CRÉDITO (" & Format(vlLimiteCliente, "###,###,###.#00") & " FORA CH)"
        End If

        ' Set only after every third-party check passed; IncluirConsultaCheque copies this into
        ' FlReceberCheque.
        icChequeliberado = True

        Return mensagem
    End Function


End Class
