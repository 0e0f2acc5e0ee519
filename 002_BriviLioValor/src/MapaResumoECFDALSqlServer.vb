' Gives SQL Server access to the ECF summary-map records: filtered listing, reading and testing
' one key, insert, update, delete, a single identifier query, and writing and checking per-record
' and per-table checksums. Each interface method takes its SQL text from MapaResumoECFDALSQL and
' builds a SqlCommand on the connection held by the caller's BancoDeDados. It then binds
' parameters and runs the command. Lookups create their filter parameters (names without
' underscores) only for arguments that differ from their type default. Insert, update, delete and
' the record checksum use commands whose underscored parameters are declared up front by the
' private helpers at the end of the class, and the interface methods then fill in the values.
' Every SqlException from execution is rethrown as ExecuteSqlException with the command text and
' parameter values merged into its message.
Imports BriviLio.Valor.Comum

''' <summary>
''' Esta classe é responsável por implementar regras para acesso a dados
''' do SQLServer.
''' </summary>
Public Class MapaResumoECFDALSqlServer
    Implements IMapaResumoECFDAL

    ''' <summary>
    ''' Lists summary records through a SQL text built from the same optional filters.
    ''' BDados.Conexao must be an open SqlConnection, because it is narrowed to the SqlCommand
    ''' constructor's type. No transaction is attached to any command in this class, so none of
    ''' these methods can run while a SqlTransaction is pending on that connection.
    ''' </summary>
    Private Function IMapaResumoECFDAL__consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = nothing, Optional ByVal DtMovimentoInicial As DateTime = nothing, Optional ByVal DtMovimentoFinal As DateTime = nothing, Optional ByVal NoImpressora As Byte = nothing, Optional ByVal QtContReducoes As Int32 = nothing) As Common.DbDataReader Implements IMapaResumoECFDAL._consultar
        ' The SQL builder receives the same arguments as the checks below. The parameters it
        ' writes into the WHERE clause must be exactly the ones added here, under the names
        ' without underscores, or SQL Server reports a parameter as not supplied.
        Dim Consulta As String = MapaResumoECFDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtMovimentoInicial, DtMovimentoFinal, NoImpressora, QtContReducoes)
        ' A new command is built on every call, so its parameter collection starts empty and the
        ' If blocks below alone decide which parameters exist. The SQL text and the bound set come
        ' from two separate pieces of code reading the same arguments. They stay in step only
        ' while the SQL builder applies the same not-Nothing test to each argument.
        Dim Comando As New SqlClient.SqlCommand(Consulta, BDados.Conexao)

        ' Nothing for an Integer is 0, so a code of 0 means "no filter" and can't be searched
        ' for.
        If CdPessoaUsuaria <> Nothing Then
            ' Add creates the parameter with the Int type and no value, and the next line finds it
            ' again by name to set Value. Example: CdPessoaUsuaria = 42 yields one parameter,
            ' @CdPessoaUsuaria = 42. CdPessoaUsuaria = 0 yields none, so the listing is not
            ' narrowed by user.
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The period filter is bound only when both ends are given. Nothing for a DateTime is
        ' DateTime.MinValue, so a range with either end unset adds no date parameters at all.
        If DtMovimentoInicial <> Nothing And DtMovimentoFinal <> Nothing Then
            ' Both dates are bound as given, and their order is not checked. Example: initial 10
            ' March and final 1 March are both sent, and whatever the SQL does with an inverted
            ' range decides the result. Initial 1 March with final unset sends no date parameter
            ' at all, so the listing is not limited by period rather than open-ended on one side.
            With Comando
                .Parameters.Add("@DtMovimentoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtMovimentoFinal", SqlDbType.DateTime)
                .Parameters.Item("@DtMovimentoInicial").Value = DtMovimentoInicial
                .Parameters.Item("@DtMovimentoFinal").Value = DtMovimentoFinal
            End With
        End If

        ' NoImpressora is a Byte (0 to 255). Zero means "no filter", and the value is widened
        ' to an Int parameter.
        If NoImpressora <> Nothing Then
            ' Example: printer 7 binds @NoImpressora = 7. Printer 0 binds nothing, and the same
            ' argument given to the SQL builder must then leave the printer out of the WHERE
            ' clause.
            With Comando
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters.Item("@NoImpressora").Value = NoImpressora
            End With
        End If

        ' Zero reductions counts as "no filter", for the same reason as the other value-type
        ' filters.
        If QtContReducoes <> Nothing Then
            ' Example: QtContReducoes = 120 binds @QtContReducoes = 120. A negative count differs
            ' from Nothing too, so it is bound and searched for like any other value.
            With Comando
                .Parameters.Add("@QtContReducoes", SqlDbType.Int)
                .Parameters.Item("@QtContReducoes").Value = QtContReducoes
            End With
        End If

        ' Only the execution sits inside the Try. Errors raised while building the SQL text or
        ' adding parameters above propagate as they are, without the merged message.
        Try
            ' The reader is handed to the caller, who must close it. While it stays open, the
            ' same SqlConnection can't run another command unless MARS is enabled on it.
            Return Comando.ExecuteReader
        Catch exp As SqlClient.SqlException
            ' SQL Server errors are rewrapped with a message merged from the command text, its
            ' parameters and the original exception. The original is kept as the inner
            ' exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, exp), exp)
        Catch ex As Exception
            ' Exceptions that are not SqlException, such as the InvalidOperationException
            ' SqlCommand raises when the connection is not open, leave as the same exception
            ' object, with no command text attached.
            Throw ex
        End Try

    End Function 'Consultar

    ''' <summary>
    ''' Reads the records for one key: user code, movement date, printer and reduction count.
    ''' Any key part left at its type default adds no parameter, so the SQL built for it must
    ''' not reference that parameter.
    ''' </summary>
    Private Function IMapaResumoECFDAL__obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte, ByRef QtContReducoes As Int32) As Common.DbDataReader Implements IMapaResumoECFDAL._obter
        ' The key arrives ByRef, but this method only reads the four values and never assigns
        ' them, so the caller's variables keep what they held.
        Dim Consulta As String = MapaResumoECFDALSQL._obterSQLSelect(CdPessoaUsuaria, DtMovimento, NoImpressora, QtContReducoes)
        ' As in the listing, the command comes with no parameters and the filters below add only
        ' those the SQL text expects.
        Dim Comando As New SqlClient.SqlCommand(Consulta, BDados.Conexao)

        ' Example: user 0, printer 3 and reduction count 120 bind only @NoImpressora = 3 and
        ' @QtContReducoes = 120. The user part of the key then plays no part in the lookup.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' DateTime.MinValue is the "not given" marker here. A real date must therefore be
        ' later than it.
        If DtMovimento <> Nothing Then
            ' The date goes to a DateTime parameter with its time part, so the comparison in the
            ' SQL sees the full value passed in and not only the calendar day.
            With Comando
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters.Item("@DtMovimento").Value = DtMovimento
            End With
        End If
        ' Printer 0 is treated as absent here, so a key whose printer really is 0 cannot be looked
        ' up through this filter.
        If NoImpressora <> Nothing Then
            With Comando
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters.Item("@NoImpressora").Value = NoImpressora
            End With
        End If
        ' A count of 0 is treated as absent, following the same rule as the listing.
        If QtContReducoes <> Nothing Then
            With Comando
                .Parameters.Add("@QtContReducoes", SqlDbType.Int)
                .Parameters.Item("@QtContReducoes").Value = QtContReducoes
            End With
        End If

        ' The Try covers only execution, so a parameter problem found while the command runs is
        ' the first point where the merged message applies.
        Try
            ' As in the listing, the open reader belongs to the caller.
            Return Comando.ExecuteReader
        Catch exp As SqlClient.SqlException
            ' The wrapped message is built from this command, so it shows only the filter
            ' parameters that were actually bound for this key.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, exp), exp)
        Catch ex As Exception
            ' Non-SQL exceptions leave unchanged in type, as in the other methods of this class.
            Throw ex
        End Try

    End Function 'Obter

    ''' <summary>
    ''' Inserts one summary row from the business object. Every parameter is predeclared by
    ''' _consultarComandoIncluir, and each one must receive a value below. Otherwise SQL Server
    ''' reports it as not supplied.
    ''' </summary>
    Private Sub IMapaResumoECFDAL__incluir(ByRef BDados As BancoDeDados, ByRef MapaResumoECFBO As MapaResumoECFBO) Implements IMapaResumoECFDAL._incluir
        ' The parameter names set below must match those declared in _consultarComandoIncluir.
        ' Setting a name that was never added throws before anything runs.
        Dim Comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        ' The With block only reads properties of the business object, so the object is not
        ' changed by the insert. Each property is read twice when it is set: once for the test and
        ' once for the assignment.
        With MapaResumoECFBO
            ' Each field gets either its own value or DBNull.Value, so no parameter is left at
            ' Nothing.
            If Not IsDbNull(.AlT01) Then
                ' The same pattern repeats for the twenty Al_T slots. The slot number in the
                ' property name must match the one in the parameter name, because a swapped pair
                ' would store one slot's value in the other slot's column without any error.
                Comando.Parameters.Item("@Al_T01").Value = .AlT01
            Else
                Comando.Parameters.Item("@Al_T01").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT02) Then
                Comando.Parameters.Item("@Al_T02").Value = .AlT02
            Else
                Comando.Parameters.Item("@Al_T02").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT03) Then
                Comando.Parameters.Item("@Al_T03").Value = .AlT03
            Else
                Comando.Parameters.Item("@Al_T03").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT04) Then
                Comando.Parameters.Item("@Al_T04").Value = .AlT04
            Else
                Comando.Parameters.Item("@Al_T04").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT05) Then
                Comando.Parameters.Item("@Al_T05").Value = .AlT05
            Else
                Comando.Parameters.Item("@Al_T05").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT06) Then
                Comando.Parameters.Item("@Al_T06").Value = .AlT06
            Else
                Comando.Parameters.Item("@Al_T06").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT07) Then
                Comando.Parameters.Item("@Al_T07").Value = .AlT07
            Else
                Comando.Parameters.Item("@Al_T07").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT08) Then
                Comando.Parameters.Item("@Al_T08").Value = .AlT08
            Else
                Comando.Parameters.Item("@Al_T08").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT09) Then
                Comando.Parameters.Item("@Al_T09").Value = .AlT09
            Else
                Comando.Parameters.Item("@Al_T09").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT10) Then
                Comando.Parameters.Item("@Al_T10").Value = .AlT10
            Else
                Comando.Parameters.Item("@Al_T10").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT11) Then
                Comando.Parameters.Item("@Al_T11").Value = .AlT11
            Else
                Comando.Parameters.Item("@Al_T11").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT12) Then
                Comando.Parameters.Item("@Al_T12").Value = .AlT12
            Else
                Comando.Parameters.Item("@Al_T12").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT13) Then
                Comando.Parameters.Item("@Al_T13").Value = .AlT13
            Else
                Comando.Parameters.Item("@Al_T13").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT14) Then
                Comando.Parameters.Item("@Al_T14").Value = .AlT14
            Else
                Comando.Parameters.Item("@Al_T14").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT15) Then
                Comando.Parameters.Item("@Al_T15").Value = .AlT15
            Else
                Comando.Parameters.Item("@Al_T15").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT16) Then
                Comando.Parameters.Item("@Al_T16").Value = .AlT16
            Else
                Comando.Parameters.Item("@Al_T16").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT17) Then
                Comando.Parameters.Item("@Al_T17").Value = .AlT17
            Else
                Comando.Parameters.Item("@Al_T17").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT18) Then
                Comando.Parameters.Item("@Al_T18").Value = .AlT18
            Else
                Comando.Parameters.Item("@Al_T18").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT19) Then
                Comando.Parameters.Item("@Al_T19").Value = .AlT19
            Else
                Comando.Parameters.Item("@Al_T19").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT20) Then
                Comando.Parameters.Item("@Al_T20").Value = .AlT20
            Else
                Comando.Parameters.Item("@Al_T20").Value = DBNull.Value
            End If
            ' Key fields are tested against Nothing rather than DBNull. A user code of 0 is
            ' therefore stored as NULL, not as 0.
            If Not .CdPessoaUsuaria = Nothing Then
                ' Example: CdPessoaUsuaria = 15 is stored as 15. CdPessoaUsuaria = 0 goes to the
                ' database as NULL, so a later key lookup with 0 binds no user parameter at all.
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            ' DateTime.MinValue is written as NULL. This also keeps it off the wire, since it
            ' lies below the range of the SQL DateTime type, which starts in 1753.
            If Not .DtEmissaoReducaoZ = Nothing Then
                ' Example: an emission date of 2 May at 23:10 is sent with its time part to the
                ' DateTime parameter. Only the unset value takes the NULL path.
                Comando.Parameters.Item("@Dt_EmissaoReducaoZ").Value = .DtEmissaoReducaoZ
            Else
                Comando.Parameters.Item("@Dt_EmissaoReducaoZ").Value = DBNull.Value
            End If
            ' Same rule as the emission date: an unset movement date is stored as NULL.
            If Not .DtMovimento = Nothing Then
                Comando.Parameters.Item("@Dt_Movimento").Value = .DtMovimento
            Else
                Comando.Parameters.Item("@Dt_Movimento").Value = DBNull.Value
            End If
            If Not IsDbNull(.IcSincronizado) Then
                ' The flag is tested with IsDbNull and not against Nothing, so False is a real
                ' value here and is written, not turned into NULL.
                Comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters.Item("@Ic_Sincronizado").Value = DBNull.Value
            End If
            ' The checksum is stored as the object carries it. The per-record checksum SQL is
            ' run separately, through _atualizarCheckSumDeRegistroPAF, for the same key.
            If Not IsDbNull(.NoCheckSum) Then
                Comando.Parameters.Item("@No_Checksum").Value = .NoCheckSum
            Else
                Comando.Parameters.Item("@No_Checksum").Value = DBNull.Value
            End If
            If Not IsDbNull(.NoContadorReinicioDeOperacao) Then
                ' This counter is tested with IsDbNull and not against Nothing, so a counter of 0
                ' is written as 0. Only the key fields turn 0 into NULL.
                Comando.Parameters.Item("@No_ContadorReinicioDeOperacao").Value = .NoContadorReinicioDeOperacao
            Else
                Comando.Parameters.Item("@No_ContadorReinicioDeOperacao").Value = DBNull.Value
            End If
            If Not IsDbNull(.NoCupomFiscalFinal) Then
                ' The final and initial coupon numbers are written independently. Nothing here
                ' checks that the initial number is not above the final one.
                Comando.Parameters.Item("@No_CupomFiscalFinal").Value = .NoCupomFiscalFinal
            Else
                Comando.Parameters.Item("@No_CupomFiscalFinal").Value = DBNull.Value
            End If
            If Not IsDbNull(.NoCupomFiscalInicial) Then
                Comando.Parameters.Item("@No_CupomFiscalInicial").Value = .NoCupomFiscalInicial
            Else
                Comando.Parameters.Item("@No_CupomFiscalInicial").Value = DBNull.Value
            End If
            ' A printer number of 0 is stored as NULL.
            If Not .NoImpressora = Nothing Then
                ' Example: printer 2 is stored as 2. The Byte property cannot carry values above
                ' 255, so larger printer numbers never reach this parameter.
                Comando.Parameters.Item("@No_Impressora").Value = .NoImpressora
            Else
                Comando.Parameters.Item("@No_Impressora").Value = DBNull.Value
            End If
            If Not IsDbNull(.NoOrdemUsuario) Then
                ' Written as given. Only a DBNull value on the object sends NULL.
                Comando.Parameters.Item("@No_OrdemUsuario").Value = .NoOrdemUsuario
            Else
                Comando.Parameters.Item("@No_OrdemUsuario").Value = DBNull.Value
            End If
            If Not IsDbNull(.QtContOperacoes) Then
                ' Unlike Qt_ContReducoes just below, this counter is tested with IsDbNull, so 0
                ' operations are stored as 0 and not as NULL.
                Comando.Parameters.Item("@Qt_ContOperacoes").Value = .QtContOperacoes
            Else
                Comando.Parameters.Item("@Qt_ContOperacoes").Value = DBNull.Value
            End If
            ' A reduction count of 0 is stored as NULL.
            If Not .QtContReducoes = Nothing Then
                Comando.Parameters.Item("@Qt_ContReducoes").Value = .QtContReducoes
            Else
                Comando.Parameters.Item("@Qt_ContReducoes").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT01) Then
                ' The twenty Tp_T parameters are declared as Int, while the Al_T and Vl_T
                ' parameters with the same slot number are Decimal. Changing one of these types
                ' means changing both command helpers.
                Comando.Parameters.Item("@Tp_T01").Value = .TpT01
            Else
                Comando.Parameters.Item("@Tp_T01").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT02) Then
                Comando.Parameters.Item("@Tp_T02").Value = .TpT02
            Else
                Comando.Parameters.Item("@Tp_T02").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT03) Then
                Comando.Parameters.Item("@Tp_T03").Value = .TpT03
            Else
                Comando.Parameters.Item("@Tp_T03").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT04) Then
                Comando.Parameters.Item("@Tp_T04").Value = .TpT04
            Else
                Comando.Parameters.Item("@Tp_T04").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT05) Then
                Comando.Parameters.Item("@Tp_T05").Value = .TpT05
            Else
                Comando.Parameters.Item("@Tp_T05").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT06) Then
                Comando.Parameters.Item("@Tp_T06").Value = .TpT06
            Else
                Comando.Parameters.Item("@Tp_T06").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT07) Then
                Comando.Parameters.Item("@Tp_T07").Value = .TpT07
            Else
                Comando.Parameters.Item("@Tp_T07").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT08) Then
                Comando.Parameters.Item("@Tp_T08").Value = .TpT08
            Else
                Comando.Parameters.Item("@Tp_T08").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT09) Then
                Comando.Parameters.Item("@Tp_T09").Value = .TpT09
            Else
                Comando.Parameters.Item("@Tp_T09").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT10) Then
                Comando.Parameters.Item("@Tp_T10").Value = .TpT10
            Else
                Comando.Parameters.Item("@Tp_T10").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT11) Then
                Comando.Parameters.Item("@Tp_T11").Value = .TpT11
            Else
                Comando.Parameters.Item("@Tp_T11").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT12) Then
                Comando.Parameters.Item("@Tp_T12").Value = .TpT12
            Else
                Comando.Parameters.Item("@Tp_T12").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT13) Then
                Comando.Parameters.Item("@Tp_T13").Value = .TpT13
            Else
                Comando.Parameters.Item("@Tp_T13").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT14) Then
                Comando.Parameters.Item("@Tp_T14").Value = .TpT14
            Else
                Comando.Parameters.Item("@Tp_T14").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT15) Then
                Comando.Parameters.Item("@Tp_T15").Value = .TpT15
            Else
                Comando.Parameters.Item("@Tp_T15").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT16) Then
                Comando.Parameters.Item("@Tp_T16").Value = .TpT16
            Else
                Comando.Parameters.Item("@Tp_T16").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT17) Then
                Comando.Parameters.Item("@Tp_T17").Value = .TpT17
            Else
                Comando.Parameters.Item("@Tp_T17").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT18) Then
                Comando.Parameters.Item("@Tp_T18").Value = .TpT18
            Else
                Comando.Parameters.Item("@Tp_T18").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT19) Then
                Comando.Parameters.Item("@Tp_T19").Value = .TpT19
            Else
                Comando.Parameters.Item("@Tp_T19").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT20) Then
                Comando.Parameters.Item("@Tp_T20").Value = .TpT20
            Else
                Comando.Parameters.Item("@Tp_T20").Value = DBNull.Value
            End If
            ' Monetary fields go to Decimal parameters. This code does no rounding, so the value
            ' reaches the server with whatever scale the object holds.
            If Not IsDbNull(.VlAcrescimos) Then
                Comando.Parameters.Item("@Vl_Acrescimos").Value = .VlAcrescimos
            Else
                Comando.Parameters.Item("@Vl_Acrescimos").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlCancelamentos) Then
                Comando.Parameters.Item("@Vl_Cancelamentos").Value = .VlCancelamentos
            Else
                Comando.Parameters.Item("@Vl_Cancelamentos").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlDescontos) Then
                Comando.Parameters.Item("@Vl_Descontos").Value = .VlDescontos
            Else
                Comando.Parameters.Item("@Vl_Descontos").Value = DBNull.Value
            End If
            ' The final and initial grand totals are written independently. No relation between
            ' them, such as final not below initial, is checked here.
            If Not IsDbNull(.VlGTotalFinal) Then
                Comando.Parameters.Item("@Vl_GTotalFinal").Value = .VlGTotalFinal
            Else
                Comando.Parameters.Item("@Vl_GTotalFinal").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlGTotalInicial) Then
                Comando.Parameters.Item("@Vl_GTotalInicial").Value = .VlGTotalInicial
            Else
                Comando.Parameters.Item("@Vl_GTotalInicial").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlIsentas) Then
                Comando.Parameters.Item("@Vl_Isentas").Value = .VlIsentas
            Else
                Comando.Parameters.Item("@Vl_Isentas").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlNaoIncidencia) Then
                Comando.Parameters.Item("@Vl_NaoIncidencia").Value = .VlNaoIncidencia
            Else
                Comando.Parameters.Item("@Vl_NaoIncidencia").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlServicos) Then
                Comando.Parameters.Item("@Vl_Servicos").Value = .VlServicos
            Else
                Comando.Parameters.Item("@Vl_Servicos").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlSubTrib) Then
                Comando.Parameters.Item("@Vl_SubTrib").Value = .VlSubTrib
            Else
                Comando.Parameters.Item("@Vl_SubTrib").Value = DBNull.Value
            End If
            ' The twenty Vl_T slots follow the Al_T pattern, with slot numbers matched between
            ' property and parameter.
            If Not IsDbNull(.VlT01) Then
                Comando.Parameters.Item("@Vl_T01").Value = .VlT01
            Else
                Comando.Parameters.Item("@Vl_T01").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT02) Then
                Comando.Parameters.Item("@Vl_T02").Value = .VlT02
            Else
                Comando.Parameters.Item("@Vl_T02").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT03) Then
                Comando.Parameters.Item("@Vl_T03").Value = .VlT03
            Else
                Comando.Parameters.Item("@Vl_T03").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT04) Then
                Comando.Parameters.Item("@Vl_T04").Value = .VlT04
            Else
                Comando.Parameters.Item("@Vl_T04").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT05) Then
                Comando.Parameters.Item("@Vl_T05").Value = .VlT05
            Else
                Comando.Parameters.Item("@Vl_T05").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT06) Then
                Comando.Parameters.Item("@Vl_T06").Value = .VlT06
            Else
                Comando.Parameters.Item("@Vl_T06").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT07) Then
                Comando.Parameters.Item("@Vl_T07").Value = .VlT07
            Else
                Comando.Parameters.Item("@Vl_T07").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT08) Then
                Comando.Parameters.Item("@Vl_T08").Value = .VlT08
            Else
                Comando.Parameters.Item("@Vl_T08").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT09) Then
                Comando.Parameters.Item("@Vl_T09").Value = .VlT09
            Else
                Comando.Parameters.Item("@Vl_T09").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT10) Then
                Comando.Parameters.Item("@Vl_T10").Value = .VlT10
            Else
                Comando.Parameters.Item("@Vl_T10").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT11) Then
                Comando.Parameters.Item("@Vl_T11").Value = .VlT11
            Else
                Comando.Parameters.Item("@Vl_T11").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT12) Then
                Comando.Parameters.Item("@Vl_T12").Value = .VlT12
            Else
                Comando.Parameters.Item("@Vl_T12").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT13) Then
                Comando.Parameters.Item("@Vl_T13").Value = .VlT13
            Else
                Comando.Parameters.Item("@Vl_T13").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT14) Then
                Comando.Parameters.Item("@Vl_T14").Value = .VlT14
            Else
                Comando.Parameters.Item("@Vl_T14").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT15) Then
                Comando.Parameters.Item("@Vl_T15").Value = .VlT15
            Else
                Comando.Parameters.Item("@Vl_T15").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT16) Then
                Comando.Parameters.Item("@Vl_T16").Value = .VlT16
            Else
                Comando.Parameters.Item("@Vl_T16").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT17) Then
                Comando.Parameters.Item("@Vl_T17").Value = .VlT17
            Else
                Comando.Parameters.Item("@Vl_T17").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT18) Then
                Comando.Parameters.Item("@Vl_T18").Value = .VlT18
            Else
                Comando.Parameters.Item("@Vl_T18").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT19) Then
                Comando.Parameters.Item("@Vl_T19").Value = .VlT19
            Else
                Comando.Parameters.Item("@Vl_T19").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT20) Then
                Comando.Parameters.Item("@Vl_T20").Value = .VlT20
            Else
                Comando.Parameters.Item("@Vl_T20").Value = DBNull.Value
            End If
        End With

        ' Parameters are all assigned before the Try, so a wrong parameter name in the With block
        ' fails outside it, without the merged SQL message.
        Try
            ' The insert runs on the caller's connection. Opening, closing and committing that
            ' connection are left to the caller.
            Comando.ExecuteNonQuery()
        Catch exp As SqlClient.SqlException
            ' The merged message carries every value of the row being inserted, so it can be long
            ' for this command.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, exp), exp)
        Catch ex As Exception
            ' Non-SQL exceptions are rethrown as the same object, not wrapped.
            Throw ex
        End Try

    End Sub 'Incluir

    ''' <summary>
    ''' Updates a summary row through the SQL from _consultarSQLUpdate. It fills the same
    ''' parameter set, with the same null rules as the insert: zero or unset key fields become
    ''' NULL.
    ''' </summary>
    Private Sub IMapaResumoECFDAL__alterar(ByRef BDados As BancoDeDados, ByRef MapaResumoECFBO As MapaResumoECFBO) Implements IMapaResumoECFDAL._alterar
        ' The parameter names set below must match those declared in
        ' _consultarComandoAtualizar.
        Dim Comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        ' The key fields and the data columns are filled from the same object. If a key property
        ' is changed before this call, the new value reaches every place the update SQL uses that
        ' parameter.
        With MapaResumoECFBO
            If Not IsDbNull(.AlT01) Then
                ' The Al_T block mirrors the insert line for line. A field added to one method has
                ' to be added to the other and to both command helpers.
                Comando.Parameters.Item("@Al_T01").Value = .AlT01
            Else
                Comando.Parameters.Item("@Al_T01").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT02) Then
                Comando.Parameters.Item("@Al_T02").Value = .AlT02
            Else
                Comando.Parameters.Item("@Al_T02").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT03) Then
                Comando.Parameters.Item("@Al_T03").Value = .AlT03
            Else
                Comando.Parameters.Item("@Al_T03").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT04) Then
                Comando.Parameters.Item("@Al_T04").Value = .AlT04
            Else
                Comando.Parameters.Item("@Al_T04").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT05) Then
                Comando.Parameters.Item("@Al_T05").Value = .AlT05
            Else
                Comando.Parameters.Item("@Al_T05").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT06) Then
                Comando.Parameters.Item("@Al_T06").Value = .AlT06
            Else
                Comando.Parameters.Item("@Al_T06").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT07) Then
                Comando.Parameters.Item("@Al_T07").Value = .AlT07
            Else
                Comando.Parameters.Item("@Al_T07").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT08) Then
                Comando.Parameters.Item("@Al_T08").Value = .AlT08
            Else
                Comando.Parameters.Item("@Al_T08").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT09) Then
                Comando.Parameters.Item("@Al_T09").Value = .AlT09
            Else
                Comando.Parameters.Item("@Al_T09").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT10) Then
                Comando.Parameters.Item("@Al_T10").Value = .AlT10
            Else
                Comando.Parameters.Item("@Al_T10").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT11) Then
                Comando.Parameters.Item("@Al_T11").Value = .AlT11
            Else
                Comando.Parameters.Item("@Al_T11").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT12) Then
                Comando.Parameters.Item("@Al_T12").Value = .AlT12
            Else
                Comando.Parameters.Item("@Al_T12").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT13) Then
                Comando.Parameters.Item("@Al_T13").Value = .AlT13
            Else
                Comando.Parameters.Item("@Al_T13").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT14) Then
                Comando.Parameters.Item("@Al_T14").Value = .AlT14
            Else
                Comando.Parameters.Item("@Al_T14").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT15) Then
                Comando.Parameters.Item("@Al_T15").Value = .AlT15
            Else
                Comando.Parameters.Item("@Al_T15").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT16) Then
                Comando.Parameters.Item("@Al_T16").Value = .AlT16
            Else
                Comando.Parameters.Item("@Al_T16").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT17) Then
                Comando.Parameters.Item("@Al_T17").Value = .AlT17
            Else
                Comando.Parameters.Item("@Al_T17").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT18) Then
                Comando.Parameters.Item("@Al_T18").Value = .AlT18
            Else
                Comando.Parameters.Item("@Al_T18").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT19) Then
                Comando.Parameters.Item("@Al_T19").Value = .AlT19
            Else
                Comando.Parameters.Item("@Al_T19").Value = DBNull.Value
            End If
            If Not IsDbNull(.AlT20) Then
                Comando.Parameters.Item("@Al_T20").Value = .AlT20
            Else
                Comando.Parameters.Item("@Al_T20").Value = DBNull.Value
            End If
            ' A user code of 0 is sent as NULL, as in the insert.
            If Not .CdPessoaUsuaria = Nothing Then
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            ' An unset emission date (DateTime.MinValue) is sent as NULL.
            If Not .DtEmissaoReducaoZ = Nothing Then
                Comando.Parameters.Item("@Dt_EmissaoReducaoZ").Value = .DtEmissaoReducaoZ
            Else
                Comando.Parameters.Item("@Dt_EmissaoReducaoZ").Value = DBNull.Value
            End If
            ' Example: an object whose movement date was never set sends NULL for @Dt_Movimento
            ' instead of DateTime.MinValue. Any part of the update SQL that compares against this
            ' parameter then compares with NULL.
            If Not .DtMovimento = Nothing Then
                Comando.Parameters.Item("@Dt_Movimento").Value = .DtMovimento
            Else
                Comando.Parameters.Item("@Dt_Movimento").Value = DBNull.Value
            End If
            ' The flag is written as the object holds it, so an update can move a record between
            ' synchronized and not synchronized.
            If Not IsDbNull(.IcSincronizado) Then
                Comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters.Item("@Ic_Sincronizado").Value = DBNull.Value
            End If
            ' The stored checksum is overwritten with the object's value. A row changed here and
            ' not rechecked through _atualizarCheckSumDeRegistroPAF keeps whatever checksum the
            ' object carried.
            If Not IsDbNull(.NoCheckSum) Then
                Comando.Parameters.Item("@No_Checksum").Value = .NoCheckSum
            Else
                Comando.Parameters.Item("@No_Checksum").Value = DBNull.Value
            End If
            If Not IsDbNull(.NoContadorReinicioDeOperacao) Then
                Comando.Parameters.Item("@No_ContadorReinicioDeOperacao").Value = .NoContadorReinicioDeOperacao
            Else
                Comando.Parameters.Item("@No_ContadorReinicioDeOperacao").Value = DBNull.Value
            End If
            If Not IsDbNull(.NoCupomFiscalFinal) Then
                Comando.Parameters.Item("@No_CupomFiscalFinal").Value = .NoCupomFiscalFinal
            Else
                Comando.Parameters.Item("@No_CupomFiscalFinal").Value = DBNull.Value
            End If
            If Not IsDbNull(.NoCupomFiscalInicial) Then
                Comando.Parameters.Item("@No_CupomFiscalInicial").Value = .NoCupomFiscalInicial
            Else
                Comando.Parameters.Item("@No_CupomFiscalInicial").Value = DBNull.Value
            End If
            ' A printer number of 0 is sent as NULL.
            If Not .NoImpressora = Nothing Then
                Comando.Parameters.Item("@No_Impressora").Value = .NoImpressora
            Else
                Comando.Parameters.Item("@No_Impressora").Value = DBNull.Value
            End If
            If Not IsDbNull(.NoOrdemUsuario) Then
                Comando.Parameters.Item("@No_OrdemUsuario").Value = .NoOrdemUsuario
            Else
                Comando.Parameters.Item("@No_OrdemUsuario").Value = DBNull.Value
            End If
            If Not IsDbNull(.QtContOperacoes) Then
                Comando.Parameters.Item("@Qt_ContOperacoes").Value = .QtContOperacoes
            Else
                Comando.Parameters.Item("@Qt_ContOperacoes").Value = DBNull.Value
            End If
            ' A reduction count of 0 is sent as NULL.
            If Not .QtContReducoes = Nothing Then
                Comando.Parameters.Item("@Qt_ContReducoes").Value = .QtContReducoes
            Else
                Comando.Parameters.Item("@Qt_ContReducoes").Value = DBNull.Value
            End If
            ' The Tp_T block mirrors the insert and uses Int parameters.
            If Not IsDbNull(.TpT01) Then
                Comando.Parameters.Item("@Tp_T01").Value = .TpT01
            Else
                Comando.Parameters.Item("@Tp_T01").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT02) Then
                Comando.Parameters.Item("@Tp_T02").Value = .TpT02
            Else
                Comando.Parameters.Item("@Tp_T02").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT03) Then
                Comando.Parameters.Item("@Tp_T03").Value = .TpT03
            Else
                Comando.Parameters.Item("@Tp_T03").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT04) Then
                Comando.Parameters.Item("@Tp_T04").Value = .TpT04
            Else
                Comando.Parameters.Item("@Tp_T04").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT05) Then
                Comando.Parameters.Item("@Tp_T05").Value = .TpT05
            Else
                Comando.Parameters.Item("@Tp_T05").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT06) Then
                Comando.Parameters.Item("@Tp_T06").Value = .TpT06
            Else
                Comando.Parameters.Item("@Tp_T06").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT07) Then
                Comando.Parameters.Item("@Tp_T07").Value = .TpT07
            Else
                Comando.Parameters.Item("@Tp_T07").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT08) Then
                Comando.Parameters.Item("@Tp_T08").Value = .TpT08
            Else
                Comando.Parameters.Item("@Tp_T08").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT09) Then
                Comando.Parameters.Item("@Tp_T09").Value = .TpT09
            Else
                Comando.Parameters.Item("@Tp_T09").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT10) Then
                Comando.Parameters.Item("@Tp_T10").Value = .TpT10
            Else
                Comando.Parameters.Item("@Tp_T10").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT11) Then
                Comando.Parameters.Item("@Tp_T11").Value = .TpT11
            Else
                Comando.Parameters.Item("@Tp_T11").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT12) Then
                Comando.Parameters.Item("@Tp_T12").Value = .TpT12
            Else
                Comando.Parameters.Item("@Tp_T12").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT13) Then
                Comando.Parameters.Item("@Tp_T13").Value = .TpT13
            Else
                Comando.Parameters.Item("@Tp_T13").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT14) Then
                Comando.Parameters.Item("@Tp_T14").Value = .TpT14
            Else
                Comando.Parameters.Item("@Tp_T14").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT15) Then
                Comando.Parameters.Item("@Tp_T15").Value = .TpT15
            Else
                Comando.Parameters.Item("@Tp_T15").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT16) Then
                Comando.Parameters.Item("@Tp_T16").Value = .TpT16
            Else
                Comando.Parameters.Item("@Tp_T16").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT17) Then
                Comando.Parameters.Item("@Tp_T17").Value = .TpT17
            Else
                Comando.Parameters.Item("@Tp_T17").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT18) Then
                Comando.Parameters.Item("@Tp_T18").Value = .TpT18
            Else
                Comando.Parameters.Item("@Tp_T18").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT19) Then
                Comando.Parameters.Item("@Tp_T19").Value = .TpT19
            Else
                Comando.Parameters.Item("@Tp_T19").Value = DBNull.Value
            End If
            If Not IsDbNull(.TpT20) Then
                Comando.Parameters.Item("@Tp_T20").Value = .TpT20
            Else
                Comando.Parameters.Item("@Tp_T20").Value = DBNull.Value
            End If
            ' Monetary fields are sent with the same Decimal rules as in the insert.
            If Not IsDbNull(.VlAcrescimos) Then
                Comando.Parameters.Item("@Vl_Acrescimos").Value = .VlAcrescimos
            Else
                Comando.Parameters.Item("@Vl_Acrescimos").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlCancelamentos) Then
                Comando.Parameters.Item("@Vl_Cancelamentos").Value = .VlCancelamentos
            Else
                Comando.Parameters.Item("@Vl_Cancelamentos").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlDescontos) Then
                Comando.Parameters.Item("@Vl_Descontos").Value = .VlDescontos
            Else
                Comando.Parameters.Item("@Vl_Descontos").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlGTotalFinal) Then
                Comando.Parameters.Item("@Vl_GTotalFinal").Value = .VlGTotalFinal
            Else
                Comando.Parameters.Item("@Vl_GTotalFinal").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlGTotalInicial) Then
                Comando.Parameters.Item("@Vl_GTotalInicial").Value = .VlGTotalInicial
            Else
                Comando.Parameters.Item("@Vl_GTotalInicial").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlIsentas) Then
                Comando.Parameters.Item("@Vl_Isentas").Value = .VlIsentas
            Else
                Comando.Parameters.Item("@Vl_Isentas").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlNaoIncidencia) Then
                Comando.Parameters.Item("@Vl_NaoIncidencia").Value = .VlNaoIncidencia
            Else
                Comando.Parameters.Item("@Vl_NaoIncidencia").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlServicos) Then
                Comando.Parameters.Item("@Vl_Servicos").Value = .VlServicos
            Else
                Comando.Parameters.Item("@Vl_Servicos").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlSubTrib) Then
                Comando.Parameters.Item("@Vl_SubTrib").Value = .VlSubTrib
            Else
                Comando.Parameters.Item("@Vl_SubTrib").Value = DBNull.Value
            End If
            ' The Vl_T block is the last one set. After it, every parameter declared by
            ' _consultarComandoAtualizar has a value or DBNull.Value.
            If Not IsDbNull(.VlT01) Then
                Comando.Parameters.Item("@Vl_T01").Value = .VlT01
            Else
                Comando.Parameters.Item("@Vl_T01").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT02) Then
                Comando.Parameters.Item("@Vl_T02").Value = .VlT02
            Else
                Comando.Parameters.Item("@Vl_T02").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT03) Then
                Comando.Parameters.Item("@Vl_T03").Value = .VlT03
            Else
                Comando.Parameters.Item("@Vl_T03").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT04) Then
                Comando.Parameters.Item("@Vl_T04").Value = .VlT04
            Else
                Comando.Parameters.Item("@Vl_T04").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT05) Then
                Comando.Parameters.Item("@Vl_T05").Value = .VlT05
            Else
                Comando.Parameters.Item("@Vl_T05").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT06) Then
                Comando.Parameters.Item("@Vl_T06").Value = .VlT06
            Else
                Comando.Parameters.Item("@Vl_T06").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT07) Then
                Comando.Parameters.Item("@Vl_T07").Value = .VlT07
            Else
                Comando.Parameters.Item("@Vl_T07").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT08) Then
                Comando.Parameters.Item("@Vl_T08").Value = .VlT08
            Else
                Comando.Parameters.Item("@Vl_T08").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT09) Then
                Comando.Parameters.Item("@Vl_T09").Value = .VlT09
            Else
                Comando.Parameters.Item("@Vl_T09").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT10) Then
                Comando.Parameters.Item("@Vl_T10").Value = .VlT10
            Else
                Comando.Parameters.Item("@Vl_T10").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT11) Then
                Comando.Parameters.Item("@Vl_T11").Value = .VlT11
            Else
                Comando.Parameters.Item("@Vl_T11").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT12) Then
                Comando.Parameters.Item("@Vl_T12").Value = .VlT12
            Else
                Comando.Parameters.Item("@Vl_T12").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT13) Then
                Comando.Parameters.Item("@Vl_T13").Value = .VlT13
            Else
                Comando.Parameters.Item("@Vl_T13").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT14) Then
                Comando.Parameters.Item("@Vl_T14").Value = .VlT14
            Else
                Comando.Parameters.Item("@Vl_T14").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT15) Then
                Comando.Parameters.Item("@Vl_T15").Value = .VlT15
            Else
                Comando.Parameters.Item("@Vl_T15").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT16) Then
                Comando.Parameters.Item("@Vl_T16").Value = .VlT16
            Else
                Comando.Parameters.Item("@Vl_T16").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT17) Then
                Comando.Parameters.Item("@Vl_T17").Value = .VlT17
            Else
                Comando.Parameters.Item("@Vl_T17").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT18) Then
                Comando.Parameters.Item("@Vl_T18").Value = .VlT18
            Else
                Comando.Parameters.Item("@Vl_T18").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT19) Then
                Comando.Parameters.Item("@Vl_T19").Value = .VlT19
            Else
                Comando.Parameters.Item("@Vl_T19").Value = DBNull.Value
            End If
            If Not IsDbNull(.VlT20) Then
                Comando.Parameters.Item("@Vl_T20").Value = .VlT20
            Else
                Comando.Parameters.Item("@Vl_T20").Value = DBNull.Value
            End If
        End With

        ' The Try covers only execution. A parameter name missing from _consultarComandoAtualizar
        ' fails above it, without the merged message.
        Try
            ' The number of affected rows is not checked, so an update that matches no row
            ' completes without an error.
            Comando.ExecuteNonQuery()
        Catch exp As SqlClient.SqlException
            ' The merged message lists the full set of values sent for the update.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, exp), exp)
        Catch ex As Exception
            ' Non-SQL exceptions leave unchanged in type.
            Throw ex
        End Try

    End Sub 'Alterar

    ''' <summary>
    ''' Deletes by the four key fields. Unlike the other methods, all four are always bound, so
    ''' zero values are sent as 0 and not as NULL or "no filter".
    ''' </summary>
    Private Sub IMapaResumoECFDAL__excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte, ByRef QtContReducoes As Int32) Implements IMapaResumoECFDAL._excluir
        ' The helper returns a command whose four underscored parameters already exist, so the
        ' lines below only set values. The key values handed to the helper are not read there.
        Dim Comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DtMovimento, NoImpressora, QtContReducoes)
        ' These names carry underscores, matching the declarations in _consultarComandoExcluir
        ' rather than the filter names used by the queries.
        Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        ' DtMovimento is sent as given, so it must lie within the SQL DateTime range.
        ' DateTime.MinValue fails on execution.
        Comando.Parameters.Item("@Dt_Movimento").Value = DtMovimento
        ' The Byte printer number is widened into an Int parameter.
        Comando.Parameters.Item("@No_Impressora").Value = NoImpressora
        ' Example: key (user 0, printer 0, count 0) is sent as three zeros plus the date. It
        ' matches only rows that store zeros, never rows where the insert stored NULL for those
        ' parts.
        Comando.Parameters.Item("@Qt_ContReducoes").Value = QtContReducoes

        ' Parameter assignment sits outside the Try. A name missing from the helper fails before
        ' execution and without the merged message.
        Try
            ' The number of affected rows is not checked, so deleting a missing key is not
            ' reported.
            Comando.ExecuteNonQuery()
        Catch exp As SqlClient.SqlException
            ' The merged message shows the four key values that were sent.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub 'Excluir

    ''' <summary>
    ''' Tells whether a record exists for the given key. Key parts left at their type default
    ''' are not bound, matching how _existeSQLSelect builds its WHERE clause.
    ''' </summary>
    Private Function IMapaResumoECFDAL__existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte, ByRef QtContReducoes As Int32) As Boolean Implements IMapaResumoECFDAL._existe
        ' The same four key values go both to the SQL builder and to the binding tests below. Any
        ' change to the not-Nothing rule must be made in both places.
        Dim Consulta As String = MapaResumoECFDALSQL._existeSQLSelect(CdPessoaUsuaria, DtMovimento, NoImpressora, QtContReducoes)
        ' As in the other lookups, a fresh command starts with no parameters.
        Dim Comando As New SqlClient.SqlCommand(Consulta, BDados.Conexao)

        ' Example: user 0 with date, printer and count set binds three parameters. The existence
        ' test then ignores which user owns the record.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' DateTime.MinValue means "no date" here, so it is never sent, and the date range limit of
        ' the parameter is not reached on this path.
        If DtMovimento <> Nothing Then
            With Comando
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters.Item("@DtMovimento").Value = DtMovimento
            End With
        End If
        ' Printer 0 adds no parameter, as in _obter.
        If NoImpressora <> Nothing Then
            With Comando
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters.Item("@NoImpressora").Value = NoImpressora
            End With
        End If
        ' Reduction count 0 adds no parameter, as in _obter.
        If QtContReducoes <> Nothing Then
            With Comando
                .Parameters.Add("@QtContReducoes", SqlDbType.Int)
                .Parameters.Item("@QtContReducoes").Value = QtContReducoes
            End With
        End If

        ' Example with all four key parts at their defaults: no parameter is bound, and the result
        ' depends only on what the builder emits for an empty key.
        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when there
            ' is no row. The result is converted to String here.
            Dim retorno As String = Comando.ExecuteScalar
            ' VB compares a Nothing string as equal to String.Empty. So "no row" gives False,
            ' and so does a row whose first column converts to an empty string.
            If retorno <> String.Empty Then
                ' The value of the first column does not matter once it converts to a non-empty
                ' text. A column holding 0 gives "0" and False gives "False", and both return
                ' True.
                Return True
            End If
            ' Reached when ExecuteScalar found no row, or when the first column converted to an
            ' empty string.
            Return False
        Catch exp As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try

    End Function 'Existe

    ''' <summary>
    ''' Returns the single value selected by _consultarSQLSelectIdentificador. It takes no
    ''' parameters.
    ''' </summary>
    Private Function IMapaResumoECFDAL__consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMapaResumoECFDAL._consultarIdentificador
        ' The builder takes no arguments, so the SQL text is the same on every call.
        Dim Consulta As String = MapaResumoECFDALSQL._consultarSQLSelectIdentificador()
        ' No parameters are added. Any parameter named in that SQL would be reported as not
        ' supplied when the command runs.
        Dim Comando As New SqlClient.SqlCommand(Consulta, BDados.Conexao)

        ' The Object scalar is converted to Integer under late binding. A value beyond the Int32
        ' range raises OverflowException, which leaves through the general Catch and not as
        ' ExecuteSqlException. A value with a fraction is rounded to even, so 2.5 gives 2.
        Try
            ' The scalar is converted to Integer on return. An empty result (Nothing) comes
            ' back as 0.
            Return Comando.ExecuteScalar()
        Catch exp As SqlClient.SqlException
            ' Without parameters, the merged message shows only the command text and the SQL
            ' Server error.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "CHECK SUM"
    ''' <summary>
    ''' Returns the stored checksum for one key, or 0 when the stored value is NULL. Key parts
    ''' at their type default are left out of the query, as in the other lookups.
    ''' </summary>
    Private Function IMapaResumoECFDAL__obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte, ByRef QtContReducoes As Int32) As Integer Implements IMapaResumoECFDAL._obterNoCheckSum
        ' The SQL builder and the bindings below both read the same four arguments, which keeps
        ' the WHERE clause and the bound set in step.
        Dim Consulta As String = MapaResumoECFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DtMovimento, NoImpressora, QtContReducoes)
        ' A fresh command is built for this lookup. The two ExecuteScalar calls below reuse it
        ' with the same parameters.
        Dim Comando As New SqlClient.SqlCommand(Consulta, BDados.Conexao)

        ' Example: user 12 binds @CdPessoaUsuaria = 12. User 0 binds nothing and leaves the user
        ' out of the checksum lookup.
        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Only a date other than DateTime.MinValue is bound.
        If DtMovimento <> Nothing Then
            With Comando
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters.Item("@DtMovimento").Value = DtMovimento
            End With
        End If
        ' Printer 0 adds no parameter.
        If NoImpressora <> Nothing Then
            With Comando
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters.Item("@NoImpressora").Value = NoImpressora
            End With
        End If
        ' Reduction count 0 adds no parameter.
        If QtContReducoes <> Nothing Then
            With Comando
                .Parameters.Add("@QtContReducoes", SqlDbType.Int)
                .Parameters.Item("@QtContReducoes").Value = QtContReducoes
            End With
        End If

        ' Example: a stored NULL checksum returns 0 after one round trip. A stored 345 needs two
        ' round trips, and the second one returns 345 as an Integer.
        Try
            ' This first execution only tests the result for NULL. Its value is discarded.
            If IsDbNull(Comando.ExecuteScalar) Then
                ' A NULL checksum and a stored 0 both come back as 0, so callers cannot tell them
                ' apart through this method.
                Return 0
            End If
            ' The returned value comes from a second round trip. The SQL must therefore not
            ' change data, and the row can differ from the one just tested. With no row,
            ' Nothing converts to 0.
            Return Comando.ExecuteScalar()
        Catch exp As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the record-checksum SQL for the key of the given object. Only the four key fields
    ''' are sent; the rest of the object is not read.
    ''' </summary>
    Private Sub IMapaResumoECFDAL__atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MapaResumoECFBO As MapaResumoECFBO) Implements IMapaResumoECFDAL._atualizarCheckSumDeRegistroPAF
        ' The helper declares all four key parameters, so each one has to get a value or
        ' DBNull.Value below before the command runs.
        Dim Comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        ' Only the key properties of the object are read. Its data fields, including NoCheckSum,
        ' play no part in this command.
        With MapaResumoECFBO
            ' Zero or unset key parts are sent as NULL, as in the insert. The SQL therefore
            ' receives NULL, not 0, for them.
            If Not .CdPessoaUsuaria = Nothing Then
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If Not .DtMovimento = Nothing Then
                Comando.Parameters.Item("@Dt_Movimento").Value = .DtMovimento
            Else
                Comando.Parameters.Item("@Dt_Movimento").Value = DBNull.Value
            End If
            If Not .NoImpressora = Nothing Then
                Comando.Parameters.Item("@No_Impressora").Value = .NoImpressora
            Else
                Comando.Parameters.Item("@No_Impressora").Value = DBNull.Value
            End If
            If Not .QtContReducoes = Nothing Then
                Comando.Parameters.Item("@Qt_ContReducoes").Value = .QtContReducoes
            Else
                Comando.Parameters.Item("@Qt_ContReducoes").Value = DBNull.Value
            End If
        End With
        ' The number of affected rows is not checked.
        Try
            ' ExecuteNonQuery discards any rows the SQL returns, so only its side effects count.
            Comando.ExecuteNonQuery()
        Catch exp As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum SQL. It has no parameters, so it acts on whatever rows
    ''' that SQL selects.
    ''' </summary>
    Private Sub IMapaResumoECFDAL__atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IMapaResumoECFDAL._atualizarCheckSumDeTabelaPAF
        ' There are no parameters to fill, so the command runs as soon as it is built.
        Dim Comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            ' Any rows the SQL returns are discarded by ExecuteNonQuery. Only its changes to data
            ' take effect.
            Comando.ExecuteNonQuery()
        Catch exp As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation SQL yields exactly 0. Any other number is read as
    ''' a mismatch.
    ''' </summary>
    Private Function IMapaResumoECFDAL__validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IMapaResumoECFDAL._validarCheckSumDeTabelaPAF
        ' The builder takes no arguments and the command gets no parameters, so the SQL checks the
        ' table as a whole.
        Dim Consulta As String = MapaResumoECFDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        ' The command is used only once, through ExecuteScalar, so only the first column of the
        ' first row decides the result.
        Dim Comando As New SqlClient.SqlCommand(Consulta, BDados.Conexao)

        ' The method starts from False, so only a scalar equal to 0 turns the result into
        ' True.
        Dim Retorno As Boolean = False
        ' Execution errors come out as ExecuteSqlException, so a failed check is reported by an
        ' exception and not by a False return.
        Try
            ' The comparison is made on an Object under late binding. The scalar's numeric
            ' value decides, whatever integer type SQL Server returns.
            If Comando.ExecuteScalar = 0 Then
                ' Under late-bound comparison, Nothing counts as 0. So a query returning no row
                ' also reaches this line and reports the table as valid.
                Retorno = True
            End If
            ' Example: a scalar of 3 leaves Retorno False. A scalar of 0 sets it to True.
            Return Retorno
        Catch exp As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try

    End Function 'ValidarCheckSumDeTabelaPAF

    ''' <summary>
    ''' Checks the stored checksum of one record against the SQL's own result. It returns True
    ''' only when the scalar equals 0.
    ''' </summary>
    Private Function IMapaResumoECFDAL__validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MapaResumoECFBO As MapaResumoECFBO) As Boolean Implements IMapaResumoECFDAL._validarCheckSumDeRegistroPAF
        ' The validation SQL is fixed. The record it checks is chosen only through the parameters
        ' added below.
        Dim Consulta As String = MapaResumoECFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        ' The command starts empty. Only key parts that differ from their type default are added.
        Dim Comando As New SqlClient.SqlCommand(Consulta, BDados.Conexao)

        ' This query uses the underscored parameter names, unlike the filter lookups. Each one
        ' is bound only when its key part differs from its type default, so the SQL must cope
        ' with any of them being absent.
        With MapaResumoECFBO
            ' Example: user 0 adds no @Cd_PessoaUsuaria at all. This differs from the
            ' record-checksum update, which sends NULL for the same case.
            If Not .CdPessoaUsuaria = Nothing Then
                Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                Comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            ' An unset movement date adds no parameter here, where _atualizarCheckSumDeRegistroPAF
            ' would send NULL.
            If Not .DtMovimento = Nothing Then
                Comando.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime)
                Comando.Parameters.Item("@Dt_Movimento").Value = .DtMovimento
            End If
            If Not .NoImpressora = Nothing Then
                ' The printer number and reduction count are bound as BigInt here, while the
                ' other commands use Int. Both hold every Byte and Int32 value.
                Comando.Parameters.Add("@No_Impressora", SqlDbType.BigInt)
                Comando.Parameters.Item("@No_Impressora").Value = .NoImpressora
            End If
            ' Example: reduction count 120 is bound as BigInt 120. Count 0 is left out.
            If Not .QtContReducoes = Nothing Then
                Comando.Parameters.Add("@Qt_ContReducoes", SqlDbType.BigInt)
                Comando.Parameters.Item("@Qt_ContReducoes").Value = .QtContReducoes
            End If
        End With

        ' Retorno starts as False, so any scalar other than 0 yields False.
        Dim Retorno As Boolean
        Try
            ' A single round trip decides the answer. Nothing and 0 both count as a match under
            ' late-bound comparison.
            If Comando.ExecuteScalar = 0 Then
                Retorno = True
            End If
            ' True only after a scalar equal to 0. Any other number leaves the default False.
            Return Retorno
        Catch exp As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, exp), exp)
        Catch ex As Exception
            Throw ex
        End Try

    End Function 'ValidarCheckSumDeRegistroPAF
#End Region

#Region "Métodos auxiliares de comandos"

    ''' <summary>
    ''' Declares every parameter the insert SQL uses, without values. Names must match both
    ''' _consultarSQLInsert and the assignments in IMapaResumoECFDAL__incluir.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' The SQL text comes first, and the parameters added below must cover every name it
        ' references, since this command is reused with all of them filled by _incluir.
        Dim Consulta As String = MapaResumoECFDALSQL._consultarSQLInsert()
        ' The connection arrives typed as DbConnection and is converted to SqlConnection for this
        ' constructor, so another provider's connection fails here.
        Dim Comando As New SqlClient.SqlCommand(Consulta, conexao)
        ' For a Decimal parameter, the third argument sets Size, not precision or scale.
        ' SqlClient infers those from the assigned value. The fourth argument names a source
        ' column, which matters only to a data adapter.
        Comando.Parameters.Add("@Al_T01", SqlDbType.Decimal, 15, "Al_T01")
        ' Al_T02 to Al_T20 repeat the Al_T01 declaration, so all twenty slots share the same
        ' Decimal type.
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
        ' For fixed-length types such as Int and DateTime, the size argument has no effect on
        ' what is sent.
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Dt_EmissaoReducaoZ", SqlDbType.DateTime, 10, "Dt_EmissaoReducaoZ")
        Comando.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        ' Ic_Sincronizado is a Bit column, so the flag is sent as 0 or 1. The size 6 is
        ' ignored for this type.
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' The checksum is declared as Int, so a checksum value outside the Int32 range cannot be
        ' sent through this parameter.
        Comando.Parameters.Add("@No_Checksum", SqlDbType.Int, 10, "No_Checksum")
        Comando.Parameters.Add("@No_ContadorReinicioDeOperacao", SqlDbType.Int, 10, "No_ContadorReinicioDeOperacao")
        Comando.Parameters.Add("@No_CupomFiscalFinal", SqlDbType.Int, 10, "No_CupomFiscalFinal")
        Comando.Parameters.Add("@No_CupomFiscalInicial", SqlDbType.Int, 10, "No_CupomFiscalInicial")
        ' Declared as Int although the business value is a Byte, so printers 0 to 255 fit with
        ' room to spare.
        Comando.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        Comando.Parameters.Add("@No_OrdemUsuario", SqlDbType.Int, 10, "No_OrdemUsuario")
        Comando.Parameters.Add("@Qt_ContOperacoes", SqlDbType.Int, 10, "Qt_ContOperacoes")
        Comando.Parameters.Add("@Qt_ContReducoes", SqlDbType.Int, 10, "Qt_ContReducoes")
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
        ' The nine named monetary totals follow, then Vl_T01 to Vl_T20, all declared as Decimal.
        Comando.Parameters.Add("@Vl_Acrescimos", SqlDbType.Decimal, 15, "Vl_Acrescimos")
        Comando.Parameters.Add("@Vl_Cancelamentos", SqlDbType.Decimal, 15, "Vl_Cancelamentos")
        Comando.Parameters.Add("@Vl_Descontos", SqlDbType.Decimal, 15, "Vl_Descontos")
        Comando.Parameters.Add("@Vl_GTotalFinal", SqlDbType.Decimal, 15, "Vl_GTotalFinal")
        Comando.Parameters.Add("@Vl_GTotalInicial", SqlDbType.Decimal, 15, "Vl_GTotalInicial")
        Comando.Parameters.Add("@Vl_Isentas", SqlDbType.Decimal, 15, "Vl_Isentas")
        Comando.Parameters.Add("@Vl_NaoIncidencia", SqlDbType.Decimal, 15, "Vl_NaoIncidencia")
        Comando.Parameters.Add("@Vl_Servicos", SqlDbType.Decimal, 15, "Vl_Servicos")
        Comando.Parameters.Add("@Vl_SubTrib", SqlDbType.Decimal, 15, "Vl_SubTrib")
        Comando.Parameters.Add("@Vl_T01", SqlDbType.Decimal, 15, "Vl_T01")
        Comando.Parameters.Add("@Vl_T02", SqlDbType.Decimal, 15, "Vl_T02")
        Comando.Parameters.Add("@Vl_T03", SqlDbType.Decimal, 15, "Vl_T03")
        Comando.Parameters.Add("@Vl_T04", SqlDbType.Decimal, 15, "Vl_T04")
        Comando.Parameters.Add("@Vl_T05", SqlDbType.Decimal, 15, "Vl_T05")
        Comando.Parameters.Add("@Vl_T06", SqlDbType.Decimal, 15, "Vl_T06")
        Comando.Parameters.Add("@Vl_T07", SqlDbType.Decimal, 15, "Vl_T07")
        Comando.Parameters.Add("@Vl_T08", SqlDbType.Decimal, 15, "Vl_T08")
        Comando.Parameters.Add("@Vl_T09", SqlDbType.Decimal, 15, "Vl_T09")
        Comando.Parameters.Add("@Vl_T10", SqlDbType.Decimal, 15, "Vl_T10")
        Comando.Parameters.Add("@Vl_T11", SqlDbType.Decimal, 15, "Vl_T11")
        Comando.Parameters.Add("@Vl_T12", SqlDbType.Decimal, 15, "Vl_T12")
        Comando.Parameters.Add("@Vl_T13", SqlDbType.Decimal, 15, "Vl_T13")
        Comando.Parameters.Add("@Vl_T14", SqlDbType.Decimal, 15, "Vl_T14")
        Comando.Parameters.Add("@Vl_T15", SqlDbType.Decimal, 15, "Vl_T15")
        Comando.Parameters.Add("@Vl_T16", SqlDbType.Decimal, 15, "Vl_T16")
        Comando.Parameters.Add("@Vl_T17", SqlDbType.Decimal, 15, "Vl_T17")
        Comando.Parameters.Add("@Vl_T18", SqlDbType.Decimal, 15, "Vl_T18")
        Comando.Parameters.Add("@Vl_T19", SqlDbType.Decimal, 15, "Vl_T19")
        Comando.Parameters.Add("@Vl_T20", SqlDbType.Decimal, 15, "Vl_T20")

        ' The command is returned with every parameter present but unassigned. The caller must set
        ' each one before executing it.
        Return Comando
    End Function 'ConsultarComandoIncluir

    ''' <summary>
    ''' Declares the parameters for the update SQL. The list must stay identical to the insert
    ''' list, because IMapaResumoECFDAL__alterar assigns the same names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' Only the SQL text differs from the insert helper. The parameter list below is a copy of
        ' that one.
        Dim Consulta As String = MapaResumoECFDALSQL._consultarSQLUpdate()
        Dim Comando As New SqlClient.SqlCommand(Consulta, conexao)
        ' Same Al_T declarations as the insert, in the same order, although lookups here go by
        ' name and not by position.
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
        ' The key parameters sit among the data parameters. The update SQL decides which of them
        ' locate the row and which are written.
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Dt_EmissaoReducaoZ", SqlDbType.DateTime, 10, "Dt_EmissaoReducaoZ")
        Comando.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@No_Checksum", SqlDbType.Int, 10, "No_Checksum")
        Comando.Parameters.Add("@No_ContadorReinicioDeOperacao", SqlDbType.Int, 10, "No_ContadorReinicioDeOperacao")
        Comando.Parameters.Add("@No_CupomFiscalFinal", SqlDbType.Int, 10, "No_CupomFiscalFinal")
        Comando.Parameters.Add("@No_CupomFiscalInicial", SqlDbType.Int, 10, "No_CupomFiscalInicial")
        Comando.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        Comando.Parameters.Add("@No_OrdemUsuario", SqlDbType.Int, 10, "No_OrdemUsuario")
        Comando.Parameters.Add("@Qt_ContOperacoes", SqlDbType.Int, 10, "Qt_ContOperacoes")
        Comando.Parameters.Add("@Qt_ContReducoes", SqlDbType.Int, 10, "Qt_ContReducoes")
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
        Comando.Parameters.Add("@Vl_Acrescimos", SqlDbType.Decimal, 15, "Vl_Acrescimos")
        Comando.Parameters.Add("@Vl_Cancelamentos", SqlDbType.Decimal, 15, "Vl_Cancelamentos")
        Comando.Parameters.Add("@Vl_Descontos", SqlDbType.Decimal, 15, "Vl_Descontos")
        Comando.Parameters.Add("@Vl_GTotalFinal", SqlDbType.Decimal, 15, "Vl_GTotalFinal")
        Comando.Parameters.Add("@Vl_GTotalInicial", SqlDbType.Decimal, 15, "Vl_GTotalInicial")
        Comando.Parameters.Add("@Vl_Isentas", SqlDbType.Decimal, 15, "Vl_Isentas")
        Comando.Parameters.Add("@Vl_NaoIncidencia", SqlDbType.Decimal, 15, "Vl_NaoIncidencia")
        Comando.Parameters.Add("@Vl_Servicos", SqlDbType.Decimal, 15, "Vl_Servicos")
        Comando.Parameters.Add("@Vl_SubTrib", SqlDbType.Decimal, 15, "Vl_SubTrib")
        Comando.Parameters.Add("@Vl_T01", SqlDbType.Decimal, 15, "Vl_T01")
        Comando.Parameters.Add("@Vl_T02", SqlDbType.Decimal, 15, "Vl_T02")
        Comando.Parameters.Add("@Vl_T03", SqlDbType.Decimal, 15, "Vl_T03")
        Comando.Parameters.Add("@Vl_T04", SqlDbType.Decimal, 15, "Vl_T04")
        Comando.Parameters.Add("@Vl_T05", SqlDbType.Decimal, 15, "Vl_T05")
        Comando.Parameters.Add("@Vl_T06", SqlDbType.Decimal, 15, "Vl_T06")
        Comando.Parameters.Add("@Vl_T07", SqlDbType.Decimal, 15, "Vl_T07")
        Comando.Parameters.Add("@Vl_T08", SqlDbType.Decimal, 15, "Vl_T08")
        Comando.Parameters.Add("@Vl_T09", SqlDbType.Decimal, 15, "Vl_T09")
        Comando.Parameters.Add("@Vl_T10", SqlDbType.Decimal, 15, "Vl_T10")
        Comando.Parameters.Add("@Vl_T11", SqlDbType.Decimal, 15, "Vl_T11")
        Comando.Parameters.Add("@Vl_T12", SqlDbType.Decimal, 15, "Vl_T12")
        Comando.Parameters.Add("@Vl_T13", SqlDbType.Decimal, 15, "Vl_T13")
        Comando.Parameters.Add("@Vl_T14", SqlDbType.Decimal, 15, "Vl_T14")
        Comando.Parameters.Add("@Vl_T15", SqlDbType.Decimal, 15, "Vl_T15")
        Comando.Parameters.Add("@Vl_T16", SqlDbType.Decimal, 15, "Vl_T16")
        Comando.Parameters.Add("@Vl_T17", SqlDbType.Decimal, 15, "Vl_T17")
        Comando.Parameters.Add("@Vl_T18", SqlDbType.Decimal, 15, "Vl_T18")
        Comando.Parameters.Add("@Vl_T19", SqlDbType.Decimal, 15, "Vl_T19")
        Comando.Parameters.Add("@Vl_T20", SqlDbType.Decimal, 15, "Vl_T20")

        ' Every parameter is present but unassigned. _alterar fills them all before running the
        ' command.
        Return Comando
    End Function 'ConsultarComandoAtualizar

    ''' <summary>
    ''' Declares the four key parameters of the delete SQL. The caller assigns their values
    ''' afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte, ByRef QtContReducoes As Int32) As Common.DbCommand
        ' The key arguments given to this helper are not read. Only the SQL text and the four
        ' declarations below shape the command.
        Dim Consulta As String = MapaResumoECFDALSQL._consultarSQLDelete()
        Dim Comando As New SqlClient.SqlCommand(Consulta, conexao)
        ' The names match what _excluir assigns, with underscores, unlike the filter names used by
        ' the lookups.
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        Comando.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        Comando.Parameters.Add("@Qt_ContReducoes", SqlDbType.Int, 10, "Qt_ContReducoes")

        ' Returned with no values. _excluir assigns all four before running the command.
        Return Comando
    End Function 'ConsultarComandoExcluir

    ''' <summary>
    ''' Declares the four key parameters for the record-checksum SQL. Their names must match
    ''' what IMapaResumoECFDAL__atualizarCheckSumDeRegistroPAF assigns.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' Although the SQL method name begins with select, the command is executed with
        ' ExecuteNonQuery, so any rows it returns are dropped.
        Dim Consulta As String = MapaResumoECFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlClient.SqlCommand(Consulta, conexao)
        ' The key parameters are declared as Int and DateTime here, while the validation command
        ' binds the printer number and reduction count as BigInt.
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        Comando.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        Comando.Parameters.Add("@Qt_ContReducoes", SqlDbType.Int, 10, "Qt_ContReducoes")

        ' Returned with no values. The caller sets each of the four, using DBNull.Value for unset
        ' parts.
        Return Comando
    End Function 'CheckSumDeRegistroPAF

    ''' <summary>
    ''' Builds the table-checksum command. It declares no parameters, so the SQL from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL must not reference any.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' As with the record helper, the name begins with select but the command is run with
        ' ExecuteNonQuery.
        Dim Consulta As String = MapaResumoECFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlClient.SqlCommand(Consulta, conexao)

        ' The command has no parameters, so it can be executed as soon as it is returned.
        Return Comando
    End Function  'CheckSumDeTabelaPAF

#End Region


End Class 'MapaResumoECFDALSqlServer
