' Moves ECFBO records between the application and SQL Server for the IECFDAL interface, keyed by a
' user code and a printer number. Each interface method asks ECFDALSQL for its text, builds a
' SqlCommand on the connection the caller passes in, binds parameters, executes it, and turns a
' SqlException into an ExecuteSqlException through ParaString.MergeSqlEParametro. The insert,
' update, delete and checksum-update methods get their commands from private builder functions
' that declare typed parameters without values, then fill every value by name, so a builder and
' the method that fills it must list the same names. Consultar, Obter, Existe and ObterNoCheckSum
' instead add a parameter only for a non-zero key and pass the same keys to ECFDALSQL, so on each
' call the text and the parameter set must agree. The class keeps no fields, and all state lives
' in the connection and the objects the caller passes in.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' SQL Server implementation of IECFDAL. All SQL text comes from ECFDALSQL, and every command runs
''' on BDados.Conexao, which must already be open because nothing here opens it. No command sets a
''' Transaction, and SqlClient rejects a command on a connection with a pending local transaction
''' unless the command is enlisted in it.
''' </summary>
Public Class ECFDALSqlServer
    Implements IECFDAL

    ''' <summary>
    ''' Returns an open reader on the caller's connection, and the caller owns it and must close it.
    ''' Without MARS the connection accepts no other command while a reader is open. The keys are
    ''' optional, and each zero or empty key widens the result.
    ''' </summary>
    Private Function IECFDAL_Consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoImpressora As Byte = 0, Optional ByVal NoSerie As String = "") As DbDataReader Implements IECFDAL._consultar
        ' Zero codes and an empty serial ask for an unfiltered list. The text builder must emit
        ' only the placeholders that the code below adds for these same arguments.
        Dim ComandoTexto As String = ECFDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoImpressora, NoSerie)
        ' CommandType stays Text and CommandTimeout stays at the SqlCommand default of 30 seconds.
        ' A query that runs longer fails with a timeout SqlException, which the Catch below wraps
        ' like any other server error.
        Dim Comando As New SqlClient.SqlCommand(ComandoTexto, BDados.Conexao)

        ' For an Int32, "<> Nothing" means "<> 0", so a zero user code means no filter and the
        ' parameter is left out. _consultarSQLSelect gets the same value, so the text and this
        ' parameter set must agree on when each filter is present.
        If CdPessoaUsuaria <> Nothing Then
            ' Worked example: CdPessoaUsuaria = 15, NoImpressora = 0 and NoSerie = "" add only
            ' @CdPessoaUsuaria with value 15. _consultarSQLSelect must then emit a single filter
            ' that names that parameter, because the server rejects a text that still refers to
            ' @NoImpressora or @NoSerie when neither was added.
            With Comando
                ' Add returns the new SqlParameter, and the next line finds the same object again
                ' by its name, so both strings must be spelled identically.
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' NoImpressora is a Byte, so only printers 1 to 255 can be filtered on, and 0 drops the
        ' filter. The value is sent as SQL int.
        If NoImpressora <> Nothing Then
            ' Worked example: printer 3 adds @NoImpressora with value 3. Every Byte value from 0
            ' to 255 fits in SQL int, so the widening loses nothing.
            With Comando
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        ' In VB a Nothing string equals String.Empty, so both Nothing and "" skip the
        ' serial-number filter.
        If NoSerie <> String.Empty Then
            ' VarChar is given no size, so SqlClient sizes the parameter from the length of
            ' NoSerie itself, and a 12-character serial goes out as 12 characters. The value is
            ' sent unchanged, with no trimming or case change here.
            With Comando
                .Parameters.Add("@NoSerie", SqlDbType.VarChar)
                .Parameters("@NoSerie").Value = NoSerie
            End With
        End If

        ' A SqlException is rethrown as ExecuteSqlException with a message built from the command
        ' and the error, keeping the SqlException as the inner exception. Every method in this
        ' class handles errors the same way.
        Try
            ' With the default CommandBehavior, closing the returned reader leaves BDados.Conexao
            ' open for the next command. Errors the server raises after the first result set
            ' surface later, during the caller's Read or NextResult, and the Catch below does not
            ' wrap those.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            ' A caller that needs the server error number or severity reads them from the
            ' InnerException after casting it back to SqlException.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            ' Any other exception leaves through this branch as the same exception object, not as
            ' ExecuteSqlException. One example is the InvalidOperationException raised when the
            ' connection is closed or another reader is still open on it.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches the record for one user and printer. The keys are ByRef but never written back. A
    ''' zero key drops its filter, as in IECFDAL_Consultar.
    ''' </summary>
    Private Function IECFDAL_Obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoImpressora As Byte) As DbDataReader Implements IECFDAL._obter
        ' The keys go into the text builder as well as into the parameter checks below, so both
        ' sides see the same zero or non-zero value for each key.
        Dim ComandoTexto As String = ECFDALSQL._obterSQLSelect(CdPessoaUsuaria, NoImpressora)
        ' The command is set up as in IECFDAL_Consultar, and the caller owns and closes the reader
        ' this method returns in the same way.
        Dim Comando As New SqlClient.SqlCommand(ComandoTexto, BDados.Conexao)

        ' The parameter names here are @CdPessoaUsuaria and @NoImpressora, without underscores,
        ' and must match the text from _obterSQLSelect.
        If CdPessoaUsuaria <> Nothing Then
            ' Worked example: user 7 with printer 2 binds @CdPessoaUsuaria = 7 and @NoImpressora =
            ' 2 and targets one record. User 7 with printer 0 binds only the user code, so the
            ' reader can hold more than one row, and a caller must not assume a single row.
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoImpressora <> Nothing Then
            With Comando
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' The reader is returned before any row is read, so an empty result is not an error
            ' here. The caller sees it as a first Read that returns False.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts ECFBO as a new row. Every parameter declared in ConsultarComandoIncluir gets a value
    ''' here. A new column therefore needs a parameter there and an assignment here, because
    ''' indexing a parameter name that was never added throws.
    ''' </summary>
    Private Sub IECFDAL_Incluir(ByRef BDados As BancoDeDados, ByRef ECFBO As ECFBO) Implements IECFDAL._incluir
        ' BDados.Conexao is read here, in the outer With, because inside the inner With ECFBO a
        ' leading dot refers to ECFBO instead.
        With BDados
            ' The builder returns a fresh command that has every parameter declared and no values.
            ' Each call therefore starts clean, and no value carries over from an earlier insert.
            Dim Comando As DbCommand = ConsultarComandoIncluir(.Conexao)
            ' ECFBO is ByRef but is only read in this block. Nothing is written back to it, so any
            ' column value the server produces on insert stays unknown to the object.
            With ECFBO
                ' Properties checked with IsDBNull pass DBNull through as NULL. Any other value,
                ' zero included, is sent as is.
                If Not IsDBNull(.AlT01) Then
                    ' IsDBNull from Microsoft.VisualBasic is True only for DBNull.Value and is
                    ' False for Nothing. Only a property that actually holds DBNull takes the NULL
                    ' branch.
                    Comando.Parameters("@Al_T01").Value = .AlT01
                Else
                    ' Convert.DBNull is the same object as DBNull.Value, and SqlClient sends it as
                    ' SQL NULL.
                    Comando.Parameters("@Al_T01").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT02) Then
                    ' Worked example for the decimal group: AlT02 = 17.5 reaches the server as
                    ' 17.5. No rounding happens in this method, so any rounding to the column's
                    ' scale is done by SQL Server during the insert.
                    Comando.Parameters("@Al_T02").Value = .AlT02
                Else
                    Comando.Parameters("@Al_T02").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT03) Then
                    Comando.Parameters("@Al_T03").Value = .AlT03
                Else
                    Comando.Parameters("@Al_T03").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT04) Then
                    Comando.Parameters("@Al_T04").Value = .AlT04
                Else
                    Comando.Parameters("@Al_T04").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT05) Then
                    Comando.Parameters("@Al_T05").Value = .AlT05
                Else
                    Comando.Parameters("@Al_T05").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT06) Then
                    Comando.Parameters("@Al_T06").Value = .AlT06
                Else
                    Comando.Parameters("@Al_T06").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT07) Then
                    Comando.Parameters("@Al_T07").Value = .AlT07
                Else
                    Comando.Parameters("@Al_T07").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT08) Then
                    Comando.Parameters("@Al_T08").Value = .AlT08
                Else
                    Comando.Parameters("@Al_T08").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT09) Then
                    Comando.Parameters("@Al_T09").Value = .AlT09
                Else
                    Comando.Parameters("@Al_T09").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT10) Then
                    Comando.Parameters("@Al_T10").Value = .AlT10
                Else
                    Comando.Parameters("@Al_T10").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT11) Then
                    Comando.Parameters("@Al_T11").Value = .AlT11
                Else
                    Comando.Parameters("@Al_T11").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT12) Then
                    Comando.Parameters("@Al_T12").Value = .AlT12
                Else
                    Comando.Parameters("@Al_T12").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT13) Then
                    Comando.Parameters("@Al_T13").Value = .AlT13
                Else
                    Comando.Parameters("@Al_T13").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT14) Then
                    Comando.Parameters("@Al_T14").Value = .AlT14
                Else
                    Comando.Parameters("@Al_T14").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT15) Then
                    Comando.Parameters("@Al_T15").Value = .AlT15
                Else
                    Comando.Parameters("@Al_T15").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT16) Then
                    Comando.Parameters("@Al_T16").Value = .AlT16
                Else
                    Comando.Parameters("@Al_T16").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT17) Then
                    Comando.Parameters("@Al_T17").Value = .AlT17
                Else
                    Comando.Parameters("@Al_T17").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT18) Then
                    Comando.Parameters("@Al_T18").Value = .AlT18
                Else
                    Comando.Parameters("@Al_T18").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT19) Then
                    Comando.Parameters("@Al_T19").Value = .AlT19
                Else
                    Comando.Parameters("@Al_T19").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT20) Then
                    ' AlT20 closes the group of twenty Al values. Nothing loops over them, so each
                    ' one needs its own declared parameter in both builders and its own assignment
                    ' here and in IECFDAL_Alterar.
                    Comando.Parameters("@Al_T20").Value = .AlT20
                Else
                    Comando.Parameters("@Al_T20").Value = Convert.DBNull
                End If
                ' For numeric codes, "<> Nothing" means non-zero, so a zero model code is stored
                ' as NULL, not 0, unlike the IsDBNull checks above.
                If .CdModeloECF <> Nothing Then
                    ' Worked example: CdModeloECF = 4 is written as 4, while CdModeloECF = 0 is
                    ' written as NULL. A model code of 0 can therefore never be stored through
                    ' this method.
                    Comando.Parameters("@Cd_ModeloECF").Value = .CdModeloECF
                Else
                    Comando.Parameters("@Cd_ModeloECF").Value = Convert.DBNull
                End If
                ' A zero user code is likewise stored as NULL.
                If .CdPessoaUsuaria <> Nothing Then
                    ' A zero user code also leaves the new row's user-code column NULL. If that
                    ' column does not accept NULL, the server rejects the insert and the caller
                    ' receives ExecuteSqlException.
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                ' Strings are tested only for Nothing. An empty string is stored as an empty
                ' string, and only Nothing becomes NULL.
                If .DsDataSWBasicoCriptografado IsNot Nothing Then
                    ' The value is written exactly as ECFBO holds it, and this method neither
                    ' encrypts nor decodes it. Its parameter is declared with size 50, so at most
                    ' 50 characters of it reach the column.
                    Comando.Parameters("@Ds_DataSWBasicoCriptografado").Value = .DsDataSWBasicoCriptografado
                Else
                    Comando.Parameters("@Ds_DataSWBasicoCriptografado").Value = Convert.DBNull
                End If
                If .DsDataUsuarioCriptografado IsNot Nothing Then
                    ' Like the other 50-character strings, a longer value is cut before sending
                    ' and is stored shortened without any error being raised.
                    Comando.Parameters("@Ds_DataUsuarioCriptografado").Value = .DsDataUsuarioCriptografado
                Else
                    Comando.Parameters("@Ds_DataUsuarioCriptografado").Value = Convert.DBNull
                End If
                If .DsFormaRecebimentoNotaCooperado IsNot Nothing Then
                    Comando.Parameters("@Ds_FormaRecebimentoNotaCooperado").Value = .DsFormaRecebimentoNotaCooperado
                Else
                    Comando.Parameters("@Ds_FormaRecebimentoNotaCooperado").Value = Convert.DBNull
                End If
                If .DsFormaRecebimentoVendaACredito IsNot Nothing Then
                    Comando.Parameters("@Ds_FormaRecebimentoVendaACredito").Value = .DsFormaRecebimentoVendaACredito
                Else
                    Comando.Parameters("@Ds_FormaRecebimentoVendaACredito").Value = Convert.DBNull
                End If
                If .DsGTotalCriptografado IsNot Nothing Then
                    Comando.Parameters("@Ds_GTotalCriptografado").Value = .DsGTotalCriptografado
                Else
                    Comando.Parameters("@Ds_GTotalCriptografado").Value = Convert.DBNull
                End If
                If .DsMarcaECF IsNot Nothing Then
                    Comando.Parameters("@Ds_MarcaECF").Value = .DsMarcaECF
                Else
                    Comando.Parameters("@Ds_MarcaECF").Value = Convert.DBNull
                End If
                If .DsMFAdicionalCriptografado IsNot Nothing Then
                    Comando.Parameters("@Ds_MFAdicionalCriptografado").Value = .DsMFAdicionalCriptografado
                Else
                    Comando.Parameters("@Ds_MFAdicionalCriptografado").Value = Convert.DBNull
                End If
                If .DsModeloECF IsNot Nothing Then
                    Comando.Parameters("@Ds_ModeloECF").Value = .DsModeloECF
                Else
                    Comando.Parameters("@Ds_ModeloECF").Value = Convert.DBNull
                End If
                If .DsTipoECF IsNot Nothing Then
                    ' Ds_TipoECF has the smallest declared size, 7. For example, a 10-character
                    ' value reaches the server as its first 7 characters only.
                    Comando.Parameters("@Ds_TipoECF").Value = .DsTipoECF
                Else
                    Comando.Parameters("@Ds_TipoECF").Value = Convert.DBNull
                End If
                If .DsVersaoSoftwareBasicoCriptografado IsNot Nothing Then
                    Comando.Parameters("@Ds_VersaoSoftwareBasicoCriptografado").Value = .DsVersaoSoftwareBasicoCriptografado
                Else
                    Comando.Parameters("@Ds_VersaoSoftwareBasicoCriptografado").Value = Convert.DBNull
                End If
                ' "<> Nothing" compares with the default value of the property's type, and that
                ' default is written as NULL instead of being stored.
                If .DtUltimoDiaAberto <> Nothing Then
                    ' The parameter is SqlDbType.Date, so only the calendar day is sent, and any
                    ' time of day carried by DtUltimoDiaAberto is dropped.
                    Comando.Parameters("@Dt_UltimoDiaAberto").Value = .DtUltimoDiaAberto
                Else
                    Comando.Parameters("@Dt_UltimoDiaAberto").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcEmitirComprovanteVinculadoVendasACredito) Then
                    ' Bit parameters send True as 1 and False as 0. For these flags, only DBNull
                    ' becomes NULL.
                    Comando.Parameters("@Ic_EmitirComprovanteVinculadoVendasACredito").Value = .IcEmitirComprovanteVinculadoVendasACredito
                Else
                    Comando.Parameters("@Ic_EmitirComprovanteVinculadoVendasACredito").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcEmitirTerceiraViaComprovanteVinculadoVendasACredito) Then
                    Comando.Parameters("@Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito").Value = .IcEmitirTerceiraViaComprovanteVinculadoVendasACredito
                Else
                    Comando.Parameters("@Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcImprimirNomeClienteFinalCFACredito) Then
                    Comando.Parameters("@Ic_ImprimirNomeClienteFinalCFACredito").Value = .IcImprimirNomeClienteFinalCFACredito
                Else
                    Comando.Parameters("@Ic_ImprimirNomeClienteFinalCFACredito").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcImprimirNomeCnpjEnderecoFinalCupom) Then
                    Comando.Parameters("@Ic_ImprimirNomeCnpjEnderecoFinalCupom").Value = .IcImprimirNomeCnpjEnderecoFinalCupom
                Else
                    Comando.Parameters("@Ic_ImprimirNomeCnpjEnderecoFinalCupom").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcMonitorarReducaoZPendente) Then
                    Comando.Parameters("@Ic_MonitorarReducaoZPendente").Value = .IcMonitorarReducaoZPendente
                Else
                    Comando.Parameters("@Ic_MonitorarReducaoZPendente").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    ' IcSincronizado is written as ECFBO holds it, and this method never sets or
                    ' clears it on its own.
                    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                ' The checksum is written exactly as ECFBO holds it, and a zero is stored as 0,
                ' not NULL.
                If Not IsDBNull(.NoChecksumPAF) Then
                    Comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
                Else
                    Comando.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
                End If
                ' Printer number 0 is written as NULL.
                If .NoImpressora <> Nothing Then
                    ' Worked example: printer 3 is written as 3 and printer 0 as NULL. A Byte
                    ' printer number can only carry 0 to 255, even though its parameter is
                    ' declared as int.
                    Comando.Parameters("@No_Impressora").Value = .NoImpressora
                Else
                    Comando.Parameters("@No_Impressora").Value = Convert.DBNull
                End If
                If .NoSerie IsNot Nothing Then
                    ' The serial number is declared with size 100 in the builder, so a longer
                    ' value is cut to 100 characters before it is sent.
                    Comando.Parameters("@No_Serie").Value = .NoSerie
                Else
                    Comando.Parameters("@No_Serie").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoCalculoTotalItem) Then
                    ' NoTipoCalculoTotalItem and NoTipoMonitoramentoPoucoPapel are sent as int
                    ' exactly as held. A zero is stored as 0, unlike the zero-to-NULL rule used
                    ' for the model code and the two keys.
                    Comando.Parameters("@No_TipoCalculoTotalItem").Value = .NoTipoCalculoTotalItem
                Else
                    Comando.Parameters("@No_TipoCalculoTotalItem").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoMonitoramentoPoucoPapel) Then
                    Comando.Parameters("@No_TipoMonitoramentoPoucoPapel").Value = .NoTipoMonitoramentoPoucoPapel
                Else
                    Comando.Parameters("@No_TipoMonitoramentoPoucoPapel").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT01) Then
                    ' The twenty Tp values go out as int and follow the DBNull-only rule, so a Tp
                    ' value of 0 is stored as 0.
                    Comando.Parameters("@Tp_T01").Value = .TpT01
                Else
                    Comando.Parameters("@Tp_T01").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT02) Then
                    Comando.Parameters("@Tp_T02").Value = .TpT02
                Else
                    Comando.Parameters("@Tp_T02").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT03) Then
                    Comando.Parameters("@Tp_T03").Value = .TpT03
                Else
                    Comando.Parameters("@Tp_T03").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT04) Then
                    Comando.Parameters("@Tp_T04").Value = .TpT04
                Else
                    Comando.Parameters("@Tp_T04").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT05) Then
                    Comando.Parameters("@Tp_T05").Value = .TpT05
                Else
                    Comando.Parameters("@Tp_T05").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT06) Then
                    Comando.Parameters("@Tp_T06").Value = .TpT06
                Else
                    Comando.Parameters("@Tp_T06").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT07) Then
                    Comando.Parameters("@Tp_T07").Value = .TpT07
                Else
                    Comando.Parameters("@Tp_T07").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT08) Then
                    Comando.Parameters("@Tp_T08").Value = .TpT08
                Else
                    Comando.Parameters("@Tp_T08").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT09) Then
                    Comando.Parameters("@Tp_T09").Value = .TpT09
                Else
                    Comando.Parameters("@Tp_T09").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT10) Then
                    Comando.Parameters("@Tp_T10").Value = .TpT10
                Else
                    Comando.Parameters("@Tp_T10").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT11) Then
                    Comando.Parameters("@Tp_T11").Value = .TpT11
                Else
                    Comando.Parameters("@Tp_T11").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT12) Then
                    Comando.Parameters("@Tp_T12").Value = .TpT12
                Else
                    Comando.Parameters("@Tp_T12").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT13) Then
                    Comando.Parameters("@Tp_T13").Value = .TpT13
                Else
                    Comando.Parameters("@Tp_T13").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT14) Then
                    Comando.Parameters("@Tp_T14").Value = .TpT14
                Else
                    Comando.Parameters("@Tp_T14").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT15) Then
                    Comando.Parameters("@Tp_T15").Value = .TpT15
                Else
                    Comando.Parameters("@Tp_T15").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT16) Then
                    Comando.Parameters("@Tp_T16").Value = .TpT16
                Else
                    Comando.Parameters("@Tp_T16").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT17) Then
                    Comando.Parameters("@Tp_T17").Value = .TpT17
                Else
                    Comando.Parameters("@Tp_T17").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT18) Then
                    Comando.Parameters("@Tp_T18").Value = .TpT18
                Else
                    Comando.Parameters("@Tp_T18").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT19) Then
                    Comando.Parameters("@Tp_T19").Value = .TpT19
                Else
                    Comando.Parameters("@Tp_T19").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT20) Then
                    Comando.Parameters("@Tp_T20").Value = .TpT20
                Else
                    Comando.Parameters("@Tp_T20").Value = Convert.DBNull
                End If
            End With
            Try
                ' The affected-row count that ExecuteNonQuery returns is discarded. A rule the
                ' server enforces, such as a duplicate key or a NOT NULL column, fails here as a
                ' SqlException and is rethrown wrapped.
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Updates a row with every value in ECFBO, using the same parameter list and the same null
    ''' rules as IECFDAL_Incluir. The WHERE of _consultarSQLUpdate decides which row is hit. The
    ''' affected-row count is not read, so an update that matches nothing ends without error.
    ''' </summary>
    Private Sub IECFDAL_Alterar(ByRef BDados As BancoDeDados, ByRef ECFBO As ECFBO) Implements IECFDAL._alterar
        With BDados
            Dim Comando As DbCommand
            ' As in the insert, BDados.Conexao is read in the outer With before the inner With
            ' ECFBO changes what a leading dot refers to.
            Comando = ConsultarComandoAtualizar(.Conexao)
            ' ECFBO is ByRef but is only read here and is never assigned back. After the call the
            ' object still holds the caller's values, not any value the server computed.
            With ECFBO
                If Not IsDBNull(.AlT01) Then
                    ' Every parameter value comes from ECFBO as it stands, so the caller must have
                    ' every field loaded before changing one. A field left at DBNull is sent as
                    ' NULL, not skipped.
                    Comando.Parameters("@Al_T01").Value = .AlT01
                Else
                    Comando.Parameters("@Al_T01").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT02) Then
                    Comando.Parameters("@Al_T02").Value = .AlT02
                Else
                    Comando.Parameters("@Al_T02").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT03) Then
                    Comando.Parameters("@Al_T03").Value = .AlT03
                Else
                    Comando.Parameters("@Al_T03").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT04) Then
                    Comando.Parameters("@Al_T04").Value = .AlT04
                Else
                    Comando.Parameters("@Al_T04").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT05) Then
                    Comando.Parameters("@Al_T05").Value = .AlT05
                Else
                    Comando.Parameters("@Al_T05").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT06) Then
                    Comando.Parameters("@Al_T06").Value = .AlT06
                Else
                    Comando.Parameters("@Al_T06").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT07) Then
                    Comando.Parameters("@Al_T07").Value = .AlT07
                Else
                    Comando.Parameters("@Al_T07").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT08) Then
                    Comando.Parameters("@Al_T08").Value = .AlT08
                Else
                    Comando.Parameters("@Al_T08").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT09) Then
                    Comando.Parameters("@Al_T09").Value = .AlT09
                Else
                    Comando.Parameters("@Al_T09").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT10) Then
                    Comando.Parameters("@Al_T10").Value = .AlT10
                Else
                    Comando.Parameters("@Al_T10").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT11) Then
                    Comando.Parameters("@Al_T11").Value = .AlT11
                Else
                    Comando.Parameters("@Al_T11").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT12) Then
                    Comando.Parameters("@Al_T12").Value = .AlT12
                Else
                    Comando.Parameters("@Al_T12").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT13) Then
                    Comando.Parameters("@Al_T13").Value = .AlT13
                Else
                    Comando.Parameters("@Al_T13").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT14) Then
                    Comando.Parameters("@Al_T14").Value = .AlT14
                Else
                    Comando.Parameters("@Al_T14").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT15) Then
                    Comando.Parameters("@Al_T15").Value = .AlT15
                Else
                    Comando.Parameters("@Al_T15").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT16) Then
                    Comando.Parameters("@Al_T16").Value = .AlT16
                Else
                    Comando.Parameters("@Al_T16").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT17) Then
                    Comando.Parameters("@Al_T17").Value = .AlT17
                Else
                    Comando.Parameters("@Al_T17").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT18) Then
                    Comando.Parameters("@Al_T18").Value = .AlT18
                Else
                    Comando.Parameters("@Al_T18").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT19) Then
                    Comando.Parameters("@Al_T19").Value = .AlT19
                Else
                    Comando.Parameters("@Al_T19").Value = Convert.DBNull
                End If
                If Not IsDBNull(.AlT20) Then
                    Comando.Parameters("@Al_T20").Value = .AlT20
                Else
                    Comando.Parameters("@Al_T20").Value = Convert.DBNull
                End If
                ' As in the insert, a zero model code, user code or printer number is sent as
                ' NULL.
                If .CdModeloECF <> Nothing Then
                    Comando.Parameters("@Cd_ModeloECF").Value = .CdModeloECF
                Else
                    Comando.Parameters("@Cd_ModeloECF").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> Nothing Then
                    ' If _consultarSQLUpdate finds the row with an = comparison on
                    ' @Cd_PessoaUsuaria, a zero user code is sent as NULL. Under the default
                    ' ANSI_NULLS setting it then matches no row, and the update ends without
                    ' error.
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .DsDataSWBasicoCriptografado IsNot Nothing Then
                    ' The update declares the same string sizes as the insert, so a value that is
                    ' cut on insert is cut the same way here.
                    Comando.Parameters("@Ds_DataSWBasicoCriptografado").Value = .DsDataSWBasicoCriptografado
                Else
                    Comando.Parameters("@Ds_DataSWBasicoCriptografado").Value = Convert.DBNull
                End If
                If .DsDataUsuarioCriptografado IsNot Nothing Then
                    Comando.Parameters("@Ds_DataUsuarioCriptografado").Value = .DsDataUsuarioCriptografado
                Else
                    Comando.Parameters("@Ds_DataUsuarioCriptografado").Value = Convert.DBNull
                End If
                If .DsFormaRecebimentoNotaCooperado IsNot Nothing Then
                    Comando.Parameters("@Ds_FormaRecebimentoNotaCooperado").Value = .DsFormaRecebimentoNotaCooperado
                Else
                    Comando.Parameters("@Ds_FormaRecebimentoNotaCooperado").Value = Convert.DBNull
                End If
                If .DsFormaRecebimentoVendaACredito IsNot Nothing Then
                    Comando.Parameters("@Ds_FormaRecebimentoVendaACredito").Value = .DsFormaRecebimentoVendaACredito
                Else
                    Comando.Parameters("@Ds_FormaRecebimentoVendaACredito").Value = Convert.DBNull
                End If
                If .DsGTotalCriptografado IsNot Nothing Then
                    Comando.Parameters("@Ds_GTotalCriptografado").Value = .DsGTotalCriptografado
                Else
                    Comando.Parameters("@Ds_GTotalCriptografado").Value = Convert.DBNull
                End If
                If .DsMarcaECF IsNot Nothing Then
                    Comando.Parameters("@Ds_MarcaECF").Value = .DsMarcaECF
                Else
                    Comando.Parameters("@Ds_MarcaECF").Value = Convert.DBNull
                End If
                If .DsMFAdicionalCriptografado IsNot Nothing Then
                    Comando.Parameters("@Ds_MFAdicionalCriptografado").Value = .DsMFAdicionalCriptografado
                Else
                    Comando.Parameters("@Ds_MFAdicionalCriptografado").Value = Convert.DBNull
                End If
                If .DsModeloECF IsNot Nothing Then
                    Comando.Parameters("@Ds_ModeloECF").Value = .DsModeloECF
                Else
                    Comando.Parameters("@Ds_ModeloECF").Value = Convert.DBNull
                End If
                If .DsTipoECF IsNot Nothing Then
                    Comando.Parameters("@Ds_TipoECF").Value = .DsTipoECF
                Else
                    Comando.Parameters("@Ds_TipoECF").Value = Convert.DBNull
                End If
                If .DsVersaoSoftwareBasicoCriptografado IsNot Nothing Then
                    Comando.Parameters("@Ds_VersaoSoftwareBasicoCriptografado").Value = .DsVersaoSoftwareBasicoCriptografado
                Else
                    Comando.Parameters("@Ds_VersaoSoftwareBasicoCriptografado").Value = Convert.DBNull
                End If
                If .DtUltimoDiaAberto <> Nothing Then
                    Comando.Parameters("@Dt_UltimoDiaAberto").Value = .DtUltimoDiaAberto
                Else
                    Comando.Parameters("@Dt_UltimoDiaAberto").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcEmitirComprovanteVinculadoVendasACredito) Then
                    Comando.Parameters("@Ic_EmitirComprovanteVinculadoVendasACredito").Value = .IcEmitirComprovanteVinculadoVendasACredito
                Else
                    Comando.Parameters("@Ic_EmitirComprovanteVinculadoVendasACredito").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcEmitirTerceiraViaComprovanteVinculadoVendasACredito) Then
                    Comando.Parameters("@Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito").Value = .IcEmitirTerceiraViaComprovanteVinculadoVendasACredito
                Else
                    Comando.Parameters("@Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcImprimirNomeClienteFinalCFACredito) Then
                    Comando.Parameters("@Ic_ImprimirNomeClienteFinalCFACredito").Value = .IcImprimirNomeClienteFinalCFACredito
                Else
                    Comando.Parameters("@Ic_ImprimirNomeClienteFinalCFACredito").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcImprimirNomeCnpjEnderecoFinalCupom) Then
                    Comando.Parameters("@Ic_ImprimirNomeCnpjEnderecoFinalCupom").Value = .IcImprimirNomeCnpjEnderecoFinalCupom
                Else
                    Comando.Parameters("@Ic_ImprimirNomeCnpjEnderecoFinalCupom").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcMonitorarReducaoZPendente) Then
                    Comando.Parameters("@Ic_MonitorarReducaoZPendente").Value = .IcMonitorarReducaoZPendente
                Else
                    Comando.Parameters("@Ic_MonitorarReducaoZPendente").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoChecksumPAF) Then
                    ' The update writes the checksum that ECFBO holds and does not run the
                    ' row-checksum update. That is the separate
                    ' IECFDAL_AtualizarCheckSumDeRegistroPAF call.
                    Comando.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
                Else
                    Comando.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
                End If
                If .NoImpressora <> Nothing Then
                    ' The printer number is both a written value and, with the user code, one of
                    ' the two keys the other methods take. A zero is sent as NULL here, just like
                    ' a zero user code.
                    Comando.Parameters("@No_Impressora").Value = .NoImpressora
                Else
                    Comando.Parameters("@No_Impressora").Value = Convert.DBNull
                End If
                If .NoSerie IsNot Nothing Then
                    ' A serial number of Nothing goes out as NULL, so the stored serial is
                    ' replaced with NULL if the text sets that column from @No_Serie.
                    Comando.Parameters("@No_Serie").Value = .NoSerie
                Else
                    Comando.Parameters("@No_Serie").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoCalculoTotalItem) Then
                    Comando.Parameters("@No_TipoCalculoTotalItem").Value = .NoTipoCalculoTotalItem
                Else
                    Comando.Parameters("@No_TipoCalculoTotalItem").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoTipoMonitoramentoPoucoPapel) Then
                    Comando.Parameters("@No_TipoMonitoramentoPoucoPapel").Value = .NoTipoMonitoramentoPoucoPapel
                Else
                    Comando.Parameters("@No_TipoMonitoramentoPoucoPapel").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT01) Then
                    Comando.Parameters("@Tp_T01").Value = .TpT01
                Else
                    Comando.Parameters("@Tp_T01").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT02) Then
                    Comando.Parameters("@Tp_T02").Value = .TpT02
                Else
                    Comando.Parameters("@Tp_T02").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT03) Then
                    Comando.Parameters("@Tp_T03").Value = .TpT03
                Else
                    Comando.Parameters("@Tp_T03").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT04) Then
                    Comando.Parameters("@Tp_T04").Value = .TpT04
                Else
                    Comando.Parameters("@Tp_T04").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT05) Then
                    Comando.Parameters("@Tp_T05").Value = .TpT05
                Else
                    Comando.Parameters("@Tp_T05").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT06) Then
                    Comando.Parameters("@Tp_T06").Value = .TpT06
                Else
                    Comando.Parameters("@Tp_T06").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT07) Then
                    Comando.Parameters("@Tp_T07").Value = .TpT07
                Else
                    Comando.Parameters("@Tp_T07").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT08) Then
                    Comando.Parameters("@Tp_T08").Value = .TpT08
                Else
                    Comando.Parameters("@Tp_T08").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT09) Then
                    Comando.Parameters("@Tp_T09").Value = .TpT09
                Else
                    Comando.Parameters("@Tp_T09").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT10) Then
                    Comando.Parameters("@Tp_T10").Value = .TpT10
                Else
                    Comando.Parameters("@Tp_T10").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT11) Then
                    Comando.Parameters("@Tp_T11").Value = .TpT11
                Else
                    Comando.Parameters("@Tp_T11").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT12) Then
                    Comando.Parameters("@Tp_T12").Value = .TpT12
                Else
                    Comando.Parameters("@Tp_T12").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT13) Then
                    Comando.Parameters("@Tp_T13").Value = .TpT13
                Else
                    Comando.Parameters("@Tp_T13").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT14) Then
                    Comando.Parameters("@Tp_T14").Value = .TpT14
                Else
                    Comando.Parameters("@Tp_T14").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT15) Then
                    Comando.Parameters("@Tp_T15").Value = .TpT15
                Else
                    Comando.Parameters("@Tp_T15").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT16) Then
                    Comando.Parameters("@Tp_T16").Value = .TpT16
                Else
                    Comando.Parameters("@Tp_T16").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT17) Then
                    Comando.Parameters("@Tp_T17").Value = .TpT17
                Else
                    Comando.Parameters("@Tp_T17").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT18) Then
                    Comando.Parameters("@Tp_T18").Value = .TpT18
                Else
                    Comando.Parameters("@Tp_T18").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT19) Then
                    Comando.Parameters("@Tp_T19").Value = .TpT19
                Else
                    Comando.Parameters("@Tp_T19").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TpT20) Then
                    Comando.Parameters("@Tp_T20").Value = .TpT20
                Else
                    Comando.Parameters("@Tp_T20").Value = Convert.DBNull
                End If
            End With
            Try
                ' No transaction is set, so this update commits on its own as soon as
                ' ExecuteNonQuery returns. A caller that combines it with other calls gets no
                ' joint rollback.
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes the row for one user and printer. Both keys are assigned unconditionally, so a zero
    ''' key reaches the server as 0, not as NULL as in the insert. The affected-row count is not
    ''' read, so deleting a row that does not exist ends without error.
    ''' </summary>
    Private Sub IECFDAL_Excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoImpressora As Byte) Implements IECFDAL._excluir
        With BDados
            Dim Comando As DbCommand
            ' The keys are handed to the builder, but their values reach the command only through
            ' the two assignments below.
            Comando = ConsultarComandoExcluir(.Conexao, CdPessoaUsuaria, NoImpressora)
            ' Worked example: user 7 with printer 2 sends @Cd_PessoaUsuaria = 7 and @No_Impressora
            ' = 2. User 7 with printer 0 sends 0 for the printer. The delete text is fixed and
            ' receives both keys, so a zero key does not widen it the way a zero key widens
            ' IECFDAL_Consultar.
            Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            Comando.Parameters("@No_Impressora").Value = NoImpressora
            Try
                ' The affected-row count is dropped. If another table still refers to the row
                ' through a foreign key, the server rejects the delete and it surfaces as
                ' ExecuteSqlException.
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns True when the lookup returns a non-empty first column in its first row. A zero key
    ''' drops its filter, so calling it with both keys zero asks whether the unfiltered query
    ''' returns anything.
    ''' </summary>
    Private Function IECFDAL_Existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoImpressora As Byte) As Boolean Implements IECFDAL._existe
        Dim ComandoTexto As String = ECFDALSQL._existeSQLSelect(CdPessoaUsuaria, NoImpressora)
        Dim Comando As New SqlClient.SqlCommand(ComandoTexto, BDados.Conexao)

        ' Same zero-means-no-filter rule and the same parameter names as IECFDAL_Obter.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoImpressora <> Nothing Then
            With Comando
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        ' ExecuteScalar reads only the first column of the first row and ignores the rest. A
        ' lookup that matches many rows still yields one value.
        Try
            ' ExecuteScalar returns Nothing when no row comes back. VB treats a Nothing string as
            ' equal to String.Empty, so both no row and an empty first column return False.
            Dim Cd_Retonado As String = Comando.ExecuteScalar()
            ' Worked example: a first column of 12 becomes "12" and returns True. Even a value of
            ' 0 becomes "0", which is not empty, so it also returns True. A NULL first column
            ' cannot be converted to String and raises InvalidCastException, which the generic
            ' Catch rethrows unwrapped.
            If Cd_Retonado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a single integer from the _consultarSQLSelectIdentificador text, with no parameters.
    ''' </summary>
    Private Function IECFDAL_ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IECFDAL._consultarIdentificador
        ' _consultarSQLSelectIdentificador takes no arguments, so the same text runs on every call
        ' and no parameters are added.
        Dim ComandoTexto As String = ECFDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlClient.SqlCommand(ComandoTexto, BDados.Conexao)

        ' The Object result is converted to Integer implicitly. A NULL result does not convert and
        ' raises InvalidCastException, and a value outside the Int32 range raises
        ' OverflowException. Neither is a SqlException, so both leave unwrapped through the
        ' generic Catch.
        Try
            ' When the query returns no row, Nothing converts to 0, so the caller gets 0 rather
            ' than an exception.
            Return Comando.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored PAF checksum for one user and printer, or 0 when the value is NULL or no
    ''' row matches.
    ''' </summary>
    Private Function IECFDAL_ObterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoImpressora As Byte) As Integer Implements IECFDAL._obterNoCheckSum
        ' The keys reach the text builder too, so it can leave out the filter for a zero key, in
        ' step with the parameter checks below.
        Dim ComandoTexto As String = ECFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoImpressora)
        Dim Comando As New SqlClient.SqlCommand(ComandoTexto, BDados.Conexao)

        ' A zero key drops its filter. With both keys zero, the result is the first column of the
        ' first row of the unfiltered query.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoImpressora <> Nothing Then
            With Comando
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        ' Both runs use the same command and the same parameter values. If the row changes between
        ' them, the null test and the returned number reflect different states of the data.
        Try
            ' The query runs twice, once for the null test and once for the value, so the number
            ' returned comes from the second run. DBNull gives 0. No row at all also gives 0:
            ' IsDBNull(Nothing) is False, and CType(Nothing, Int32) is 0.
            If IsDBNull(Comando.ExecuteScalar()) Then
                ' A stored 0, a NULL and a missing row all come back as 0, so the caller cannot
                ' tell these three cases apart from the result.
                Return 0
            Else
                ' CType turns the Object result into Int32. A value outside the Int32 range raises
                ' OverflowException, which leaves through the generic Catch unwrapped.
                Return CType(Comando.ExecuteScalar(), Int32)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the row-checksum update for one user and printer. Only the two keys are sent. The other
    ''' ECFBO fields do not reach the server here, so whatever the update writes comes from the
    ''' command text.
    ''' </summary>
    Private Sub IECFDAL_AtualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ECFBO As ECFBO) Implements IECFDAL._atualizarCheckSumDeRegistroPAF
        With BDados
            ' The builder declares @Cd_PessoaUsuaria and @No_Impressora without values, and the
            ' two If blocks below give each of them a value before execution.
            Dim Comando As DbCommand = ObterComandoCheckSumDeRegistroPAF(.Conexao)
            With ECFBO
                ' A zero user code or printer number is sent as NULL.
                If .CdPessoaUsuaria <> Nothing Then
                    ' Worked example: user 7 with printer 2 binds 7 and 2. With printer 0 the
                    ' printer parameter is NULL, and how the text treats a NULL key decides which
                    ' rows, if any, get a new checksum.
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .NoImpressora <> Nothing Then
                    Comando.Parameters("@No_Impressora").Value = .NoImpressora
                Else
                    Comando.Parameters("@No_Impressora").Value = Convert.DBNull
                End If
            End With
            Try
                ' Nothing is read back, so the new checksum is not copied into ECFBO. A caller
                ' that needs it can fetch it with IECFDAL_ObterNoCheckSum.
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the table-checksum update. The command has no parameters, so its scope is set entirely
    ''' by the _selectUpDateCheckSumDeTabelaPAFSQL text.
    ''' </summary>
    Private Sub IECFDAL_AtualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IECFDAL._atualizarCheckSumDeTabelaPAF
        With BDados
            ' The whole update runs as one ExecuteNonQuery, committing on its own because no
            ' transaction is set, over whatever rows the text selects.
            Dim Comando As DbCommand = ObterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
            Try
                Comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the table check query returns 0, or returns no row (see the
    ''' comparison below).
    ''' </summary>
    Private Function IECFDAL_ValidarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IECFDAL._validarCheckSumDeTabelaPAF
        ' _selectValidarCheckSumDeTabelaPAFSQL takes no arguments and no parameters are added, so
        ' every call runs the same check.
        Dim ComandoTexto As String = ECFDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlClient.SqlCommand(ComandoTexto, BDados.Conexao)
        ' Starts False, and only a 0 result turns it True.
        Dim Validou As Boolean = False
        Try
            ' ExecuteScalar returns Object, so this comparison with 0 is late-bound. A query that
            ' yields no row returns Nothing, which also compares equal to 0 and counts as valid.
            ' Any non-zero result makes the method return False.
            If Comando.ExecuteScalar() = 0 Then
                ' Worked example: a result of 0 sets True, while 1, 5 or -1 leave Validou False. A
                ' NULL result cannot be compared late-bound with 0 and raises InvalidCastException
                ' instead of returning either value.
                Validou = True
            End If
            Return Validou
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks the checksum of the row for ECFBO's user and printer. Only those two values are read
    ''' from ECFBO.
    ''' </summary>
    Private Function IECFDAL_ValidarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ECFBO As ECFBO) As Boolean Implements IECFDAL._validarCheckSumDeRegistroPAF
        ' This text is built without the keys, unlike the lookups that pass them to ECFDALSQL, so
        ' its filter shape is the same on every call.
        Dim ComandoTexto As String = ECFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlClient.SqlCommand(ComandoTexto, BDados.Conexao)
        ' Declared without an initializer, it starts at the Boolean default of False, the same
        ' value the table check sets explicitly.
        Dim Validou As Boolean
        With ECFBO
            ' Parameter names here use underscores (@Cd_PessoaUsuaria, @No_Impressora), unlike the
            ' lookups above, and they must match the text of
            ' _selectValidarCheckSumDeRegistroPAFSQL. That text is built without arguments, so a
            ' zero key does not remove its filter from the SQL. It only leaves the parameter
            ' unset.
            If .CdPessoaUsuaria <> Nothing Then
                ' If the text names @Cd_PessoaUsuaria and a zero user code adds nothing here, SQL
                ' Server rejects the batch, and the error comes back as ExecuteSqlException.
                Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            If .NoImpressora <> Nothing Then
                ' The printer number goes as bigint here, while every other method sends it as
                ' int.
                Comando.Parameters.Add("@No_Impressora", SqlDbType.BigInt)
                ' The Byte widens into the bigint parameter without loss, and the server then
                ' compares it with the column's own type.
                Comando.Parameters("@No_Impressora").Value = .NoImpressora
            End If
        End With
        Try
            ' As in the table check, 0 means the row passed. An empty result also compares equal
            ' to 0 here. Any other value leaves Validou at its default of False.
            If Comando.ExecuteScalar() = 0 Then
                ' Worked example: a result of 0 and an empty result both give True, while 3 gives
                ' False. A NULL result raises InvalidCastException from the late-bound comparison,
                ' as in the table check.
                Validou = True
            End If
            Return Validou
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with one typed parameter per column. The fourth argument names a
    ''' source column, which only a data adapter reads, and these commands are executed directly.
    ''' Decimal parameters set no precision or scale, so SqlClient takes them from the assigned
    ''' value. The size has no effect on int, bit and date parameters.
    ''' </summary>
    Private Function ConsultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        ' The insert text must refer only to parameters declared below. A declared parameter the
        ' text does not use is still sent and is simply unused, but a placeholder with no declared
        ' parameter fails on the server.
        Dim ComandoTexto As String = ECFDALSQL._consultarSQLInsert()
        Dim Comando As New SqlClient.SqlCommand(ComandoTexto, conexao)

        ' Parameters are bound by name, so the order of these Add calls need not follow the column
        ' order in the insert text.
        Comando.Parameters.Add("@Al_T01", SqlDbType.Decimal, 15, "Al_T01")
        Comando.Parameters.Add("@Al_T02", SqlDbType.Decimal, 15, "Al_T02")
        Comando.Parameters.Add("@Al_T03", SqlDbType.Decimal, 15, "Al_T03")
        Comando.Parameters.Add("@Al_T04", SqlDbType.Decimal, 15, "Al_T04")
        Comando.Parameters.Add("@Al_T05", SqlDbType.Decimal, 15, "Al_T05")
        Comando.Parameters.Add("@Al_T06", SqlDbType.Decimal, 15, "Al_T06")
        Comando.Parameters.Add("@Al_T07", SqlDbType.Decimal, 15, "Al_T07")
        Comando.Parameters.Add("@Al_T08", SqlDbType.Decimal, 15, "Al_T08")
        Comando.Parameters.Add("@Al_T09", SqlDbType.Decimal, 15, "Al_T09")
        Comando.Parameters.Add("@Al_T10", SqlDbType.Decimal, 15, "Al_T10")
        Comando.Parameters.Add("@Al_T11", SqlDbType.Decimal, 15, "Al_T11")
        Comando.Parameters.Add("@Al_T12", SqlDbType.Decimal, 15, "Al_T12")
        Comando.Parameters.Add("@Al_T13", SqlDbType.Decimal, 15, "Al_T13")
        Comando.Parameters.Add("@Al_T14", SqlDbType.Decimal, 15, "Al_T14")
        Comando.Parameters.Add("@Al_T15", SqlDbType.Decimal, 15, "Al_T15")
        Comando.Parameters.Add("@Al_T16", SqlDbType.Decimal, 15, "Al_T16")
        Comando.Parameters.Add("@Al_T17", SqlDbType.Decimal, 15, "Al_T17")
        Comando.Parameters.Add("@Al_T18", SqlDbType.Decimal, 15, "Al_T18")
        Comando.Parameters.Add("@Al_T19", SqlDbType.Decimal, 15, "Al_T19")
        Comando.Parameters.Add("@Al_T20", SqlDbType.Decimal, 15, "Al_T20")
        Comando.Parameters.Add("@Cd_ModeloECF", SqlDbType.Int, 10, "Cd_ModeloECF")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' For varchar parameters the size is the maximum length sent, so a longer value is cut to
        ' it. Keep each size in step with its column.
        Comando.Parameters.Add("@Ds_DataSWBasicoCriptografado", SqlDbType.VarChar, 50, "Ds_DataSWBasicoCriptografado")
        Comando.Parameters.Add("@Ds_DataUsuarioCriptografado", SqlDbType.VarChar, 50, "Ds_DataUsuarioCriptografado")
        ' The two Ds_FormaRecebimento parameters allow 30 characters each, so a 35-character value
        ' loses its last 5 characters when sent.
        Comando.Parameters.Add("@Ds_FormaRecebimentoNotaCooperado", SqlDbType.VarChar, 30, "Ds_FormaRecebimentoNotaCooperado")
        Comando.Parameters.Add("@Ds_FormaRecebimentoVendaACredito", SqlDbType.VarChar, 30, "Ds_FormaRecebimentoVendaACredito")
        Comando.Parameters.Add("@Ds_GTotalCriptografado", SqlDbType.VarChar, 50, "Ds_GTotalCriptografado")
        Comando.Parameters.Add("@Ds_MarcaECF", SqlDbType.VarChar, 15, "Ds_MarcaECF")
        Comando.Parameters.Add("@Ds_MFAdicionalCriptografado", SqlDbType.VarChar, 50, "Ds_MFAdicionalCriptografado")
        Comando.Parameters.Add("@Ds_ModeloECF", SqlDbType.VarChar, 20, "Ds_ModeloECF")
        Comando.Parameters.Add("@Ds_TipoECF", SqlDbType.VarChar, 7, "Ds_TipoECF")
        Comando.Parameters.Add("@Ds_VersaoSoftwareBasicoCriptografado", SqlDbType.VarChar, 50, "Ds_VersaoSoftwareBasicoCriptografado")
        Comando.Parameters.Add("@Dt_UltimoDiaAberto", SqlDbType.Date, 10, "Dt_UltimoDiaAberto")
        Comando.Parameters.Add("@Ic_EmitirComprovanteVinculadoVendasACredito", SqlDbType.Bit, 6, "Ic_EmitirComprovanteVinculadoVendasACredito")
        Comando.Parameters.Add("@Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito", SqlDbType.Bit, 6, "Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito")
        Comando.Parameters.Add("@Ic_ImprimirNomeClienteFinalCFACredito", SqlDbType.Bit, 6, "Ic_ImprimirNomeClienteFinalCFACredito")
        Comando.Parameters.Add("@Ic_ImprimirNomeCnpjEnderecoFinalCupom", SqlDbType.Bit, 6, "Ic_ImprimirNomeCnpjEnderecoFinalCupom")
        Comando.Parameters.Add("@Ic_MonitorarReducaoZPendente", SqlDbType.Bit, 6, "Ic_MonitorarReducaoZPendente")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' No_ChecksumPAF is an ordinary column parameter here, so insert and update store whatever
        ' checksum ECFBO holds. The separate row and table checksum methods run their own text.
        Comando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        ' The printer number is declared as int, although every method receives it as a Byte.
        ' Values sent are therefore limited to 0 to 255, even though the parameter accepts the
        ' full int range.
        Comando.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        ' Size 100 here is set independently of the lookup in IECFDAL_Consultar, which sends
        ' @NoSerie without a size. The two limits are not tied to each other.
        Comando.Parameters.Add("@No_Serie", SqlDbType.VarChar, 100, "No_Serie")
        Comando.Parameters.Add("@No_TipoCalculoTotalItem", SqlDbType.Int, 10, "No_TipoCalculoTotalItem")
        Comando.Parameters.Add("@No_TipoMonitoramentoPoucoPapel", SqlDbType.Int, 10, "No_TipoMonitoramentoPoucoPapel")
        Comando.Parameters.Add("@Tp_T01", SqlDbType.Int, 10, "Tp_T01")
        Comando.Parameters.Add("@Tp_T02", SqlDbType.Int, 10, "Tp_T02")
        Comando.Parameters.Add("@Tp_T03", SqlDbType.Int, 10, "Tp_T03")
        Comando.Parameters.Add("@Tp_T04", SqlDbType.Int, 10, "Tp_T04")
        Comando.Parameters.Add("@Tp_T05", SqlDbType.Int, 10, "Tp_T05")
        Comando.Parameters.Add("@Tp_T06", SqlDbType.Int, 10, "Tp_T06")
        Comando.Parameters.Add("@Tp_T07", SqlDbType.Int, 10, "Tp_T07")
        Comando.Parameters.Add("@Tp_T08", SqlDbType.Int, 10, "Tp_T08")
        Comando.Parameters.Add("@Tp_T09", SqlDbType.Int, 10, "Tp_T09")
        Comando.Parameters.Add("@Tp_T10", SqlDbType.Int, 10, "Tp_T10")
        Comando.Parameters.Add("@Tp_T11", SqlDbType.Int, 10, "Tp_T11")
        Comando.Parameters.Add("@Tp_T12", SqlDbType.Int, 10, "Tp_T12")
        Comando.Parameters.Add("@Tp_T13", SqlDbType.Int, 10, "Tp_T13")
        Comando.Parameters.Add("@Tp_T14", SqlDbType.Int, 10, "Tp_T14")
        Comando.Parameters.Add("@Tp_T15", SqlDbType.Int, 10, "Tp_T15")
        Comando.Parameters.Add("@Tp_T16", SqlDbType.Int, 10, "Tp_T16")
        Comando.Parameters.Add("@Tp_T17", SqlDbType.Int, 10, "Tp_T17")
        Comando.Parameters.Add("@Tp_T18", SqlDbType.Int, 10, "Tp_T18")
        Comando.Parameters.Add("@Tp_T19", SqlDbType.Int, 10, "Tp_T19")
        Comando.Parameters.Add("@Tp_T20", SqlDbType.Int, 10, "Tp_T20")

        ' The command returns with every parameter declared and none given a value.
        ' IECFDAL_Incluir assigns all of them before executing.
        Return Comando
    End Function

    ''' <summary>
    ''' Declares the same parameter list as ConsultarComandoIncluir, and the update text must use
    ''' the same names. A change to one list belongs in the other and in both assignment blocks.
    ''' </summary>
    Private Function ConsultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        ' _consultarSQLUpdate takes no arguments, so its text is the same on every call, and each
        ' change reaches the server only through parameter values.
        Dim ComandoTexto As String = ECFDALSQL._consultarSQLUpdate()
        Dim Comando As New SqlClient.SqlCommand(ComandoTexto, conexao)

        ' These declarations repeat ConsultarComandoIncluir line by line with the same types and
        ' sizes, so both statements type and truncate values identically.
        Comando.Parameters.Add("@Al_T01", SqlDbType.Decimal, 15, "Al_T01")
        Comando.Parameters.Add("@Al_T02", SqlDbType.Decimal, 15, "Al_T02")
        Comando.Parameters.Add("@Al_T03", SqlDbType.Decimal, 15, "Al_T03")
        Comando.Parameters.Add("@Al_T04", SqlDbType.Decimal, 15, "Al_T04")
        Comando.Parameters.Add("@Al_T05", SqlDbType.Decimal, 15, "Al_T05")
        Comando.Parameters.Add("@Al_T06", SqlDbType.Decimal, 15, "Al_T06")
        Comando.Parameters.Add("@Al_T07", SqlDbType.Decimal, 15, "Al_T07")
        Comando.Parameters.Add("@Al_T08", SqlDbType.Decimal, 15, "Al_T08")
        Comando.Parameters.Add("@Al_T09", SqlDbType.Decimal, 15, "Al_T09")
        Comando.Parameters.Add("@Al_T10", SqlDbType.Decimal, 15, "Al_T10")
        Comando.Parameters.Add("@Al_T11", SqlDbType.Decimal, 15, "Al_T11")
        Comando.Parameters.Add("@Al_T12", SqlDbType.Decimal, 15, "Al_T12")
        Comando.Parameters.Add("@Al_T13", SqlDbType.Decimal, 15, "Al_T13")
        Comando.Parameters.Add("@Al_T14", SqlDbType.Decimal, 15, "Al_T14")
        Comando.Parameters.Add("@Al_T15", SqlDbType.Decimal, 15, "Al_T15")
        Comando.Parameters.Add("@Al_T16", SqlDbType.Decimal, 15, "Al_T16")
        Comando.Parameters.Add("@Al_T17", SqlDbType.Decimal, 15, "Al_T17")
        Comando.Parameters.Add("@Al_T18", SqlDbType.Decimal, 15, "Al_T18")
        Comando.Parameters.Add("@Al_T19", SqlDbType.Decimal, 15, "Al_T19")
        Comando.Parameters.Add("@Al_T20", SqlDbType.Decimal, 15, "Al_T20")
        Comando.Parameters.Add("@Cd_ModeloECF", SqlDbType.Int, 10, "Cd_ModeloECF")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ds_DataSWBasicoCriptografado", SqlDbType.VarChar, 50, "Ds_DataSWBasicoCriptografado")
        Comando.Parameters.Add("@Ds_DataUsuarioCriptografado", SqlDbType.VarChar, 50, "Ds_DataUsuarioCriptografado")
        Comando.Parameters.Add("@Ds_FormaRecebimentoNotaCooperado", SqlDbType.VarChar, 30, "Ds_FormaRecebimentoNotaCooperado")
        Comando.Parameters.Add("@Ds_FormaRecebimentoVendaACredito", SqlDbType.VarChar, 30, "Ds_FormaRecebimentoVendaACredito")
        Comando.Parameters.Add("@Ds_GTotalCriptografado", SqlDbType.VarChar, 50, "Ds_GTotalCriptografado")
        Comando.Parameters.Add("@Ds_MarcaECF", SqlDbType.VarChar, 15, "Ds_MarcaECF")
        Comando.Parameters.Add("@Ds_MFAdicionalCriptografado", SqlDbType.VarChar, 50, "Ds_MFAdicionalCriptografado")
        Comando.Parameters.Add("@Ds_ModeloECF", SqlDbType.VarChar, 20, "Ds_ModeloECF")
        Comando.Parameters.Add("@Ds_TipoECF", SqlDbType.VarChar, 7, "Ds_TipoECF")
        Comando.Parameters.Add("@Ds_VersaoSoftwareBasicoCriptografado", SqlDbType.VarChar, 50, "Ds_VersaoSoftwareBasicoCriptografado")
        Comando.Parameters.Add("@Dt_UltimoDiaAberto", SqlDbType.Date, 10, "Dt_UltimoDiaAberto")
        Comando.Parameters.Add("@Ic_EmitirComprovanteVinculadoVendasACredito", SqlDbType.Bit, 6, "Ic_EmitirComprovanteVinculadoVendasACredito")
        Comando.Parameters.Add("@Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito", SqlDbType.Bit, 6, "Ic_EmitirTerceiraViaComprovanteVinculadoVendasACredito")
        Comando.Parameters.Add("@Ic_ImprimirNomeClienteFinalCFACredito", SqlDbType.Bit, 6, "Ic_ImprimirNomeClienteFinalCFACredito")
        Comando.Parameters.Add("@Ic_ImprimirNomeCnpjEnderecoFinalCupom", SqlDbType.Bit, 6, "Ic_ImprimirNomeCnpjEnderecoFinalCupom")
        Comando.Parameters.Add("@Ic_MonitorarReducaoZPendente", SqlDbType.Bit, 6, "Ic_MonitorarReducaoZPendente")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        Comando.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        Comando.Parameters.Add("@No_Serie", SqlDbType.VarChar, 100, "No_Serie")
        Comando.Parameters.Add("@No_TipoCalculoTotalItem", SqlDbType.Int, 10, "No_TipoCalculoTotalItem")
        Comando.Parameters.Add("@No_TipoMonitoramentoPoucoPapel", SqlDbType.Int, 10, "No_TipoMonitoramentoPoucoPapel")
        Comando.Parameters.Add("@Tp_T01", SqlDbType.Int, 10, "Tp_T01")
        Comando.Parameters.Add("@Tp_T02", SqlDbType.Int, 10, "Tp_T02")
        Comando.Parameters.Add("@Tp_T03", SqlDbType.Int, 10, "Tp_T03")
        Comando.Parameters.Add("@Tp_T04", SqlDbType.Int, 10, "Tp_T04")
        Comando.Parameters.Add("@Tp_T05", SqlDbType.Int, 10, "Tp_T05")
        Comando.Parameters.Add("@Tp_T06", SqlDbType.Int, 10, "Tp_T06")
        Comando.Parameters.Add("@Tp_T07", SqlDbType.Int, 10, "Tp_T07")
        Comando.Parameters.Add("@Tp_T08", SqlDbType.Int, 10, "Tp_T08")
        Comando.Parameters.Add("@Tp_T09", SqlDbType.Int, 10, "Tp_T09")
        Comando.Parameters.Add("@Tp_T10", SqlDbType.Int, 10, "Tp_T10")
        Comando.Parameters.Add("@Tp_T11", SqlDbType.Int, 10, "Tp_T11")
        Comando.Parameters.Add("@Tp_T12", SqlDbType.Int, 10, "Tp_T12")
        Comando.Parameters.Add("@Tp_T13", SqlDbType.Int, 10, "Tp_T13")
        Comando.Parameters.Add("@Tp_T14", SqlDbType.Int, 10, "Tp_T14")
        Comando.Parameters.Add("@Tp_T15", SqlDbType.Int, 10, "Tp_T15")
        Comando.Parameters.Add("@Tp_T16", SqlDbType.Int, 10, "Tp_T16")
        Comando.Parameters.Add("@Tp_T17", SqlDbType.Int, 10, "Tp_T17")
        Comando.Parameters.Add("@Tp_T18", SqlDbType.Int, 10, "Tp_T18")
        Comando.Parameters.Add("@Tp_T19", SqlDbType.Int, 10, "Tp_T19")
        Comando.Parameters.Add("@Tp_T20", SqlDbType.Int, 10, "Tp_T20")

        ' The command is returned without values, and IECFDAL_Alterar assigns every parameter
        ' before running it.
        Return Comando
    End Function

    ''' <summary>
    ''' Declares the two key parameters with no values, and IECFDAL_Excluir fills them in.
    ''' </summary>
    Private Function ConsultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoImpressora As Byte) As DbCommand
        ' _consultarSQLDelete takes no arguments, so the delete text does not change with the
        ' keys.
        Dim ComandoTexto As String = ECFDALSQL._consultarSQLDelete()
        Dim Comando As New SqlClient.SqlCommand(ComandoTexto, conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")

        Return Comando
    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the row-checksum update, and
    ''' IECFDAL_AtualizarCheckSumDeRegistroPAF fills them in.
    ''' </summary>
    Private Function ObterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        ' _selectUpDateCheckSumDeRegistroPAFSQL takes no arguments, so only the two key values
        ' below vary from call to call.
        Dim ComandoTexto As String = ECFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlClient.SqlCommand(ComandoTexto, conexao)

        ' Only the two keys are declared, so the text can refer to no other parameter, and
        ' anything else it writes is computed by the text on the server.
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")

        Return Comando
    End Function

    ''' <summary>
    ''' The table-checksum command carries no parameters, so its text must not reference any.
    ''' </summary>
    Private Function ObterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        ' _selectUpDateCheckSumDeTabelaPAFSQL takes no arguments, so this command is identical on
        ' every call.
        Dim ComandoTexto As String = ECFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlClient.SqlCommand(ComandoTexto, conexao)

        Return Comando
    End Function

End Class
