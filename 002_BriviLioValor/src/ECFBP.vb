' Loads, saves and deletes ECF records held as ECFBO objects, sitting between callers and the
' IECFDAL data layer that FabricaDeDados supplies. Every method works through one BancoDeDados
' held by the instance and a permission gate, _acessoPermitido, which each method consults before
' any read or write. Reads turn each DbDataReader row into an ECFBO column by column, replacing
' DBNull with a zero, empty, False or default-date value. Writes bind the shared BancoDeDados into
' each ECFBO and let that object run its own _salvar, _incluir, _alterar or _excluir. The public
' methods open and close the connection themselves, while the Friend _consultar and _obter leave
' it as the caller had it; saves and deletes run inside a new TransactionScope.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions

''' <summary>
''' Holds one BancoDeDados and one UsuarioVO for its whole life; only the constructors assign them,
''' so every call on an instance uses the same database handle and the same user.
''' </summary>
Public Class ECFBP
    ''' <summary>
    ''' This same instance is handed to every ECFBO the class creates, reads or saves, so those
    ''' objects and this class share one connection handle.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User whose rights _acessoPermitido loads through Contexto._obterUsuario on every permission
    ''' check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Private _idConexaoCarregada As Integer

    Public Event AndamentoECF(ByVal DsAndamento As String)

#Region "Construtores"
    ''' <summary>
    ''' Parameterless construction always fails with ContrutorBPSemModuloException, so an instance
    ''' can only be built through an overload that supplies the database and the user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ECFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module, passing an empty string as the second
    ''' argument in every branch. Neither ByRef parameter is assigned here, so the caller's
    ''' variables keep their values.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Callers must pass one of the eleven modules listed below; for any other value no branch
        ' runs and _BDados stays Nothing.
        Select Case NoModuloSistema
            Case ModuloSistema.SACCRED
                _BDados = New BancoDeDados(ModuloSistema.SACCRED, "")
            Case ModuloSistema.SACCRED_FTI
                _BDados = New BancoDeDados(ModuloSistema.SACCRED_FTI, "")
            Case ModuloSistema.SACBJ
                _BDados = New BancoDeDados(ModuloSistema.SACBJ, "")
            Case ModuloSistema.TEF_MED
                _BDados = New BancoDeDados(ModuloSistema.TEF_MED, "")
            Case ModuloSistema.TEF_DIAL
                _BDados = New BancoDeDados(ModuloSistema.TEF_DIAL, "")
            Case ModuloSistema.SISLANCE
                _BDados = New BancoDeDados(ModuloSistema.SISLANCE, "")
            Case ModuloSistema.BESC
                _BDados = New BancoDeDados(ModuloSistema.BESC, "")
            Case ModuloSistema.TRANSPODATA
                _BDados = New BancoDeDados(ModuloSistema.TRANSPODATA, "")
            Case ModuloSistema.PDV
                _BDados = New BancoDeDados(ModuloSistema.PDV, "")
            Case ModuloSistema.SGR
                _BDados = New BancoDeDados(ModuloSistema.SGR, "")
            Case ModuloSistema.TELEATENDIMENTO
                _BDados = New BancoDeDados(ModuloSistema.TELEATENDIMENTO, "")
        End Select
        ' The user is stored whichever branch ran, including when no branch matched.
        Me._usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Friend overload that reuses a BancoDeDados the caller already owns, so calls made through
    ''' this instance run on that same handle instead of a new one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        ' The reference is kept as is; opening or closing it here also opens or closes it for the
        ' object that passed it in.
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Atributos Expostos"
    ''' <summary>
    ''' Returns the shared handle rather than a copy; opening or closing it through this property
    ''' changes the state that this instance's later calls and every bound ECFBO will see.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read-only access to the user given at construction; _acessoPermitido passes it to
    ''' Contexto._obterUsuario.
    ''' </summary>
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Métodos Expostos"


#Region "Consultas"

    ''' <summary>
    ''' Returns one ECFBO per row that IECFDAL._consultar yields for the three filters, in reader
    ''' order. How a zero code, a zero printer number or an empty series is treated is decided
    ''' inside the DAL, not here. A query with no rows gives an empty list, never Nothing. The
    ''' connection is opened before the permission check, and _acessoPermitido itself queries
    ''' Contexto with BDados.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoImpressora As Byte = 0, Optional ByVal NoSerie As String = "") As List(Of ECFBO)
        ' The DAL is taken from the factory on each call rather than kept in a field.
        Dim ECFDAL As IECFDAL = FabricaDeDados.FabricarECFDAL
        ' Starts as Nothing so the Finally block can tell whether the reader was ever obtained
        ' before a failure.
        Dim oReader As Common.DbDataReader = Nothing
        Dim lista As New List(Of ECFBO)

        ' AbrirConexao sits inside the Try, so if it or any later step fails, Finally still calls
        ' FecharConexao.
        Try
            BDados.AbrirConexao()
            '// Verifica se o usuario tem acesso ao metodo solicitado.
            If _acessoPermitido("Consultar") = False Then
                ' With the current _acessoPermitido, every name used in this file returns True, so
                ' this throw is reached only if that mapping changes; an unrecognised name throws
                ' inside _acessoPermitido instead.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Arguments go through unchanged, including the optional defaults 0, 0 and the empty
            ' string.
            oReader = ECFDAL._consultar(BDados, CdPessoaUsuaria, NoImpressora, NoSerie)

            ' Each Read moves to the next row and returns False once the rows run out, so an empty
            ' result skips the loop and goes straight to Finally with an empty list.
            Do While oReader.Read

                ' Each row gets its own ECFBO bound to this instance's BancoDeDados, so a later
                ' save or delete on it uses the same handle.
                Dim oECFBO As New ECFBO(BDados)
                With oECFBO

                    ' Each column is tested against DBNull before conversion, because CDec, CInt,
                    ' CStr, CBool and CByte do not accept DBNull; a null Al_T01 becomes
                    ' Decimal.Zero instead of raising an error. Columns are looked up by name, so
                    ' a column missing from the DAL's result makes the reader's indexer throw and
                    ' aborts the whole query.
                    If Not oReader("Al_T01") Is DBNull.Value Then .AlT01 = CDec(oReader("Al_T01")) Else .AlT01 = Decimal.Zero
                    If Not oReader("Al_T02") Is DBNull.Value Then .AlT02 = CDec(oReader("Al_T02")) Else .AlT02 = Decimal.Zero
                    If Not oReader("Al_T03") Is DBNull.Value Then .AlT03 = CDec(oReader("Al_T03")) Else .AlT03 = Decimal.Zero
                    If Not oReader("Al_T04") Is DBNull.Value Then .AlT04 = CDec(oReader("Al_T04")) Else .AlT04 = Decimal.Zero
                    If Not oReader("Al_T05") Is DBNull.Value Then .AlT05 = CDec(oReader("Al_T05")) Else .AlT05 = Decimal.Zero
                    If Not oReader("Al_T06") Is DBNull.Value Then .AlT06 = CDec(oReader("Al_T06")) Else .AlT06 = Decimal.Zero
                    If Not oReader("Al_T07") Is DBNull.Value Then .AlT07 = CDec(oReader("Al_T07")) Else .AlT07 = Decimal.Zero
                    If Not oReader("Al_T08") Is DBNull.Value Then .AlT08 = CDec(oReader("Al_T08")) Else .AlT08 = Decimal.Zero
                    If Not oReader("Al_T09") Is DBNull.Value Then .AlT09 = CDec(oReader("Al_T09")) Else .AlT09 = Decimal.Zero
                    If Not oReader("Al_T10") Is DBNull.Value Then .AlT10 = CDec(oReader("Al_T10")) Else .AlT10 = Decimal.Zero
                    If Not oReader("Al_T11") Is DBNull.Value Then .AlT11 = CDec(oReader("Al_T11")) Else .AlT11 = Decimal.Zero
                    If Not oReader("Al_T12") Is DBNull.Value Then .AlT12 = CDec(oReader("Al_T12")) Else .AlT12 = Decimal.Zero
                    If Not oReader("Al_T13") Is DBNull.Value Then .AlT13 = CDec(oReader("Al_T13")) Else .AlT13 = Decimal.Zero
                    If Not oReader("Al_T14") Is DBNull.Value Then .AlT14 = CDec(oReader("Al_T14")) Else .AlT14 = Decimal.Zero
                    If Not oReader("Al_T15") Is DBNull.Value Then .AlT15 = CDec(oReader("Al_T15")) Else .AlT15 = Decimal.Zero
                    If Not oReader("Al_T16") Is DBNull.Value Then .AlT16 = CDec(oReader("Al_T16")) Else .AlT16 = Decimal.Zero
                    If Not oReader("Al_T17") Is DBNull.Value Then .AlT17 = CDec(oReader("Al_T17")) Else .AlT17 = Decimal.Zero
                    If Not oReader("Al_T18") Is DBNull.Value Then .AlT18 = CDec(oReader("Al_T18")) Else .AlT18 = Decimal.Zero
                    If Not oReader("Al_T19") Is DBNull.Value Then .AlT19 = CDec(oReader("Al_T19")) Else .AlT19 = Decimal.Zero
                    If Not oReader("Al_T20") Is DBNull.Value Then .AlT20 = CDec(oReader("Al_T20")) Else .AlT20 = Decimal.Zero
                    ' Integer columns fall back to 0, so a stored 0 and a null look the same in
                    ' the resulting ECFBO.
                    If Not oReader("Cd_ModeloECF") Is DBNull.Value Then .CdModeloECF = CInt(oReader("Cd_ModeloECF")) Else .CdModeloECF = 0
                    If Not oReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(oReader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    ' Text columns fall back to String.Empty and are copied exactly as stored,
                    ' with no decryption here, even for the columns whose names say they are
                    ' encrypted.
                    If Not oReader("Ds_DataSWBasicoCriptografado") Is DBNull.Value Then .DsDataSWBasicoCriptografado = CStr(oReader("Ds_DataSWBasicoCriptografado")) Else .DsDataSWBasicoCriptografado = String.Empty
                    If Not oReader("Ds_DataUsuarioCriptografado") Is DBNull.Value Then .DsDataUsuarioCriptografado = CStr(oReader("Ds_DataUsuarioCriptografado")) Else .DsDataUsuarioCriptografado = String.Empty
                    If Not oReader("Ds_FormaRecebimentoNotaCooperado") Is DBNull.Value Then .DsFormaRecebimentoNotaCooperado = CStr(oReader("Ds_FormaRecebimentoNotaCooperado")) Else .DsFormaRecebimentoNotaCooperado = String.Empty
                    If Not oReader("Ds_FormaRecebimentoVendaACredito") Is DBNull.Value Then .DsFormaRecebimentoVendaACredito = CStr(oReader("Ds_FormaRecebimentoVendaACredito")) Else .DsFormaRecebimentoVendaACredito = String.Empty
                    If Not oReader("Ds_GTotalCriptografado") Is DBNull.Value Then .DsGTotalCriptografado = CStr(oReader("Ds_GTotalCriptografado")) Else .DsGTotalCriptografado = String.Empty
                    If Not oReader("Ds_MarcaECF") Is DBNull.Value Then .DsMarcaECF = CStr(oReader("Ds_MarcaECF")) Else .DsMarcaECF = String.Empty
                    If Not oReader("Ds_MFAdicionalCriptografado") Is DBNull.Value Then .DsMFAdicionalCriptografado = CStr(oReader("Ds_MFAdicionalCriptografado")) Else .DsMFAdicionalCriptografado = String.Empty
                    If Not oReader("Ds_ModeloECF") Is DBNull.Value Then .DsModeloECF = CStr(oReader("Ds_ModeloECF")) Else .DsModeloECF = String.Empty
                    If Not oReader("Ds_TipoECF") Is DBNull.Value Then .DsTipoECF = CStr(oReader("Ds_TipoECF")) Else .DsTipoECF = String.Empty
                    If Not oReader("Ds_VersaoSoftwareBasicoCriptografado") Is DBNull.Value Then .DsVersaoSoftwareBasicoCriptografado = CStr(oReader("Ds_VersaoSoftwareBasicoCriptografado")) Else .DsVersaoSoftwareBasicoCriptografado = String.Empty
                    ' Assigning Nothing to a Date gives Date.MinValue, which is what callers see
                    ' when Dt_UltimoDiaAberto is null.
                    If Not oReader("Dt_UltimoDiaAberto") Is DBNull.Value Then .DtUltimoDiaAberto = CDate(oReader("Dt_UltimoDiaAberto")) Else .DtUltimoDiaAberto = Nothing
                    ' CBool turns any nonzero number into True and zero into False; a null flag
                    ' becomes False, the same as a stored false.
                    If Not oReader("Ic_EmitirComprovanteVinculadoVendasACredito") Is DBNull.Value Then .IcEmitirComprovanteVinculadoVendasACredito = CBool(oReader("Ic_EmitirComprovanteVinculadoVendasACredito")) Else .IcEmitirComprovanteVinculadoVendasACredito = False
                    If Not oReader("Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito") Is DBNull.Value Then .IcEmitirTerceiraViaComprovanteVinculadoVendasACredito = CBool(oReader("Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito")) Else .IcEmitirTerceiraViaComprovanteVinculadoVendasACredito = False
                    If Not oReader("Ic_ImprimirNomeClienteFinalCFACredito") Is DBNull.Value Then .IcImprimirNomeClienteFinalCFACredito = CBool(oReader("Ic_ImprimirNomeClienteFinalCFACredito")) Else .IcImprimirNomeClienteFinalCFACredito = False
                    If Not oReader("Ic_ImprimirNomeCnpjEnderecoFinalCupom") Is DBNull.Value Then .IcImprimirNomeCnpjEnderecoFinalCupom = CBool(oReader("Ic_ImprimirNomeCnpjEnderecoFinalCupom")) Else .IcImprimirNomeCnpjEnderecoFinalCupom = False
                    If Not oReader("Ic_MonitorarReducaoZPendente") Is DBNull.Value Then .IcMonitorarReducaoZPendente = CBool(oReader("Ic_MonitorarReducaoZPendente")) Else .IcMonitorarReducaoZPendente = False
                    If Not oReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(oReader("Ic_Sincronizado")) Else .IcSincronizado = False
                    ' NoChecksumPAF and NoCheckSum at the end of the block are separate columns,
                    ' each read on its own with its own null default.
                    If Not oReader("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = CInt(oReader("No_ChecksumPAF")) Else .NoChecksumPAF = 0
                    ' CByte throws OverflowException for a value below 0 or above 255, and that
                    ' aborts the whole query rather than skipping the row.
                    If Not oReader("No_Impressora") Is DBNull.Value Then .NoImpressora = CByte(oReader("No_Impressora")) Else .NoImpressora = 0
                    If Not oReader("No_Serie") Is DBNull.Value Then .NoSerie = CStr(oReader("No_Serie")) Else .NoSerie = String.Empty
                    If Not oReader("No_TipoCalculoTotalItem") Is DBNull.Value Then .NoTipoCalculoTotalItem = CInt(oReader("No_TipoCalculoTotalItem")) Else .NoTipoCalculoTotalItem = 0
                    If Not oReader("No_TipoMonitoramentoPoucoPapel") Is DBNull.Value Then .NoTipoMonitoramentoPoucoPapel = CInt(oReader("No_TipoMonitoramentoPoucoPapel")) Else .NoTipoMonitoramentoPoucoPapel = 0
                    ' The twenty Tp_ columns follow the same rule as the Al_ columns; a row with
                    ' Tp_T03 = 2 and Al_T03 null yields TpT03 = 2 and AlT03 = 0.
                    If Not oReader("Tp_T01") Is DBNull.Value Then .TpT01 = CByte(oReader("Tp_T01")) Else .TpT01 = 0
                    If Not oReader("Tp_T02") Is DBNull.Value Then .TpT02 = CByte(oReader("Tp_T02")) Else .TpT02 = 0
                    If Not oReader("Tp_T03") Is DBNull.Value Then .TpT03 = CByte(oReader("Tp_T03")) Else .TpT03 = 0
                    If Not oReader("Tp_T04") Is DBNull.Value Then .TpT04 = CByte(oReader("Tp_T04")) Else .TpT04 = 0
                    If Not oReader("Tp_T05") Is DBNull.Value Then .TpT05 = CByte(oReader("Tp_T05")) Else .TpT05 = 0
                    If Not oReader("Tp_T06") Is DBNull.Value Then .TpT06 = CByte(oReader("Tp_T06")) Else .TpT06 = 0
                    If Not oReader("Tp_T07") Is DBNull.Value Then .TpT07 = CByte(oReader("Tp_T07")) Else .TpT07 = 0
                    If Not oReader("Tp_T08") Is DBNull.Value Then .TpT08 = CByte(oReader("Tp_T08")) Else .TpT08 = 0
                    If Not oReader("Tp_T09") Is DBNull.Value Then .TpT09 = CByte(oReader("Tp_T09")) Else .TpT09 = 0
                    If Not oReader("Tp_T10") Is DBNull.Value Then .TpT10 = CByte(oReader("Tp_T10")) Else .TpT10 = 0
                    If Not oReader("Tp_T11") Is DBNull.Value Then .TpT11 = CByte(oReader("Tp_T11")) Else .TpT11 = 0
                    If Not oReader("Tp_T12") Is DBNull.Value Then .TpT12 = CByte(oReader("Tp_T12")) Else .TpT12 = 0
                    If Not oReader("Tp_T13") Is DBNull.Value Then .TpT13 = CByte(oReader("Tp_T13")) Else .TpT13 = 0
                    If Not oReader("Tp_T14") Is DBNull.Value Then .TpT14 = CByte(oReader("Tp_T14")) Else .TpT14 = 0
                    If Not oReader("Tp_T15") Is DBNull.Value Then .TpT15 = CByte(oReader("Tp_T15")) Else .TpT15 = 0
                    If Not oReader("Tp_T16") Is DBNull.Value Then .TpT16 = CByte(oReader("Tp_T16")) Else .TpT16 = 0
                    If Not oReader("Tp_T17") Is DBNull.Value Then .TpT17 = CByte(oReader("Tp_T17")) Else .TpT17 = 0
                    If Not oReader("Tp_T18") Is DBNull.Value Then .TpT18 = CByte(oReader("Tp_T18")) Else .TpT18 = 0
                    If Not oReader("Tp_T19") Is DBNull.Value Then .TpT19 = CByte(oReader("Tp_T19")) Else .TpT19 = 0
                    If Not oReader("Tp_T20") Is DBNull.Value Then .TpT20 = CByte(oReader("Tp_T20")) Else .TpT20 = 0
                    ' The same column-to-property mapping appears in Consultar, Obter, _consultar
                    ' and _obter; a column added or renamed must be changed in all four blocks for
                    ' them to stay consistent.
                    If Not oReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(oReader("No_CheckSum")) Else .NoCheckSum = 0
                End With
                ' Rows are appended in the order the reader returns them, with no sorting and no
                ' removal of duplicates.
                lista.Add(oECFBO)

            Loop

        Catch ex As Exception
            ' Any failure is passed on to the caller, including the permission exception and
            ' conversion errors, and Finally runs before the exception leaves the method.
            Throw ex
        Finally
            ' The connection is closed on every path, so a caller that opened BDados itself will
            ' find it closed after this call.
            _BDados.FecharConexao()
            If oReader IsNot Nothing Then oReader.Close()
        End Try

        ' Reached only when no exception occurred; the list can be empty.
        Return lista

    End Function


    ''' <summary>
    ''' Looks up a single ECF by user code and printer number and returns Nothing when the DAL
    ''' yields no row. Only the first row is read, and any further rows are ignored. Neither ByRef
    ''' argument is assigned, so the caller's variables keep their values.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoImpressora As Byte) As ECFBO
        ' Two zero keys are rejected before any connection is opened: (0, 0) throws a plain
        ' Exception, while (0, 3) or (15, 0) go on to the query. And evaluates both sides, which
        ' costs nothing here since both are simple comparisons.
        If CdPessoaUsuaria = 0 And NoImpressora = 0 Then
            Throw New Exception("Erro na consulta da ECF, não foi informado o código para pesquisa")
        End If
        Dim ECFDAL As IECFDAL = FabricaDeDados.FabricarECFDAL
        Dim oReader As Common.DbDataReader
        ' Stays Nothing when no row is found, and that is the value returned for a missing record.
        Dim ret As ECFBO = Nothing

        Try
            ' The connection is opened only after the key check, so a rejected key never reaches
            ' the database.
            BDados.AbrirConexao()
            '// Verifica se o usuario tem acesso ao metodo solicitado.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Unlike Consultar, no series filter is passed; the DAL lookup uses only the two keys.
            oReader = ECFDAL._obter(BDados, CdPessoaUsuaria, NoImpressora)

            ' A single Read: if it returns True, the first row fills the result.
            If oReader.Read() Then
                Dim oECFBO As New ECFBO(BDados)
                With oECFBO

                    ' The mapping is the same as Consultar's; for example a row with Al_T07 =
                    ' 18.00 and Tp_T07 null gives AlT07 = 18.00 and TpT07 = 0.
                    If Not oReader("Al_T01") Is DBNull.Value Then .AlT01 = CDec(oReader("Al_T01")) Else .AlT01 = Decimal.Zero
                    If Not oReader("Al_T02") Is DBNull.Value Then .AlT02 = CDec(oReader("Al_T02")) Else .AlT02 = Decimal.Zero
                    If Not oReader("Al_T03") Is DBNull.Value Then .AlT03 = CDec(oReader("Al_T03")) Else .AlT03 = Decimal.Zero
                    If Not oReader("Al_T04") Is DBNull.Value Then .AlT04 = CDec(oReader("Al_T04")) Else .AlT04 = Decimal.Zero
                    If Not oReader("Al_T05") Is DBNull.Value Then .AlT05 = CDec(oReader("Al_T05")) Else .AlT05 = Decimal.Zero
                    If Not oReader("Al_T06") Is DBNull.Value Then .AlT06 = CDec(oReader("Al_T06")) Else .AlT06 = Decimal.Zero
                    If Not oReader("Al_T07") Is DBNull.Value Then .AlT07 = CDec(oReader("Al_T07")) Else .AlT07 = Decimal.Zero
                    If Not oReader("Al_T08") Is DBNull.Value Then .AlT08 = CDec(oReader("Al_T08")) Else .AlT08 = Decimal.Zero
                    If Not oReader("Al_T09") Is DBNull.Value Then .AlT09 = CDec(oReader("Al_T09")) Else .AlT09 = Decimal.Zero
                    If Not oReader("Al_T10") Is DBNull.Value Then .AlT10 = CDec(oReader("Al_T10")) Else .AlT10 = Decimal.Zero
                    If Not oReader("Al_T11") Is DBNull.Value Then .AlT11 = CDec(oReader("Al_T11")) Else .AlT11 = Decimal.Zero
                    If Not oReader("Al_T12") Is DBNull.Value Then .AlT12 = CDec(oReader("Al_T12")) Else .AlT12 = Decimal.Zero
                    If Not oReader("Al_T13") Is DBNull.Value Then .AlT13 = CDec(oReader("Al_T13")) Else .AlT13 = Decimal.Zero
                    If Not oReader("Al_T14") Is DBNull.Value Then .AlT14 = CDec(oReader("Al_T14")) Else .AlT14 = Decimal.Zero
                    If Not oReader("Al_T15") Is DBNull.Value Then .AlT15 = CDec(oReader("Al_T15")) Else .AlT15 = Decimal.Zero
                    If Not oReader("Al_T16") Is DBNull.Value Then .AlT16 = CDec(oReader("Al_T16")) Else .AlT16 = Decimal.Zero
                    If Not oReader("Al_T17") Is DBNull.Value Then .AlT17 = CDec(oReader("Al_T17")) Else .AlT17 = Decimal.Zero
                    If Not oReader("Al_T18") Is DBNull.Value Then .AlT18 = CDec(oReader("Al_T18")) Else .AlT18 = Decimal.Zero
                    If Not oReader("Al_T19") Is DBNull.Value Then .AlT19 = CDec(oReader("Al_T19")) Else .AlT19 = Decimal.Zero
                    If Not oReader("Al_T20") Is DBNull.Value Then .AlT20 = CDec(oReader("Al_T20")) Else .AlT20 = Decimal.Zero
                    If Not oReader("Cd_ModeloECF") Is DBNull.Value Then .CdModeloECF = CInt(oReader("Cd_ModeloECF")) Else .CdModeloECF = 0
                    If Not oReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(oReader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If Not oReader("Ds_DataSWBasicoCriptografado") Is DBNull.Value Then .DsDataSWBasicoCriptografado = CStr(oReader("Ds_DataSWBasicoCriptografado")) Else .DsDataSWBasicoCriptografado = String.Empty
                    If Not oReader("Ds_DataUsuarioCriptografado") Is DBNull.Value Then .DsDataUsuarioCriptografado = CStr(oReader("Ds_DataUsuarioCriptografado")) Else .DsDataUsuarioCriptografado = String.Empty
                    If Not oReader("Ds_FormaRecebimentoNotaCooperado") Is DBNull.Value Then .DsFormaRecebimentoNotaCooperado = CStr(oReader("Ds_FormaRecebimentoNotaCooperado")) Else .DsFormaRecebimentoNotaCooperado = String.Empty
                    If Not oReader("Ds_FormaRecebimentoVendaACredito") Is DBNull.Value Then .DsFormaRecebimentoVendaACredito = CStr(oReader("Ds_FormaRecebimentoVendaACredito")) Else .DsFormaRecebimentoVendaACredito = String.Empty
                    If Not oReader("Ds_GTotalCriptografado") Is DBNull.Value Then .DsGTotalCriptografado = CStr(oReader("Ds_GTotalCriptografado")) Else .DsGTotalCriptografado = String.Empty
                    If Not oReader("Ds_MarcaECF") Is DBNull.Value Then .DsMarcaECF = CStr(oReader("Ds_MarcaECF")) Else .DsMarcaECF = String.Empty
                    If Not oReader("Ds_MFAdicionalCriptografado") Is DBNull.Value Then .DsMFAdicionalCriptografado = CStr(oReader("Ds_MFAdicionalCriptografado")) Else .DsMFAdicionalCriptografado = String.Empty
                    If Not oReader("Ds_ModeloECF") Is DBNull.Value Then .DsModeloECF = CStr(oReader("Ds_ModeloECF")) Else .DsModeloECF = String.Empty
                    If Not oReader("Ds_TipoECF") Is DBNull.Value Then .DsTipoECF = CStr(oReader("Ds_TipoECF")) Else .DsTipoECF = String.Empty
                    If Not oReader("Ds_VersaoSoftwareBasicoCriptografado") Is DBNull.Value Then .DsVersaoSoftwareBasicoCriptografado = CStr(oReader("Ds_VersaoSoftwareBasicoCriptografado")) Else .DsVersaoSoftwareBasicoCriptografado = String.Empty
                    ' A stored Dt_UltimoDiaAberto goes through CDate, while a null one leaves
                    ' Date.MinValue.
                    If Not oReader("Dt_UltimoDiaAberto") Is DBNull.Value Then .DtUltimoDiaAberto = CDate(oReader("Dt_UltimoDiaAberto")) Else .DtUltimoDiaAberto = Nothing
                    If Not oReader("Ic_EmitirComprovanteVinculadoVendasACredito") Is DBNull.Value Then .IcEmitirComprovanteVinculadoVendasACredito = CBool(oReader("Ic_EmitirComprovanteVinculadoVendasACredito")) Else .IcEmitirComprovanteVinculadoVendasACredito = False
                    If Not oReader("Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito") Is DBNull.Value Then .IcEmitirTerceiraViaComprovanteVinculadoVendasACredito = CBool(oReader("Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito")) Else .IcEmitirTerceiraViaComprovanteVinculadoVendasACredito = False
                    If Not oReader("Ic_ImprimirNomeClienteFinalCFACredito") Is DBNull.Value Then .IcImprimirNomeClienteFinalCFACredito = CBool(oReader("Ic_ImprimirNomeClienteFinalCFACredito")) Else .IcImprimirNomeClienteFinalCFACredito = False
                    If Not oReader("Ic_ImprimirNomeCnpjEnderecoFinalCupom") Is DBNull.Value Then .IcImprimirNomeCnpjEnderecoFinalCupom = CBool(oReader("Ic_ImprimirNomeCnpjEnderecoFinalCupom")) Else .IcImprimirNomeCnpjEnderecoFinalCupom = False
                    If Not oReader("Ic_MonitorarReducaoZPendente") Is DBNull.Value Then .IcMonitorarReducaoZPendente = CBool(oReader("Ic_MonitorarReducaoZPendente")) Else .IcMonitorarReducaoZPendente = False
                    If Not oReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(oReader("Ic_Sincronizado")) Else .IcSincronizado = False
                    If Not oReader("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = CInt(oReader("No_ChecksumPAF")) Else .NoChecksumPAF = 0
                    ' NoImpressora on the result comes from the row, not from the argument, so the
                    ' object carries the printer number as stored.
                    If Not oReader("No_Impressora") Is DBNull.Value Then .NoImpressora = CByte(oReader("No_Impressora")) Else .NoImpressora = 0
                    If Not oReader("No_Serie") Is DBNull.Value Then .NoSerie = CStr(oReader("No_Serie")) Else .NoSerie = String.Empty
                    If Not oReader("No_TipoCalculoTotalItem") Is DBNull.Value Then .NoTipoCalculoTotalItem = CInt(oReader("No_TipoCalculoTotalItem")) Else .NoTipoCalculoTotalItem = 0
                    If Not oReader("No_TipoMonitoramentoPoucoPapel") Is DBNull.Value Then .NoTipoMonitoramentoPoucoPapel = CInt(oReader("No_TipoMonitoramentoPoucoPapel")) Else .NoTipoMonitoramentoPoucoPapel = 0
                    If Not oReader("Tp_T01") Is DBNull.Value Then .TpT01 = CByte(oReader("Tp_T01")) Else .TpT01 = 0
                    If Not oReader("Tp_T02") Is DBNull.Value Then .TpT02 = CByte(oReader("Tp_T02")) Else .TpT02 = 0
                    If Not oReader("Tp_T03") Is DBNull.Value Then .TpT03 = CByte(oReader("Tp_T03")) Else .TpT03 = 0
                    If Not oReader("Tp_T04") Is DBNull.Value Then .TpT04 = CByte(oReader("Tp_T04")) Else .TpT04 = 0
                    If Not oReader("Tp_T05") Is DBNull.Value Then .TpT05 = CByte(oReader("Tp_T05")) Else .TpT05 = 0
                    If Not oReader("Tp_T06") Is DBNull.Value Then .TpT06 = CByte(oReader("Tp_T06")) Else .TpT06 = 0
                    If Not oReader("Tp_T07") Is DBNull.Value Then .TpT07 = CByte(oReader("Tp_T07")) Else .TpT07 = 0
                    If Not oReader("Tp_T08") Is DBNull.Value Then .TpT08 = CByte(oReader("Tp_T08")) Else .TpT08 = 0
                    If Not oReader("Tp_T09") Is DBNull.Value Then .TpT09 = CByte(oReader("Tp_T09")) Else .TpT09 = 0
                    If Not oReader("Tp_T10") Is DBNull.Value Then .TpT10 = CByte(oReader("Tp_T10")) Else .TpT10 = 0
                    If Not oReader("Tp_T11") Is DBNull.Value Then .TpT11 = CByte(oReader("Tp_T11")) Else .TpT11 = 0
                    If Not oReader("Tp_T12") Is DBNull.Value Then .TpT12 = CByte(oReader("Tp_T12")) Else .TpT12 = 0
                    If Not oReader("Tp_T13") Is DBNull.Value Then .TpT13 = CByte(oReader("Tp_T13")) Else .TpT13 = 0
                    If Not oReader("Tp_T14") Is DBNull.Value Then .TpT14 = CByte(oReader("Tp_T14")) Else .TpT14 = 0
                    If Not oReader("Tp_T15") Is DBNull.Value Then .TpT15 = CByte(oReader("Tp_T15")) Else .TpT15 = 0
                    If Not oReader("Tp_T16") Is DBNull.Value Then .TpT16 = CByte(oReader("Tp_T16")) Else .TpT16 = 0
                    If Not oReader("Tp_T17") Is DBNull.Value Then .TpT17 = CByte(oReader("Tp_T17")) Else .TpT17 = 0
                    If Not oReader("Tp_T18") Is DBNull.Value Then .TpT18 = CByte(oReader("Tp_T18")) Else .TpT18 = 0
                    If Not oReader("Tp_T19") Is DBNull.Value Then .TpT19 = CByte(oReader("Tp_T19")) Else .TpT19 = 0
                    If Not oReader("Tp_T20") Is DBNull.Value Then .TpT20 = CByte(oReader("Tp_T20")) Else .TpT20 = 0
                    If Not oReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(oReader("No_CheckSum")) Else .NoCheckSum = 0

                End With
                ' ret is set only after every column has converted, so a conversion error never
                ' returns a partly filled object; the exception leaves the method instead.
                ret = oECFBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' This close also runs when the key check passed but the permission check or a
            ' conversion failed after the connection was opened.
            _BDados.FecharConexao()
            If oReader IsNot Nothing Then oReader.Close()
        End Try

        ' Either the filled ECFBO or Nothing; callers have to test for Nothing before using the
        ' result.
        Return ret

    End Function

#End Region

#Region "Consultas Internas"
    ''' <summary>
    '''  Utilizado por outros objetos, nao alterar o AcessoPermitido pois permitirar consultas sem autenticacao
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoImpressora As Byte = 0) As List(Of ECFBO)

        ' Unlike Consultar, this version neither opens nor closes BDados, so the connection must
        ' already be in the state the DAL needs, and it stays that way afterwards. That lets
        ' another object call it on a connection it already holds, for example inside its own
        ' transaction.
        Dim ECFDAL As IECFDAL = FabricaDeDados.FabricarECFDAL
        ' Starts as Nothing so the Finally block closes the reader only if the DAL returned one.
        Dim oReader As Common.DbDataReader = Nothing
        Dim lista As New List(Of ECFBO)

        Try
            '// Verifica se o usuario tem acesso ao metodo solicitado.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The series filter is always the empty string here, so only the user code and printer
            ' number are passed to narrow the query.
            oReader = ECFDAL._consultar(BDados, CdPessoaUsuaria, NoImpressora, "")

            ' One ECFBO per row, in reader order; no rows gives an empty list.
            Do While oReader.Read
                Dim oECFBO As New ECFBO(BDados)
                With oECFBO
                    ' The same fixed column names as in the public Consultar, so both rely on the
                    ' same result shape from IECFDAL._consultar.
                    If Not oReader("Al_T01") Is DBNull.Value Then .AlT01 = CDec(oReader("Al_T01")) Else .AlT01 = Decimal.Zero
                    If Not oReader("Al_T02") Is DBNull.Value Then .AlT02 = CDec(oReader("Al_T02")) Else .AlT02 = Decimal.Zero
                    If Not oReader("Al_T03") Is DBNull.Value Then .AlT03 = CDec(oReader("Al_T03")) Else .AlT03 = Decimal.Zero
                    If Not oReader("Al_T04") Is DBNull.Value Then .AlT04 = CDec(oReader("Al_T04")) Else .AlT04 = Decimal.Zero
                    If Not oReader("Al_T05") Is DBNull.Value Then .AlT05 = CDec(oReader("Al_T05")) Else .AlT05 = Decimal.Zero
                    If Not oReader("Al_T06") Is DBNull.Value Then .AlT06 = CDec(oReader("Al_T06")) Else .AlT06 = Decimal.Zero
                    If Not oReader("Al_T07") Is DBNull.Value Then .AlT07 = CDec(oReader("Al_T07")) Else .AlT07 = Decimal.Zero
                    If Not oReader("Al_T08") Is DBNull.Value Then .AlT08 = CDec(oReader("Al_T08")) Else .AlT08 = Decimal.Zero
                    If Not oReader("Al_T09") Is DBNull.Value Then .AlT09 = CDec(oReader("Al_T09")) Else .AlT09 = Decimal.Zero
                    If Not oReader("Al_T10") Is DBNull.Value Then .AlT10 = CDec(oReader("Al_T10")) Else .AlT10 = Decimal.Zero
                    If Not oReader("Al_T11") Is DBNull.Value Then .AlT11 = CDec(oReader("Al_T11")) Else .AlT11 = Decimal.Zero
                    If Not oReader("Al_T12") Is DBNull.Value Then .AlT12 = CDec(oReader("Al_T12")) Else .AlT12 = Decimal.Zero
                    If Not oReader("Al_T13") Is DBNull.Value Then .AlT13 = CDec(oReader("Al_T13")) Else .AlT13 = Decimal.Zero
                    If Not oReader("Al_T14") Is DBNull.Value Then .AlT14 = CDec(oReader("Al_T14")) Else .AlT14 = Decimal.Zero
                    If Not oReader("Al_T15") Is DBNull.Value Then .AlT15 = CDec(oReader("Al_T15")) Else .AlT15 = Decimal.Zero
                    If Not oReader("Al_T16") Is DBNull.Value Then .AlT16 = CDec(oReader("Al_T16")) Else .AlT16 = Decimal.Zero
                    If Not oReader("Al_T17") Is DBNull.Value Then .AlT17 = CDec(oReader("Al_T17")) Else .AlT17 = Decimal.Zero
                    If Not oReader("Al_T18") Is DBNull.Value Then .AlT18 = CDec(oReader("Al_T18")) Else .AlT18 = Decimal.Zero
                    If Not oReader("Al_T19") Is DBNull.Value Then .AlT19 = CDec(oReader("Al_T19")) Else .AlT19 = Decimal.Zero
                    If Not oReader("Al_T20") Is DBNull.Value Then .AlT20 = CDec(oReader("Al_T20")) Else .AlT20 = Decimal.Zero
                    If Not oReader("Cd_ModeloECF") Is DBNull.Value Then .CdModeloECF = CInt(oReader("Cd_ModeloECF")) Else .CdModeloECF = 0
                    If Not oReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(oReader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If Not oReader("Ds_DataSWBasicoCriptografado") Is DBNull.Value Then .DsDataSWBasicoCriptografado = CStr(oReader("Ds_DataSWBasicoCriptografado")) Else .DsDataSWBasicoCriptografado = String.Empty
                    If Not oReader("Ds_DataUsuarioCriptografado") Is DBNull.Value Then .DsDataUsuarioCriptografado = CStr(oReader("Ds_DataUsuarioCriptografado")) Else .DsDataUsuarioCriptografado = String.Empty
                    If Not oReader("Ds_FormaRecebimentoNotaCooperado") Is DBNull.Value Then .DsFormaRecebimentoNotaCooperado = CStr(oReader("Ds_FormaRecebimentoNotaCooperado")) Else .DsFormaRecebimentoNotaCooperado = String.Empty
                    If Not oReader("Ds_FormaRecebimentoVendaACredito") Is DBNull.Value Then .DsFormaRecebimentoVendaACredito = CStr(oReader("Ds_FormaRecebimentoVendaACredito")) Else .DsFormaRecebimentoVendaACredito = String.Empty
                    If Not oReader("Ds_GTotalCriptografado") Is DBNull.Value Then .DsGTotalCriptografado = CStr(oReader("Ds_GTotalCriptografado")) Else .DsGTotalCriptografado = String.Empty
                    If Not oReader("Ds_MarcaECF") Is DBNull.Value Then .DsMarcaECF = CStr(oReader("Ds_MarcaECF")) Else .DsMarcaECF = String.Empty
                    If Not oReader("Ds_MFAdicionalCriptografado") Is DBNull.Value Then .DsMFAdicionalCriptografado = CStr(oReader("Ds_MFAdicionalCriptografado")) Else .DsMFAdicionalCriptografado = String.Empty
                    If Not oReader("Ds_ModeloECF") Is DBNull.Value Then .DsModeloECF = CStr(oReader("Ds_ModeloECF")) Else .DsModeloECF = String.Empty
                    If Not oReader("Ds_TipoECF") Is DBNull.Value Then .DsTipoECF = CStr(oReader("Ds_TipoECF")) Else .DsTipoECF = String.Empty
                    If Not oReader("Ds_VersaoSoftwareBasicoCriptografado") Is DBNull.Value Then .DsVersaoSoftwareBasicoCriptografado = CStr(oReader("Ds_VersaoSoftwareBasicoCriptografado")) Else .DsVersaoSoftwareBasicoCriptografado = String.Empty
                    ' Null dates again become Date.MinValue through the Nothing assignment.
                    If Not oReader("Dt_UltimoDiaAberto") Is DBNull.Value Then .DtUltimoDiaAberto = CDate(oReader("Dt_UltimoDiaAberto")) Else .DtUltimoDiaAberto = Nothing
                    If Not oReader("Ic_EmitirComprovanteVinculadoVendasACredito") Is DBNull.Value Then .IcEmitirComprovanteVinculadoVendasACredito = CBool(oReader("Ic_EmitirComprovanteVinculadoVendasACredito")) Else .IcEmitirComprovanteVinculadoVendasACredito = False
                    If Not oReader("Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito") Is DBNull.Value Then .IcEmitirTerceiraViaComprovanteVinculadoVendasACredito = CBool(oReader("Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito")) Else .IcEmitirTerceiraViaComprovanteVinculadoVendasACredito = False
                    If Not oReader("Ic_ImprimirNomeClienteFinalCFACredito") Is DBNull.Value Then .IcImprimirNomeClienteFinalCFACredito = CBool(oReader("Ic_ImprimirNomeClienteFinalCFACredito")) Else .IcImprimirNomeClienteFinalCFACredito = False
                    If Not oReader("Ic_ImprimirNomeCnpjEnderecoFinalCupom") Is DBNull.Value Then .IcImprimirNomeCnpjEnderecoFinalCupom = CBool(oReader("Ic_ImprimirNomeCnpjEnderecoFinalCupom")) Else .IcImprimirNomeCnpjEnderecoFinalCupom = False
                    If Not oReader("Ic_MonitorarReducaoZPendente") Is DBNull.Value Then .IcMonitorarReducaoZPendente = CBool(oReader("Ic_MonitorarReducaoZPendente")) Else .IcMonitorarReducaoZPendente = False
                    If Not oReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(oReader("Ic_Sincronizado")) Else .IcSincronizado = False
                    If Not oReader("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = CInt(oReader("No_ChecksumPAF")) Else .NoChecksumPAF = 0
                    ' CByte here aborts the whole list on an out-of-range printer number, just as
                    ' in the public query.
                    If Not oReader("No_Impressora") Is DBNull.Value Then .NoImpressora = CByte(oReader("No_Impressora")) Else .NoImpressora = 0
                    If Not oReader("No_Serie") Is DBNull.Value Then .NoSerie = CStr(oReader("No_Serie")) Else .NoSerie = String.Empty
                    If Not oReader("No_TipoCalculoTotalItem") Is DBNull.Value Then .NoTipoCalculoTotalItem = CInt(oReader("No_TipoCalculoTotalItem")) Else .NoTipoCalculoTotalItem = 0
                    If Not oReader("No_TipoMonitoramentoPoucoPapel") Is DBNull.Value Then .NoTipoMonitoramentoPoucoPapel = CInt(oReader("No_TipoMonitoramentoPoucoPapel")) Else .NoTipoMonitoramentoPoucoPapel = 0
                    If Not oReader("Tp_T01") Is DBNull.Value Then .TpT01 = CByte(oReader("Tp_T01")) Else .TpT01 = 0
                    If Not oReader("Tp_T02") Is DBNull.Value Then .TpT02 = CByte(oReader("Tp_T02")) Else .TpT02 = 0
                    If Not oReader("Tp_T03") Is DBNull.Value Then .TpT03 = CByte(oReader("Tp_T03")) Else .TpT03 = 0
                    If Not oReader("Tp_T04") Is DBNull.Value Then .TpT04 = CByte(oReader("Tp_T04")) Else .TpT04 = 0
                    If Not oReader("Tp_T05") Is DBNull.Value Then .TpT05 = CByte(oReader("Tp_T05")) Else .TpT05 = 0
                    If Not oReader("Tp_T06") Is DBNull.Value Then .TpT06 = CByte(oReader("Tp_T06")) Else .TpT06 = 0
                    If Not oReader("Tp_T07") Is DBNull.Value Then .TpT07 = CByte(oReader("Tp_T07")) Else .TpT07 = 0
                    If Not oReader("Tp_T08") Is DBNull.Value Then .TpT08 = CByte(oReader("Tp_T08")) Else .TpT08 = 0
                    If Not oReader("Tp_T09") Is DBNull.Value Then .TpT09 = CByte(oReader("Tp_T09")) Else .TpT09 = 0
                    If Not oReader("Tp_T10") Is DBNull.Value Then .TpT10 = CByte(oReader("Tp_T10")) Else .TpT10 = 0
                    If Not oReader("Tp_T11") Is DBNull.Value Then .TpT11 = CByte(oReader("Tp_T11")) Else .TpT11 = 0
                    If Not oReader("Tp_T12") Is DBNull.Value Then .TpT12 = CByte(oReader("Tp_T12")) Else .TpT12 = 0
                    If Not oReader("Tp_T13") Is DBNull.Value Then .TpT13 = CByte(oReader("Tp_T13")) Else .TpT13 = 0
                    If Not oReader("Tp_T14") Is DBNull.Value Then .TpT14 = CByte(oReader("Tp_T14")) Else .TpT14 = 0
                    If Not oReader("Tp_T15") Is DBNull.Value Then .TpT15 = CByte(oReader("Tp_T15")) Else .TpT15 = 0
                    If Not oReader("Tp_T16") Is DBNull.Value Then .TpT16 = CByte(oReader("Tp_T16")) Else .TpT16 = 0
                    If Not oReader("Tp_T17") Is DBNull.Value Then .TpT17 = CByte(oReader("Tp_T17")) Else .TpT17 = 0
                    If Not oReader("Tp_T18") Is DBNull.Value Then .TpT18 = CByte(oReader("Tp_T18")) Else .TpT18 = 0
                    If Not oReader("Tp_T19") Is DBNull.Value Then .TpT19 = CByte(oReader("Tp_T19")) Else .TpT19 = 0
                    If Not oReader("Tp_T20") Is DBNull.Value Then .TpT20 = CByte(oReader("Tp_T20")) Else .TpT20 = 0
                    If Not oReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(oReader("No_CheckSum")) Else .NoCheckSum = 0
                End With
                ' Every converted row is kept, so duplicate rows from the DAL give duplicate
                ' entries.
                lista.Add(oECFBO)
            Loop
        Catch ex As Exception
            ' Failures go to the caller unchanged after the reader is closed in Finally.
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left open or closed as the caller had
            ' it.
            If oReader IsNot Nothing Then oReader.Close()
        End Try

        Return lista

    End Function

    ''' <summary>
    ''' Single-record counterpart of _consultar: the same key check as Obter and the same column
    ''' mapping, but no opening or closing of the connection, so it runs on whatever connection
    ''' state the caller holds.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoImpressora As Byte) As ECFBO
        ' The check runs before the DAL is fetched, so an all-zero key fails without any database
        ' access.
        If CdPessoaUsuaria = 0 And NoImpressora = 0 Then
            Throw New Exception("Erro na consulta da ECF, não foi informado o código para pesquisa")
        End If
        Dim ECFDAL As IECFDAL = FabricaDeDados.FabricarECFDAL
        Dim oReader As Common.DbDataReader
        Dim ret As ECFBO = Nothing

        Try
            '// Verifica se o usuario tem acesso ao metodo solicitado.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL receives the shared BancoDeDados, which the caller must have made usable
            ' beforehand.
            oReader = ECFDAL._obter(BDados, CdPessoaUsuaria, NoImpressora)

            ' Only the first row counts; when there is none, ret stays Nothing.
            If oReader.Read() Then

                Dim oECFBO As New ECFBO(BDados)
                With oECFBO

                    ' The column mapping is identical to Obter's; a null becomes the type's zero,
                    ' empty or False value, or Date.MinValue for the date.
                    If Not oReader("Al_T01") Is DBNull.Value Then .AlT01 = CDec(oReader("Al_T01")) Else .AlT01 = Decimal.Zero
                    If Not oReader("Al_T02") Is DBNull.Value Then .AlT02 = CDec(oReader("Al_T02")) Else .AlT02 = Decimal.Zero
                    If Not oReader("Al_T03") Is DBNull.Value Then .AlT03 = CDec(oReader("Al_T03")) Else .AlT03 = Decimal.Zero
                    If Not oReader("Al_T04") Is DBNull.Value Then .AlT04 = CDec(oReader("Al_T04")) Else .AlT04 = Decimal.Zero
                    If Not oReader("Al_T05") Is DBNull.Value Then .AlT05 = CDec(oReader("Al_T05")) Else .AlT05 = Decimal.Zero
                    If Not oReader("Al_T06") Is DBNull.Value Then .AlT06 = CDec(oReader("Al_T06")) Else .AlT06 = Decimal.Zero
                    If Not oReader("Al_T07") Is DBNull.Value Then .AlT07 = CDec(oReader("Al_T07")) Else .AlT07 = Decimal.Zero
                    If Not oReader("Al_T08") Is DBNull.Value Then .AlT08 = CDec(oReader("Al_T08")) Else .AlT08 = Decimal.Zero
                    If Not oReader("Al_T09") Is DBNull.Value Then .AlT09 = CDec(oReader("Al_T09")) Else .AlT09 = Decimal.Zero
                    If Not oReader("Al_T10") Is DBNull.Value Then .AlT10 = CDec(oReader("Al_T10")) Else .AlT10 = Decimal.Zero
                    If Not oReader("Al_T11") Is DBNull.Value Then .AlT11 = CDec(oReader("Al_T11")) Else .AlT11 = Decimal.Zero
                    If Not oReader("Al_T12") Is DBNull.Value Then .AlT12 = CDec(oReader("Al_T12")) Else .AlT12 = Decimal.Zero
                    If Not oReader("Al_T13") Is DBNull.Value Then .AlT13 = CDec(oReader("Al_T13")) Else .AlT13 = Decimal.Zero
                    If Not oReader("Al_T14") Is DBNull.Value Then .AlT14 = CDec(oReader("Al_T14")) Else .AlT14 = Decimal.Zero
                    If Not oReader("Al_T15") Is DBNull.Value Then .AlT15 = CDec(oReader("Al_T15")) Else .AlT15 = Decimal.Zero
                    If Not oReader("Al_T16") Is DBNull.Value Then .AlT16 = CDec(oReader("Al_T16")) Else .AlT16 = Decimal.Zero
                    If Not oReader("Al_T17") Is DBNull.Value Then .AlT17 = CDec(oReader("Al_T17")) Else .AlT17 = Decimal.Zero
                    If Not oReader("Al_T18") Is DBNull.Value Then .AlT18 = CDec(oReader("Al_T18")) Else .AlT18 = Decimal.Zero
                    If Not oReader("Al_T19") Is DBNull.Value Then .AlT19 = CDec(oReader("Al_T19")) Else .AlT19 = Decimal.Zero
                    If Not oReader("Al_T20") Is DBNull.Value Then .AlT20 = CDec(oReader("Al_T20")) Else .AlT20 = Decimal.Zero
                    If Not oReader("Cd_ModeloECF") Is DBNull.Value Then .CdModeloECF = CInt(oReader("Cd_ModeloECF")) Else .CdModeloECF = 0
                    If Not oReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(oReader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If Not oReader("Ds_DataSWBasicoCriptografado") Is DBNull.Value Then .DsDataSWBasicoCriptografado = CStr(oReader("Ds_DataSWBasicoCriptografado")) Else .DsDataSWBasicoCriptografado = String.Empty
                    If Not oReader("Ds_DataUsuarioCriptografado") Is DBNull.Value Then .DsDataUsuarioCriptografado = CStr(oReader("Ds_DataUsuarioCriptografado")) Else .DsDataUsuarioCriptografado = String.Empty
                    If Not oReader("Ds_FormaRecebimentoNotaCooperado") Is DBNull.Value Then .DsFormaRecebimentoNotaCooperado = CStr(oReader("Ds_FormaRecebimentoNotaCooperado")) Else .DsFormaRecebimentoNotaCooperado = String.Empty
                    If Not oReader("Ds_FormaRecebimentoVendaACredito") Is DBNull.Value Then .DsFormaRecebimentoVendaACredito = CStr(oReader("Ds_FormaRecebimentoVendaACredito")) Else .DsFormaRecebimentoVendaACredito = String.Empty
                    If Not oReader("Ds_GTotalCriptografado") Is DBNull.Value Then .DsGTotalCriptografado = CStr(oReader("Ds_GTotalCriptografado")) Else .DsGTotalCriptografado = String.Empty
                    If Not oReader("Ds_MarcaECF") Is DBNull.Value Then .DsMarcaECF = CStr(oReader("Ds_MarcaECF")) Else .DsMarcaECF = String.Empty
                    If Not oReader("Ds_MFAdicionalCriptografado") Is DBNull.Value Then .DsMFAdicionalCriptografado = CStr(oReader("Ds_MFAdicionalCriptografado")) Else .DsMFAdicionalCriptografado = String.Empty
                    If Not oReader("Ds_ModeloECF") Is DBNull.Value Then .DsModeloECF = CStr(oReader("Ds_ModeloECF")) Else .DsModeloECF = String.Empty
                    If Not oReader("Ds_TipoECF") Is DBNull.Value Then .DsTipoECF = CStr(oReader("Ds_TipoECF")) Else .DsTipoECF = String.Empty
                    If Not oReader("Ds_VersaoSoftwareBasicoCriptografado") Is DBNull.Value Then .DsVersaoSoftwareBasicoCriptografado = CStr(oReader("Ds_VersaoSoftwareBasicoCriptografado")) Else .DsVersaoSoftwareBasicoCriptografado = String.Empty
                    If Not oReader("Dt_UltimoDiaAberto") Is DBNull.Value Then .DtUltimoDiaAberto = CDate(oReader("Dt_UltimoDiaAberto")) Else .DtUltimoDiaAberto = Nothing
                    If Not oReader("Ic_EmitirComprovanteVinculadoVendasACredito") Is DBNull.Value Then .IcEmitirComprovanteVinculadoVendasACredito = CBool(oReader("Ic_EmitirComprovanteVinculadoVendasACredito")) Else .IcEmitirComprovanteVinculadoVendasACredito = False
                    If Not oReader("Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito") Is DBNull.Value Then .IcEmitirTerceiraViaComprovanteVinculadoVendasACredito = CBool(oReader("Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito")) Else .IcEmitirTerceiraViaComprovanteVinculadoVendasACredito = False
                    If Not oReader("Ic_ImprimirNomeClienteFinalCFACredito") Is DBNull.Value Then .IcImprimirNomeClienteFinalCFACredito = CBool(oReader("Ic_ImprimirNomeClienteFinalCFACredito")) Else .IcImprimirNomeClienteFinalCFACredito = False
                    If Not oReader("Ic_ImprimirNomeCnpjEnderecoFinalCupom") Is DBNull.Value Then .IcImprimirNomeCnpjEnderecoFinalCupom = CBool(oReader("Ic_ImprimirNomeCnpjEnderecoFinalCupom")) Else .IcImprimirNomeCnpjEnderecoFinalCupom = False
                    If Not oReader("Ic_MonitorarReducaoZPendente") Is DBNull.Value Then .IcMonitorarReducaoZPendente = CBool(oReader("Ic_MonitorarReducaoZPendente")) Else .IcMonitorarReducaoZPendente = False
                    If Not oReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(oReader("Ic_Sincronizado")) Else .IcSincronizado = False
                    If Not oReader("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = CInt(oReader("No_ChecksumPAF")) Else .NoChecksumPAF = 0
                    If Not oReader("No_Impressora") Is DBNull.Value Then .NoImpressora = CByte(oReader("No_Impressora")) Else .NoImpressora = 0
                    If Not oReader("No_Serie") Is DBNull.Value Then .NoSerie = CStr(oReader("No_Serie")) Else .NoSerie = String.Empty
                    If Not oReader("No_TipoCalculoTotalItem") Is DBNull.Value Then .NoTipoCalculoTotalItem = CInt(oReader("No_TipoCalculoTotalItem")) Else .NoTipoCalculoTotalItem = 0
                    If Not oReader("No_TipoMonitoramentoPoucoPapel") Is DBNull.Value Then .NoTipoMonitoramentoPoucoPapel = CInt(oReader("No_TipoMonitoramentoPoucoPapel")) Else .NoTipoMonitoramentoPoucoPapel = 0
                    If Not oReader("Tp_T01") Is DBNull.Value Then .TpT01 = CByte(oReader("Tp_T01")) Else .TpT01 = 0
                    If Not oReader("Tp_T02") Is DBNull.Value Then .TpT02 = CByte(oReader("Tp_T02")) Else .TpT02 = 0
                    If Not oReader("Tp_T03") Is DBNull.Value Then .TpT03 = CByte(oReader("Tp_T03")) Else .TpT03 = 0
                    If Not oReader("Tp_T04") Is DBNull.Value Then .TpT04 = CByte(oReader("Tp_T04")) Else .TpT04 = 0
                    If Not oReader("Tp_T05") Is DBNull.Value Then .TpT05 = CByte(oReader("Tp_T05")) Else .TpT05 = 0
                    If Not oReader("Tp_T06") Is DBNull.Value Then .TpT06 = CByte(oReader("Tp_T06")) Else .TpT06 = 0
                    If Not oReader("Tp_T07") Is DBNull.Value Then .TpT07 = CByte(oReader("Tp_T07")) Else .TpT07 = 0
                    If Not oReader("Tp_T08") Is DBNull.Value Then .TpT08 = CByte(oReader("Tp_T08")) Else .TpT08 = 0
                    If Not oReader("Tp_T09") Is DBNull.Value Then .TpT09 = CByte(oReader("Tp_T09")) Else .TpT09 = 0
                    If Not oReader("Tp_T10") Is DBNull.Value Then .TpT10 = CByte(oReader("Tp_T10")) Else .TpT10 = 0
                    If Not oReader("Tp_T11") Is DBNull.Value Then .TpT11 = CByte(oReader("Tp_T11")) Else .TpT11 = 0
                    If Not oReader("Tp_T12") Is DBNull.Value Then .TpT12 = CByte(oReader("Tp_T12")) Else .TpT12 = 0
                    If Not oReader("Tp_T13") Is DBNull.Value Then .TpT13 = CByte(oReader("Tp_T13")) Else .TpT13 = 0
                    If Not oReader("Tp_T14") Is DBNull.Value Then .TpT14 = CByte(oReader("Tp_T14")) Else .TpT14 = 0
                    If Not oReader("Tp_T15") Is DBNull.Value Then .TpT15 = CByte(oReader("Tp_T15")) Else .TpT15 = 0
                    If Not oReader("Tp_T16") Is DBNull.Value Then .TpT16 = CByte(oReader("Tp_T16")) Else .TpT16 = 0
                    If Not oReader("Tp_T17") Is DBNull.Value Then .TpT17 = CByte(oReader("Tp_T17")) Else .TpT17 = 0
                    If Not oReader("Tp_T18") Is DBNull.Value Then .TpT18 = CByte(oReader("Tp_T18")) Else .TpT18 = 0
                    If Not oReader("Tp_T19") Is DBNull.Value Then .TpT19 = CByte(oReader("Tp_T19")) Else .TpT19 = 0
                    If Not oReader("Tp_T20") Is DBNull.Value Then .TpT20 = CByte(oReader("Tp_T20")) Else .TpT20 = 0
                    If Not oReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(oReader("No_CheckSum")) Else .NoCheckSum = 0


                End With
                ' Assigned only after the whole With block finishes, so a failing conversion never
                ' hands back a half-filled object.
                ret = oECFBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Leaves BDados exactly as the caller had it; only the reader is released.
            If oReader IsNot Nothing Then oReader.Close()
        End Try

        ' Nothing when no row matched, otherwise the filled ECFBO.
        Return ret
    End Function

#End Region

#Region "Inserções, Atualizações e Exclusões de Dados (ECFBP)"

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all inside one new transaction; unchanged
    ''' items are skipped, and an empty list completes a scope that did no work. The connection is
    ''' opened for the permission check, closed, then opened again inside the TransactionScope.
    ''' </summary>
    Public Sub Salvar(ByRef ECFBO As List(Of ECFBO))
        Try
            BDados.AbrirConexao()
            '// Verifica se o usuario tem acesso ao metodo solicitado.
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closing here and reopening inside the scope means the connection is opened while the
            ' ambient transaction exists, which is when a provider that supports
            ' System.Transactions enlists it.
            BDados.FecharConexao()
            ' RequiresNew starts its own transaction even if the caller already has one, so this
            ' commit or rollback does not join an outer scope.
            Using oTras As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oECFBO In ECFBO
                    If oECFBO.FoiAtualizado Then
                        ' Each item is rebound to this instance's BancoDeDados before its save,
                        ' replacing whatever handle it was created with.
                        oECFBO.DefinirBDados(BDados)
                        oECFBO._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar returned normally; an exception skips
                ' it, and disposing the scope at End Using then rolls back the enlisted work.
                oTras.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' FecharConexao runs after the scope has been disposed, on success and on failure
            ' alike.
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Single-object form: the object is saved whether or not FoiAtualizado is set, in its own new
    ''' transaction, with the same close-and-reopen order as the list form.
    ''' </summary>
    Public Sub Salvar(ByRef ECFBO As ECFBO)
        Try
            BDados.AbrirConexao()
            '// Verifica se o usuario tem acesso ao metodo solicitado.
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed before the scope is created so that the reopen below happens inside the
            ' transaction.
            BDados.FecharConexao()
            Using oTras As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ECFBO.DefinirBDados(BDados)
                ' If _salvar throws, Complete below is skipped and leaving the Using block rolls
                ' the save back.
                ECFBO._salvar()
                oTras.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a fresh ECFBO bound to BDados after the Incluir check, without saving it. Finally
    ''' closes the connection before the caller receives the object, so it arrives holding a closed
    ''' BancoDeDados.
    ''' </summary>
    Public Function Novo() As ECFBO
        Try
            BDados.AbrirConexao()
            '// Verifica se o usuario tem acesso ao metodo solicitado.
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The Return value is built before Finally runs FecharConexao.
            Return New ECFBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts through ECF._incluir and returns its Integer result unchanged. No TransactionScope
    ''' is created here, so the insert runs under whatever ambient transaction the caller already
    ''' has, if any.
    ''' </summary>
    Public Function Incluir(ByRef ECF As ECFBO) As Integer
        Try
            BDados.AbrirConexao()
            '// Verifica se o usuario tem acesso ao metodo solicitado.
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The object is rebound to this instance's handle first, so the insert uses the
            ' connection just opened here.
            ECF.DefinirBDados(BDados)
            ' Return inside Try still runs Finally, so the connection is closed after _incluir
            ' finishes and before the value reaches the caller.
            Return ECF._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates through ECF._alterar after the Alterar check; like Incluir, it opens no
    ''' TransactionScope of its own and closes the connection in Finally.
    ''' </summary>
    Public Sub Alterar(ByRef ECF As ECFBO)

        Try
            BDados.AbrirConexao()
            '// Verifica se o usuario tem acesso ao metodo solicitado.
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Rebinding comes before _alterar so the update runs on the connection opened above,
            ' not on whatever handle the object had.
            ECF.DefinirBDados(BDados)
            Call ECF._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter, inside one new transaction,
    ''' so a failure on any item rolls back the deletes already done in that scope. The
    ''' close-and-reopen order matches Salvar.
    ''' </summary>
    Public Sub Excluir(ByRef ECFBO As List(Of ECFBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            '// Verifica se o usuario tem acesso ao metodo solicitado.
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed so the reopen below happens inside the new scope.
            BDados.FecharConexao()
            Using oTras As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Items are deleted in list order; an object that appears twice has _excluir
                ' called on it twice.
                For Each oECFVO In ECFBO
                    oECFVO.DefinirBDados(BDados)
                    oECFVO._excluir()
                Next
                ' Reached only when every _excluir returned normally; otherwise End Using disposes
                ' the scope without completing it.
                oTras.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed, so the connection is closed whether the deletes
            ' were committed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Single-object delete in its own new transaction, following the same check, close, reopen and
    ''' complete order as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef ECFBO As ECFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            '// Verifica se o usuario tem acesso ao metodo solicitado.
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using oTras As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ECFBO.DefinirBDados(BDados)
                ' If this throws, Complete is skipped and the delete is rolled back when the scope
                ' is disposed.
                ECFBO._excluir()
                oTras.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path, including a failed permission check.
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#End Region

#Region "Métodos Não Expostos"

    ''' <summary>
    ''' Maps an operation name to a permission. The user is loaded through Contexto._obterUsuario on
    ''' BDados first, so a failure in that lookup surfaces before the name is examined. Each of the
    ''' five listed names yields True, and any other name throws ErroGenericoException instead of
    ''' returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts as False, but every branch that does not throw sets it to True, so the method
        ' never returns False.
        Dim acessoPermitido As Boolean = False

        'Carrega os dados do Usuário da conexão
        Dim oUsuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Names are matched exactly as written under the file's Option Compare setting, Binary
        ' unless changed, so "consultar" in lower case falls to Case Else and throws.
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
                ' The suffix is joined to the name before formatting, so an unknown name such as
                ' "Listar" produces "O usuário não tem permissão para modulo  : Listar procure o
                ' suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        ' Reached only through one of the five listed names, each of which has set the flag to
        ' True.
        Return acessoPermitido

    End Function

#End Region


End Class
