' Builds the SQL Server commands that update and delete rows for ILmcEmAndamentoDAL, pairing SQL
' text taken from LmcEmAndamentoDALSQL with one parameter per placeholder. Each parameter is bound
' to a same-named source column rather than given a value, so the commands get their values from
' DataRow objects, the way a data adapter pushes changed or deleted rows. Neither function opens
' the connection, attaches a transaction or executes anything; the caller owns those steps and the
' order in which the commands run. Parameter names must match the placeholders in the SQL text
' exactly, because SqlClient binds by name.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Partial Public Class LmcEmAndamentoDALSqlServer
    Implements ILmcEmAndamentoDAL

#Region "SQL"


    ''' <summary>
    ''' Returns an update command that carries the row's full column set, so every column listed
    ''' here is sent on each update, not only the columns that changed. The SQL text decides which
    ''' parameters filter the row and which are assigned. A placeholder added to that text needs a
    ''' matching Add here, or SQL Server rejects the statement with a
    ''' must-declare-the-scalar-variable error.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        ' Only the text comes from the shared SQL holder. Keeping its placeholder names in step
        ' with the Add calls below is manual, and nothing checks it before execution.
        Dim SQL As String = LmcEmAndamentoDALSQL._consultarSQLUpdate
        ' conexao is passed to a constructor that expects a SqlConnection, so the object behind it
        ' must be a SqlConnection; any other DbConnection fails the conversion at run time. The
        ' connection need not be open yet, but it must be open when the command executes.
        Dim spAtualizar As New SqlClient.SqlCommand(SQL, conexao)

        ' Each Add supplies a name, a type, a size and a source column. With SqlClient the order
        ' of the Add calls does not matter, since parameters are matched to the SQL by name, not
        ' by position. The size only takes effect for variable-length types such as VarChar; it is
        ' ignored for Int, Bit, Float and DateTime.
        spAtualizar.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        spAtualizar.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        spAtualizar.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        spAtualizar.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        ' A VarChar size caps what is sent. A 600-character justification reaches the server as
        ' its first 500 characters, because SqlClient trims input values to the declared Size
        ' instead of raising an error. Ds_JustifivativaQueJaExistia keeps its spelling because it
        ' must match both the SQL placeholder and the DataRow column name.
        spAtualizar.Parameters.Add("@Ds_Justificativa", SqlDbType.VarChar, 500, "Ds_Justificativa")
        spAtualizar.Parameters.Add("@Ds_JustifivativaQueJaExistia", SqlDbType.VarChar, 500, "Ds_JustifivativaQueJaExistia")
        ' The five observation slots are capped at 50 characters each, so a 60-character note is
        ' sent as its first 50 characters and the remaining 10 are dropped silently.
        spAtualizar.Parameters.Add("@Ds_Observacao1", SqlDbType.VarChar, 50, "Ds_Observacao1")
        spAtualizar.Parameters.Add("@Ds_Observacao2", SqlDbType.VarChar, 50, "Ds_Observacao2")
        spAtualizar.Parameters.Add("@Ds_Observacao3", SqlDbType.VarChar, 50, "Ds_Observacao3")
        spAtualizar.Parameters.Add("@Ds_Observacao4", SqlDbType.VarChar, 50, "Ds_Observacao4")
        spAtualizar.Parameters.Add("@Ds_Observacao5", SqlDbType.VarChar, 50, "Ds_Observacao5")
        ' Ds_Precos is capped at 40 characters and Ds_Tanques at 120. The same trimming applies,
        ' so any text packed into these columns has to fit the cap before it reaches this command.
        spAtualizar.Parameters.Add("@Ds_Precos", SqlDbType.VarChar, 40, "Ds_Precos")
        spAtualizar.Parameters.Add("@Ds_Tanques", SqlDbType.VarChar, 120, "Ds_Tanques")
        ' A SQL datetime accepts only dates inside its own range. An empty date slot on the row
        ' must therefore hold DBNull; the default Date value lies below that range and makes
        ' execution fail with an overflow.
        spAtualizar.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime, 10, "Dt_Lmc")
        ' Dt_NF1 to Dt_NF6 sit beside No_NF1 to No_NF6 further down. Each column is read from the
        ' row on its own, so a slot can have a number without a date, or a date without a number,
        ' unless the SQL or the row enforces otherwise.
        spAtualizar.Parameters.Add("@Dt_NF1", SqlDbType.DateTime, 10, "Dt_NF1")
        spAtualizar.Parameters.Add("@Dt_NF2", SqlDbType.DateTime, 10, "Dt_NF2")
        spAtualizar.Parameters.Add("@Dt_NF3", SqlDbType.DateTime, 10, "Dt_NF3")
        spAtualizar.Parameters.Add("@Dt_NF4", SqlDbType.DateTime, 10, "Dt_NF4")
        spAtualizar.Parameters.Add("@Dt_NF5", SqlDbType.DateTime, 10, "Dt_NF5")
        spAtualizar.Parameters.Add("@Dt_NF6", SqlDbType.DateTime, 10, "Dt_NF6")
        ' Bit parameters take Boolean row values: True is sent as 1, False as 0, and DBNull as
        ' NULL. Each of these six flags is written on every update together with the rest of the
        ' row.
        spAtualizar.Parameters.Add("@Ic_AjustarDiferencaLMC", SqlDbType.Bit, 6, "Ic_AjustarDiferencaLMC")
        spAtualizar.Parameters.Add("@Ic_DiferencaMenorQuePermitido", SqlDbType.Bit, 6, "Ic_DiferencaMenorQuePermitido")
        spAtualizar.Parameters.Add("@Ic_IgnorarEstoqueAcimaCapacidadeTanque", SqlDbType.Bit, 6, "Ic_IgnorarEstoqueAcimaCapacidadeTanque")
        spAtualizar.Parameters.Add("@Ic_NaoConcluir", SqlDbType.Bit, 6, "Ic_NaoConcluir")
        spAtualizar.Parameters.Add("@Ic_PerguntarDiferencaAcimaPermitido", SqlDbType.Bit, 6, "Ic_PerguntarDiferencaAcimaPermitido")
        spAtualizar.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' Values indexed 1 to 6 are bound here and in the Qt_EstAbeTanq, Qt_EstFecTanq,
        ' No_TanqDes, Dt_NF, No_NF and Qt_VolumeRec groups. The slot count is fixed by this list,
        ' so adding a seventh slot needs a new column, placeholder and Add call together.
        spAtualizar.Parameters.Add("@Nm_EstAbeTanq1", SqlDbType.VarChar, 10, "Nm_EstAbeTanq1")
        spAtualizar.Parameters.Add("@Nm_EstAbeTanq2", SqlDbType.VarChar, 10, "Nm_EstAbeTanq2")
        spAtualizar.Parameters.Add("@Nm_EstAbeTanq3", SqlDbType.VarChar, 10, "Nm_EstAbeTanq3")
        spAtualizar.Parameters.Add("@Nm_EstAbeTanq4", SqlDbType.VarChar, 10, "Nm_EstAbeTanq4")
        spAtualizar.Parameters.Add("@Nm_EstAbeTanq5", SqlDbType.VarChar, 10, "Nm_EstAbeTanq5")
        spAtualizar.Parameters.Add("@Nm_EstAbeTanq6", SqlDbType.VarChar, 10, "Nm_EstAbeTanq6")
        spAtualizar.Parameters.Add("@Nm_EstFecTanq1", SqlDbType.VarChar, 10, "Nm_EstFecTanq1")
        spAtualizar.Parameters.Add("@Nm_EstFecTanq2", SqlDbType.VarChar, 10, "Nm_EstFecTanq2")
        spAtualizar.Parameters.Add("@Nm_EstFecTanq3", SqlDbType.VarChar, 10, "Nm_EstFecTanq3")
        spAtualizar.Parameters.Add("@Nm_EstFecTanq4", SqlDbType.VarChar, 10, "Nm_EstFecTanq4")
        spAtualizar.Parameters.Add("@Nm_EstFecTanq5", SqlDbType.VarChar, 10, "Nm_EstFecTanq5")
        spAtualizar.Parameters.Add("@Nm_EstFecTanq6", SqlDbType.VarChar, 10, "Nm_EstFecTanq6")
        spAtualizar.Parameters.Add("@Nm_Produto", SqlDbType.VarChar, 120, "Nm_Produto")
        ' No_BDFezAtualizacao is sent like any other column; its value must already be set on the
        ' row, because this command does not stamp it.
        spAtualizar.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        ' The No_Bico, No_EncAbe, No_EncFec, No_Tanque, Qt_Afericoes and Qt_Venda groups each run
        ' from 1 to 20. They are listed in text order (1, 10, 11 … 19, 2, 20, 3 …), which has no
        ' effect because binding is by name.
        spAtualizar.Parameters.Add("@No_Bico1", SqlDbType.Int, 10, "No_Bico1")
        spAtualizar.Parameters.Add("@No_Bico10", SqlDbType.Int, 10, "No_Bico10")
        spAtualizar.Parameters.Add("@No_Bico11", SqlDbType.Int, 10, "No_Bico11")
        spAtualizar.Parameters.Add("@No_Bico12", SqlDbType.Int, 10, "No_Bico12")
        spAtualizar.Parameters.Add("@No_Bico13", SqlDbType.Int, 10, "No_Bico13")
        spAtualizar.Parameters.Add("@No_Bico14", SqlDbType.Int, 10, "No_Bico14")
        spAtualizar.Parameters.Add("@No_Bico15", SqlDbType.Int, 10, "No_Bico15")
        spAtualizar.Parameters.Add("@No_Bico16", SqlDbType.Int, 10, "No_Bico16")
        spAtualizar.Parameters.Add("@No_Bico17", SqlDbType.Int, 10, "No_Bico17")
        spAtualizar.Parameters.Add("@No_Bico18", SqlDbType.Int, 10, "No_Bico18")
        spAtualizar.Parameters.Add("@No_Bico19", SqlDbType.Int, 10, "No_Bico19")
        spAtualizar.Parameters.Add("@No_Bico2", SqlDbType.Int, 10, "No_Bico2")
        spAtualizar.Parameters.Add("@No_Bico20", SqlDbType.Int, 10, "No_Bico20")
        spAtualizar.Parameters.Add("@No_Bico3", SqlDbType.Int, 10, "No_Bico3")
        spAtualizar.Parameters.Add("@No_Bico4", SqlDbType.Int, 10, "No_Bico4")
        spAtualizar.Parameters.Add("@No_Bico5", SqlDbType.Int, 10, "No_Bico5")
        spAtualizar.Parameters.Add("@No_Bico6", SqlDbType.Int, 10, "No_Bico6")
        spAtualizar.Parameters.Add("@No_Bico7", SqlDbType.Int, 10, "No_Bico7")
        spAtualizar.Parameters.Add("@No_Bico8", SqlDbType.Int, 10, "No_Bico8")
        spAtualizar.Parameters.Add("@No_Bico9", SqlDbType.Int, 10, "No_Bico9")
        ' Float maps to a double-precision value, so these readings keep their fractional parts
        ' without any declared precision or scale; the size argument of 15 does not round them.
        spAtualizar.Parameters.Add("@No_EncAbe1", SqlDbType.Float, 15, "No_EncAbe1")
        spAtualizar.Parameters.Add("@No_EncAbe10", SqlDbType.Float, 15, "No_EncAbe10")
        spAtualizar.Parameters.Add("@No_EncAbe11", SqlDbType.Float, 15, "No_EncAbe11")
        spAtualizar.Parameters.Add("@No_EncAbe12", SqlDbType.Float, 15, "No_EncAbe12")
        spAtualizar.Parameters.Add("@No_EncAbe13", SqlDbType.Float, 15, "No_EncAbe13")
        spAtualizar.Parameters.Add("@No_EncAbe14", SqlDbType.Float, 15, "No_EncAbe14")
        spAtualizar.Parameters.Add("@No_EncAbe15", SqlDbType.Float, 15, "No_EncAbe15")
        spAtualizar.Parameters.Add("@No_EncAbe16", SqlDbType.Float, 15, "No_EncAbe16")
        spAtualizar.Parameters.Add("@No_EncAbe17", SqlDbType.Float, 15, "No_EncAbe17")
        spAtualizar.Parameters.Add("@No_EncAbe18", SqlDbType.Float, 15, "No_EncAbe18")
        spAtualizar.Parameters.Add("@No_EncAbe19", SqlDbType.Float, 15, "No_EncAbe19")
        spAtualizar.Parameters.Add("@No_EncAbe2", SqlDbType.Float, 15, "No_EncAbe2")
        spAtualizar.Parameters.Add("@No_EncAbe20", SqlDbType.Float, 15, "No_EncAbe20")
        spAtualizar.Parameters.Add("@No_EncAbe3", SqlDbType.Float, 15, "No_EncAbe3")
        spAtualizar.Parameters.Add("@No_EncAbe4", SqlDbType.Float, 15, "No_EncAbe4")
        spAtualizar.Parameters.Add("@No_EncAbe5", SqlDbType.Float, 15, "No_EncAbe5")
        spAtualizar.Parameters.Add("@No_EncAbe6", SqlDbType.Float, 15, "No_EncAbe6")
        spAtualizar.Parameters.Add("@No_EncAbe7", SqlDbType.Float, 15, "No_EncAbe7")
        spAtualizar.Parameters.Add("@No_EncAbe8", SqlDbType.Float, 15, "No_EncAbe8")
        spAtualizar.Parameters.Add("@No_EncAbe9", SqlDbType.Float, 15, "No_EncAbe9")
        spAtualizar.Parameters.Add("@No_EncFec1", SqlDbType.Float, 15, "No_EncFec1")
        spAtualizar.Parameters.Add("@No_EncFec10", SqlDbType.Float, 15, "No_EncFec10")
        spAtualizar.Parameters.Add("@No_EncFec11", SqlDbType.Float, 15, "No_EncFec11")
        spAtualizar.Parameters.Add("@No_EncFec12", SqlDbType.Float, 15, "No_EncFec12")
        spAtualizar.Parameters.Add("@No_EncFec13", SqlDbType.Float, 15, "No_EncFec13")
        spAtualizar.Parameters.Add("@No_EncFec14", SqlDbType.Float, 15, "No_EncFec14")
        spAtualizar.Parameters.Add("@No_EncFec15", SqlDbType.Float, 15, "No_EncFec15")
        spAtualizar.Parameters.Add("@No_EncFec16", SqlDbType.Float, 15, "No_EncFec16")
        spAtualizar.Parameters.Add("@No_EncFec17", SqlDbType.Float, 15, "No_EncFec17")
        spAtualizar.Parameters.Add("@No_EncFec18", SqlDbType.Float, 15, "No_EncFec18")
        spAtualizar.Parameters.Add("@No_EncFec19", SqlDbType.Float, 15, "No_EncFec19")
        spAtualizar.Parameters.Add("@No_EncFec2", SqlDbType.Float, 15, "No_EncFec2")
        spAtualizar.Parameters.Add("@No_EncFec20", SqlDbType.Float, 15, "No_EncFec20")
        spAtualizar.Parameters.Add("@No_EncFec3", SqlDbType.Float, 15, "No_EncFec3")
        spAtualizar.Parameters.Add("@No_EncFec4", SqlDbType.Float, 15, "No_EncFec4")
        spAtualizar.Parameters.Add("@No_EncFec5", SqlDbType.Float, 15, "No_EncFec5")
        spAtualizar.Parameters.Add("@No_EncFec6", SqlDbType.Float, 15, "No_EncFec6")
        spAtualizar.Parameters.Add("@No_EncFec7", SqlDbType.Float, 15, "No_EncFec7")
        spAtualizar.Parameters.Add("@No_EncFec8", SqlDbType.Float, 15, "No_EncFec8")
        spAtualizar.Parameters.Add("@No_EncFec9", SqlDbType.Float, 15, "No_EncFec9")
        spAtualizar.Parameters.Add("@No_NF1", SqlDbType.Int, 10, "No_NF1")
        spAtualizar.Parameters.Add("@No_NF2", SqlDbType.Int, 10, "No_NF2")
        spAtualizar.Parameters.Add("@No_NF3", SqlDbType.Int, 10, "No_NF3")
        spAtualizar.Parameters.Add("@No_NF4", SqlDbType.Int, 10, "No_NF4")
        spAtualizar.Parameters.Add("@No_NF5", SqlDbType.Int, 10, "No_NF5")
        spAtualizar.Parameters.Add("@No_NF6", SqlDbType.Int, 10, "No_NF6")
        ' No_Pagina is sent as an Int taken from the row; no page number is computed or advanced
        ' here.
        spAtualizar.Parameters.Add("@No_Pagina", SqlDbType.Int, 10, "No_Pagina")
        spAtualizar.Parameters.Add("@No_TanqDes1", SqlDbType.Int, 10, "No_TanqDes1")
        spAtualizar.Parameters.Add("@No_TanqDes2", SqlDbType.Int, 10, "No_TanqDes2")
        spAtualizar.Parameters.Add("@No_TanqDes3", SqlDbType.Int, 10, "No_TanqDes3")
        spAtualizar.Parameters.Add("@No_TanqDes4", SqlDbType.Int, 10, "No_TanqDes4")
        spAtualizar.Parameters.Add("@No_TanqDes5", SqlDbType.Int, 10, "No_TanqDes5")
        spAtualizar.Parameters.Add("@No_TanqDes6", SqlDbType.Int, 10, "No_TanqDes6")
        spAtualizar.Parameters.Add("@No_Tanque1", SqlDbType.VarChar, 10, "No_Tanque1")
        spAtualizar.Parameters.Add("@No_Tanque10", SqlDbType.VarChar, 10, "No_Tanque10")
        spAtualizar.Parameters.Add("@No_Tanque11", SqlDbType.VarChar, 11, "No_Tanque11")
        spAtualizar.Parameters.Add("@No_Tanque12", SqlDbType.VarChar, 12, "No_Tanque12")
        spAtualizar.Parameters.Add("@No_Tanque13", SqlDbType.VarChar, 13, "No_Tanque13")
        spAtualizar.Parameters.Add("@No_Tanque14", SqlDbType.VarChar, 14, "No_Tanque14")
        spAtualizar.Parameters.Add("@No_Tanque15", SqlDbType.VarChar, 15, "No_Tanque15")
        spAtualizar.Parameters.Add("@No_Tanque16", SqlDbType.VarChar, 16, "No_Tanque16")
        spAtualizar.Parameters.Add("@No_Tanque17", SqlDbType.VarChar, 17, "No_Tanque17")
        spAtualizar.Parameters.Add("@No_Tanque18", SqlDbType.VarChar, 18, "No_Tanque18")
        spAtualizar.Parameters.Add("@No_Tanque19", SqlDbType.VarChar, 19, "No_Tanque19")
        spAtualizar.Parameters.Add("@No_Tanque2", SqlDbType.VarChar, 10, "No_Tanque2")
        spAtualizar.Parameters.Add("@No_Tanque20", SqlDbType.VarChar, 20, "No_Tanque20")
        spAtualizar.Parameters.Add("@No_Tanque3", SqlDbType.VarChar, 10, "No_Tanque3")
        spAtualizar.Parameters.Add("@No_Tanque4", SqlDbType.VarChar, 10, "No_Tanque4")
        spAtualizar.Parameters.Add("@No_Tanque5", SqlDbType.VarChar, 10, "No_Tanque5")
        spAtualizar.Parameters.Add("@No_Tanque6", SqlDbType.VarChar, 10, "No_Tanque6")
        spAtualizar.Parameters.Add("@No_Tanque7", SqlDbType.VarChar, 10, "No_Tanque7")
        spAtualizar.Parameters.Add("@No_Tanque8", SqlDbType.VarChar, 10, "No_Tanque8")
        spAtualizar.Parameters.Add("@No_Tanque9", SqlDbType.VarChar, 10, "No_Tanque9")
        spAtualizar.Parameters.Add("@Qt_Afericoes1", SqlDbType.Float, 15, "Qt_Afericoes1")
        spAtualizar.Parameters.Add("@Qt_Afericoes10", SqlDbType.Float, 15, "Qt_Afericoes10")
        spAtualizar.Parameters.Add("@Qt_Afericoes11", SqlDbType.Float, 15, "Qt_Afericoes11")
        spAtualizar.Parameters.Add("@Qt_Afericoes12", SqlDbType.Float, 15, "Qt_Afericoes12")
        spAtualizar.Parameters.Add("@Qt_Afericoes13", SqlDbType.Float, 15, "Qt_Afericoes13")
        spAtualizar.Parameters.Add("@Qt_Afericoes14", SqlDbType.Float, 15, "Qt_Afericoes14")
        spAtualizar.Parameters.Add("@Qt_Afericoes15", SqlDbType.Float, 15, "Qt_Afericoes15")
        spAtualizar.Parameters.Add("@Qt_Afericoes16", SqlDbType.Float, 15, "Qt_Afericoes16")
        spAtualizar.Parameters.Add("@Qt_Afericoes17", SqlDbType.Float, 15, "Qt_Afericoes17")
        spAtualizar.Parameters.Add("@Qt_Afericoes18", SqlDbType.Float, 15, "Qt_Afericoes18")
        spAtualizar.Parameters.Add("@Qt_Afericoes19", SqlDbType.Float, 15, "Qt_Afericoes19")
        spAtualizar.Parameters.Add("@Qt_Afericoes2", SqlDbType.Float, 15, "Qt_Afericoes2")
        spAtualizar.Parameters.Add("@Qt_Afericoes20", SqlDbType.Float, 15, "Qt_Afericoes20")
        spAtualizar.Parameters.Add("@Qt_Afericoes3", SqlDbType.Float, 15, "Qt_Afericoes3")
        spAtualizar.Parameters.Add("@Qt_Afericoes4", SqlDbType.Float, 15, "Qt_Afericoes4")
        spAtualizar.Parameters.Add("@Qt_Afericoes5", SqlDbType.Float, 15, "Qt_Afericoes5")
        spAtualizar.Parameters.Add("@Qt_Afericoes6", SqlDbType.Float, 15, "Qt_Afericoes6")
        spAtualizar.Parameters.Add("@Qt_Afericoes7", SqlDbType.Float, 15, "Qt_Afericoes7")
        spAtualizar.Parameters.Add("@Qt_Afericoes8", SqlDbType.Float, 15, "Qt_Afericoes8")
        spAtualizar.Parameters.Add("@Qt_Afericoes9", SqlDbType.Float, 15, "Qt_Afericoes9")
        ' The difference, stock and total figures are stored exactly as they sit on the row.
        ' Nothing here derives or checks them, so they must already be calculated before the
        ' update runs.
        spAtualizar.Parameters.Add("@Qt_Diferenca", SqlDbType.Float, 15, "Qt_Diferenca")
        spAtualizar.Parameters.Add("@Qt_DiferencaAConsiderar", SqlDbType.Float, 15, "Qt_DiferencaAConsiderar")
        spAtualizar.Parameters.Add("@Qt_DiferencaConstatada", SqlDbType.Float, 15, "Qt_DiferencaConstatada")
        spAtualizar.Parameters.Add("@Qt_DifrencaPermitida", SqlDbType.Float, 15, "Qt_DifrencaPermitida")
        spAtualizar.Parameters.Add("@Qt_EstAbeTanq1", SqlDbType.Float, 15, "Qt_EstAbeTanq1")
        spAtualizar.Parameters.Add("@Qt_EstAbeTanq2", SqlDbType.Float, 15, "Qt_EstAbeTanq2")
        spAtualizar.Parameters.Add("@Qt_EstAbeTanq3", SqlDbType.Float, 15, "Qt_EstAbeTanq3")
        spAtualizar.Parameters.Add("@Qt_EstAbeTanq4", SqlDbType.Float, 15, "Qt_EstAbeTanq4")
        spAtualizar.Parameters.Add("@Qt_EstAbeTanq5", SqlDbType.Float, 15, "Qt_EstAbeTanq5")
        spAtualizar.Parameters.Add("@Qt_EstAbeTanq6", SqlDbType.Float, 15, "Qt_EstAbeTanq6")
        spAtualizar.Parameters.Add("@Qt_EstFecTanq1", SqlDbType.Float, 15, "Qt_EstFecTanq1")
        spAtualizar.Parameters.Add("@Qt_EstFecTanq2", SqlDbType.Float, 15, "Qt_EstFecTanq2")
        spAtualizar.Parameters.Add("@Qt_EstFecTanq3", SqlDbType.Float, 15, "Qt_EstFecTanq3")
        spAtualizar.Parameters.Add("@Qt_EstFecTanq4", SqlDbType.Float, 15, "Qt_EstFecTanq4")
        spAtualizar.Parameters.Add("@Qt_EstFecTanq5", SqlDbType.Float, 15, "Qt_EstFecTanq5")
        spAtualizar.Parameters.Add("@Qt_EstFecTanq6", SqlDbType.Float, 15, "Qt_EstFecTanq6")
        ' Qt_Estoque, Qt_EstoqueEscritural, Qt_EstoqueFechamento and
        ' Qt_EstoqueSisTubulacaoAntesAlteracao are separate columns, each bound on its own.
        ' Changing one on the row does not adjust the others when the command is sent.
        spAtualizar.Parameters.Add("@Qt_Estoque", SqlDbType.Float, 15, "Qt_Estoque")
        spAtualizar.Parameters.Add("@Qt_EstoqueEscritural", SqlDbType.Float, 15, "Qt_EstoqueEscritural")
        spAtualizar.Parameters.Add("@Qt_EstoqueFechamento", SqlDbType.Float, 15, "Qt_EstoqueFechamento")
        spAtualizar.Parameters.Add("@Qt_EstoqueSisTubulacaoAntesAlteracao", SqlDbType.Float, 15, "Qt_EstoqueSisTubulacaoAntesAlteracao")
        spAtualizar.Parameters.Add("@Qt_PerdasSobras", SqlDbType.Float, 15, "Qt_PerdasSobras")
        spAtualizar.Parameters.Add("@Qt_TotEstAbertura", SqlDbType.Float, 15, "Qt_TotEstAbertura")
        spAtualizar.Parameters.Add("@Qt_TotEstFechamento", SqlDbType.Float, 15, "Qt_TotEstFechamento")
        spAtualizar.Parameters.Add("@Qt_TotVolumeRec", SqlDbType.Float, 15, "Qt_TotVolumeRec")
        spAtualizar.Parameters.Add("@Qt_Venda1", SqlDbType.Float, 15, "Qt_Venda1")
        spAtualizar.Parameters.Add("@Qt_Venda10", SqlDbType.Float, 15, "Qt_Venda10")
        spAtualizar.Parameters.Add("@Qt_Venda11", SqlDbType.Float, 15, "Qt_Venda11")
        spAtualizar.Parameters.Add("@Qt_Venda12", SqlDbType.Float, 15, "Qt_Venda12")
        spAtualizar.Parameters.Add("@Qt_Venda13", SqlDbType.Float, 15, "Qt_Venda13")
        spAtualizar.Parameters.Add("@Qt_Venda14", SqlDbType.Float, 15, "Qt_Venda14")
        spAtualizar.Parameters.Add("@Qt_Venda15", SqlDbType.Float, 15, "Qt_Venda15")
        spAtualizar.Parameters.Add("@Qt_Venda16", SqlDbType.Float, 15, "Qt_Venda16")
        spAtualizar.Parameters.Add("@Qt_Venda17", SqlDbType.Float, 15, "Qt_Venda17")
        spAtualizar.Parameters.Add("@Qt_Venda18", SqlDbType.Float, 15, "Qt_Venda18")
        spAtualizar.Parameters.Add("@Qt_Venda19", SqlDbType.Float, 15, "Qt_Venda19")
        spAtualizar.Parameters.Add("@Qt_Venda2", SqlDbType.Float, 15, "Qt_Venda2")
        spAtualizar.Parameters.Add("@Qt_Venda20", SqlDbType.Float, 15, "Qt_Venda20")
        spAtualizar.Parameters.Add("@Qt_Venda3", SqlDbType.Float, 15, "Qt_Venda3")
        spAtualizar.Parameters.Add("@Qt_Venda4", SqlDbType.Float, 15, "Qt_Venda4")
        spAtualizar.Parameters.Add("@Qt_Venda5", SqlDbType.Float, 15, "Qt_Venda5")
        spAtualizar.Parameters.Add("@Qt_Venda6", SqlDbType.Float, 15, "Qt_Venda6")
        spAtualizar.Parameters.Add("@Qt_Venda7", SqlDbType.Float, 15, "Qt_Venda7")
        spAtualizar.Parameters.Add("@Qt_Venda8", SqlDbType.Float, 15, "Qt_Venda8")
        spAtualizar.Parameters.Add("@Qt_Venda9", SqlDbType.Float, 15, "Qt_Venda9")
        ' Qt_VendaDia and Qt_VolumeDisp are sent as given, alongside the twenty indexed Qt_Venda
        ' values. No sum over those values is formed in this command.
        spAtualizar.Parameters.Add("@Qt_VendaDia", SqlDbType.Float, 15, "Qt_VendaDia")
        spAtualizar.Parameters.Add("@Qt_VolumeDisp", SqlDbType.Float, 15, "Qt_VolumeDisp")
        spAtualizar.Parameters.Add("@Qt_VolumeRec1", SqlDbType.Float, 15, "Qt_VolumeRec1")
        spAtualizar.Parameters.Add("@Qt_VolumeRec2", SqlDbType.Float, 15, "Qt_VolumeRec2")
        spAtualizar.Parameters.Add("@Qt_VolumeRec3", SqlDbType.Float, 15, "Qt_VolumeRec3")
        spAtualizar.Parameters.Add("@Qt_VolumeRec4", SqlDbType.Float, 15, "Qt_VolumeRec4")
        spAtualizar.Parameters.Add("@Qt_VolumeRec5", SqlDbType.Float, 15, "Qt_VolumeRec5")
        spAtualizar.Parameters.Add("@Qt_VolumeRec6", SqlDbType.Float, 15, "Qt_VolumeRec6")
        ' Decimal parameters are added without a Precision or Scale, so SqlClient infers both from
        ' each value it sends. The size argument of 15 does not set the precision for this type.
        spAtualizar.Parameters.Add("@Vl_VendasAcuMes", SqlDbType.Decimal, 15, "Vl_VendasAcuMes")
        spAtualizar.Parameters.Add("@Vl_VendasDia", SqlDbType.Decimal, 15, "Vl_VendasDia")
        ' The command is returned unexecuted and still bound to conexao. Disposing it, and the
        ' connection, is left to the caller.
        Return spAtualizar

    End Function

    ''' <summary>
    ''' Returns a delete command that carries only three values: Cd_PessoaUsuaria, Cd_Produto and
    ''' Dt_Lmc. Whatever the delete SQL filters on must come from these three. The update command
    ''' carries the same three names, so a row addressed by one command can be addressed by the
    ''' other.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer,
                                              ByRef DtLmc As Date) As DbCommand
        ' As with the update, the text comes from LmcEmAndamentoDALSQL, and its placeholders must
        ' be exactly these three names, or the server rejects the statement.
        Dim SQL As String = LmcEmAndamentoDALSQL._consultarSQLDelete
        ' The same precondition applies here: conexao must really be a SqlConnection, and it must
        ' be open before the command runs.
        Dim spExcluir As New SqlClient.SqlCommand(SQL, conexao)


        ' Like the update parameters, these take their values from the matching source columns of
        ' the row being processed, not from values set in this function.
        spExcluir.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        spExcluir.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        ' The full date and time from the row is sent. Nothing here truncates it to the day, so
        ' the time part of the row value takes part in whatever comparison the SQL makes.
        spExcluir.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime, 10, "Dt_Lmc")


        ' Nothing is executed here. The caller decides when the deletion runs, and it must attach
        ' the command to any open transaction on the connection, since SqlClient refuses to run a
        ' command that is missing the connection's pending transaction.
        Return spExcluir

    End Function

#End Region

End Class
