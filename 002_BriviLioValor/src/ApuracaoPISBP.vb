' Business layer for monthly PIS tax assessment records: it checks the caller's permission, asks a
' data-access object from FabricaDeDados for a data reader, and maps each row into an
' ApuracaoPISBO bound to the same BancoDeDados. The public methods open the connection themselves
' and close it in Finally. The Friend methods _consultar and _obter reuse a connection the caller
' has already opened. Writes go through the business objects' own _salvar, _incluir, _alterar and
' _excluir after DefinirBDados hands them the connection. Batch saves and deletes run inside a new
' TransactionScope, so the whole list commits or none of it does.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador
Imports System.Transactions

''' <summary>
''' Every method here works through the single BancoDeDados held in _BDados and the user in
''' _usuarioVO, both fixed at construction.
''' </summary>
Public Class ApuracaoPISBP

    ''' <summary>
    ''' Connection wrapper shared by every method and passed into each ApuracaoPISBO created or
    ''' saved. Opening and closing it here also affects any object that holds the same instance.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' User whose context _acessoPermitido looks up before every operation.
    ''' </summary>
    Dim _usuarioVO As UsuarioVO
    ''' <summary>
    ''' The parameterless constructor always throws, so callers must pick a system module or pass an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ApuracaoPISBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the module given. Only the eleven modules listed are matched; any
    ''' other ModuloSistema value leaves _BDados as Nothing, and the first BDados.AbrirConexao call
    ''' will then fail.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.AdmValor
                _BDados = New BancoDeDados(ModuloSistema.AdmValor)
            Case ModuloSistema.Geval
                _BDados = New BancoDeDados(ModuloSistema.Geval)
            Case ModuloSistema.GevalGestor
                _BDados = New BancoDeDados(ModuloSistema.GevalGestor)
            Case ModuloSistema.GevalDemo
                _BDados = New BancoDeDados(ModuloSistema.GevalDemo)
            Case ModuloSistema.GevalSupervisor
                _BDados = New BancoDeDados(ModuloSistema.GevalSupervisor)
            Case ModuloSistema.VendaDiretaGestor
                _BDados = New BancoDeDados(ModuloSistema.VendaDiretaGestor)
            Case ModuloSistema.VendaDiretaCorreiro
                _BDados = New BancoDeDados(ModuloSistema.VendaDiretaCorreiro)
            Case ModuloSistema.GestorNFCe
                _BDados = New BancoDeDados(ModuloSistema.GestorNFCe)
            Case ModuloSistema.GestorNFe
                _BDados = New BancoDeDados(ModuloSistema.GestorNFe)
            Case ModuloSistema.GestorMDFe
                _BDados = New BancoDeDados(ModuloSistema.GestorMDFe)
            Case ModuloSistema.GestorNFSe
                _BDados = New BancoDeDados(ModuloSistema.GestorNFSe)

        End Select
        ' The user is stored whatever module was chosen, and it is needed by every later
        ' permission check.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a connection owned by another business object, so both share one open or closed
    ''' state. This is what lets the Friend _consultar and _obter run inside the caller's connection
    ''' and transaction.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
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
    Public Event AndamentoApuracaoPIS(DsAndamento As String)

    ''' <summary>
    ''' Returns every row the data layer yields for the given filters, each mapped to an
    ''' ApuracaoPISBO. The arguments default to 0 and are passed through unchanged, so their meaning
    ''' as filters is decided by the data layer. An empty result gives an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0, Optional NoAno As Integer = 0, Optional NoMes As Integer = 0) As List(Of ApuracaoPISBO)
        'Cria o DAO de com base no Provider Selecionado
        Dim _ApuracaoPISDAL As IApuracaoPISDAL = FabricaDeDados.FabricarApuracaoPISDAL
        Dim DrApuracaoPIS As Common.DbDataReader = Nothing
        Dim ApuracaoPISBOs As New List(Of ApuracaoPISBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            ' _acessoPermitido either returns True or throws for an unknown name, so for
            ' "Consultar" this guard passes.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Retorna um datareader
            DrApuracaoPIS = _ApuracaoPISDAL._consultar(BDados,
                                                                CdPessoaUsuaria,
                                                                 NoAno,
                                                                 NoMes)

            'Varre o DATAREADER e inclui os objetos 
            While DrApuracaoPIS.Read()
                ' Each row gets its own business object bound to the shared BDados, so later saves
                ' from that object use this same connection wrapper.
                Dim ApuracaoPISBO As New ApuracaoPISBO(BDados)
                With ApuracaoPISBO
                    ' Every column follows the same rule: DBNull becomes 0, or False for the flag,
                    ' so a NULL and a stored zero look the same once loaded.
                    If DrApuracaoPIS("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DrApuracaoPIS("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DrApuracaoPIS("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DrApuracaoPIS("Ic_Sincronizado") Else .IcSincronizado = False
                    If DrApuracaoPIS("No_Ano") IsNot DBNull.Value Then .NoAno = DrApuracaoPIS("No_Ano") Else .NoAno = 0
                    If DrApuracaoPIS("No_Mes") IsNot DBNull.Value Then .NoMes = DrApuracaoPIS("No_Mes") Else .NoMes = 0
                    If DrApuracaoPIS("Vl_ARecolher") IsNot DBNull.Value Then .VlARecolher = DrApuracaoPIS("Vl_ARecolher") Else .VlARecolher = 0
                    If DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then .VlBCCreditoOperacoesPropriasComercializacao = DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasComercializacao") Else .VlBCCreditoOperacoesPropriasComercializacao = 0
                    If DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then .VlBCCreditoOperacoesPropriasDespesa = DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasDespesa") Else .VlBCCreditoOperacoesPropriasDespesa = 0
                    If DrApuracaoPIS("Vl_BcDebitoOperacoesProprias") IsNot DBNull.Value Then .VlBcDebitoOperacoesProprias = DrApuracaoPIS("Vl_BcDebitoOperacoesProprias") Else .VlBcDebitoOperacoesProprias = 0
                    If DrApuracaoPIS("Vl_CreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then .VlCreditoOperacoesPropriasComercializacao = DrApuracaoPIS("Vl_CreditoOperacoesPropriasComercializacao") Else .VlCreditoOperacoesPropriasComercializacao = 0
                    If DrApuracaoPIS("Vl_CreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then .VlCreditoOperacoesPropriasDespesa = DrApuracaoPIS("Vl_CreditoOperacoesPropriasDespesa") Else .VlCreditoOperacoesPropriasDespesa = 0
                    If DrApuracaoPIS("Vl_CreditoPeriodoAnterior") IsNot DBNull.Value Then .VlCreditoPeriodoAnterior = DrApuracaoPIS("Vl_CreditoPeriodoAnterior") Else .VlCreditoPeriodoAnterior = 0
                    If DrApuracaoPIS("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then .VlCreditoPeriodoFuturo = DrApuracaoPIS("Vl_CreditoPeriodoFuturo") Else .VlCreditoPeriodoFuturo = 0
                    If DrApuracaoPIS("Vl_CreditoUtilizadoDePeriodoAnterior") IsNot DBNull.Value Then .VlCreditoUtilizadoDePeriodoAnterior = DrApuracaoPIS("Vl_CreditoUtilizadoDePeriodoAnterior") Else .VlCreditoUtilizadoDePeriodoAnterior = 0
                    If DrApuracaoPIS("Vl_CreditoUtilizadoDessePeriodo") IsNot DBNull.Value Then .VlCreditoUtilizadoDessePeriodo = DrApuracaoPIS("Vl_CreditoUtilizadoDessePeriodo") Else .VlCreditoUtilizadoDessePeriodo = 0
                    If DrApuracaoPIS("Vl_DebitoOperacoesProprias") IsNot DBNull.Value Then .VlDebitoOperacoesProprias = DrApuracaoPIS("Vl_DebitoOperacoesProprias") Else .VlDebitoOperacoesProprias = 0
                    If DrApuracaoPIS("Vl_OperacoesMonofasicas") IsNot DBNull.Value Then .VlOperacoesMonofasicas = DrApuracaoPIS("Vl_OperacoesMonofasicas") Else .VlOperacoesMonofasicas = 0
                    If DrApuracaoPIS("Vl_OperacoesSemIncidencia") IsNot DBNull.Value Then .VlOperacoesSemIncidencia = DrApuracaoPIS("Vl_OperacoesSemIncidencia") Else .VlOperacoesSemIncidencia = 0
                    ' The checksum column is loaded like the money fields, with NULL read as 0.
                    If DrApuracaoPIS("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DrApuracaoPIS("No_CheckSum") Else .NoCheckSum = 0

                End With
                ' Rows are added in the order the reader returns them; no sorting or
                ' de-duplication happens here.
                ApuracaoPISBOs.Add(ApuracaoPISBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block runs on success and on any exception, so the connection and the
            ' reader are released either way. The reader is closed only if the data-access call
            ' actually returned one.
            BDados.FecharConexao()
            If DrApuracaoPIS IsNot Nothing Then
                DrApuracaoPIS.Close()
            End If
        End Try
        ' Reached only when nothing threw, because the Catch rethrows.
        Return ApuracaoPISBOs

    End Function


    ''' <summary>
    ''' Loads at most one assessment by user code, year and month. It returns Nothing when the
    ''' reader has no row, so callers must test for Nothing.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As ApuracaoPISBO
        ' With And, all three operands are evaluated and the guard fires only when every key is 0.
        ' For example, CdPessoaUsuaria=7 with NoAno=0 and NoMes=0 passes and reaches the data
        ' layer.
        If CdPessoaUsuaria = 0 And NoAno = 0 And NoMes = 0 Then
            Throw New Exception("Erro na consulta da ApuracaoPIS, não foi informado o código para pesquisa")
        End If

        Dim _ApuracaoPISDAL As IApuracaoPISDAL = FabricaDeDados.FabricarApuracaoPISDAL
        Dim DrApuracaoPIS As Common.DbDataReader
        Dim ApuracaoPISBO As ApuracaoPISBO = Nothing
        Try
            ' As in Consultar, the connection is opened first because the permission check reads
            ' the user through it.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DrApuracaoPIS = _ApuracaoPISDAL._obter(BDados,
                                                            CdPessoaUsuaria,
                                                             NoAno,
                                                             NoMes)

            ' Only the first row is read. Any further rows the data layer returns are ignored.
            If DrApuracaoPIS.Read() Then
                ' The object is created only when a row exists, which is what makes the Nothing
                ' result mean "not found".
                ApuracaoPISBO = New ApuracaoPISBO(BDados)
                With ApuracaoPISBO
                    If DrApuracaoPIS("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DrApuracaoPIS("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DrApuracaoPIS("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DrApuracaoPIS("Ic_Sincronizado") Else .IcSincronizado = False
                    If DrApuracaoPIS("No_Ano") IsNot DBNull.Value Then .NoAno = DrApuracaoPIS("No_Ano") Else .NoAno = 0
                    If DrApuracaoPIS("No_Mes") IsNot DBNull.Value Then .NoMes = DrApuracaoPIS("No_Mes") Else .NoMes = 0
                    If DrApuracaoPIS("Vl_ARecolher") IsNot DBNull.Value Then .VlARecolher = DrApuracaoPIS("Vl_ARecolher") Else .VlARecolher = 0
                    If DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then .VlBCCreditoOperacoesPropriasComercializacao = DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasComercializacao") Else .VlBCCreditoOperacoesPropriasComercializacao = 0
                    If DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then .VlBCCreditoOperacoesPropriasDespesa = DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasDespesa") Else .VlBCCreditoOperacoesPropriasDespesa = 0
                    If DrApuracaoPIS("Vl_BcDebitoOperacoesProprias") IsNot DBNull.Value Then .VlBcDebitoOperacoesProprias = DrApuracaoPIS("Vl_BcDebitoOperacoesProprias") Else .VlBcDebitoOperacoesProprias = 0
                    If DrApuracaoPIS("Vl_CreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then .VlCreditoOperacoesPropriasComercializacao = DrApuracaoPIS("Vl_CreditoOperacoesPropriasComercializacao") Else .VlCreditoOperacoesPropriasComercializacao = 0
                    If DrApuracaoPIS("Vl_CreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then .VlCreditoOperacoesPropriasDespesa = DrApuracaoPIS("Vl_CreditoOperacoesPropriasDespesa") Else .VlCreditoOperacoesPropriasDespesa = 0
                    If DrApuracaoPIS("Vl_CreditoPeriodoAnterior") IsNot DBNull.Value Then .VlCreditoPeriodoAnterior = DrApuracaoPIS("Vl_CreditoPeriodoAnterior") Else .VlCreditoPeriodoAnterior = 0
                    If DrApuracaoPIS("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then .VlCreditoPeriodoFuturo = DrApuracaoPIS("Vl_CreditoPeriodoFuturo") Else .VlCreditoPeriodoFuturo = 0
                    If DrApuracaoPIS("Vl_CreditoUtilizadoDePeriodoAnterior") IsNot DBNull.Value Then .VlCreditoUtilizadoDePeriodoAnterior = DrApuracaoPIS("Vl_CreditoUtilizadoDePeriodoAnterior") Else .VlCreditoUtilizadoDePeriodoAnterior = 0
                    If DrApuracaoPIS("Vl_CreditoUtilizadoDessePeriodo") IsNot DBNull.Value Then .VlCreditoUtilizadoDessePeriodo = DrApuracaoPIS("Vl_CreditoUtilizadoDessePeriodo") Else .VlCreditoUtilizadoDessePeriodo = 0
                    If DrApuracaoPIS("Vl_DebitoOperacoesProprias") IsNot DBNull.Value Then .VlDebitoOperacoesProprias = DrApuracaoPIS("Vl_DebitoOperacoesProprias") Else .VlDebitoOperacoesProprias = 0
                    If DrApuracaoPIS("Vl_OperacoesMonofasicas") IsNot DBNull.Value Then .VlOperacoesMonofasicas = DrApuracaoPIS("Vl_OperacoesMonofasicas") Else .VlOperacoesMonofasicas = 0
                    If DrApuracaoPIS("Vl_OperacoesSemIncidencia") IsNot DBNull.Value Then .VlOperacoesSemIncidencia = DrApuracaoPIS("Vl_OperacoesSemIncidencia") Else .VlOperacoesSemIncidencia = 0
                    If DrApuracaoPIS("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DrApuracaoPIS("No_CheckSum") Else .NoCheckSum = 0

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection and reader whether or not a row was found or an exception
            ' occurred.
            BDados.FecharConexao()
            If DrApuracaoPIS IsNot Nothing Then
                DrApuracaoPIS.Close()
            End If
        End Try

        ' Returns Nothing when no row matched.
        Return ApuracaoPISBO

    End Function
    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. The caller must already
    ''' have the shared connection open, and it stays open afterwards so the caller can keep working
    ''' in the same connection or transaction.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0, Optional NoAno As Integer = 0, Optional NoMes As Integer = 0) As List(Of ApuracaoPISBO)
        'Cria o DAO de com base no Provider Selecionado
        Dim _ApuracaoPISDAL As IApuracaoPISDAL = FabricaDeDados.FabricarApuracaoPISDAL
        Dim DrApuracaoPIS As Common.DbDataReader = Nothing
        Dim ApuracaoPISBOs As New List(Of ApuracaoPISBO)
        Try
            ' The permission check still reads the user through BDados, which depends on the
            ' connection the caller has open.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Retorna um datareader
            DrApuracaoPIS = _ApuracaoPISDAL._consultar(BDados,
                                                                CdPessoaUsuaria,
                                                                 NoAno,
                                                                 NoMes)

            'Varre o DATAREADER e inclui os objetos 
            While DrApuracaoPIS.Read()
                Dim ApuracaoPISBO As New ApuracaoPISBO(BDados)
                With ApuracaoPISBO
                    If DrApuracaoPIS("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DrApuracaoPIS("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DrApuracaoPIS("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DrApuracaoPIS("Ic_Sincronizado") Else .IcSincronizado = False
                    If DrApuracaoPIS("No_Ano") IsNot DBNull.Value Then .NoAno = DrApuracaoPIS("No_Ano") Else .NoAno = 0
                    If DrApuracaoPIS("No_Mes") IsNot DBNull.Value Then .NoMes = DrApuracaoPIS("No_Mes") Else .NoMes = 0
                    If DrApuracaoPIS("Vl_ARecolher") IsNot DBNull.Value Then .VlARecolher = DrApuracaoPIS("Vl_ARecolher") Else .VlARecolher = 0
                    If DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then .VlBCCreditoOperacoesPropriasComercializacao = DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasComercializacao") Else .VlBCCreditoOperacoesPropriasComercializacao = 0
                    If DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then .VlBCCreditoOperacoesPropriasDespesa = DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasDespesa") Else .VlBCCreditoOperacoesPropriasDespesa = 0
                    If DrApuracaoPIS("Vl_BcDebitoOperacoesProprias") IsNot DBNull.Value Then .VlBcDebitoOperacoesProprias = DrApuracaoPIS("Vl_BcDebitoOperacoesProprias") Else .VlBcDebitoOperacoesProprias = 0
                    If DrApuracaoPIS("Vl_CreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then .VlCreditoOperacoesPropriasComercializacao = DrApuracaoPIS("Vl_CreditoOperacoesPropriasComercializacao") Else .VlCreditoOperacoesPropriasComercializacao = 0
                    If DrApuracaoPIS("Vl_CreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then .VlCreditoOperacoesPropriasDespesa = DrApuracaoPIS("Vl_CreditoOperacoesPropriasDespesa") Else .VlCreditoOperacoesPropriasDespesa = 0
                    If DrApuracaoPIS("Vl_CreditoPeriodoAnterior") IsNot DBNull.Value Then .VlCreditoPeriodoAnterior = DrApuracaoPIS("Vl_CreditoPeriodoAnterior") Else .VlCreditoPeriodoAnterior = 0
                    If DrApuracaoPIS("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then .VlCreditoPeriodoFuturo = DrApuracaoPIS("Vl_CreditoPeriodoFuturo") Else .VlCreditoPeriodoFuturo = 0
                    If DrApuracaoPIS("Vl_CreditoUtilizadoDePeriodoAnterior") IsNot DBNull.Value Then .VlCreditoUtilizadoDePeriodoAnterior = DrApuracaoPIS("Vl_CreditoUtilizadoDePeriodoAnterior") Else .VlCreditoUtilizadoDePeriodoAnterior = 0
                    If DrApuracaoPIS("Vl_CreditoUtilizadoDessePeriodo") IsNot DBNull.Value Then .VlCreditoUtilizadoDessePeriodo = DrApuracaoPIS("Vl_CreditoUtilizadoDessePeriodo") Else .VlCreditoUtilizadoDessePeriodo = 0
                    If DrApuracaoPIS("Vl_DebitoOperacoesProprias") IsNot DBNull.Value Then .VlDebitoOperacoesProprias = DrApuracaoPIS("Vl_DebitoOperacoesProprias") Else .VlDebitoOperacoesProprias = 0
                    If DrApuracaoPIS("Vl_OperacoesMonofasicas") IsNot DBNull.Value Then .VlOperacoesMonofasicas = DrApuracaoPIS("Vl_OperacoesMonofasicas") Else .VlOperacoesMonofasicas = 0
                    If DrApuracaoPIS("Vl_OperacoesSemIncidencia") IsNot DBNull.Value Then .VlOperacoesSemIncidencia = DrApuracaoPIS("Vl_OperacoesSemIncidencia") Else .VlOperacoesSemIncidencia = 0
                    If DrApuracaoPIS("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DrApuracaoPIS("No_CheckSum") Else .NoCheckSum = 0

                End With
                ApuracaoPISBOs.Add(ApuracaoPISBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection's lifetime belongs to the caller.
            If DrApuracaoPIS IsNot Nothing Then
                DrApuracaoPIS.Close()
            End If
        End Try
        ' An empty list when no rows match.
        Return ApuracaoPISBOs

    End Function


    ''' <summary>
    ''' Friend counterpart of Obter for use with an already-open connection. It applies the same
    ''' all-zero key guard and returns Nothing when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As ApuracaoPISBO
        ' As in Obter, only the case where all three keys are 0 is rejected.
        If CdPessoaUsuaria = 0 And NoAno = 0 And NoMes = 0 Then
            Throw New Exception("Erro na consulta da ApuracaoPIS, não foi informado o código para pesquisa")
        End If

        Dim _ApuracaoPISDAL As IApuracaoPISDAL = FabricaDeDados.FabricarApuracaoPISDAL
        Dim DrApuracaoPIS As Common.DbDataReader
        Dim ApuracaoPISBO As ApuracaoPISBO = Nothing
        Try
            ' Needs BDados open because _acessoPermitido loads the user through it.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DrApuracaoPIS = _ApuracaoPISDAL._obter(BDados,
                                                            CdPessoaUsuaria,
                                                             NoAno,
                                                             NoMes)

            ' Only the first row is mapped; Nothing is returned if there is none.
            If DrApuracaoPIS.Read() Then
                ApuracaoPISBO = New ApuracaoPISBO(BDados)
                With ApuracaoPISBO
                    If DrApuracaoPIS("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DrApuracaoPIS("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DrApuracaoPIS("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DrApuracaoPIS("Ic_Sincronizado") Else .IcSincronizado = False
                    If DrApuracaoPIS("No_Ano") IsNot DBNull.Value Then .NoAno = DrApuracaoPIS("No_Ano") Else .NoAno = 0
                    If DrApuracaoPIS("No_Mes") IsNot DBNull.Value Then .NoMes = DrApuracaoPIS("No_Mes") Else .NoMes = 0
                    If DrApuracaoPIS("Vl_ARecolher") IsNot DBNull.Value Then .VlARecolher = DrApuracaoPIS("Vl_ARecolher") Else .VlARecolher = 0
                    If DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then .VlBCCreditoOperacoesPropriasComercializacao = DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasComercializacao") Else .VlBCCreditoOperacoesPropriasComercializacao = 0
                    If DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then .VlBCCreditoOperacoesPropriasDespesa = DrApuracaoPIS("Vl_BCCreditoOperacoesPropriasDespesa") Else .VlBCCreditoOperacoesPropriasDespesa = 0
                    If DrApuracaoPIS("Vl_BcDebitoOperacoesProprias") IsNot DBNull.Value Then .VlBcDebitoOperacoesProprias = DrApuracaoPIS("Vl_BcDebitoOperacoesProprias") Else .VlBcDebitoOperacoesProprias = 0
                    If DrApuracaoPIS("Vl_CreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then .VlCreditoOperacoesPropriasComercializacao = DrApuracaoPIS("Vl_CreditoOperacoesPropriasComercializacao") Else .VlCreditoOperacoesPropriasComercializacao = 0
                    If DrApuracaoPIS("Vl_CreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then .VlCreditoOperacoesPropriasDespesa = DrApuracaoPIS("Vl_CreditoOperacoesPropriasDespesa") Else .VlCreditoOperacoesPropriasDespesa = 0
                    If DrApuracaoPIS("Vl_CreditoPeriodoAnterior") IsNot DBNull.Value Then .VlCreditoPeriodoAnterior = DrApuracaoPIS("Vl_CreditoPeriodoAnterior") Else .VlCreditoPeriodoAnterior = 0
                    If DrApuracaoPIS("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then .VlCreditoPeriodoFuturo = DrApuracaoPIS("Vl_CreditoPeriodoFuturo") Else .VlCreditoPeriodoFuturo = 0
                    If DrApuracaoPIS("Vl_CreditoUtilizadoDePeriodoAnterior") IsNot DBNull.Value Then .VlCreditoUtilizadoDePeriodoAnterior = DrApuracaoPIS("Vl_CreditoUtilizadoDePeriodoAnterior") Else .VlCreditoUtilizadoDePeriodoAnterior = 0
                    If DrApuracaoPIS("Vl_CreditoUtilizadoDessePeriodo") IsNot DBNull.Value Then .VlCreditoUtilizadoDessePeriodo = DrApuracaoPIS("Vl_CreditoUtilizadoDessePeriodo") Else .VlCreditoUtilizadoDessePeriodo = 0
                    If DrApuracaoPIS("Vl_DebitoOperacoesProprias") IsNot DBNull.Value Then .VlDebitoOperacoesProprias = DrApuracaoPIS("Vl_DebitoOperacoesProprias") Else .VlDebitoOperacoesProprias = 0
                    If DrApuracaoPIS("Vl_OperacoesMonofasicas") IsNot DBNull.Value Then .VlOperacoesMonofasicas = DrApuracaoPIS("Vl_OperacoesMonofasicas") Else .VlOperacoesMonofasicas = 0
                    If DrApuracaoPIS("Vl_OperacoesSemIncidencia") IsNot DBNull.Value Then .VlOperacoesSemIncidencia = DrApuracaoPIS("Vl_OperacoesSemIncidencia") Else .VlOperacoesSemIncidencia = 0
                    If DrApuracaoPIS("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DrApuracaoPIS("No_CheckSum") Else .NoCheckSum = 0

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If DrApuracaoPIS IsNot Nothing Then
                DrApuracaoPIS.Close()
            End If
        End Try

        ' The connection is left open for the caller.
        Return ApuracaoPISBO

    End Function

    ''' <summary>
    ''' Saves only the objects in the list whose FoiAtualizado is set. All of them are written in
    ''' one new transaction, so a failure on any item rolls back the earlier ones.
    ''' </summary>
    Public Sub Salvar(ByRef ApuracaoPISBO As List(Of ApuracaoPISBO))
        Try
            ' The connection is opened just long enough to run the permission check, then closed
            ' before the transaction starts.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed here so it can be reopened inside the TransactionScope
            ' below. With System.Transactions, a connection opened inside a scope can take part in
            ' that scope.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction separate from any ambient one, so this save commits
            ' or rolls back on its own terms.
            Using Transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each MyObj As ApuracaoPISBO In ApuracaoPISBO
                    ' Unchanged objects are skipped entirely; an empty list or a list with nothing
                    ' updated still opens and completes an empty transaction.
                    If MyObj.FoiAtualizado Then
                        ' Points each object at this class's connection before it writes, so every
                        ' _salvar runs on the connection enlisted in the scope.
                        MyObj.DefinirBDados(BDados)
                        MyObj._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeded. If one throws, the scope is
                ' disposed without Complete and the whole batch rolls back.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection on both
            ' success and failure.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object save, run in its own new transaction. Unlike the list overload, it does not
    ''' check FoiAtualizado and always calls _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef ApuracaoPISBO As ApuracaoPISBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' The scope is used for one object so that whatever _salvar writes commits or rolls
            ' back as a unit.
            Using Transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The object is rebound to this connection even if it was created with a different
                ' BancoDeDados.
                ApuracaoPISBO.DefinirBDados(BDados)
                ApuracaoPISBO._salvar()
                ' Skipped if _salvar throws, so disposing the scope rolls back.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Returns a blank ApuracaoPISBO bound to this class's BDados. Nothing is written; the object
    ''' is persisted later through Incluir or Salvar.
    ''' </summary>
    Public Function Novo() As ApuracaoPISBO
        Try
            BDados.AbrirConexao()
            ' Creating a new object is gated by the "Incluir" permission, the same one Incluir
            ' uses.
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The return value is computed before Finally closes the connection, so the object
            ' comes back bound to a closed BancoDeDados. Later save calls reopen it.
            Return New ApuracaoPISBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Return expression has been evaluated.
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one object on an open connection and returns the Integer produced by _incluir. No
    ''' TransactionScope is created here, so any transaction control is left to _incluir or to an
    ''' ambient transaction.
    ''' </summary>
    Public Function Incluir(ByRef ApuracaoPIS As ApuracaoPISBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The object must use this connection, because _incluir runs while it is open.
            ApuracaoPIS.DefinirBDados(BDados)
            ' The connection is closed by Finally after _incluir returns or throws.
            Return ApuracaoPIS._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one object through _alterar on an open connection, with no TransactionScope of its
    ''' own.
    ''' </summary>
    Public Sub Alterar(ByRef ApuracaoPIS As ApuracaoPISBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Binds the object to the open connection before the update.
            ApuracaoPIS.DefinirBDados(BDados)
            ' Any exception from the update is rethrown after Finally closes the connection.
            ApuracaoPIS._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter, inside one new transaction.
    ''' Either all deletions commit or none do.
    ''' </summary>
    Public Sub Excluir(ByRef ApuracaoPISBO As List(Of ApuracaoPISBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' As in Salvar, the connection was closed after the permission check so that it can be
            ' reopened inside the scope.
            Using Transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each object is rebound to this connection so its _excluir runs within the scope.
                For Each MyObj As ApuracaoPISBO In ApuracaoPISBO
                    MyObj.DefinirBDados(BDados)
                    MyObj._excluir()
                Next
                ' Skipped if any _excluir throws, so disposing the scope rolls back every deletion
                ' in the batch.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object delete, run in its own new transaction in the same way as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ApuracaoPISBO As ApuracaoPISBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' RequiresNew keeps this deletion independent of any transaction already active in the
            ' caller.
            Using Transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ApuracaoPISBO.DefinirBDados(BDados)
                ApuracaoPISBO._excluir()
                ' Commits only when _excluir returned without error.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Maps an operation name to a permission. It first loads the user through
    ''' Contexto._obterUsuario with BDados, which is why every public caller opens the connection
    ''' beforehand and why the Friend methods need it already open.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False

        ' This lookup runs on every call, so a failure to load the user surfaces as an exception
        ' from whichever operation was requested.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Names are matched exactly and are case-sensitive under the default Option Compare
        ' Binary.
        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Impremir"
                AcessoPermitido = True
            ' Any name outside the five listed, for example "Listar", throws instead of returning
            ' False. The message passed to the caller includes that name.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' For the five matched names this is always True.
        Return AcessoPermitido
    End Function

End Class
