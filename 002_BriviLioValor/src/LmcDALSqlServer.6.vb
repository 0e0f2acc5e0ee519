' Builds SqlClient commands for the LMC table's update, delete and checksum statements. The SQL
' text comes from shared members of LmcDALSQL, and each builder binds typed, named parameters to
' it. No builder opens the connection, sets a parameter value or executes anything, so the caller,
' or a data adapter using the source-column mappings, must fill in values and run the command. The
' update, delete and per-record checksum commands share the key parameters Cd_PessoaUsuaria,
' Cd_Produto and Dt_Lmc, while the table checksum command declares none.
Imports System.Data.Common
Imports System.Data.SqlClient

Partial Public Class LmcDALSqlServer
    Implements ILmcDAL

#Region "Métodos Privados"
    ''' <summary>
    ''' Returns an unexecuted update command with one parameter per LMC column. Every parameter's
    ''' fourth argument is a source column of the same name, so a DbDataAdapter using this as its
    ''' UpdateCommand copies each DataRow's values into the parameters per row. Callers filling
    ''' values by hand must set every parameter the SQL text references.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        ' The placeholders in this shared SQL string must match the parameter names added below,
        ' including the @ prefix, or SQL Server rejects the statement for an undeclared variable.
        Dim sql As String = LmcDALSQL._consultarSQLUpdate
        ' SqlCommand's constructor takes a SqlConnection, so the DbConnection passed in must be a
        ' SqlConnection at run time or the conversion fails here.
        Dim comando As New SqlCommand(sql, conexao)

        ' These key columns identify the row being updated and are the same three keys used by the
        ' delete and per-record checksum commands, so the key types must stay in step across all
        ' three builders.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        ' Observation texts are capped at 50 characters. With SqlClient, a string longer than a
        ' VarChar parameter's Size is cut to that size when sent, so a 60-character observation
        ' arrives as its first 50.
        comando.Parameters.Add("@Ds_Observacao1", SqlDbType.VarChar, 50, "Ds_Observacao1")
        comando.Parameters.Add("@Ds_Observacao2", SqlDbType.VarChar, 50, "Ds_Observacao2")
        comando.Parameters.Add("@Ds_Observacao3", SqlDbType.VarChar, 50, "Ds_Observacao3")
        comando.Parameters.Add("@Ds_Observacao4", SqlDbType.VarChar, 50, "Ds_Observacao4")
        comando.Parameters.Add("@Ds_Observacao5", SqlDbType.VarChar, 50, "Ds_Observacao5")
        ' Ds_Precos gets a 40-character cap, narrower than the observation fields.
        comando.Parameters.Add("@Ds_Precos", SqlDbType.VarChar, 40, "Ds_Precos")
        ' For DateTime the size argument does not limit the value; SqlClient sends a full date and
        ' time. Dt_Lmc is also a key here, so any time-of-day part must match the stored value
        ' exactly for the row to be found.
        comando.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime, 10, "Dt_Lmc")
        comando.Parameters.Add("@Dt_NF1", SqlDbType.DateTime, 10, "Dt_NF1")
        comando.Parameters.Add("@Dt_NF2", SqlDbType.DateTime, 10, "Dt_NF2")
        comando.Parameters.Add("@Dt_NF3", SqlDbType.DateTime, 10, "Dt_NF3")
        comando.Parameters.Add("@Dt_NF4", SqlDbType.DateTime, 10, "Dt_NF4")
        comando.Parameters.Add("@Dt_NF5", SqlDbType.DateTime, 10, "Dt_NF5")
        comando.Parameters.Add("@Dt_NF6", SqlDbType.DateTime, 10, "Dt_NF6")
        ' Bit takes a Boolean value. The size argument of 6 has no effect on a fixed-size type
        ' such as Bit.
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' The opening (Abe) and closing (Fec) Nm_ tank fields for tanks 1 to 6 are VarChar of up
        ' to 10 characters, not numbers, so the values arrive as text.
        comando.Parameters.Add("@Nm_EstAbeTanq1", SqlDbType.VarChar, 10, "Nm_EstAbeTanq1")
        comando.Parameters.Add("@Nm_EstAbeTanq2", SqlDbType.VarChar, 10, "Nm_EstAbeTanq2")
        comando.Parameters.Add("@Nm_EstAbeTanq3", SqlDbType.VarChar, 10, "Nm_EstAbeTanq3")
        comando.Parameters.Add("@Nm_EstAbeTanq4", SqlDbType.VarChar, 10, "Nm_EstAbeTanq4")
        comando.Parameters.Add("@Nm_EstAbeTanq5", SqlDbType.VarChar, 10, "Nm_EstAbeTanq5")
        comando.Parameters.Add("@Nm_EstAbeTanq6", SqlDbType.VarChar, 10, "Nm_EstAbeTanq6")
        comando.Parameters.Add("@Nm_EstFecTanq1", SqlDbType.VarChar, 10, "Nm_EstFecTanq1")
        comando.Parameters.Add("@Nm_EstFecTanq2", SqlDbType.VarChar, 10, "Nm_EstFecTanq2")
        comando.Parameters.Add("@Nm_EstFecTanq3", SqlDbType.VarChar, 10, "Nm_EstFecTanq3")
        comando.Parameters.Add("@Nm_EstFecTanq4", SqlDbType.VarChar, 10, "Nm_EstFecTanq4")
        comando.Parameters.Add("@Nm_EstFecTanq5", SqlDbType.VarChar, 10, "Nm_EstFecTanq5")
        comando.Parameters.Add("@Nm_EstFecTanq6", SqlDbType.VarChar, 10, "Nm_EstFecTanq6")
        ' Parameters are added in text sort order (1, 10, 11 … 19, 2, 20, 3 …). That is harmless
        ' because SqlClient binds by name, not by position.
        comando.Parameters.Add("@No_Bico1", SqlDbType.Int, 10, "No_Bico1")
        comando.Parameters.Add("@No_Bico10", SqlDbType.Int, 10, "No_Bico10")
        comando.Parameters.Add("@No_Bico11", SqlDbType.Int, 10, "No_Bico11")
        comando.Parameters.Add("@No_Bico12", SqlDbType.Int, 10, "No_Bico12")
        comando.Parameters.Add("@No_Bico13", SqlDbType.Int, 10, "No_Bico13")
        comando.Parameters.Add("@No_Bico14", SqlDbType.Int, 10, "No_Bico14")
        comando.Parameters.Add("@No_Bico15", SqlDbType.Int, 10, "No_Bico15")
        comando.Parameters.Add("@No_Bico16", SqlDbType.Int, 10, "No_Bico16")
        comando.Parameters.Add("@No_Bico17", SqlDbType.Int, 10, "No_Bico17")
        comando.Parameters.Add("@No_Bico18", SqlDbType.Int, 10, "No_Bico18")
        comando.Parameters.Add("@No_Bico19", SqlDbType.Int, 10, "No_Bico19")
        comando.Parameters.Add("@No_Bico2", SqlDbType.Int, 10, "No_Bico2")
        comando.Parameters.Add("@No_Bico20", SqlDbType.Int, 10, "No_Bico20")
        comando.Parameters.Add("@No_Bico3", SqlDbType.Int, 10, "No_Bico3")
        comando.Parameters.Add("@No_Bico4", SqlDbType.Int, 10, "No_Bico4")
        comando.Parameters.Add("@No_Bico5", SqlDbType.Int, 10, "No_Bico5")
        comando.Parameters.Add("@No_Bico6", SqlDbType.Int, 10, "No_Bico6")
        comando.Parameters.Add("@No_Bico7", SqlDbType.Int, 10, "No_Bico7")
        comando.Parameters.Add("@No_Bico8", SqlDbType.Int, 10, "No_Bico8")
        comando.Parameters.Add("@No_Bico9", SqlDbType.Int, 10, "No_Bico9")
        ' SqlDbType.Float is SQL Server's 8-byte float and maps to .NET Double. Opening and
        ' closing values for the twenty positions are binary floating point, so fractional litres
        ' may not round-trip exactly as decimals.
        comando.Parameters.Add("@No_EncAbe1", SqlDbType.Float, 15, "No_EncAbe1")
        comando.Parameters.Add("@No_EncAbe10", SqlDbType.Float, 15, "No_EncAbe10")
        comando.Parameters.Add("@No_EncAbe11", SqlDbType.Float, 15, "No_EncAbe11")
        comando.Parameters.Add("@No_EncAbe12", SqlDbType.Float, 15, "No_EncAbe12")
        comando.Parameters.Add("@No_EncAbe13", SqlDbType.Float, 15, "No_EncAbe13")
        comando.Parameters.Add("@No_EncAbe14", SqlDbType.Float, 15, "No_EncAbe14")
        comando.Parameters.Add("@No_EncAbe15", SqlDbType.Float, 15, "No_EncAbe15")
        comando.Parameters.Add("@No_EncAbe16", SqlDbType.Float, 15, "No_EncAbe16")
        comando.Parameters.Add("@No_EncAbe17", SqlDbType.Float, 15, "No_EncAbe17")
        comando.Parameters.Add("@No_EncAbe18", SqlDbType.Float, 15, "No_EncAbe18")
        comando.Parameters.Add("@No_EncAbe19", SqlDbType.Float, 15, "No_EncAbe19")
        comando.Parameters.Add("@No_EncAbe2", SqlDbType.Float, 15, "No_EncAbe2")
        comando.Parameters.Add("@No_EncAbe20", SqlDbType.Float, 15, "No_EncAbe20")
        comando.Parameters.Add("@No_EncAbe3", SqlDbType.Float, 15, "No_EncAbe3")
        comando.Parameters.Add("@No_EncAbe4", SqlDbType.Float, 15, "No_EncAbe4")
        comando.Parameters.Add("@No_EncAbe5", SqlDbType.Float, 15, "No_EncAbe5")
        comando.Parameters.Add("@No_EncAbe6", SqlDbType.Float, 15, "No_EncAbe6")
        comando.Parameters.Add("@No_EncAbe7", SqlDbType.Float, 15, "No_EncAbe7")
        comando.Parameters.Add("@No_EncAbe8", SqlDbType.Float, 15, "No_EncAbe8")
        comando.Parameters.Add("@No_EncAbe9", SqlDbType.Float, 15, "No_EncAbe9")
        comando.Parameters.Add("@No_EncFec1", SqlDbType.Float, 15, "No_EncFec1")
        comando.Parameters.Add("@No_EncFec10", SqlDbType.Float, 15, "No_EncFec10")
        comando.Parameters.Add("@No_EncFec11", SqlDbType.Float, 15, "No_EncFec11")
        comando.Parameters.Add("@No_EncFec12", SqlDbType.Float, 15, "No_EncFec12")
        comando.Parameters.Add("@No_EncFec13", SqlDbType.Float, 15, "No_EncFec13")
        comando.Parameters.Add("@No_EncFec14", SqlDbType.Float, 15, "No_EncFec14")
        comando.Parameters.Add("@No_EncFec15", SqlDbType.Float, 15, "No_EncFec15")
        comando.Parameters.Add("@No_EncFec16", SqlDbType.Float, 15, "No_EncFec16")
        comando.Parameters.Add("@No_EncFec17", SqlDbType.Float, 15, "No_EncFec17")
        comando.Parameters.Add("@No_EncFec18", SqlDbType.Float, 15, "No_EncFec18")
        comando.Parameters.Add("@No_EncFec19", SqlDbType.Float, 15, "No_EncFec19")
        comando.Parameters.Add("@No_EncFec2", SqlDbType.Float, 15, "No_EncFec2")
        comando.Parameters.Add("@No_EncFec20", SqlDbType.Float, 15, "No_EncFec20")
        comando.Parameters.Add("@No_EncFec3", SqlDbType.Float, 15, "No_EncFec3")
        comando.Parameters.Add("@No_EncFec4", SqlDbType.Float, 15, "No_EncFec4")
        comando.Parameters.Add("@No_EncFec5", SqlDbType.Float, 15, "No_EncFec5")
        comando.Parameters.Add("@No_EncFec6", SqlDbType.Float, 15, "No_EncFec6")
        comando.Parameters.Add("@No_EncFec7", SqlDbType.Float, 15, "No_EncFec7")
        comando.Parameters.Add("@No_EncFec8", SqlDbType.Float, 15, "No_EncFec8")
        comando.Parameters.Add("@No_EncFec9", SqlDbType.Float, 15, "No_EncFec9")
        ' NF numbers 1 to 6 pair with the Dt_NF1 to Dt_NF6 dates and the VolumeRec and TanqDes
        ' fields of the same index, giving six receipt slots against twenty for the Bico, Enc,
        ' Afericoes and Venda groups.
        comando.Parameters.Add("@No_NF1", SqlDbType.Int, 10, "No_NF1")
        comando.Parameters.Add("@No_NF2", SqlDbType.Int, 10, "No_NF2")
        comando.Parameters.Add("@No_NF3", SqlDbType.Int, 10, "No_NF3")
        comando.Parameters.Add("@No_NF4", SqlDbType.Int, 10, "No_NF4")
        comando.Parameters.Add("@No_NF5", SqlDbType.Int, 10, "No_NF5")
        comando.Parameters.Add("@No_NF6", SqlDbType.Int, 10, "No_NF6")
        comando.Parameters.Add("@No_Pagina", SqlDbType.Int, 10, "No_Pagina")
        comando.Parameters.Add("@No_TanqDes1", SqlDbType.Int, 10, "No_TanqDes1")
        comando.Parameters.Add("@No_TanqDes2", SqlDbType.Int, 10, "No_TanqDes2")
        comando.Parameters.Add("@No_TanqDes3", SqlDbType.Int, 10, "No_TanqDes3")
        comando.Parameters.Add("@No_TanqDes4", SqlDbType.Int, 10, "No_TanqDes4")
        comando.Parameters.Add("@No_TanqDes5", SqlDbType.Int, 10, "No_TanqDes5")
        comando.Parameters.Add("@No_TanqDes6", SqlDbType.Int, 10, "No_TanqDes6")
        ' No_Tanque1 to No_Tanque10 are capped at 10 characters. From 11 to 20, each cap equals
        ' the field's own number, so No_Tanque15 takes up to 15 characters and longer text is cut
        ' to that length.
        comando.Parameters.Add("@No_Tanque1", SqlDbType.VarChar, 10, "No_Tanque1")
        comando.Parameters.Add("@No_Tanque10", SqlDbType.VarChar, 10, "No_Tanque10")
        comando.Parameters.Add("@No_Tanque11", SqlDbType.VarChar, 11, "No_Tanque11")
        comando.Parameters.Add("@No_Tanque12", SqlDbType.VarChar, 12, "No_Tanque12")
        comando.Parameters.Add("@No_Tanque13", SqlDbType.VarChar, 13, "No_Tanque13")
        comando.Parameters.Add("@No_Tanque14", SqlDbType.VarChar, 14, "No_Tanque14")
        comando.Parameters.Add("@No_Tanque15", SqlDbType.VarChar, 15, "No_Tanque15")
        comando.Parameters.Add("@No_Tanque16", SqlDbType.VarChar, 16, "No_Tanque16")
        comando.Parameters.Add("@No_Tanque17", SqlDbType.VarChar, 17, "No_Tanque17")
        comando.Parameters.Add("@No_Tanque18", SqlDbType.VarChar, 18, "No_Tanque18")
        comando.Parameters.Add("@No_Tanque19", SqlDbType.VarChar, 19, "No_Tanque19")
        comando.Parameters.Add("@No_Tanque2", SqlDbType.VarChar, 10, "No_Tanque2")
        comando.Parameters.Add("@No_Tanque20", SqlDbType.VarChar, 20, "No_Tanque20")
        comando.Parameters.Add("@No_Tanque3", SqlDbType.VarChar, 10, "No_Tanque3")
        comando.Parameters.Add("@No_Tanque4", SqlDbType.VarChar, 10, "No_Tanque4")
        comando.Parameters.Add("@No_Tanque5", SqlDbType.VarChar, 10, "No_Tanque5")
        comando.Parameters.Add("@No_Tanque6", SqlDbType.VarChar, 10, "No_Tanque6")
        comando.Parameters.Add("@No_Tanque7", SqlDbType.VarChar, 10, "No_Tanque7")
        comando.Parameters.Add("@No_Tanque8", SqlDbType.VarChar, 10, "No_Tanque8")
        comando.Parameters.Add("@No_Tanque9", SqlDbType.VarChar, 10, "No_Tanque9")
        ' The Afericoes quantities for the twenty positions use the same Float/Double mapping as
        ' the Enc and Venda groups.
        comando.Parameters.Add("@Qt_Afericoes1", SqlDbType.Float, 15, "Qt_Afericoes1")
        comando.Parameters.Add("@Qt_Afericoes10", SqlDbType.Float, 15, "Qt_Afericoes10")
        comando.Parameters.Add("@Qt_Afericoes11", SqlDbType.Float, 15, "Qt_Afericoes11")
        comando.Parameters.Add("@Qt_Afericoes12", SqlDbType.Float, 15, "Qt_Afericoes12")
        comando.Parameters.Add("@Qt_Afericoes13", SqlDbType.Float, 15, "Qt_Afericoes13")
        comando.Parameters.Add("@Qt_Afericoes14", SqlDbType.Float, 15, "Qt_Afericoes14")
        comando.Parameters.Add("@Qt_Afericoes15", SqlDbType.Float, 15, "Qt_Afericoes15")
        comando.Parameters.Add("@Qt_Afericoes16", SqlDbType.Float, 15, "Qt_Afericoes16")
        comando.Parameters.Add("@Qt_Afericoes17", SqlDbType.Float, 15, "Qt_Afericoes17")
        comando.Parameters.Add("@Qt_Afericoes18", SqlDbType.Float, 15, "Qt_Afericoes18")
        comando.Parameters.Add("@Qt_Afericoes19", SqlDbType.Float, 15, "Qt_Afericoes19")
        comando.Parameters.Add("@Qt_Afericoes2", SqlDbType.Float, 15, "Qt_Afericoes2")
        comando.Parameters.Add("@Qt_Afericoes20", SqlDbType.Float, 15, "Qt_Afericoes20")
        comando.Parameters.Add("@Qt_Afericoes3", SqlDbType.Float, 15, "Qt_Afericoes3")
        comando.Parameters.Add("@Qt_Afericoes4", SqlDbType.Float, 15, "Qt_Afericoes4")
        comando.Parameters.Add("@Qt_Afericoes5", SqlDbType.Float, 15, "Qt_Afericoes5")
        comando.Parameters.Add("@Qt_Afericoes6", SqlDbType.Float, 15, "Qt_Afericoes6")
        comando.Parameters.Add("@Qt_Afericoes7", SqlDbType.Float, 15, "Qt_Afericoes7")
        comando.Parameters.Add("@Qt_Afericoes8", SqlDbType.Float, 15, "Qt_Afericoes8")
        comando.Parameters.Add("@Qt_Afericoes9", SqlDbType.Float, 15, "Qt_Afericoes9")
        ' Opening and closing tank quantities cover tanks 1 to 6, matching the six Nm_EstAbeTanq
        ' and Nm_EstFecTanq text fields above.
        comando.Parameters.Add("@Qt_EstAbeTanq1", SqlDbType.Float, 15, "Qt_EstAbeTanq1")
        comando.Parameters.Add("@Qt_EstAbeTanq2", SqlDbType.Float, 15, "Qt_EstAbeTanq2")
        comando.Parameters.Add("@Qt_EstAbeTanq3", SqlDbType.Float, 15, "Qt_EstAbeTanq3")
        comando.Parameters.Add("@Qt_EstAbeTanq4", SqlDbType.Float, 15, "Qt_EstAbeTanq4")
        comando.Parameters.Add("@Qt_EstAbeTanq5", SqlDbType.Float, 15, "Qt_EstAbeTanq5")
        comando.Parameters.Add("@Qt_EstAbeTanq6", SqlDbType.Float, 15, "Qt_EstAbeTanq6")
        comando.Parameters.Add("@Qt_EstFecTanq1", SqlDbType.Float, 15, "Qt_EstFecTanq1")
        comando.Parameters.Add("@Qt_EstFecTanq2", SqlDbType.Float, 15, "Qt_EstFecTanq2")
        comando.Parameters.Add("@Qt_EstFecTanq3", SqlDbType.Float, 15, "Qt_EstFecTanq3")
        comando.Parameters.Add("@Qt_EstFecTanq4", SqlDbType.Float, 15, "Qt_EstFecTanq4")
        comando.Parameters.Add("@Qt_EstFecTanq5", SqlDbType.Float, 15, "Qt_EstFecTanq5")
        comando.Parameters.Add("@Qt_EstFecTanq6", SqlDbType.Float, 15, "Qt_EstFecTanq6")
        ' These are single-value totals for the whole record rather than per-position fields.
        ' Their values come entirely from the caller or the bound DataRow; nothing here computes
        ' them.
        comando.Parameters.Add("@Qt_EstoqueEscritural", SqlDbType.Float, 15, "Qt_EstoqueEscritural")
        comando.Parameters.Add("@Qt_EstoqueFechamento", SqlDbType.Float, 15, "Qt_EstoqueFechamento")
        comando.Parameters.Add("@Qt_PerdasSobras", SqlDbType.Float, 15, "Qt_PerdasSobras")
        comando.Parameters.Add("@Qt_TotEstAbertura", SqlDbType.Float, 15, "Qt_TotEstAbertura")
        comando.Parameters.Add("@Qt_TotEstFechamento", SqlDbType.Float, 15, "Qt_TotEstFechamento")
        comando.Parameters.Add("@Qt_TotVolumeRec", SqlDbType.Float, 15, "Qt_TotVolumeRec")
        comando.Parameters.Add("@Qt_Venda1", SqlDbType.Float, 15, "Qt_Venda1")
        comando.Parameters.Add("@Qt_Venda10", SqlDbType.Float, 15, "Qt_Venda10")
        comando.Parameters.Add("@Qt_Venda11", SqlDbType.Float, 15, "Qt_Venda11")
        comando.Parameters.Add("@Qt_Venda12", SqlDbType.Float, 15, "Qt_Venda12")
        comando.Parameters.Add("@Qt_Venda13", SqlDbType.Float, 15, "Qt_Venda13")
        comando.Parameters.Add("@Qt_Venda14", SqlDbType.Float, 15, "Qt_Venda14")
        comando.Parameters.Add("@Qt_Venda15", SqlDbType.Float, 15, "Qt_Venda15")
        comando.Parameters.Add("@Qt_Venda16", SqlDbType.Float, 15, "Qt_Venda16")
        comando.Parameters.Add("@Qt_Venda17", SqlDbType.Float, 15, "Qt_Venda17")
        comando.Parameters.Add("@Qt_Venda18", SqlDbType.Float, 15, "Qt_Venda18")
        comando.Parameters.Add("@Qt_Venda19", SqlDbType.Float, 15, "Qt_Venda19")
        comando.Parameters.Add("@Qt_Venda2", SqlDbType.Float, 15, "Qt_Venda2")
        comando.Parameters.Add("@Qt_Venda20", SqlDbType.Float, 15, "Qt_Venda20")
        comando.Parameters.Add("@Qt_Venda3", SqlDbType.Float, 15, "Qt_Venda3")
        comando.Parameters.Add("@Qt_Venda4", SqlDbType.Float, 15, "Qt_Venda4")
        comando.Parameters.Add("@Qt_Venda5", SqlDbType.Float, 15, "Qt_Venda5")
        comando.Parameters.Add("@Qt_Venda6", SqlDbType.Float, 15, "Qt_Venda6")
        comando.Parameters.Add("@Qt_Venda7", SqlDbType.Float, 15, "Qt_Venda7")
        comando.Parameters.Add("@Qt_Venda8", SqlDbType.Float, 15, "Qt_Venda8")
        comando.Parameters.Add("@Qt_Venda9", SqlDbType.Float, 15, "Qt_Venda9")
        comando.Parameters.Add("@Qt_VendaDia", SqlDbType.Float, 15, "Qt_VendaDia")
        comando.Parameters.Add("@Qt_VolumeDisp", SqlDbType.Float, 15, "Qt_VolumeDisp")
        comando.Parameters.Add("@Qt_VolumeRec1", SqlDbType.Float, 15, "Qt_VolumeRec1")
        comando.Parameters.Add("@Qt_VolumeRec2", SqlDbType.Float, 15, "Qt_VolumeRec2")
        comando.Parameters.Add("@Qt_VolumeRec3", SqlDbType.Float, 15, "Qt_VolumeRec3")
        comando.Parameters.Add("@Qt_VolumeRec4", SqlDbType.Float, 15, "Qt_VolumeRec4")
        comando.Parameters.Add("@Qt_VolumeRec5", SqlDbType.Float, 15, "Qt_VolumeRec5")
        comando.Parameters.Add("@Qt_VolumeRec6", SqlDbType.Float, 15, "Qt_VolumeRec6")
        ' The two Vl_ amounts use Decimal rather than Float, so they keep exact decimal digits.
        ' Size does not set a Decimal's precision or scale, and neither is set here.
        comando.Parameters.Add("@Vl_VendasAcuMes", SqlDbType.Decimal, 15, "Vl_VendasAcuMes")
        comando.Parameters.Add("@Vl_VendasDia", SqlDbType.Decimal, 15, "Vl_VendasDia")

        ' The command comes back unopened and unexecuted. The caller owns it and its disposal, and
        ' must open the connection before running it.
        Return comando

    End Function
    ''' <summary>
    ''' Builds the delete command keyed by user, product and LMC date. The parameters are declared
    ''' with source columns only, so their values must be set on the returned command or supplied by
    ''' a data adapter's DataRow before execution.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
                               ByRef CdPessoaUsuaria As Integer,
                               ByRef CdProduto As Integer,
                               ByRef DtLmc As Date) As DbCommand
        Dim sql As String = LmcDALSQL._consultarSQLDelete
        Dim comando As New SqlCommand(sql, conexao)

        ' These three parameters are declared the same way as the key parameters of the update
        ' command, so a row that the update command can target can also be removed with the same
        ' key values.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        comando.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime, 10, "Dt_Lmc")

        Return comando

    End Function
    ''' <summary>
    ''' Builds the checksum command for a single record, keyed by the same three columns as update
    ''' and delete. The SQL it runs is the shared checksum statement text for a PAF record.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = LmcDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim comando As New SqlCommand(sql, conexao)

        ' Key values left unset are sent without a value, so the caller must assign all three keys
        ' before executing the command.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        comando.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime, 10, "Dt_Lmc")

        Return comando

    End Function
    ''' <summary>
    ''' Builds the table-level checksum command from shared SQL text without declaring any
    ''' parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = LmcDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim comando As New SqlCommand(sql, conexao)

        ' The parameter collection is empty, so any @ placeholder in the SQL text would need a
        ' parameter added by the caller before execution.
        Return comando

    End Function

#End Region
End Class
