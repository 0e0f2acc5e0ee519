' Builds the SQL Server insert command for one record, pairing each placeholder in the insert text
' with a typed parameter tied to a column of the same name. The command is returned with no values
' set. It is filled either by a DbDataAdapter, which reads each row's columns through the
' parameters' source columns, or by a caller who assigns the values before execution. The
' connection is cast to the SqlClient type, so this helper works only with SQL Server connections.
' The parameter names must stay in step with the text returned by the shared SQL builder.
Imports BriviLio.Valor.Comum
Imports Npgsql
Imports System.Data.Common
Imports System.Data.SqlClient

Partial Public Class LmcEmAndamentoDALSqlServer
    Implements ILmcEmAndamentoDAL

#Region "Consultar"

    ''' <summary>
    ''' Returns a new, unexecuted command on every call; the caller owns it and must dispose it and
    ''' attach any transaction. ByRef hands nothing back, since the method never reassigns conexao,
    ''' so the caller's variable is left unchanged.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        ' The insert text and these parameters must use one naming scheme: each @name added below
        ' has to appear in that text. A placeholder left without a matching parameter makes SQL
        ' Server reject the statement at execution.
        Dim sql As String = LmcEmAndamentoDALSQL._consultarSQLInsert()
        ' DirectCast succeeds only when the connection really is a SqlConnection. Passing another
        ' provider's connection raises InvalidCastException here, before any SQL runs. Nothing
        ' passes through the cast and leaves the command without a connection until one is set.
        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))
        ' Each Add call sets the name, type, size and source column. The source column lets a
        ' DbDataAdapter copy the matching DataRow value into the parameter; for example, a row
        ' whose Cd_Kardex is 42 sends 42 as @Cd_Kardex. For fixed-size types such as Int, the size
        ' argument has no effect on input values.
        cmd.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        ' For VarChar parameters the size is the declared maximum length sent to the server, here
        ' 500 characters, so it should agree with the column's length in the table.
        cmd.Parameters.Add("@Ds_Justificativa", SqlDbType.VarChar, 500, "Ds_Justificativa")
        cmd.Parameters.Add("@Ds_JustifivativaQueJaExistia", SqlDbType.VarChar, 500, "Ds_JustifivativaQueJaExistia")
        cmd.Parameters.Add("@Ds_Observacao1", SqlDbType.VarChar, 50, "Ds_Observacao1")
        cmd.Parameters.Add("@Ds_Observacao2", SqlDbType.VarChar, 50, "Ds_Observacao2")
        cmd.Parameters.Add("@Ds_Observacao3", SqlDbType.VarChar, 50, "Ds_Observacao3")
        cmd.Parameters.Add("@Ds_Observacao4", SqlDbType.VarChar, 50, "Ds_Observacao4")
        cmd.Parameters.Add("@Ds_Observacao5", SqlDbType.VarChar, 50, "Ds_Observacao5")
        ' Ds_Precos and Ds_Tanques are plain VarChar parameters of 40 and 120 characters; this
        ' method imposes no structure on their content.
        cmd.Parameters.Add("@Ds_Precos", SqlDbType.VarChar, 40, "Ds_Precos")
        cmd.Parameters.Add("@Ds_Tanques", SqlDbType.VarChar, 120, "Ds_Tanques")
        ' DateTime maps to the SQL datetime type, whose range starts later than the .NET DateTime
        ' minimum, so a row holding an unset DateTime default fails at execution. A DBNull value
        ' in the row is sent as NULL instead.
        cmd.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime, 10, "Dt_Lmc")
        cmd.Parameters.Add("@Dt_NF1", SqlDbType.DateTime, 10, "Dt_NF1")
        cmd.Parameters.Add("@Dt_NF2", SqlDbType.DateTime, 10, "Dt_NF2")
        cmd.Parameters.Add("@Dt_NF3", SqlDbType.DateTime, 10, "Dt_NF3")
        cmd.Parameters.Add("@Dt_NF4", SqlDbType.DateTime, 10, "Dt_NF4")
        cmd.Parameters.Add("@Dt_NF5", SqlDbType.DateTime, 10, "Dt_NF5")
        cmd.Parameters.Add("@Dt_NF6", SqlDbType.DateTime, 10, "Dt_NF6")
        ' Bit parameters take Boolean row values, True as 1 and False as 0; the size of 6 has no
        ' effect on this fixed-size type.
        cmd.Parameters.Add("@Ic_AjustarDiferencaLMC", SqlDbType.Bit, 6, "Ic_AjustarDiferencaLMC")
        cmd.Parameters.Add("@Ic_DiferencaMenorQuePermitido", SqlDbType.Bit, 6, "Ic_DiferencaMenorQuePermitido")
        cmd.Parameters.Add("@Ic_IgnorarEstoqueAcimaCapacidadeTanque", SqlDbType.Bit, 6, "Ic_IgnorarEstoqueAcimaCapacidadeTanque")
        cmd.Parameters.Add("@Ic_NaoConcluir", SqlDbType.Bit, 6, "Ic_NaoConcluir")
        cmd.Parameters.Add("@Ic_PerguntarDiferencaAcimaPermitido", SqlDbType.Bit, 6, "Ic_PerguntarDiferencaAcimaPermitido")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' The six Nm_EstAbeTanq and six Nm_EstFecTanq slots are VarChar(10), while the
        ' Qt_EstAbeTanq and Qt_EstFecTanq slots further down are Float; nothing here ties a text
        ' slot to its numeric counterpart.
        cmd.Parameters.Add("@Nm_EstAbeTanq1", SqlDbType.VarChar, 10, "Nm_EstAbeTanq1")
        cmd.Parameters.Add("@Nm_EstAbeTanq2", SqlDbType.VarChar, 10, "Nm_EstAbeTanq2")
        cmd.Parameters.Add("@Nm_EstAbeTanq3", SqlDbType.VarChar, 10, "Nm_EstAbeTanq3")
        cmd.Parameters.Add("@Nm_EstAbeTanq4", SqlDbType.VarChar, 10, "Nm_EstAbeTanq4")
        cmd.Parameters.Add("@Nm_EstAbeTanq5", SqlDbType.VarChar, 10, "Nm_EstAbeTanq5")
        cmd.Parameters.Add("@Nm_EstAbeTanq6", SqlDbType.VarChar, 10, "Nm_EstAbeTanq6")
        cmd.Parameters.Add("@Nm_EstFecTanq1", SqlDbType.VarChar, 10, "Nm_EstFecTanq1")
        cmd.Parameters.Add("@Nm_EstFecTanq2", SqlDbType.VarChar, 10, "Nm_EstFecTanq2")
        cmd.Parameters.Add("@Nm_EstFecTanq3", SqlDbType.VarChar, 10, "Nm_EstFecTanq3")
        cmd.Parameters.Add("@Nm_EstFecTanq4", SqlDbType.VarChar, 10, "Nm_EstFecTanq4")
        cmd.Parameters.Add("@Nm_EstFecTanq5", SqlDbType.VarChar, 10, "Nm_EstFecTanq5")
        cmd.Parameters.Add("@Nm_EstFecTanq6", SqlDbType.VarChar, 10, "Nm_EstFecTanq6")
        cmd.Parameters.Add("@Nm_Produto", SqlDbType.VarChar, 120, "Nm_Produto")
        cmd.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        ' From here the numbered groups are listed in text order, so slot 1 is followed by 10
        ' through 19, then 2 and 20. SqlClient binds parameters by name, so this order need not
        ' match the column order in the insert text.
        cmd.Parameters.Add("@No_Bico1", SqlDbType.Int, 10, "No_Bico1")
        cmd.Parameters.Add("@No_Bico10", SqlDbType.Int, 10, "No_Bico10")
        cmd.Parameters.Add("@No_Bico11", SqlDbType.Int, 10, "No_Bico11")
        cmd.Parameters.Add("@No_Bico12", SqlDbType.Int, 10, "No_Bico12")
        cmd.Parameters.Add("@No_Bico13", SqlDbType.Int, 10, "No_Bico13")
        cmd.Parameters.Add("@No_Bico14", SqlDbType.Int, 10, "No_Bico14")
        cmd.Parameters.Add("@No_Bico15", SqlDbType.Int, 10, "No_Bico15")
        cmd.Parameters.Add("@No_Bico16", SqlDbType.Int, 10, "No_Bico16")
        cmd.Parameters.Add("@No_Bico17", SqlDbType.Int, 10, "No_Bico17")
        cmd.Parameters.Add("@No_Bico18", SqlDbType.Int, 10, "No_Bico18")
        cmd.Parameters.Add("@No_Bico19", SqlDbType.Int, 10, "No_Bico19")
        cmd.Parameters.Add("@No_Bico2", SqlDbType.Int, 10, "No_Bico2")
        cmd.Parameters.Add("@No_Bico20", SqlDbType.Int, 10, "No_Bico20")
        cmd.Parameters.Add("@No_Bico3", SqlDbType.Int, 10, "No_Bico3")
        cmd.Parameters.Add("@No_Bico4", SqlDbType.Int, 10, "No_Bico4")
        cmd.Parameters.Add("@No_Bico5", SqlDbType.Int, 10, "No_Bico5")
        cmd.Parameters.Add("@No_Bico6", SqlDbType.Int, 10, "No_Bico6")
        cmd.Parameters.Add("@No_Bico7", SqlDbType.Int, 10, "No_Bico7")
        cmd.Parameters.Add("@No_Bico8", SqlDbType.Int, 10, "No_Bico8")
        cmd.Parameters.Add("@No_Bico9", SqlDbType.Int, 10, "No_Bico9")
        ' The opening and closing groups each cover slots 1 to 20 as Float, which maps to SQL
        ' float and .NET Double; in binary floating point a value such as 0.1 is held only
        ' approximately.
        cmd.Parameters.Add("@No_EncAbe1", SqlDbType.Float, 15, "No_EncAbe1")
        cmd.Parameters.Add("@No_EncAbe10", SqlDbType.Float, 15, "No_EncAbe10")
        cmd.Parameters.Add("@No_EncAbe11", SqlDbType.Float, 15, "No_EncAbe11")
        cmd.Parameters.Add("@No_EncAbe12", SqlDbType.Float, 15, "No_EncAbe12")
        cmd.Parameters.Add("@No_EncAbe13", SqlDbType.Float, 15, "No_EncAbe13")
        cmd.Parameters.Add("@No_EncAbe14", SqlDbType.Float, 15, "No_EncAbe14")
        cmd.Parameters.Add("@No_EncAbe15", SqlDbType.Float, 15, "No_EncAbe15")
        cmd.Parameters.Add("@No_EncAbe16", SqlDbType.Float, 15, "No_EncAbe16")
        cmd.Parameters.Add("@No_EncAbe17", SqlDbType.Float, 15, "No_EncAbe17")
        cmd.Parameters.Add("@No_EncAbe18", SqlDbType.Float, 15, "No_EncAbe18")
        cmd.Parameters.Add("@No_EncAbe19", SqlDbType.Float, 15, "No_EncAbe19")
        cmd.Parameters.Add("@No_EncAbe2", SqlDbType.Float, 15, "No_EncAbe2")
        cmd.Parameters.Add("@No_EncAbe20", SqlDbType.Float, 15, "No_EncAbe20")
        cmd.Parameters.Add("@No_EncAbe3", SqlDbType.Float, 15, "No_EncAbe3")
        cmd.Parameters.Add("@No_EncAbe4", SqlDbType.Float, 15, "No_EncAbe4")
        cmd.Parameters.Add("@No_EncAbe5", SqlDbType.Float, 15, "No_EncAbe5")
        cmd.Parameters.Add("@No_EncAbe6", SqlDbType.Float, 15, "No_EncAbe6")
        cmd.Parameters.Add("@No_EncAbe7", SqlDbType.Float, 15, "No_EncAbe7")
        cmd.Parameters.Add("@No_EncAbe8", SqlDbType.Float, 15, "No_EncAbe8")
        cmd.Parameters.Add("@No_EncAbe9", SqlDbType.Float, 15, "No_EncAbe9")
        cmd.Parameters.Add("@No_EncFec1", SqlDbType.Float, 15, "No_EncFec1")
        cmd.Parameters.Add("@No_EncFec10", SqlDbType.Float, 15, "No_EncFec10")
        cmd.Parameters.Add("@No_EncFec11", SqlDbType.Float, 15, "No_EncFec11")
        cmd.Parameters.Add("@No_EncFec12", SqlDbType.Float, 15, "No_EncFec12")
        cmd.Parameters.Add("@No_EncFec13", SqlDbType.Float, 15, "No_EncFec13")
        cmd.Parameters.Add("@No_EncFec14", SqlDbType.Float, 15, "No_EncFec14")
        cmd.Parameters.Add("@No_EncFec15", SqlDbType.Float, 15, "No_EncFec15")
        cmd.Parameters.Add("@No_EncFec16", SqlDbType.Float, 15, "No_EncFec16")
        cmd.Parameters.Add("@No_EncFec17", SqlDbType.Float, 15, "No_EncFec17")
        cmd.Parameters.Add("@No_EncFec18", SqlDbType.Float, 15, "No_EncFec18")
        cmd.Parameters.Add("@No_EncFec19", SqlDbType.Float, 15, "No_EncFec19")
        cmd.Parameters.Add("@No_EncFec2", SqlDbType.Float, 15, "No_EncFec2")
        cmd.Parameters.Add("@No_EncFec20", SqlDbType.Float, 15, "No_EncFec20")
        cmd.Parameters.Add("@No_EncFec3", SqlDbType.Float, 15, "No_EncFec3")
        cmd.Parameters.Add("@No_EncFec4", SqlDbType.Float, 15, "No_EncFec4")
        cmd.Parameters.Add("@No_EncFec5", SqlDbType.Float, 15, "No_EncFec5")
        cmd.Parameters.Add("@No_EncFec6", SqlDbType.Float, 15, "No_EncFec6")
        cmd.Parameters.Add("@No_EncFec7", SqlDbType.Float, 15, "No_EncFec7")
        cmd.Parameters.Add("@No_EncFec8", SqlDbType.Float, 15, "No_EncFec8")
        cmd.Parameters.Add("@No_EncFec9", SqlDbType.Float, 15, "No_EncFec9")
        ' Six Int slots numbered 1 to 6, like the Dt_NF and Qt_VolumeRec groups; an unused slot is
        ' sent as NULL when its row value is DBNull.
        cmd.Parameters.Add("@No_NF1", SqlDbType.Int, 10, "No_NF1")
        cmd.Parameters.Add("@No_NF2", SqlDbType.Int, 10, "No_NF2")
        cmd.Parameters.Add("@No_NF3", SqlDbType.Int, 10, "No_NF3")
        cmd.Parameters.Add("@No_NF4", SqlDbType.Int, 10, "No_NF4")
        cmd.Parameters.Add("@No_NF5", SqlDbType.Int, 10, "No_NF5")
        cmd.Parameters.Add("@No_NF6", SqlDbType.Int, 10, "No_NF6")
        cmd.Parameters.Add("@No_Pagina", SqlDbType.Int, 10, "No_Pagina")
        cmd.Parameters.Add("@No_TanqDes1", SqlDbType.Int, 10, "No_TanqDes1")
        cmd.Parameters.Add("@No_TanqDes2", SqlDbType.Int, 10, "No_TanqDes2")
        cmd.Parameters.Add("@No_TanqDes3", SqlDbType.Int, 10, "No_TanqDes3")
        cmd.Parameters.Add("@No_TanqDes4", SqlDbType.Int, 10, "No_TanqDes4")
        cmd.Parameters.Add("@No_TanqDes5", SqlDbType.Int, 10, "No_TanqDes5")
        cmd.Parameters.Add("@No_TanqDes6", SqlDbType.Int, 10, "No_TanqDes6")
        ' The tank slots are typed VarChar rather than Int, and each slot's size is whatever its
        ' own Add call gives.
        cmd.Parameters.Add("@No_Tanque1", SqlDbType.VarChar, 10, "No_Tanque1")
        cmd.Parameters.Add("@No_Tanque10", SqlDbType.VarChar, 10, "No_Tanque10")
        cmd.Parameters.Add("@No_Tanque11", SqlDbType.VarChar, 11, "No_Tanque11")
        cmd.Parameters.Add("@No_Tanque12", SqlDbType.VarChar, 12, "No_Tanque12")
        cmd.Parameters.Add("@No_Tanque13", SqlDbType.VarChar, 13, "No_Tanque13")
        cmd.Parameters.Add("@No_Tanque14", SqlDbType.VarChar, 14, "No_Tanque14")
        cmd.Parameters.Add("@No_Tanque15", SqlDbType.VarChar, 15, "No_Tanque15")
        cmd.Parameters.Add("@No_Tanque16", SqlDbType.VarChar, 16, "No_Tanque16")
        cmd.Parameters.Add("@No_Tanque17", SqlDbType.VarChar, 17, "No_Tanque17")
        cmd.Parameters.Add("@No_Tanque18", SqlDbType.VarChar, 18, "No_Tanque18")
        cmd.Parameters.Add("@No_Tanque19", SqlDbType.VarChar, 19, "No_Tanque19")
        cmd.Parameters.Add("@No_Tanque2", SqlDbType.VarChar, 10, "No_Tanque2")
        cmd.Parameters.Add("@No_Tanque20", SqlDbType.VarChar, 20, "No_Tanque20")
        cmd.Parameters.Add("@No_Tanque3", SqlDbType.VarChar, 10, "No_Tanque3")
        cmd.Parameters.Add("@No_Tanque4", SqlDbType.VarChar, 10, "No_Tanque4")
        cmd.Parameters.Add("@No_Tanque5", SqlDbType.VarChar, 10, "No_Tanque5")
        cmd.Parameters.Add("@No_Tanque6", SqlDbType.VarChar, 10, "No_Tanque6")
        cmd.Parameters.Add("@No_Tanque7", SqlDbType.VarChar, 10, "No_Tanque7")
        cmd.Parameters.Add("@No_Tanque8", SqlDbType.VarChar, 10, "No_Tanque8")
        cmd.Parameters.Add("@No_Tanque9", SqlDbType.VarChar, 10, "No_Tanque9")
        ' Twenty Float slots, one per numbered position, following the same 1-to-20 pattern as the
        ' Bico, EncAbe, EncFec, Tanque and Venda groups.
        cmd.Parameters.Add("@Qt_Afericoes1", SqlDbType.Float, 15, "Qt_Afericoes1")
        cmd.Parameters.Add("@Qt_Afericoes10", SqlDbType.Float, 15, "Qt_Afericoes10")
        cmd.Parameters.Add("@Qt_Afericoes11", SqlDbType.Float, 15, "Qt_Afericoes11")
        cmd.Parameters.Add("@Qt_Afericoes12", SqlDbType.Float, 15, "Qt_Afericoes12")
        cmd.Parameters.Add("@Qt_Afericoes13", SqlDbType.Float, 15, "Qt_Afericoes13")
        cmd.Parameters.Add("@Qt_Afericoes14", SqlDbType.Float, 15, "Qt_Afericoes14")
        cmd.Parameters.Add("@Qt_Afericoes15", SqlDbType.Float, 15, "Qt_Afericoes15")
        cmd.Parameters.Add("@Qt_Afericoes16", SqlDbType.Float, 15, "Qt_Afericoes16")
        cmd.Parameters.Add("@Qt_Afericoes17", SqlDbType.Float, 15, "Qt_Afericoes17")
        cmd.Parameters.Add("@Qt_Afericoes18", SqlDbType.Float, 15, "Qt_Afericoes18")
        cmd.Parameters.Add("@Qt_Afericoes19", SqlDbType.Float, 15, "Qt_Afericoes19")
        cmd.Parameters.Add("@Qt_Afericoes2", SqlDbType.Float, 15, "Qt_Afericoes2")
        cmd.Parameters.Add("@Qt_Afericoes20", SqlDbType.Float, 15, "Qt_Afericoes20")
        cmd.Parameters.Add("@Qt_Afericoes3", SqlDbType.Float, 15, "Qt_Afericoes3")
        cmd.Parameters.Add("@Qt_Afericoes4", SqlDbType.Float, 15, "Qt_Afericoes4")
        cmd.Parameters.Add("@Qt_Afericoes5", SqlDbType.Float, 15, "Qt_Afericoes5")
        cmd.Parameters.Add("@Qt_Afericoes6", SqlDbType.Float, 15, "Qt_Afericoes6")
        cmd.Parameters.Add("@Qt_Afericoes7", SqlDbType.Float, 15, "Qt_Afericoes7")
        cmd.Parameters.Add("@Qt_Afericoes8", SqlDbType.Float, 15, "Qt_Afericoes8")
        cmd.Parameters.Add("@Qt_Afericoes9", SqlDbType.Float, 15, "Qt_Afericoes9")
        ' The difference values are separate Float parameters that this method only carries, never
        ' computes. Source column names must match the DataTable columns letter for letter, as in
        ' Qt_DifrencaPermitida and Ds_JustifivativaQueJaExistia, or the adapter has no column to
        ' read.
        cmd.Parameters.Add("@Qt_Diferenca", SqlDbType.Float, 15, "Qt_Diferenca")
        cmd.Parameters.Add("@Qt_DiferencaAConsiderar", SqlDbType.Float, 15, "Qt_DiferencaAConsiderar")
        cmd.Parameters.Add("@Qt_DiferencaConstatada", SqlDbType.Float, 15, "Qt_DiferencaConstatada")
        cmd.Parameters.Add("@Qt_DifrencaPermitida", SqlDbType.Float, 15, "Qt_DifrencaPermitida")
        cmd.Parameters.Add("@Qt_EstAbeTanq1", SqlDbType.Float, 15, "Qt_EstAbeTanq1")
        cmd.Parameters.Add("@Qt_EstAbeTanq2", SqlDbType.Float, 15, "Qt_EstAbeTanq2")
        cmd.Parameters.Add("@Qt_EstAbeTanq3", SqlDbType.Float, 15, "Qt_EstAbeTanq3")
        cmd.Parameters.Add("@Qt_EstAbeTanq4", SqlDbType.Float, 15, "Qt_EstAbeTanq4")
        cmd.Parameters.Add("@Qt_EstAbeTanq5", SqlDbType.Float, 15, "Qt_EstAbeTanq5")
        cmd.Parameters.Add("@Qt_EstAbeTanq6", SqlDbType.Float, 15, "Qt_EstAbeTanq6")
        cmd.Parameters.Add("@Qt_EstFecTanq1", SqlDbType.Float, 15, "Qt_EstFecTanq1")
        cmd.Parameters.Add("@Qt_EstFecTanq2", SqlDbType.Float, 15, "Qt_EstFecTanq2")
        cmd.Parameters.Add("@Qt_EstFecTanq3", SqlDbType.Float, 15, "Qt_EstFecTanq3")
        cmd.Parameters.Add("@Qt_EstFecTanq4", SqlDbType.Float, 15, "Qt_EstFecTanq4")
        cmd.Parameters.Add("@Qt_EstFecTanq5", SqlDbType.Float, 15, "Qt_EstFecTanq5")
        cmd.Parameters.Add("@Qt_EstFecTanq6", SqlDbType.Float, 15, "Qt_EstFecTanq6")
        ' These stock totals are single Float values, not per-slot groups.
        cmd.Parameters.Add("@Qt_Estoque", SqlDbType.Float, 15, "Qt_Estoque")
        cmd.Parameters.Add("@Qt_EstoqueEscritural", SqlDbType.Float, 15, "Qt_EstoqueEscritural")
        cmd.Parameters.Add("@Qt_EstoqueFechamento", SqlDbType.Float, 15, "Qt_EstoqueFechamento")
        cmd.Parameters.Add("@Qt_EstoqueSisTubulacaoAntesAlteracao", SqlDbType.Float, 15, "Qt_EstoqueSisTubulacaoAntesAlteracao")
        cmd.Parameters.Add("@Qt_PerdasSobras", SqlDbType.Float, 15, "Qt_PerdasSobras")
        cmd.Parameters.Add("@Qt_TotEstAbertura", SqlDbType.Float, 15, "Qt_TotEstAbertura")
        cmd.Parameters.Add("@Qt_TotEstFechamento", SqlDbType.Float, 15, "Qt_TotEstFechamento")
        cmd.Parameters.Add("@Qt_TotVolumeRec", SqlDbType.Float, 15, "Qt_TotVolumeRec")
        ' Per-slot Float quantities for slots 1 to 20, with Qt_VendaDia below holding a single
        ' value; this method does not check that the day value equals the sum of the slots.
        cmd.Parameters.Add("@Qt_Venda1", SqlDbType.Float, 15, "Qt_Venda1")
        cmd.Parameters.Add("@Qt_Venda10", SqlDbType.Float, 15, "Qt_Venda10")
        cmd.Parameters.Add("@Qt_Venda11", SqlDbType.Float, 15, "Qt_Venda11")
        cmd.Parameters.Add("@Qt_Venda12", SqlDbType.Float, 15, "Qt_Venda12")
        cmd.Parameters.Add("@Qt_Venda13", SqlDbType.Float, 15, "Qt_Venda13")
        cmd.Parameters.Add("@Qt_Venda14", SqlDbType.Float, 15, "Qt_Venda14")
        cmd.Parameters.Add("@Qt_Venda15", SqlDbType.Float, 15, "Qt_Venda15")
        cmd.Parameters.Add("@Qt_Venda16", SqlDbType.Float, 15, "Qt_Venda16")
        cmd.Parameters.Add("@Qt_Venda17", SqlDbType.Float, 15, "Qt_Venda17")
        cmd.Parameters.Add("@Qt_Venda18", SqlDbType.Float, 15, "Qt_Venda18")
        cmd.Parameters.Add("@Qt_Venda19", SqlDbType.Float, 15, "Qt_Venda19")
        cmd.Parameters.Add("@Qt_Venda2", SqlDbType.Float, 15, "Qt_Venda2")
        cmd.Parameters.Add("@Qt_Venda20", SqlDbType.Float, 15, "Qt_Venda20")
        cmd.Parameters.Add("@Qt_Venda3", SqlDbType.Float, 15, "Qt_Venda3")
        cmd.Parameters.Add("@Qt_Venda4", SqlDbType.Float, 15, "Qt_Venda4")
        cmd.Parameters.Add("@Qt_Venda5", SqlDbType.Float, 15, "Qt_Venda5")
        cmd.Parameters.Add("@Qt_Venda6", SqlDbType.Float, 15, "Qt_Venda6")
        cmd.Parameters.Add("@Qt_Venda7", SqlDbType.Float, 15, "Qt_Venda7")
        cmd.Parameters.Add("@Qt_Venda8", SqlDbType.Float, 15, "Qt_Venda8")
        cmd.Parameters.Add("@Qt_Venda9", SqlDbType.Float, 15, "Qt_Venda9")
        cmd.Parameters.Add("@Qt_VendaDia", SqlDbType.Float, 15, "Qt_VendaDia")
        cmd.Parameters.Add("@Qt_VolumeDisp", SqlDbType.Float, 15, "Qt_VolumeDisp")
        ' Six Qt_VolumeRec slots numbered 1 to 6, like the Dt_NF and No_NF groups, alongside
        ' Qt_TotVolumeRec; nothing here checks that the total matches its parts.
        cmd.Parameters.Add("@Qt_VolumeRec1", SqlDbType.Float, 15, "Qt_VolumeRec1")
        cmd.Parameters.Add("@Qt_VolumeRec2", SqlDbType.Float, 15, "Qt_VolumeRec2")
        cmd.Parameters.Add("@Qt_VolumeRec3", SqlDbType.Float, 15, "Qt_VolumeRec3")
        cmd.Parameters.Add("@Qt_VolumeRec4", SqlDbType.Float, 15, "Qt_VolumeRec4")
        cmd.Parameters.Add("@Qt_VolumeRec5", SqlDbType.Float, 15, "Qt_VolumeRec5")
        cmd.Parameters.Add("@Qt_VolumeRec6", SqlDbType.Float, 15, "Qt_VolumeRec6")
        ' The two Vl_ values use Decimal rather than Float, so an amount such as 0.10 is kept
        ' exactly; no precision or scale is set on these parameters here.
        cmd.Parameters.Add("@Vl_VendasAcuMes", SqlDbType.Decimal, 15, "Vl_VendasAcuMes")
        cmd.Parameters.Add("@Vl_VendasDia", SqlDbType.Decimal, 15, "Vl_VendasDia")
        ' The command is returned with every parameter value unset. Assigning it as an adapter's
        ' InsertCommand fills the values row by row. Executing it directly requires setting each
        ' Value first, because SqlClient treats a parameter left as Nothing as not supplied.
        Return cmd
    End Function

#End Region


End Class
