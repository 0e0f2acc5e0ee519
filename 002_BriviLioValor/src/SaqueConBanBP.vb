' Reads, saves and deletes withdrawal records (SaqueConBanBO). Reads go through an ISaqueConBanDAL
' from FabricaDeDados and map each reader row onto a business object. Writes are handed to the
' objects themselves after they are bound to this class's BancoDeDados. Every public method opens
' the connection, runs _acessoPermitido, and closes the connection in its Finally block, and
' writes that touch several rows run inside a new TransactionScope. The Friend _consultar and
' _obter variants neither open nor close the connection, so the caller manages it. SalvarSaque and
' ExcluirSaque keep a withdrawal, its bank-account entry and its cash-book entry together in one
' transaction, with the bank entry carrying the negated amount.
Imports System.Data.Common
Imports System.Transactions


''' <summary>
''' An instance holds one BancoDeDados and one user. Each method opens and closes that same handle
''' rather than creating its own, and binds any object it saves or deletes to it.
''' </summary>
Public Class SaqueConBanBP
    ''' <summary>
    ''' Set once by a constructor. It stays Nothing when the public constructor receives a module
    ''' that none of its Case labels match.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user that every permission check passes to Contexto._obterUsuario together with BDados.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so the class cannot be built without naming a module and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe SaqueConBanBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Each listed module gets a BancoDeDados built for that same module. For a value outside the
    ''' list, _BDados stays Nothing and the first BDados.AbrirConexao in any method fails with a
    ''' null reference. Both parameters are ByRef, but neither is assigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Fomento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fomento)
            Case Comum.Enumerador.ModuloSistema.SegVeiculo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SegVeiculo)
            Case Comum.Enumerador.ModuloSistema.Factoring
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Factoring)
            Case Comum.Enumerador.ModuloSistema.CRMCobrança
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CRMCobrança)
            Case Comum.Enumerador.ModuloSistema.RH
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RH)
            Case Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe)
            Case Comum.Enumerador.ModuloSistema.NF
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NF)
            Case Comum.Enumerador.ModuloSistema.FluxoCaixa
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FluxoCaixa)
            Case Comum.Enumerador.ModuloSistema.Contabilidade
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabilidade)
            Case Comum.Enumerador.ModuloSistema.Patrimonio
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Patrimonio)
            Case Comum.Enumerador.ModuloSistema.BVA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BVA)
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so _consultar and _obter on this instance
    ''' run on the caller's connection in whatever state the caller left it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)

        _BDados = BDados

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Read-only access to the handle. Every method in this class goes through this property rather
    ''' than the field.
    ''' </summary>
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
#Region "Eventos"
    ''' <summary>
    ''' Progress notification carrying a description string to any handler attached with AddHandler
    ''' or WithEvents.
    ''' </summary>
    Public Event AndamentoSaqueConBan(ByVal DsAndamento As String)
#End Region

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Consulta uma coleção de objetos SaqueConBanBO  da camada de dados ao banco de dados apartir de seus atributos chave
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTipoLanCCBancaria"></param>
    ''' <param name="DtSaqueInicial"></param>
    ''' <param name="DtSaqueFinal"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                          Optional ByVal CdTipoLanCCBancaria As Byte = 0,
                          Optional ByVal DtSaqueInicial As DateTime = Nothing,
                          Optional ByVal DtSaqueFinal As DateTime = Nothing,
                          Optional ByVal NoLancamentoCaixaGeral As Integer = Nothing,
                          Optional ByVal NoLanCcBancaria As Integer = Nothing,
                          Optional ByVal NoSaqueConBan As Integer = Nothing) As List(Of SaqueConBanBO)

        ' A DAL instance is made per call. It receives BDados as an argument, so it works on the
        ' connection opened below.
        Dim SaqueConBanDAL As ISaqueConBanDAL = FabricaDeDados.FabricarSaqueConBanDAL()
        ' Starts as Nothing so the Finally block can tell whether the DAL ever returned a reader.
        Dim DRSaqueConBan As DbDataReader = Nothing
        Dim ListaSaqueConBan As New List(Of SaqueConBanBO)

        Try
            ' Opened before the permission check because _acessoPermitido hands BDados to
            ' Contexto._obterUsuario.
            BDados.AbrirConexao()

            ' With "Consultar", _acessoPermitido returns True or throws on its own, so this Throw
            ' depends on that function's mapping.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Omitted filters arrive as zero values: 0 for the Integer and Byte keys, and
            ' DateTime.MinValue for the dates, since Nothing for a DateTime is its default. How
            ' each zero is treated is up to the DAL.
            DRSaqueConBan = SaqueConBanDAL._consultar(BDados, _
                                                      CdPessoaUsuaria, _
                                                      CdTipoLanCCBancaria, _
                                                      DtSaqueInicial, _
                                                      DtSaqueFinal, NoLancamentoCaixaGeral, NoLanCcBancaria, NoSaqueConBan)

            ' One new SaqueConBanBO per row. Each is bound to the same BDados, so a later save
            ' through the object uses this class's handle.
            While DRSaqueConBan.Read
                Dim SaqueConBanBO As New SaqueConBanBO(BDados)

                With SaqueConBanBO

                    ' Every column is tested for DBNull first, because converting DBNull.Value to
                    ' a typed property throws InvalidCastException. Key and numeric columns fall
                    ' back to Nothing, which becomes the default of the property's type: 0 for
                    ' numbers.
                    If DRSaqueConBan("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = DRSaqueConBan("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If DRSaqueConBan("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = DRSaqueConBan("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If DRSaqueConBan("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = DRSaqueConBan("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If DRSaqueConBan("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DRSaqueConBan("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If DRSaqueConBan("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = DRSaqueConBan("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = Nothing
                    End If
                    ' Text columns fall back to String.Empty rather than Nothing, so callers
                    ' always get a non-null string to concatenate, as SalvarSaque does with
                    ' DsHistorico.
                    If DRSaqueConBan("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = DRSaqueConBan("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If

                    If DRSaqueConBan("Dt_Saque") IsNot DBNull.Value Then
                        .DtSaque = DRSaqueConBan("Dt_Saque")
                    Else
                        ' CDate(Nothing) is DateTime.MinValue, midnight on 1 January of year 1.
                        ' This is the same value an omitted DtSaqueInicial parameter carries.
                        .DtSaque = CDate(Nothing)
                    End If
                    If DRSaqueConBan("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DRSaqueConBan("Ic_Sincronizado")
                    Else
                        ' A missing sync flag reads as False.
                        .IcSincronizado = False
                    End If
                    If DRSaqueConBan("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = DRSaqueConBan("Id_Lancamento")
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If DRSaqueConBan("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                        .NoLancamentoCaixaGeral = DRSaqueConBan("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = Nothing
                    End If
                    If DRSaqueConBan("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = DRSaqueConBan("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If DRSaqueConBan("No_SaqueConBan") IsNot DBNull.Value Then
                        .NoSaqueConBan = DRSaqueConBan("No_SaqueConBan")
                    Else
                        .NoSaqueConBan = Nothing
                    End If
                    If DRSaqueConBan("Vl_Saque") IsNot DBNull.Value Then
                        .VlSaque = DRSaqueConBan("Vl_Saque")
                    Else
                        .VlSaque = Nothing
                    End If

                    ' Descriptive name column returned with the row next to the type code, with
                    ' the same empty-string fallback as the other text columns.
                    If DRSaqueConBan("Nm_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .NmTipoLanCCBancaria = DRSaqueConBan("Nm_TipoLanCCBancaria")
                    Else
                        .NmTipoLanCCBancaria = String.Empty
                    End If

                    ' A missing checksum becomes 0.
                    If DRSaqueConBan("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DRSaqueConBan("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Rows are added in the order the reader returns them, so the list order is
                ' whatever order the DAL query produces.
                ListaSaqueConBan.Add(SaqueConBanBO)
            End While

        Catch ex As Exception
            ' Rethrows to the caller. The Finally block still runs before the exception leaves the
            ' method.
            Throw ex

        Finally
            ' Runs on success and on failure, so the connection is closed even when the permission
            ' check or the read throws. The reader is closed only if the DAL returned one.
            BDados.FecharConexao()
            If DRSaqueConBan IsNot Nothing Then
                DRSaqueConBan.Close()
            End If
        End Try
        ' On success this is an empty list, not Nothing, when no row matched.
        Return ListaSaqueConBan
    End Function

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Obtem um objeto SaqueConBanBO  da camada de dados ao banco de dados apartir de sua chave primária
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="NoSaqueConBan"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoSaqueConBan As Integer) As SaqueConBanBO

        ' Nothing for an Integer is 0, so this rejects only the case where both keys are 0.
        ' Obter(5, 0) passes and reaches the DAL with NoSaqueConBan 0, while Obter(0, 0) throws
        ' before any connection is opened.
        If CdPessoaUsuaria = Nothing And NoSaqueConBan = Nothing Then
            Throw New Exception("Erro na consulta da SaqueConBan, não foi informado o código para pesquisa")
        End If

        Dim SaqueConBanDAL As ISaqueConBanDAL = FabricaDeDados.FabricarSaqueConBanDAL()
        Dim DRSaqueConBan As DbDataReader
        Dim SaqueConBanBO As SaqueConBanBO = Nothing

        Try
            ' Opened before the permission check for the same reason as in Consultar: the user
            ' lookup needs the connection.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Both keys go to the DAL exactly as received, including a 0 for the one the caller
            ' left out.
            DRSaqueConBan = SaqueConBanDAL._obter( _
                                                    BDados, _
                                                    CdPessoaUsuaria, _
                                                    NoSaqueConBan)


            ' Only the first row is read. If none comes back, SaqueConBanBO stays Nothing and that
            ' is what the method returns.
            If DRSaqueConBan.Read Then
                SaqueConBanBO = New SaqueConBanBO(BDados)
                With SaqueConBanBO
                    ' Same DBNull mapping as in Consultar. A column change here must be repeated
                    ' in Consultar, _consultar and _obter, which each carry their own copy.
                    If DRSaqueConBan("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = DRSaqueConBan("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If DRSaqueConBan("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = DRSaqueConBan("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If DRSaqueConBan("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = DRSaqueConBan("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If DRSaqueConBan("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DRSaqueConBan("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If DRSaqueConBan("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = DRSaqueConBan("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = Nothing
                    End If
                    If DRSaqueConBan("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = DRSaqueConBan("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If DRSaqueConBan("Dt_Saque") IsNot DBNull.Value Then
                        .DtSaque = DRSaqueConBan("Dt_Saque")
                    Else
                        .DtSaque = CDate(Nothing)
                    End If
                    If DRSaqueConBan("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DRSaqueConBan("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DRSaqueConBan("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = DRSaqueConBan("Id_Lancamento")
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If DRSaqueConBan("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                        .NoLancamentoCaixaGeral = DRSaqueConBan("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = Nothing
                    End If
                    If DRSaqueConBan("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = DRSaqueConBan("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If DRSaqueConBan("No_SaqueConBan") IsNot DBNull.Value Then
                        .NoSaqueConBan = DRSaqueConBan("No_SaqueConBan")
                    Else
                        .NoSaqueConBan = Nothing
                    End If
                    If DRSaqueConBan("Vl_Saque") IsNot DBNull.Value Then
                        .VlSaque = DRSaqueConBan("Vl_Saque")
                    Else
                        .VlSaque = Nothing
                    End If

                    If DRSaqueConBan("Nm_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .NmTipoLanCCBancaria = DRSaqueConBan("Nm_TipoLanCCBancaria")
                    Else
                        .NmTipoLanCCBancaria = String.Empty
                    End If

                    If DRSaqueConBan("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DRSaqueConBan("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If


        Catch ex As Exception
            Throw ex

        Finally
            ' Closes the connection whether the lookup succeeded, found nothing, or threw.
            BDados.FecharConexao()
            If DRSaqueConBan IsNot Nothing Then
                DRSaqueConBan.Close()

            End If
        End Try
        ' Nothing when no row matched, otherwise one object bound to BDados.
        Return SaqueConBanBO
    End Function

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Consulta uma coleção de objetos SaqueConBanBO  da camada de dados ao banco de dados apartir de seus atributos chave
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTipoLanCCBancaria"></param>
    ''' <param name="DtSaqueInicial"></param>
    ''' <param name="DtSaqueFinal"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                          Optional ByVal CdTipoLanCCBancaria As Byte = 0,
                          Optional ByVal DtSaqueInicial As DateTime = Nothing,
                          Optional ByVal DtSaqueFinal As DateTime = Nothing,
                          Optional ByVal NoLancamentoCaixaGeral As Integer = Nothing,
                          Optional ByVal NoLanCcBancaria As Integer = Nothing,
                          Optional ByVal NoSaqueConBan As Integer = Nothing) As List(Of SaqueConBanBO)

        ' Friend copy of Consultar that neither opens nor closes the connection. BDados must
        ' already be open, as it is when another object shares it through the Friend constructor.
        Dim SaqueConBanDAL As ISaqueConBanDAL = FabricaDeDados.FabricarSaqueConBanDAL()
        Dim DRSaqueConBan As DbDataReader = Nothing
        Dim ListaSaqueConBan As New List(Of SaqueConBanBO)

        Try

            ' The permission check still runs, calling Contexto._obterUsuario on the connection
            ' the caller opened.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Same filter rules as Consultar: omitted arguments reach the DAL as 0 or
            ' DateTime.MinValue.
            DRSaqueConBan = SaqueConBanDAL._consultar(BDados,
                                                      CdPessoaUsuaria,
                                                      CdTipoLanCCBancaria,
                                                      DtSaqueInicial,
                                                      DtSaqueFinal, NoLancamentoCaixaGeral, NoLanCcBancaria, NoSaqueConBan)

            ' Row mapping is identical to Consultar. Each object is bound to the shared BDados.
            While DRSaqueConBan.Read
                Dim SaqueConBanBO As New SaqueConBanBO(BDados)

                With SaqueConBanBO

                    If DRSaqueConBan("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = DRSaqueConBan("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If DRSaqueConBan("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = DRSaqueConBan("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If DRSaqueConBan("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = DRSaqueConBan("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If DRSaqueConBan("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DRSaqueConBan("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If DRSaqueConBan("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = DRSaqueConBan("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = Nothing
                    End If
                    If DRSaqueConBan("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = DRSaqueConBan("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If

                    If DRSaqueConBan("Dt_Saque") IsNot DBNull.Value Then
                        .DtSaque = DRSaqueConBan("Dt_Saque")
                    Else
                        .DtSaque = CDate(Nothing)
                    End If
                    If DRSaqueConBan("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DRSaqueConBan("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DRSaqueConBan("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = DRSaqueConBan("Id_Lancamento")
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If DRSaqueConBan("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                        .NoLancamentoCaixaGeral = DRSaqueConBan("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = Nothing
                    End If
                    If DRSaqueConBan("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = DRSaqueConBan("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If DRSaqueConBan("No_SaqueConBan") IsNot DBNull.Value Then
                        .NoSaqueConBan = DRSaqueConBan("No_SaqueConBan")
                    Else
                        .NoSaqueConBan = Nothing
                    End If
                    If DRSaqueConBan("Vl_Saque") IsNot DBNull.Value Then
                        .VlSaque = DRSaqueConBan("Vl_Saque")
                    Else
                        .VlSaque = Nothing
                    End If

                    If DRSaqueConBan("Nm_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .NmTipoLanCCBancaria = DRSaqueConBan("Nm_TipoLanCCBancaria")
                    Else
                        .NmTipoLanCCBancaria = String.Empty
                    End If

                    If DRSaqueConBan("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DRSaqueConBan("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaSaqueConBan.Add(SaqueConBanBO)
            End While

        Catch ex As Exception
            Throw ex

        Finally
            ' Only the reader is closed here, freeing the shared connection for the caller's next
            ' command. The connection itself is left open.
            If DRSaqueConBan IsNot Nothing Then
                DRSaqueConBan.Close()
            End If
        End Try
        ' Empty list when no row matched.
        Return ListaSaqueConBan
    End Function

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Obtem um objeto SaqueConBanBO  da camada de dados ao banco de dados apartir de sua chave primária
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="NoSaqueConBan"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoSaqueConBan As Integer) As SaqueConBanBO

        ' Same key rule as Obter: both keys 0 throws before the DAL is touched.
        If CdPessoaUsuaria = Nothing And NoSaqueConBan = Nothing Then
            Throw New Exception("Erro na consulta da SaqueConBan, não foi informado o código para pesquisa")
        End If

        ' Unlike Obter, nothing below opens or closes the connection, so BDados must already be
        ' open.
        Dim SaqueConBanDAL As ISaqueConBanDAL = FabricaDeDados.FabricarSaqueConBanDAL()
        Dim DRSaqueConBan As DbDataReader
        Dim SaqueConBanBO As SaqueConBanBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DRSaqueConBan = SaqueConBanDAL._obter( _
                                                    BDados, _
                                                    CdPessoaUsuaria, _
                                                    NoSaqueConBan)


            ' Only the first row is used. With no rows the method returns Nothing.
            If DRSaqueConBan.Read Then
                SaqueConBanBO = New SaqueConBanBO(BDados)
                With SaqueConBanBO
                    ' Same DBNull fallbacks as the other three readers in this class.
                    If DRSaqueConBan("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = DRSaqueConBan("Cd_Agencia")
                    Else
                        .CdAgencia = Nothing
                    End If
                    If DRSaqueConBan("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = DRSaqueConBan("Cd_Banco")
                    Else
                        .CdBanco = Nothing
                    End If
                    If DRSaqueConBan("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = DRSaqueConBan("Cd_Conta")
                    Else
                        .CdConta = Nothing
                    End If
                    If DRSaqueConBan("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DRSaqueConBan("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If DRSaqueConBan("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = DRSaqueConBan("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = Nothing
                    End If
                    If DRSaqueConBan("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = DRSaqueConBan("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If DRSaqueConBan("Dt_Saque") IsNot DBNull.Value Then
                        .DtSaque = DRSaqueConBan("Dt_Saque")
                    Else
                        .DtSaque = CDate(Nothing)
                    End If
                    If DRSaqueConBan("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DRSaqueConBan("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DRSaqueConBan("Id_Lancamento") IsNot DBNull.Value Then
                        .IdLancamento = DRSaqueConBan("Id_Lancamento")
                    Else
                        .IdLancamento = String.Empty
                    End If
                    If DRSaqueConBan("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                        .NoLancamentoCaixaGeral = DRSaqueConBan("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = Nothing
                    End If
                    If DRSaqueConBan("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = DRSaqueConBan("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = Nothing
                    End If
                    If DRSaqueConBan("No_SaqueConBan") IsNot DBNull.Value Then
                        .NoSaqueConBan = DRSaqueConBan("No_SaqueConBan")
                    Else
                        .NoSaqueConBan = Nothing
                    End If
                    If DRSaqueConBan("Vl_Saque") IsNot DBNull.Value Then
                        .VlSaque = DRSaqueConBan("Vl_Saque")
                    Else
                        .VlSaque = Nothing
                    End If

                    If DRSaqueConBan("Nm_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .NmTipoLanCCBancaria = DRSaqueConBan("Nm_TipoLanCCBancaria")
                    Else
                        .NmTipoLanCCBancaria = String.Empty
                    End If

                    If DRSaqueConBan("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DRSaqueConBan("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If


        Catch ex As Exception
            Throw ex

        Finally
            ' Closes the reader so the caller's still-open connection is free for its next
            ' command.
            If DRSaqueConBan IsNot Nothing Then
                DRSaqueConBan.Close()

            End If
        End Try
        ' Nothing when no row matched.
        Return SaqueConBanBO
    End Function

    ''' <summary>
    ''' Saves a batch in one transaction. Only items whose FoiAtualizado is True are written, each
    ''' through its own _salvar, and either all of those writes commit or none do.
    ''' </summary>
    Public Sub Salvar(ByRef SaqueConBanBO As List(Of SaqueConBanBO))

        Try

            ' Opened only so the permission check can look up the user. It is closed again before
            ' the scope starts.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Apesar de ser Abrir/Fechar Conexao, a transação será mantida pelo TRANSACTIONSCOPE, então não tem
            'problema de fechar a conexão aqui, eá será restaurado no dispose do objeto.
            BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even when the caller already has one, so this
            ' batch commits or rolls back independently of any outer scope.
            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Opening inside the scope lets the connection enlist in the new transaction.
                BDados.AbrirConexao()
                For Each SaqueConBanBOItem As SaqueConBanBO In SaqueConBanBO
                    ' Unchanged items are skipped. In a list of three where only the second has
                    ' FoiAtualizado True, exactly one _salvar runs.
                    If SaqueConBanBOItem.FoiAtualizado Then
                        ' Each item is rebound to this class's BDados so its _salvar uses the
                        ' connection opened inside the scope, not a handle it may have carried
                        ' from elsewhere.
                        SaqueConBanBOItem.DefinirBDados(BDados)
                        SaqueConBanBOItem._salvar()
                    End If
                Next
                ' Marks the scope to commit when it is disposed. If any _salvar throws, this line
                ' is skipped and End Using rolls back every write made in the loop.
                t.Complete()

            End Using

        Catch ex As Exception
            ' Rethrown after the scope has been disposed, so any rollback has already happened.
            Throw ex

        Finally
            ' Closes the connection opened inside the scope whether it committed or not.
            BDados.FecharConexao()
        End Try



    End Sub

    ''' <summary>
    ''' Single-object version. There is no FoiAtualizado check, so _salvar always runs, inside its
    ''' own RequiresNew scope.
    ''' </summary>
    Public Sub Salvar(ByRef SaqueConBanBO As SaqueConBanBO)


        Try
            ' Opened for the permission check only, then closed so the reopen inside the scope
            ' enlists.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Apesar de ser Abrir/Fechar Conexao, a transação será mantida pelo TRANSACTIONSCOPE, então não tem
            'problema de fechar a conexão aqui, eá será restaurado no dispose do objeto.
            BDados.FecharConexao()

            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Rebinding makes _salvar use the connection opened inside the scope.
                SaqueConBanBO.DefinirBDados(BDados)
                SaqueConBanBO._salvar()
                ' Without this call, leaving the Using block rolls the save back.
                t.Complete()

            End Using

        Catch ex As Exception

            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Cria um novo objeto SaqueConBanBO 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Novo() As SaqueConBanBO
        ' Returns a new object bound to BDados once the permission check passes. The Finally block
        ' still runs after the return value is built, so the object comes back holding a closed
        ' handle; Incluir, Alterar and Salvar reopen the handle before it is used.
        Try
            BDados.AbrirConexao()

            ' Creating an object is gated by the "Alterar" permission, not "Incluir".
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New SaqueConBanBO(BDados)

        Catch ex As Exception

            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Inclui um objeto SaqueConBanBO  da camada de dados ao banco de dados 
    ''' </summary>
    ''' <param name="SaqueConBan"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Incluir(ByRef SaqueConBan As SaqueConBanBO) As Integer

        ' Inserts without a TransactionScope, so only what SaqueConBan._incluir does itself
        ' governs atomicity. The Integer returned is whatever that call returns.
        Try
            BDados.AbrirConexao()

            ' Checks "Incluir", while Salvar, Alterar and Novo check "Alterar".
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Rebinds the object because it may carry a different BancoDeDados from whichever
            ' instance created or read it.
            SaqueConBan.DefinirBDados(BDados)
            Return SaqueConBan._incluir()
        Catch ex As Exception

            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Altera um objeto SaqueConBanBO  da camada de dados ao banco de dados apartir de sua chave primária
    ''' </summary>
    ''' <param name="SaqueConBan"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Alterar(ByRef SaqueConBan As SaqueConBanBO)
        ' Updates without a TransactionScope, running SaqueConBan._alterar directly on the
        ' connection opened here.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Rebinds the object to the connection just opened before _alterar runs on it.
            SaqueConBan.DefinirBDados(BDados)
            SaqueConBan._alterar()

        Catch ex As Exception

            Throw ex
        Finally
            ' Closed on success and on failure.
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes every item in the list inside one RequiresNew transaction. Unlike the list Salvar,
    ''' there is no FoiAtualizado filter. An empty list still opens and completes a scope while
    ''' writing nothing.
    ''' </summary>
    Public Sub Excluir(ByRef SaqueConBanBO As List(Of SaqueConBanBO), Optional ByVal IcSincronizando As Boolean = False)


        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed before the scope so the reopen below enlists in the new transaction.
            BDados.FecharConexao()

            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each SaqueConBanBOItem As SaqueConBanBO In SaqueConBanBO
                    ' Each item is bound to the enlisted connection before its own _excluir runs.
                    SaqueConBanBOItem.DefinirBDados(BDados)
                    SaqueConBanBOItem._excluir()
                Next
                ' Commits all deletions together. A throw from any _excluir skips this line, and
                ' every earlier deletion in the loop is rolled back.
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Deletes one object in its own RequiresNew transaction, following the same open, check, close
    ''' and reopen sequence as the list version.
    ''' </summary>
    Public Sub Excluir(ByRef SaqueConBanBO As SaqueConBanBO, Optional ByVal IcSincronizando As Boolean = False)


        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                SaqueConBanBO.DefinirBDados(BDados)
                SaqueConBanBO._excluir()
                ' Without this call the deletion is rolled back when the scope is disposed.
                t.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#Region "Controle de Acesso"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Verifica se o usuário tem permissão para executar a atividade
    ''' </summary>
    ''' <param name="dsMetodo"></param>
    ''' -----------------------------------------------------------------------------
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' First looks up the user through Contexto._obterUsuario with the open BDados, then maps
        ' the operation name. Each of the five names in the Case labels yields True, and any other
        ' name throws ErroGenericoException with the name in its message.
        Dim acessoPermitido As Boolean = False
        ' Uses BDados, which is why every caller opens the connection before calling this
        ' function.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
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
                ' A name outside the list never returns False. It throws, so callers' own "no
                ' permission" Throw is not the path taken for an unknown name.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return acessoPermitido
    End Function
#End Region

    ''' <summary>
    ''' Records a withdrawal as three linked rows in one transaction: a bank-account entry, a
    ''' cash-book entry, and the SaqueConBanBO row that stores both entry numbers. Each row is
    ''' updated when its number is positive and inserted otherwise, so calling this again on a saved
    ''' object updates all three rows instead of adding new ones.
    ''' </summary>
    Public Sub SalvarSaque(ByRef SaqueConBanBO As SaqueConBanBO)


        Try
            BDados.AbrirConexao()
            ' Checks "Incluir" even when every row ends up being updated.
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Apesar de ser Abrir/Fechar Conexao, a transação será mantida pelo TRANSACTIONSCOPE, então não tem
            'problema de fechar a conexão aqui, eá será restaurado no dispose do objeto.
            BDados.FecharConexao()

            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Hold the numbers returned for the two entries, which are written onto the
                ' withdrawal only after both entries are saved.
                Dim NoLanCcBancaria As Integer
                Dim NoLancamentoCaixaGeral As Integer

                ' The bank entry takes bank, agency, account, type and date from the withdrawal,
                ' but its user comes from Contexto.CdPessoaUsuaria rather than from the object.
                Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLanCcBancaria = SaqueConBanBO.NoLanCcBancaria
                    .CdBanco = SaqueConBanBO.CdBanco
                    .CdAgencia = SaqueConBanBO.CdAgencia
                    .CdConta = SaqueConBanBO.CdConta
                    .CdTipoLanCCBancaria = SaqueConBanBO.CdTipoLanCCBancaria
                    .IcConciliado = False
                    .DtLanPrevisto = SaqueConBanBO.DtSaque
                    ' The amount is negated for the bank account: a withdrawal of 250 becomes a
                    ' bank entry of -250, while the cash entry below receives +250.
                    .VlLancamento = SaqueConBanBO.VlSaque * -1
                    .IdLancamento = SaqueConBanBO.IdLancamento
                    ' Trim strips outer spaces from the user's text, so a history of "  taxi "
                    ' becomes "SAQUE - taxi".
                    .DsHistorico = "SAQUE - " & Trim(SaqueConBanBO.DsHistorico)
                    .IcLancamentoFeitoPeloSistema = True
                    ' A positive number means the entry already exists, as when an edited
                    ' withdrawal is saved again, so it is updated. Zero means a new entry is
                    ' inserted. Either call's result becomes the number written onto the
                    ' withdrawal.
                    If .NoLanCcBancaria > 0 Then
                        NoLanCcBancaria = ._alterar()
                    Else
                        NoLanCcBancaria = ._incluir()
                    End If
                End With

                ' Cash-book entry dated on the withdrawal date, with the positive amount.
                Dim LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
                With LanCaixaGeralBO
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLancamentoCaixaGeral = SaqueConBanBO.NoLancamentoCaixaGeral
                    .DtLancamento = SaqueConBanBO.DtSaque
                    .VlLancamento = SaqueConBanBO.VlSaque
                    ' Trim also turns each value into text. Bank 1, agency 23, account 456 and
                    ' history "x" give "SAQUE BANCO : 1 - AGENCIA : 23 - CONTA : 456 - x".
                    .DsHistorico = "SAQUE BANCO : " & Trim(SaqueConBanBO.CdBanco) & " - AGENCIA : " & Trim(SaqueConBanBO.CdAgencia) & " - CONTA : " & Trim(SaqueConBanBO.CdConta) & " - " & Trim(SaqueConBanBO.DsHistorico)
                    .IcLancamentoFeitoPeloSistema = True
                    ' The cash sequence number is reset to Nothing on every save, whether
                    ' inserting or updating.
                    .NoSequenciaLancamentoCaixa = Nothing
                    .IcConciliado = False
                    ' Same rule as the bank entry: a positive number updates, zero inserts.
                    If .NoLancamentoCaixaGeral > 0 Then
                        NoLancamentoCaixaGeral = ._alterar()
                    Else
                        NoLancamentoCaixaGeral = ._incluir()
                    End If
                End With

                ' The entry numbers are known only after both entries are saved, so the withdrawal
                ' is written last. Saving it earlier would store the old or zero numbers.
                With SaqueConBanBO
                    .NoLanCcBancaria = NoLanCcBancaria
                    .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral

                    ' A positive key updates the existing withdrawal. Zero inserts a new one
                    ' carrying the two entry numbers set just above.
                    If .NoSaqueConBan > 0 Then
                        ._alterar()
                    Else
                        ._incluir()
                    End If
                End With

                ' Commits all three writes together. An exception in any of them skips this line,
                ' and the scope rolls back the others.
                t.Complete()

            End Using

        Catch ex As Exception

            ' Rethrown after the scope has been disposed and any rollback is done.
            Throw ex
        Finally
            ' Closes the connection opened inside the scope on every path.
            BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Deletes a withdrawal together with its bank-account entry and cash-book entry inside one
    ''' RequiresNew transaction, so the three rows disappear together or not at all.
    ''' </summary>
    Public Sub ExcluirSaque(ByRef SaqueConBanBO As SaqueConBanBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Apesar de ser Abrir/Fechar Conexao, a transação será mantida pelo TRANSACTIONSCOPE, então não tem
            'problema de fechar a conexão aqui, eá será restaurado no dispose do objeto.
            BDados.FecharConexao()

            Using t As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so every deletion below enlists in the same
                ' transaction.
                BDados.AbrirConexao()

                ' The withdrawal's _consultar runs before its _excluir. The entry numbers read on
                ' the following lines come from this object as it stands after both calls.
                With SaqueConBanBO
                    ._consultar()
                    ._excluir()
                End With

                ' The bank entry is located by the current user from Contexto and the entry number
                ' stored on the withdrawal, loaded through _consultar, then deleted.
                Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLanCcBancaria = SaqueConBanBO.NoLanCcBancaria
                    ._consultar()
                    ._excluir()
                End With

                ' Same two steps for the cash-book entry, keyed by the cash entry number stored on
                ' the withdrawal.
                Dim LanCaixaGeralBO As New LanCaixaGeralBO(BDados)
                With LanCaixaGeralBO
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLancamentoCaixaGeral = SaqueConBanBO.NoLancamentoCaixaGeral
                    ._consultar()
                    ._excluir()
                End With


                ' Commits the three deletions together. A failure in any of them skips this line,
                ' and once the scope rolls back all three rows remain.
                t.Complete()

            End Using

        Catch ex As Exception

            Throw ex
        Finally
            ' Closes the connection whether the deletions committed or were rolled back.
            BDados.FecharConexao()
        End Try

    End Sub


End Class
