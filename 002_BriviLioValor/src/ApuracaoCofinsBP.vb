' Reads, creates, saves and deletes monthly apportionment records keyed by a person code, a year
' and a month, using a data access object for reads and the records' own ApuracaoCofinsBO methods
' for writes. Each public method opens the BancoDeDados held by the instance, runs a permission
' check through _acessoPermitido, does its work, and closes the connection in Finally. The Friend
' methods _consultar and _obter do the same reads but leave the connection alone, so a caller that
' shares the same BancoDeDados can use them on a connection it has already opened. For writes, the
' connection object is handed to each record through DefinirBDados, and the record saves, inserts,
' alters or deletes itself. List saves and all deletes run inside a new TransactionScope, while
' Incluir and Alterar do not. The only state is the BancoDeDados and the user record set at
' construction.
Imports System.Data.Common
Imports System.Transactions
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum.ContextoVO
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' An instance keeps one BancoDeDados for its whole life, so all methods on the same instance open
''' and close that same object, and every BO built here points at it too.
''' </summary>
Public Class ApuracaoCofinsBP

#Region "Atributos"
    ''' <summary>
    ''' Set only by a constructor and read through the BDados property. It is passed to every BO
    ''' created or written here, so this class and those BOs share one connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
#End Region

#Region "Construtores"
    ''' <summary>
    ''' Always throws, so an instance can only be built from a module or from an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ApuracaoCofinsBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the given module, each with an empty second argument. A module not
    ''' listed in the Select Case leaves _BDados as Nothing, so such an instance cannot run any
    ''' method that opens the connection. Neither ByRef argument is reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Contas_Pagar_Receber
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contas_Pagar_Receber, "")
            Case Comum.Enumerador.ModuloSistema.PontoVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoVenda, "")
            Case Comum.Enumerador.ModuloSistema.Logistica
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Logistica, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscal, "")
            Case Comum.Enumerador.ModuloSistema.ControleTitulos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleTitulos, "")
            Case Comum.Enumerador.ModuloSistema.ControleProducao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleProducao, "")
            Case Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Comum.Enumerador.ModuloSistema.Tesouraria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Tesouraria, "")
            Case Comum.Enumerador.ModuloSistema.LoteNCM
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.LoteNCM, "")
            Case Comum.Enumerador.ModuloSistema.SuprimentoMedicamento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SuprimentoMedicamento, "")
            Case Comum.Enumerador.ModuloSistema.TabelaDominio
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TabelaDominio, "")
        End Select
        ' Stored as given, with the same reference the caller holds.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados that another component already owns. This is what lets that component
    ''' call _consultar and _obter while its own connection is open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Retorna o BancoDeDados para ser utilizado
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Retorna o Usuario
    ''' </summary>
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Método que consulta os registros de ApuracaoCofins do Banco de Dados. 
    ''' </summary>   
    ''' <returns>Lista com os Dados da ApuracaoCofins no Banco de Dados</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoAno As Int32 = 0, Optional ByVal NoMes As Int32 = 0) As List(Of ApuracaoCofinsBO)
        ' Filter arguments default to 0 and are passed unchanged to the DAL's _consultar. How a
        ' zero filter narrows the query is decided there.
        Dim DAL As IApuracaoCofinsDAL = FabricaDeDados.FabricarApuracaoCofinsDAL
        ' Starts as Nothing so the Finally block can tell whether a reader was ever returned.
        Dim dr As DbDataReader = Nothing
        ' Returned even when no row matches, so callers get an empty list rather than Nothing.
        Dim ApuracaoCofinsBO As New List(Of ApuracaoCofinsBO)

        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' reads the user through BDados.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader depends on the open connection, so every row is read inside this Try
            ' before Finally closes anything.
            dr = DAL._consultar(BDados, CdPessoaUsuaria, NoAno, NoMes)
            ' Builds one BO per row. Each BO gets the same BDados so it can later save itself
            ' through this connection object.
            While (dr.Read)
                Dim ApuracaoCofins As New ApuracaoCofinsBO(BDados)
                With ApuracaoCofins
                    ' Every column follows one rule. A DBNull becomes 0 for numbers, so a NULL and
                    ' a stored zero look the same in the BO. For example, a row whose Vl_ARecolher
                    ' is NULL yields VlARecolher = 0.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    ' This is the only flag column. A NULL here assigns Nothing, which gives the
                    ' property its type's default value.
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    ' Year and month come back as stored, with no range check on the month.
                    If dr("No_Ano") IsNot DBNull.Value Then
                        .NoAno = CInt(dr("No_Ano"))
                    Else
                        .NoAno = 0
                    End If
                    If dr("No_Mes") IsNot DBNull.Value Then
                        .NoMes = CInt(dr("No_Mes"))
                    Else
                        .NoMes = 0
                    End If
                    ' All Vl_ columns are read with CDec, so they keep their decimal places and
                    ' are not rounded to integers.
                    If dr("Vl_ARecolher") IsNot DBNull.Value Then
                        .VlARecolher = CDec(dr("Vl_ARecolher"))
                    Else
                        .VlARecolher = 0
                    End If
                    If dr("Vl_BCCreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then
                        .VlBCCreditoOperacoesPropriasComercializacao = CDec(dr("Vl_BCCreditoOperacoesPropriasComercializacao"))
                    Else
                        .VlBCCreditoOperacoesPropriasComercializacao = 0
                    End If
                    If dr("Vl_BCCreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then
                        .VlBCCreditoOperacoesPropriasDespesa = CDec(dr("Vl_BCCreditoOperacoesPropriasDespesa"))
                    Else
                        .VlBCCreditoOperacoesPropriasDespesa = 0
                    End If
                    If dr("Vl_BcDebitoOperacoesProprias") IsNot DBNull.Value Then
                        .VlBcDebitoOperacoesProprias = CDec(dr("Vl_BcDebitoOperacoesProprias"))
                    Else
                        .VlBcDebitoOperacoesProprias = 0
                    End If
                    If dr("Vl_CreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then
                        .VlCreditoOperacoesPropriasComercializacao = CDec(dr("Vl_CreditoOperacoesPropriasComercializacao"))
                    Else
                        .VlCreditoOperacoesPropriasComercializacao = 0
                    End If
                    If dr("Vl_CreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then
                        .VlCreditoOperacoesPropriasDespesa = CDec(dr("Vl_CreditoOperacoesPropriasDespesa"))
                    Else
                        .VlCreditoOperacoesPropriasDespesa = 0
                    End If
                    If dr("Vl_CreditoPeriodoAnterior") IsNot DBNull.Value Then
                        .VlCreditoPeriodoAnterior = CDec(dr("Vl_CreditoPeriodoAnterior"))
                    Else
                        .VlCreditoPeriodoAnterior = 0
                    End If
                    If dr("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then
                        .VlCreditoPeriodoFuturo = CDec(dr("Vl_CreditoPeriodoFuturo"))
                    Else
                        .VlCreditoPeriodoFuturo = 0
                    End If
                    If dr("Vl_CreditoUtilizadoDePeriodoAnterior") IsNot DBNull.Value Then
                        .VlCreditoUtilizadoDePeriodoAnterior = CDec(dr("Vl_CreditoUtilizadoDePeriodoAnterior"))
                    Else
                        .VlCreditoUtilizadoDePeriodoAnterior = 0
                    End If
                    If dr("Vl_CreditoUtilizadoDessePeriodo") IsNot DBNull.Value Then
                        .VlCreditoUtilizadoDessePeriodo = CDec(dr("Vl_CreditoUtilizadoDessePeriodo"))
                    Else
                        .VlCreditoUtilizadoDessePeriodo = 0
                    End If
                    If dr("Vl_DebitoOperacoesProprias") IsNot DBNull.Value Then
                        .VlDebitoOperacoesProprias = CDec(dr("Vl_DebitoOperacoesProprias"))
                    Else
                        .VlDebitoOperacoesProprias = 0
                    End If
                    If dr("Vl_OperacoesMonofasicas") IsNot DBNull.Value Then
                        .VlOperacoesMonofasicas = CDec(dr("Vl_OperacoesMonofasicas"))
                    Else
                        .VlOperacoesMonofasicas = 0
                    End If
                    If dr("Vl_OperacoesSemIncidencia") IsNot DBNull.Value Then
                        .VlOperacoesSemIncidencia = CDec(dr("Vl_OperacoesSemIncidencia"))
                    Else
                        .VlOperacoesSemIncidencia = 0
                    End If
                    ' No_CheckSum is read with CInt and copied as it is. Nothing in this class
                    ' computes or checks it.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Rows are added in the order the reader returns them. No sorting is done here.
                ApuracaoCofinsBO.Add(ApuracaoCofins)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader. Both steps run even when the permission
            ' check or a read threw, and the reader is closed only if DAL._consultar returned one.
            BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return ApuracaoCofinsBO
    End Function
    ''' <summary>
    ''' Método que obtém os registros de ApuracaoCofins do Banco de Dados. 
    ''' </summary>
    ''' <returns>Lista com os Dados da ApuracaoCofins no Banco de Dados</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef NoAno As Int32, ByRef NoMes As Int32) As ApuracaoCofinsBO
        ' The guard rejects only the case where all three keys are zero. With CdPessoaUsuaria = 0,
        ' NoAno = 0 and NoMes = 3 the lookup still runs. And, not AndAlso, evaluates all three
        ' comparisons, which has no side effect here.
        If (CdPessoaUsuaria = 0 And NoAno = 0 And NoMes = 0) Then
            Throw New Exception("Erro na consulta da ApuracaoCofins, não foi informado o código para pesquisa")
        End If
        ' This uses the same factory as Consultar, but the call goes to the DAL's _obter, which
        ' takes the three keys as a single lookup.
        Dim DAL As IApuracaoCofinsDAL = FabricaDeDados.FabricarApuracaoCofinsDAL
        Dim dr As DbDataReader
        Dim ApuracaoCofinsBO As ApuracaoCofinsBO = Nothing
        Try
            ' The connection is opened only after the key guard, so a rejected call never touches
            ' the database.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Only the first row is read. Any further rows the DAL returns are ignored.
            dr = DAL._obter(BDados, CdPessoaUsuaria, NoAno, NoMes)
            ' When no row matches, ApuracaoCofinsBO stays Nothing and Nothing is returned, so
            ' callers must check for it before use.
            If dr.Read Then
                ' The BO is bound to BDados, as in Consultar, so it can later be written back
                ' through this connection object.
                ApuracaoCofinsBO = (New ApuracaoCofinsBO(BDados))
                With ApuracaoCofinsBO
                    ' This is the same column mapping as Consultar. A column change here needs the
                    ' same change in the other three readers in this class.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("No_Ano") IsNot DBNull.Value Then
                        .NoAno = CInt(dr("No_Ano"))
                    Else
                        .NoAno = 0
                    End If
                    If dr("No_Mes") IsNot DBNull.Value Then
                        .NoMes = CInt(dr("No_Mes"))
                    Else
                        .NoMes = 0
                    End If
                    If dr("Vl_ARecolher") IsNot DBNull.Value Then
                        .VlARecolher = CDec(dr("Vl_ARecolher"))
                    Else
                        .VlARecolher = 0
                    End If
                    If dr("Vl_BCCreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then
                        .VlBCCreditoOperacoesPropriasComercializacao = CDec(dr("Vl_BCCreditoOperacoesPropriasComercializacao"))
                    Else
                        .VlBCCreditoOperacoesPropriasComercializacao = 0
                    End If
                    If dr("Vl_BCCreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then
                        .VlBCCreditoOperacoesPropriasDespesa = CDec(dr("Vl_BCCreditoOperacoesPropriasDespesa"))
                    Else
                        .VlBCCreditoOperacoesPropriasDespesa = 0
                    End If
                    If dr("Vl_BcDebitoOperacoesProprias") IsNot DBNull.Value Then
                        .VlBcDebitoOperacoesProprias = CDec(dr("Vl_BcDebitoOperacoesProprias"))
                    Else
                        .VlBcDebitoOperacoesProprias = 0
                    End If
                    If dr("Vl_CreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then
                        .VlCreditoOperacoesPropriasComercializacao = CDec(dr("Vl_CreditoOperacoesPropriasComercializacao"))
                    Else
                        .VlCreditoOperacoesPropriasComercializacao = 0
                    End If
                    If dr("Vl_CreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then
                        .VlCreditoOperacoesPropriasDespesa = CDec(dr("Vl_CreditoOperacoesPropriasDespesa"))
                    Else
                        .VlCreditoOperacoesPropriasDespesa = 0
                    End If
                    If dr("Vl_CreditoPeriodoAnterior") IsNot DBNull.Value Then
                        .VlCreditoPeriodoAnterior = CDec(dr("Vl_CreditoPeriodoAnterior"))
                    Else
                        .VlCreditoPeriodoAnterior = 0
                    End If
                    If dr("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then
                        .VlCreditoPeriodoFuturo = CDec(dr("Vl_CreditoPeriodoFuturo"))
                    Else
                        .VlCreditoPeriodoFuturo = 0
                    End If
                    If dr("Vl_CreditoUtilizadoDePeriodoAnterior") IsNot DBNull.Value Then
                        .VlCreditoUtilizadoDePeriodoAnterior = CDec(dr("Vl_CreditoUtilizadoDePeriodoAnterior"))
                    Else
                        .VlCreditoUtilizadoDePeriodoAnterior = 0
                    End If
                    If dr("Vl_CreditoUtilizadoDessePeriodo") IsNot DBNull.Value Then
                        .VlCreditoUtilizadoDessePeriodo = CDec(dr("Vl_CreditoUtilizadoDessePeriodo"))
                    Else
                        .VlCreditoUtilizadoDessePeriodo = 0
                    End If
                    If dr("Vl_DebitoOperacoesProprias") IsNot DBNull.Value Then
                        .VlDebitoOperacoesProprias = CDec(dr("Vl_DebitoOperacoesProprias"))
                    Else
                        .VlDebitoOperacoesProprias = 0
                    End If
                    If dr("Vl_OperacoesMonofasicas") IsNot DBNull.Value Then
                        .VlOperacoesMonofasicas = CDec(dr("Vl_OperacoesMonofasicas"))
                    Else
                        .VlOperacoesMonofasicas = 0
                    End If
                    If dr("Vl_OperacoesSemIncidencia") IsNot DBNull.Value Then
                        .VlOperacoesSemIncidencia = CDec(dr("Vl_OperacoesSemIncidencia"))
                    Else
                        .VlOperacoesSemIncidencia = 0
                    End If
                    ' The same null-to-zero rule applies, so a missing checksum reads as 0.
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the return value is set, whether a row was found or an exception is
            ' propagating.
            BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        ' Returns either a fully mapped BO or Nothing. It never returns a partially filled BO,
        ' because an exception in the mapping leaves this method through the Catch.
        Return ApuracaoCofinsBO
    End Function
    ''' <summary>
    ''' Same query and mapping as Consultar, but it neither opens nor closes BDados. The caller must
    ''' already have the connection open, and it is still open afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoAno As Int32 = 0, Optional ByVal NoMes As Int32 = 0) As List(Of ApuracaoCofinsBO)
        Dim DAL As IApuracaoCofinsDAL = FabricaDeDados.FabricarApuracaoCofinsDAL
        Dim dr As DbDataReader = Nothing
        Dim ApuracaoCofinsBO As New List(Of ApuracaoCofinsBO)

        Try
            ' The permission check still runs and reads the user through the caller's open
            ' connection.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Arguments go to the DAL exactly as in Consultar, so the two methods return the same
            ' rows for the same filters.
            dr = DAL._consultar(BDados, CdPessoaUsuaria, NoAno, NoMes)
            ' Each row becomes a BO bound to the caller's BDados, so objects returned here share
            ' the caller's connection object.
            While (dr.Read)
                Dim ApuracaoCofins As New ApuracaoCofinsBO(BDados)
                With ApuracaoCofins
                    ' Same null-to-zero mapping as Consultar.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("No_Ano") IsNot DBNull.Value Then
                        .NoAno = CInt(dr("No_Ano"))
                    Else
                        .NoAno = 0
                    End If
                    If dr("No_Mes") IsNot DBNull.Value Then
                        .NoMes = CInt(dr("No_Mes"))
                    Else
                        .NoMes = 0
                    End If
                    If dr("Vl_ARecolher") IsNot DBNull.Value Then
                        .VlARecolher = CDec(dr("Vl_ARecolher"))
                    Else
                        .VlARecolher = 0
                    End If
                    If dr("Vl_BCCreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then
                        .VlBCCreditoOperacoesPropriasComercializacao = CDec(dr("Vl_BCCreditoOperacoesPropriasComercializacao"))
                    Else
                        .VlBCCreditoOperacoesPropriasComercializacao = 0
                    End If
                    If dr("Vl_BCCreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then
                        .VlBCCreditoOperacoesPropriasDespesa = CDec(dr("Vl_BCCreditoOperacoesPropriasDespesa"))
                    Else
                        .VlBCCreditoOperacoesPropriasDespesa = 0
                    End If
                    If dr("Vl_BcDebitoOperacoesProprias") IsNot DBNull.Value Then
                        .VlBcDebitoOperacoesProprias = CDec(dr("Vl_BcDebitoOperacoesProprias"))
                    Else
                        .VlBcDebitoOperacoesProprias = 0
                    End If
                    If dr("Vl_CreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then
                        .VlCreditoOperacoesPropriasComercializacao = CDec(dr("Vl_CreditoOperacoesPropriasComercializacao"))
                    Else
                        .VlCreditoOperacoesPropriasComercializacao = 0
                    End If
                    If dr("Vl_CreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then
                        .VlCreditoOperacoesPropriasDespesa = CDec(dr("Vl_CreditoOperacoesPropriasDespesa"))
                    Else
                        .VlCreditoOperacoesPropriasDespesa = 0
                    End If
                    If dr("Vl_CreditoPeriodoAnterior") IsNot DBNull.Value Then
                        .VlCreditoPeriodoAnterior = CDec(dr("Vl_CreditoPeriodoAnterior"))
                    Else
                        .VlCreditoPeriodoAnterior = 0
                    End If
                    If dr("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then
                        .VlCreditoPeriodoFuturo = CDec(dr("Vl_CreditoPeriodoFuturo"))
                    Else
                        .VlCreditoPeriodoFuturo = 0
                    End If
                    If dr("Vl_CreditoUtilizadoDePeriodoAnterior") IsNot DBNull.Value Then
                        .VlCreditoUtilizadoDePeriodoAnterior = CDec(dr("Vl_CreditoUtilizadoDePeriodoAnterior"))
                    Else
                        .VlCreditoUtilizadoDePeriodoAnterior = 0
                    End If
                    If dr("Vl_CreditoUtilizadoDessePeriodo") IsNot DBNull.Value Then
                        .VlCreditoUtilizadoDessePeriodo = CDec(dr("Vl_CreditoUtilizadoDessePeriodo"))
                    Else
                        .VlCreditoUtilizadoDessePeriodo = 0
                    End If
                    If dr("Vl_DebitoOperacoesProprias") IsNot DBNull.Value Then
                        .VlDebitoOperacoesProprias = CDec(dr("Vl_DebitoOperacoesProprias"))
                    Else
                        .VlDebitoOperacoesProprias = 0
                    End If
                    If dr("Vl_OperacoesMonofasicas") IsNot DBNull.Value Then
                        .VlOperacoesMonofasicas = CDec(dr("Vl_OperacoesMonofasicas"))
                    Else
                        .VlOperacoesMonofasicas = 0
                    End If
                    If dr("Vl_OperacoesSemIncidencia") IsNot DBNull.Value Then
                        .VlOperacoesSemIncidencia = CDec(dr("Vl_OperacoesSemIncidencia"))
                    Else
                        .VlOperacoesSemIncidencia = 0
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Rows keep reader order, as in Consultar.
                ApuracaoCofinsBO.Add(ApuracaoCofins)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection belongs to the caller.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        ' Returns an empty list when nothing matches.
        Return ApuracaoCofinsBO
    End Function
    ''' <summary>
    ''' Same contract as Obter, with the same all-zero key guard, but without opening or closing the
    ''' connection. It returns Nothing when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef NoAno As Int32, ByRef NoMes As Int32) As ApuracaoCofinsBO
        If (CdPessoaUsuaria = 0 And NoAno = 0 And NoMes = 0) Then
            Throw New Exception("Erro na consulta da ApuracaoCofins, não foi informado o código para pesquisa")
        End If
        Dim DAL As IApuracaoCofinsDAL = FabricaDeDados.FabricarApuracaoCofinsDAL
        Dim dr As DbDataReader
        Dim ApuracaoCofinsBO As ApuracaoCofinsBO = Nothing
        Try           
            ' Runs on the connection the caller opened.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = DAL._obter(BDados, CdPessoaUsuaria, NoAno, NoMes)
            ' Only the first row is used. A missing row leaves the result Nothing.
            If dr.Read Then
                ApuracaoCofinsBO = (New ApuracaoCofinsBO(BDados))
                With ApuracaoCofinsBO
                    ' Same mapping as Obter.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("No_Ano") IsNot DBNull.Value Then
                        .NoAno = CInt(dr("No_Ano"))
                    Else
                        .NoAno = 0
                    End If
                    If dr("No_Mes") IsNot DBNull.Value Then
                        .NoMes = CInt(dr("No_Mes"))
                    Else
                        .NoMes = 0
                    End If
                    If dr("Vl_ARecolher") IsNot DBNull.Value Then
                        .VlARecolher = CDec(dr("Vl_ARecolher"))
                    Else
                        .VlARecolher = 0
                    End If
                    If dr("Vl_BCCreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then
                        .VlBCCreditoOperacoesPropriasComercializacao = CDec(dr("Vl_BCCreditoOperacoesPropriasComercializacao"))
                    Else
                        .VlBCCreditoOperacoesPropriasComercializacao = 0
                    End If
                    If dr("Vl_BCCreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then
                        .VlBCCreditoOperacoesPropriasDespesa = CDec(dr("Vl_BCCreditoOperacoesPropriasDespesa"))
                    Else
                        .VlBCCreditoOperacoesPropriasDespesa = 0
                    End If
                    If dr("Vl_BcDebitoOperacoesProprias") IsNot DBNull.Value Then
                        .VlBcDebitoOperacoesProprias = CDec(dr("Vl_BcDebitoOperacoesProprias"))
                    Else
                        .VlBcDebitoOperacoesProprias = 0
                    End If
                    If dr("Vl_CreditoOperacoesPropriasComercializacao") IsNot DBNull.Value Then
                        .VlCreditoOperacoesPropriasComercializacao = CDec(dr("Vl_CreditoOperacoesPropriasComercializacao"))
                    Else
                        .VlCreditoOperacoesPropriasComercializacao = 0
                    End If
                    If dr("Vl_CreditoOperacoesPropriasDespesa") IsNot DBNull.Value Then
                        .VlCreditoOperacoesPropriasDespesa = CDec(dr("Vl_CreditoOperacoesPropriasDespesa"))
                    Else
                        .VlCreditoOperacoesPropriasDespesa = 0
                    End If
                    If dr("Vl_CreditoPeriodoAnterior") IsNot DBNull.Value Then
                        .VlCreditoPeriodoAnterior = CDec(dr("Vl_CreditoPeriodoAnterior"))
                    Else
                        .VlCreditoPeriodoAnterior = 0
                    End If
                    If dr("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then
                        .VlCreditoPeriodoFuturo = CDec(dr("Vl_CreditoPeriodoFuturo"))
                    Else
                        .VlCreditoPeriodoFuturo = 0
                    End If
                    If dr("Vl_CreditoUtilizadoDePeriodoAnterior") IsNot DBNull.Value Then
                        .VlCreditoUtilizadoDePeriodoAnterior = CDec(dr("Vl_CreditoUtilizadoDePeriodoAnterior"))
                    Else
                        .VlCreditoUtilizadoDePeriodoAnterior = 0
                    End If
                    If dr("Vl_CreditoUtilizadoDessePeriodo") IsNot DBNull.Value Then
                        .VlCreditoUtilizadoDessePeriodo = CDec(dr("Vl_CreditoUtilizadoDessePeriodo"))
                    Else
                        .VlCreditoUtilizadoDessePeriodo = 0
                    End If
                    If dr("Vl_DebitoOperacoesProprias") IsNot DBNull.Value Then
                        .VlDebitoOperacoesProprias = CDec(dr("Vl_DebitoOperacoesProprias"))
                    Else
                        .VlDebitoOperacoesProprias = 0
                    End If
                    If dr("Vl_OperacoesMonofasicas") IsNot DBNull.Value Then
                        .VlOperacoesMonofasicas = CDec(dr("Vl_OperacoesMonofasicas"))
                    Else
                        .VlOperacoesMonofasicas = 0
                    End If
                    If dr("Vl_OperacoesSemIncidencia") IsNot DBNull.Value Then
                        .VlOperacoesSemIncidencia = CDec(dr("Vl_OperacoesSemIncidencia"))
                    Else
                        .VlOperacoesSemIncidencia = 0
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader. The caller's connection stays open.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return ApuracaoCofinsBO
    End Function
    ''' <summary>
    ''' Saves only the BOs whose FoiAtualizado flag is set, all inside one new transaction. If any
    ''' _salvar throws, Complete is never reached, and disposing the scope rolls back every save
    ''' already done in the loop. An empty list, or one with no updated items, commits an empty
    ''' transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ApuracaoCofinsBO As List(Of ApuracaoCofinsBO))
        Try
            ' This connection is used only for the permission check.
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed after the check so that it is reopened inside the TransactionScope below. A
            ' connection opened within the scope enlists in its transaction, and one opened before
            ' it would not.
            BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even when the caller is already inside one,
            ' so these saves commit or roll back independently of the caller's transaction.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Opening inside the Using block is what ties this connection to the new
                ' transaction.
                BDados.AbrirConexao()
                For Each _ApuracaoCofinsBO As ApuracaoCofinsBO In ApuracaoCofinsBO
                    ' Items not flagged as updated are skipped and never get DefinirBDados called
                    ' on them.
                    If _ApuracaoCofinsBO.FoiAtualizado Then
                        ' Hands the BO this class's connection object, even if it was loaded
                        ' through another one, so its save runs on the transaction-bound
                        ' connection.
                        _ApuracaoCofinsBO.DefinirBDados(BDados)
                        _ApuracaoCofinsBO._salvar()
                    End If
                Next
                ' Marks the transaction to commit when the Using block disposes the scope. Leaving
                ' the block without reaching this line rolls everything back.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether the transaction committed, rolled back or was never started because the
            ' check threw.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Saves the BO regardless of FoiAtualizado, unlike the list overload, using the same order:
    ''' check, close, then reopen inside a new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ApuracaoCofinsBO As ApuracaoCofinsBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed so that the reopen below happens inside the scope and enlists in it.
            BDados.FecharConexao()

            ' A failing _salvar skips Complete, so the single save is rolled back when the scope
            ' is disposed.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Rebinds the BO to this class's BancoDeDados before it writes.
                ApuracaoCofinsBO.DefinirBDados(BDados)
                ApuracaoCofinsBO._salvar()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Retorna um novo objeto ApuracaoCofins vazio
    ''' </summary>
    ''' <returns>Objeto ApuracaoCofinsBO</returns>
    Public Function Novo() As ApuracaoCofinsBO
        ' The connection is opened only for the permission check. No row is written.
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The new BO is bound to BDados. Finally still runs FecharConexao after this Return
            ' expression is evaluated, so the BO is handed back after the connection is closed.
            Return New ApuracaoCofinsBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Método que inclue um registro no Banco de Dados
    ''' </summary>
    Public Function Incluir(ByRef ApuracaoCofins As ApuracaoCofinsBO) As Int32
        ' There is no TransactionScope here. _incluir runs on the connection opened below, and the
        ' Int32 it returns is passed straight back to the caller.
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Binding must come before _incluir so the insert goes through this instance's
            ' connection.
            ApuracaoCofins.DefinirBDados(BDados)
            Return ApuracaoCofins._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the insert returns or throws.
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Método que altera um registro no Banco de Dados
    ''' </summary>
    Public Sub Alterar(ByRef ApuracaoCofins As ApuracaoCofinsBO)
        ' Like Incluir, this runs without a TransactionScope. The change goes through the
        ' connection opened here, which is closed in Finally.
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Rebinds the BO so _alterar uses this class's connection.
            ApuracaoCofins.DefinirBDados(BDados)
            ApuracaoCofins._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Fornece a Exclusão de objetos ApuracaoCofinsBO do Banco de Dados.
    ''' </summary>
    ''' <param name="ApuracaoCofinsBO">Lista de objetos do tipo ApuracaoCofinsBO para serem excluidas no Banco de Dados.</param>   
    Public Sub Excluir(ByRef ApuracaoCofinsBO As List(Of ApuracaoCofinsBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes every BO in the list, with no FoiAtualizado filter, in one new transaction. A
        ' failure on any item rolls back the deletes already done, and an empty list commits an
        ' empty transaction.
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed after the check so the reopen below enlists in the new transaction.
            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _ApuracaoCofinsBO As ApuracaoCofinsBO In ApuracaoCofinsBO
                    ' Each BO is rebound before deletion, so all deletes share the one
                    ' transaction-bound connection.
                    _ApuracaoCofinsBO.DefinirBDados(BDados)
                    _ApuracaoCofinsBO._excluir()
                Next
                ' Reached only when every _excluir succeeded, so the whole list is deleted or none
                ' of it is.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after commit, after rollback, or after a failed permission check.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete, using the same open, check, close and reopen order as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ApuracaoCofinsBO As ApuracaoCofinsBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Rebinds the BO so its delete runs on the connection opened inside the scope.
                ApuracaoCofinsBO.DefinirBDados(BDados)
                ApuracaoCofinsBO._excluir()
                ' Without this line, disposing the scope would undo the delete.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whatever the outcome.
            BDados.FecharConexao()
        End Try
    End Sub

#Region "Métodos auxiliares internos - privates"

    ''' <summary>
    ''' Método auxiliar para permissões de acesso ao banco de dados
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Requires BDados to be usable, because Contexto._obterUsuario is called with it before
        ' any case is chosen, so a failure there surfaces from every public method. The five names
        ' listed return True. Any other text throws instead of returning False, so each caller's
        ' own no-permission throw is reached only if one of these cases is changed to return
        ' False.
        _acessoPermitido = False
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' The match is on exact text, so callers must pass a name spelled exactly as one of these
        ' cases, such as "Consultar".
        Select Case dsMetodo
            Case "Consultar" : Return True
            Case "Incluir" : Return True
            Case "Alterar" : Return True
            Case "Excluir" : Return True
            Case "Impremir" : Return True
            Case Else
                ' The message joins dsMetodo with the support hint before formatting, so the
                ' unknown name appears in the error text.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function

#End Region
#Region "Eventos"

    ''' <summary>
    ''' Handlers receive a single String argument for each notification.
    ''' </summary>
    Public Delegate Sub AndamentoApuracaoCofinsEventHandler(ByVal DsAndamento As String)
    ''' <summary>
    ''' Subscribers attach handlers of the delegate type declared above.
    ''' </summary>
    Public Event AndamentoApuracaoCofins As AndamentoApuracaoCofinsEventHandler

#End Region

End Class
