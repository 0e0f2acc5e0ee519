' Saves changes to one inventory book record in SQL Server. The values held by an LmcBO are
' copied, field by field, into the parameters of an update command that _consultarComandoAtualizar
' builds on the connection carried by BDados, and that command is executed once. The order is
' fixed: get the command, fill the parameters, then execute. A failure while filling therefore
' stops the method before anything is sent. Each field decides on null by one of four tests,
' depending on its group: zero, Nothing, the Date default, or DBNull.Value. Only the single
' execution call sits inside the Try block that translates errors.
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum.Enumeradores

Partial Public Class LmcDALSqlServer
    Implements ILmcDAL


    ''' <summary>
    ''' Writes every field of one inventory book entry into the update command and runs it once.
    ''' Both arguments are passed ByRef but neither is reassigned here, so the caller's references
    ''' stay the same. Nothing is read back from the database into LmcBO.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LmcBO As LmcBO) Implements ILmcDAL._alterar
        ' Every parameter name used below must already exist in this command. Looking up a missing
        ' name in SqlParameterCollection throws, and that happens before anything is sent to the
        ' database.
        Dim comando = _consultarComandoAtualizar(BDados.Conexao)
        ' LmcBO is read once for the whole block. If it is Nothing, the first member access throws
        ' before any parameter is filled and before the command runs.
        With LmcBO
            ' For the two key fields, 0 means "not set" and is written as a database null. A real
            ' value of 0 can never be stored through this path.
            If .CdPessoaUsuaria                         <> 0 Then comando.Parameters("@Cd_PessoaUsuaria").Value                 =       .CdPessoaUsuaria        Else comando.Parameters("@Cd_PessoaUsuaria").Value                 = Convert.DBNull
            ' Example: CdProduto = 15 puts 15 in @Cd_Produto, while CdProduto = 0 puts DBNull
            ' there. Which row the update touches is decided by the command's own text, which this
            ' method never reads. These two values matter only through whichever parameters that
            ' text uses.
            If .CdProduto                               <> 0 Then comando.Parameters("@Cd_Produto").Value                       =       .CdProduto              Else comando.Parameters("@Cd_Produto").Value                       = Convert.DBNull
            ' Only Nothing becomes a database null here. An empty string is not Nothing, so it is
            ' sent as an empty string. Callers that want null must pass Nothing.
            If .DsObservacao1                           IsNot Nothing Then comando.Parameters("@Ds_Observacao1").Value          =       .DsObservacao1          Else comando.Parameters("@Ds_Observacao1").Value          = Convert.DBNull
            ' Example: DsObservacao2 = "" sends an empty string, and DsObservacao2 = Nothing sends
            ' DBNull. The five observation lines do not look at each other, so any mix of filled
            ' and empty observations is written exactly as held.
            If .DsObservacao2                           IsNot Nothing Then comando.Parameters("@Ds_Observacao2").Value          =       .DsObservacao2          Else comando.Parameters("@Ds_Observacao2").Value          = Convert.DBNull
            ' No trimming, length limit or encoding step is applied to the text here. The object
            ' is placed in the parameter as it is, and any size limit of the column is met only
            ' when the command executes.
            If .DsObservacao3                           IsNot Nothing Then comando.Parameters("@Ds_Observacao3").Value          =       .DsObservacao3          Else comando.Parameters("@Ds_Observacao3").Value          = Convert.DBNull
            ' In this single-line If…Then…Else the property is read twice when it is not Nothing:
            ' once for the test and once for the value. A property that computes its result,
            ' rather than returning a stored field, does that work both times. Both reads must
            ' agree for the test to describe the value actually sent.
            If .DsObservacao4                           IsNot Nothing Then comando.Parameters("@Ds_Observacao4").Value          =       .DsObservacao4          Else comando.Parameters("@Ds_Observacao4").Value          = Convert.DBNull
            ' The parameter name differs from the property name. DsObservacao5 pairs with
            ' "@Ds_Observacao5", which adds a leading @ and an underscore after the prefix. A new
            ' field must use the name the command declares, because the collection is searched by
            ' name, not by position.
            If .DsObservacao5                           IsNot Nothing Then comando.Parameters("@Ds_Observacao5").Value          =       .DsObservacao5          Else comando.Parameters("@Ds_Observacao5").Value          = Convert.DBNull
            ' DsPrecos is handled as one value under the Nothing rule. Whatever it holds is sent
            ' whole; this method does not parse, split or reformat its contents.
            If .DsPrecos                                IsNot Nothing Then comando.Parameters("@Ds_Precos").Value               =       .DsPrecos               Else comando.Parameters("@Ds_Precos").Value               = Convert.DBNull
            ' If the property is a Date, Nothing compares as the type's default value, midnight of
            ' 1 January of year 1. That value is written as null, so it cannot be saved as a real
            ' date. The same rule applies to the six DtNF dates below.
            If .DtLmc                                   <> Nothing Then comando.Parameters("@Dt_Lmc").Value                     =       .DtLmc                  Else comando.Parameters("@Dt_Lmc").Value                     = Convert.DBNull
            ' Example, when DtNF1 is a Date: a value that carries a time of day is sent with that
            ' time intact, since nothing here strips it. A DtNF1 that was never set keeps the
            ' default and is sent as DBNull.
            If .DtNF1                                   <> Nothing Then comando.Parameters("@Dt_NF1").Value                     =       .DtNF1                  Else comando.Parameters("@Dt_NF1").Value                     = Convert.DBNull
            ' The <> Nothing test compares values, not references. A Date property therefore takes
            ' the Else branch only for the exact default value. A date even one tick later counts
            ' as set and is written.
            If .DtNF2                                   <> Nothing Then comando.Parameters("@Dt_NF2").Value                     =       .DtNF2                  Else comando.Parameters("@Dt_NF2").Value                     = Convert.DBNull
            ' The six DtNF lines and the DtLmc line are separate copies of one pattern. Changing
            ' the null rule for dates means editing each of them, or the date fields will follow
            ' different rules for what counts as empty.
            If .DtNF3                                   <> Nothing Then comando.Parameters("@Dt_NF3").Value                     =       .DtNF3                  Else comando.Parameters("@Dt_NF3").Value                     = Convert.DBNull
            If .DtNF4                                   <> Nothing Then comando.Parameters("@Dt_NF4").Value                     =       .DtNF4                  Else comando.Parameters("@Dt_NF4").Value                     = Convert.DBNull
            If .DtNF5                                   <> Nothing Then comando.Parameters("@Dt_NF5").Value                     =       .DtNF5                  Else comando.Parameters("@Dt_NF5").Value                     = Convert.DBNull
            If .DtNF6                                   <> Nothing Then comando.Parameters("@Dt_NF6").Value                     =       .DtNF6                  Else comando.Parameters("@Dt_NF6").Value                     = Convert.DBNull
            ' From here on the test is IsDBNull, not a zero or Nothing check. Only a value that is
            ' DBNull.Value becomes a database null. Any other value, zero included, is handed to
            ' the parameter unchanged. So 0 is stored as 0 for these fields, unlike
            ' CdPessoaUsuaria and CdProduto.
            If Not IsDBNull(.IcSincronizado)            Then comando.Parameters("@Ic_Sincronizado").Value         =       .IcSincronizado         Else comando.Parameters("@Ic_Sincronizado").Value         = Convert.DBNull
            ' NmEstAbeTanq1 to NmEstAbeTanq6 use the Nothing test. The value is stored in the
            ' parameter as an Object without conversion. Turning it into the parameter's database
            ' type happens only when ExecuteNonQuery runs, so a value that cannot be converted
            ' fails there, inside the Try, and not on this assignment.
            If .NmEstAbeTanq1                           IsNot Nothing Then comando.Parameters("@Nm_EstAbeTanq1").Value          =       .NmEstAbeTanq1          Else comando.Parameters("@Nm_EstAbeTanq1").Value          = Convert.DBNull
            If .NmEstAbeTanq2                           IsNot Nothing Then comando.Parameters("@Nm_EstAbeTanq2").Value          =       .NmEstAbeTanq2          Else comando.Parameters("@Nm_EstAbeTanq2").Value          = Convert.DBNull
            If .NmEstAbeTanq3                           IsNot Nothing Then comando.Parameters("@Nm_EstAbeTanq3").Value          =       .NmEstAbeTanq3          Else comando.Parameters("@Nm_EstAbeTanq3").Value          = Convert.DBNull
            ' The Nothing test does not look inside the value. If NmEstAbeTanq4 holds a string of
            ' spaces, that string is not Nothing and is sent as spaces.
            If .NmEstAbeTanq4                           IsNot Nothing Then comando.Parameters("@Nm_EstAbeTanq4").Value          =       .NmEstAbeTanq4          Else comando.Parameters("@Nm_EstAbeTanq4").Value          = Convert.DBNull
            If .NmEstAbeTanq5                           IsNot Nothing Then comando.Parameters("@Nm_EstAbeTanq5").Value          =       .NmEstAbeTanq5          Else comando.Parameters("@Nm_EstAbeTanq5").Value          = Convert.DBNull
            If .NmEstAbeTanq6                           IsNot Nothing Then comando.Parameters("@Nm_EstAbeTanq6").Value          =       .NmEstAbeTanq6          Else comando.Parameters("@Nm_EstAbeTanq6").Value          = Convert.DBNull
            ' The closing names for tanks 1 to 6 start here. Nothing pairs NmEstFecTanq1 with
            ' NmEstAbeTanq1, so one may be sent as a value while the other is null.
            If .NmEstFecTanq1                           IsNot Nothing Then comando.Parameters("@Nm_EstFecTanq1").Value          =       .NmEstFecTanq1          Else comando.Parameters("@Nm_EstFecTanq1").Value          = Convert.DBNull
            If .NmEstFecTanq2                           IsNot Nothing Then comando.Parameters("@Nm_EstFecTanq2").Value          =       .NmEstFecTanq2          Else comando.Parameters("@Nm_EstFecTanq2").Value          = Convert.DBNull
            If .NmEstFecTanq3                           IsNot Nothing Then comando.Parameters("@Nm_EstFecTanq3").Value          =       .NmEstFecTanq3          Else comando.Parameters("@Nm_EstFecTanq3").Value          = Convert.DBNull
            If .NmEstFecTanq4                           IsNot Nothing Then comando.Parameters("@Nm_EstFecTanq4").Value          =       .NmEstFecTanq4          Else comando.Parameters("@Nm_EstFecTanq4").Value          = Convert.DBNull
            If .NmEstFecTanq5                           IsNot Nothing Then comando.Parameters("@Nm_EstFecTanq5").Value          =       .NmEstFecTanq5          Else comando.Parameters("@Nm_EstFecTanq5").Value          = Convert.DBNull
            ' This method keeps no flag for whether a tank slot is in use. An unused slot is
            ' simply one whose fields are Nothing or DBNull, and each of those is written as null
            ' on its own line.
            If .NmEstFecTanq6                           IsNot Nothing Then comando.Parameters("@Nm_EstFecTanq6").Value          =       .NmEstFecTanq6          Else comando.Parameters("@Nm_EstFecTanq6").Value          = Convert.DBNull
            ' Parameters are looked up by name, so the order of these lines has no effect on the
            ' command. They run in text order (1, 10, 11, … 19, 2, 20, 3 …), not numeric order,
            ' and a new field can be added anywhere in the block.
            If Not IsDBNull(.NoBico1)                   Then comando.Parameters("@No_Bico1").Value                =       .NoBico1                Else comando.Parameters("@No_Bico1").Value                = Convert.DBNull
            ' IsDBNull returns False for Nothing. If NoBico10 holds Nothing, this line takes the
            ' Then branch and puts Nothing, not Convert.DBNull, into the parameter. Only
            ' DBNull.Value reaches the Else branch.
            If Not IsDBNull(.NoBico10)                  Then comando.Parameters("@No_Bico10").Value               =       .NoBico10               Else comando.Parameters("@No_Bico10").Value               = Convert.DBNull
            ' If NoBico11 is a numeric value type, IsDBNull is False for every value it can hold.
            ' In that case only the Then branch can run, and the parameter gets the number itself.
            If Not IsDBNull(.NoBico11)                  Then comando.Parameters("@No_Bico11").Value               =       .NoBico11               Else comando.Parameters("@No_Bico11").Value               = Convert.DBNull
            ' Convert.DBNull and DBNull.Value are the same object. When NoBico12 holds
            ' DBNull.Value, the Then branch would have assigned that very object. So for this case
            ' both branches leave the parameter in the same state, and the result does not depend
            ' on which one runs.
            If Not IsDBNull(.NoBico12)                  Then comando.Parameters("@No_Bico12").Value               =       .NoBico12               Else comando.Parameters("@No_Bico12").Value               = Convert.DBNull
            ' Example: NoBico13 = 7 sends 7, and NoBico13 = 0 sends 0. Only DBNull.Value turns
            ' into null on this line.
            If Not IsDBNull(.NoBico13)                  Then comando.Parameters("@No_Bico13").Value               =       .NoBico13               Else comando.Parameters("@No_Bico13").Value               = Convert.DBNull
            If Not IsDBNull(.NoBico14)                  Then comando.Parameters("@No_Bico14").Value               =       .NoBico14               Else comando.Parameters("@No_Bico14").Value               = Convert.DBNull
            If Not IsDBNull(.NoBico15)                  Then comando.Parameters("@No_Bico15").Value               =       .NoBico15               Else comando.Parameters("@No_Bico15").Value               = Convert.DBNull
            If Not IsDBNull(.NoBico16)                  Then comando.Parameters("@No_Bico16").Value               =       .NoBico16               Else comando.Parameters("@No_Bico16").Value               = Convert.DBNull
            If Not IsDBNull(.NoBico17)                  Then comando.Parameters("@No_Bico17").Value               =       .NoBico17               Else comando.Parameters("@No_Bico17").Value               = Convert.DBNull
            If Not IsDBNull(.NoBico18)                  Then comando.Parameters("@No_Bico18").Value               =       .NoBico18               Else comando.Parameters("@No_Bico18").Value               = Convert.DBNull
            If Not IsDBNull(.NoBico19)                  Then comando.Parameters("@No_Bico19").Value               =       .NoBico19               Else comando.Parameters("@No_Bico19").Value               = Convert.DBNull
            ' No other line in this method sets @No_Bico2. If this line were removed, the
            ' parameter would keep whatever value it had when _consultarComandoAtualizar returned
            ' the command.
            If Not IsDBNull(.NoBico2)                   Then comando.Parameters("@No_Bico2").Value                =       .NoBico2                Else comando.Parameters("@No_Bico2").Value                = Convert.DBNull
            If Not IsDBNull(.NoBico20)                  Then comando.Parameters("@No_Bico20").Value               =       .NoBico20               Else comando.Parameters("@No_Bico20").Value               = Convert.DBNull
            If Not IsDBNull(.NoBico3)                   Then comando.Parameters("@No_Bico3").Value                =       .NoBico3                Else comando.Parameters("@No_Bico3").Value                = Convert.DBNull
            If Not IsDBNull(.NoBico4)                   Then comando.Parameters("@No_Bico4").Value                =       .NoBico4                Else comando.Parameters("@No_Bico4").Value                = Convert.DBNull
            If Not IsDBNull(.NoBico5)                   Then comando.Parameters("@No_Bico5").Value                =       .NoBico5                Else comando.Parameters("@No_Bico5").Value                = Convert.DBNull
            If Not IsDBNull(.NoBico6)                   Then comando.Parameters("@No_Bico6").Value                =       .NoBico6                Else comando.Parameters("@No_Bico6").Value                = Convert.DBNull
            If Not IsDBNull(.NoBico7)                   Then comando.Parameters("@No_Bico7").Value                =       .NoBico7                Else comando.Parameters("@No_Bico7").Value                = Convert.DBNull
            If Not IsDBNull(.NoBico8)                   Then comando.Parameters("@No_Bico8").Value                =       .NoBico8                Else comando.Parameters("@No_Bico8").Value                = Convert.DBNull
            ' This is the last nozzle line. The twenty NoBico lines each set a different
            ' parameter, one per index from 1 to 20, so no parameter in this block is written
            ' twice.
            If Not IsDBNull(.NoBico9)                   Then comando.Parameters("@No_Bico9").Value                =       .NoBico9                Else comando.Parameters("@No_Bico9").Value                = Convert.DBNull
            ' Opening and closing readings for the same index, such as NoEncAbe5 and NoEncFec5,
            ' are sent as given. They are not compared or checked against each other here.
            If Not IsDBNull(.NoEncAbe1)                 Then comando.Parameters("@No_EncAbe1").Value              =       .NoEncAbe1              Else comando.Parameters("@No_EncAbe1").Value              = Convert.DBNull
            ' Example: NoEncAbe10 = 1520.75 is placed in the parameter unchanged, and NoEncAbe10 =
            ' DBNull.Value ends as DBNull. No rounding or scale is applied here. Any precision
            ' limit belongs to the parameter as the command defines it.
            If Not IsDBNull(.NoEncAbe10)                Then comando.Parameters("@No_EncAbe10").Value             =       .NoEncAbe10             Else comando.Parameters("@No_EncAbe10").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncAbe11)                Then comando.Parameters("@No_EncAbe11").Value             =       .NoEncAbe11             Else comando.Parameters("@No_EncAbe11").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncAbe12)                Then comando.Parameters("@No_EncAbe12").Value             =       .NoEncAbe12             Else comando.Parameters("@No_EncAbe12").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncAbe13)                Then comando.Parameters("@No_EncAbe13").Value             =       .NoEncAbe13             Else comando.Parameters("@No_EncAbe13").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncAbe14)                Then comando.Parameters("@No_EncAbe14").Value             =       .NoEncAbe14             Else comando.Parameters("@No_EncAbe14").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncAbe15)                Then comando.Parameters("@No_EncAbe15").Value             =       .NoEncAbe15             Else comando.Parameters("@No_EncAbe15").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncAbe16)                Then comando.Parameters("@No_EncAbe16").Value             =       .NoEncAbe16             Else comando.Parameters("@No_EncAbe16").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncAbe17)                Then comando.Parameters("@No_EncAbe17").Value             =       .NoEncAbe17             Else comando.Parameters("@No_EncAbe17").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncAbe18)                Then comando.Parameters("@No_EncAbe18").Value             =       .NoEncAbe18             Else comando.Parameters("@No_EncAbe18").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncAbe19)                Then comando.Parameters("@No_EncAbe19").Value             =       .NoEncAbe19             Else comando.Parameters("@No_EncAbe19").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncAbe2)                 Then comando.Parameters("@No_EncAbe2").Value              =       .NoEncAbe2              Else comando.Parameters("@No_EncAbe2").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncAbe20)                Then comando.Parameters("@No_EncAbe20").Value             =       .NoEncAbe20             Else comando.Parameters("@No_EncAbe20").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncAbe3)                 Then comando.Parameters("@No_EncAbe3").Value              =       .NoEncAbe3              Else comando.Parameters("@No_EncAbe3").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncAbe4)                 Then comando.Parameters("@No_EncAbe4").Value              =       .NoEncAbe4              Else comando.Parameters("@No_EncAbe4").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncAbe5)                 Then comando.Parameters("@No_EncAbe5").Value              =       .NoEncAbe5              Else comando.Parameters("@No_EncAbe5").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncAbe6)                 Then comando.Parameters("@No_EncAbe6").Value              =       .NoEncAbe6              Else comando.Parameters("@No_EncAbe6").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncAbe7)                 Then comando.Parameters("@No_EncAbe7").Value              =       .NoEncAbe7              Else comando.Parameters("@No_EncAbe7").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncAbe8)                 Then comando.Parameters("@No_EncAbe8").Value              =       .NoEncAbe8              Else comando.Parameters("@No_EncAbe8").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncAbe9)                 Then comando.Parameters("@No_EncAbe9").Value              =       .NoEncAbe9              Else comando.Parameters("@No_EncAbe9").Value              = Convert.DBNull
            ' The closing readings for indexes 1 to 20 begin here. They use the same DBNull-only
            ' test as the opening readings, so both sides of a reading become null under the same
            ' condition.
            If Not IsDBNull(.NoEncFec1)                 Then comando.Parameters("@No_EncFec1").Value              =       .NoEncFec1              Else comando.Parameters("@No_EncFec1").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncFec10)                Then comando.Parameters("@No_EncFec10").Value             =       .NoEncFec10             Else comando.Parameters("@No_EncFec10").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncFec11)                Then comando.Parameters("@No_EncFec11").Value             =       .NoEncFec11             Else comando.Parameters("@No_EncFec11").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncFec12)                Then comando.Parameters("@No_EncFec12").Value             =       .NoEncFec12             Else comando.Parameters("@No_EncFec12").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncFec13)                Then comando.Parameters("@No_EncFec13").Value             =       .NoEncFec13             Else comando.Parameters("@No_EncFec13").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncFec14)                Then comando.Parameters("@No_EncFec14").Value             =       .NoEncFec14             Else comando.Parameters("@No_EncFec14").Value             = Convert.DBNull
            ' Example: NoEncAbe15 = 4000 with NoEncFec15 = 3900 is saved exactly so. The method
            ' computes no difference between the two, and a closing value lower than the opening
            ' one raises no error here.
            If Not IsDBNull(.NoEncFec15)                Then comando.Parameters("@No_EncFec15").Value             =       .NoEncFec15             Else comando.Parameters("@No_EncFec15").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncFec16)                Then comando.Parameters("@No_EncFec16").Value             =       .NoEncFec16             Else comando.Parameters("@No_EncFec16").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncFec17)                Then comando.Parameters("@No_EncFec17").Value             =       .NoEncFec17             Else comando.Parameters("@No_EncFec17").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncFec18)                Then comando.Parameters("@No_EncFec18").Value             =       .NoEncFec18             Else comando.Parameters("@No_EncFec18").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncFec19)                Then comando.Parameters("@No_EncFec19").Value             =       .NoEncFec19             Else comando.Parameters("@No_EncFec19").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncFec2)                 Then comando.Parameters("@No_EncFec2").Value              =       .NoEncFec2              Else comando.Parameters("@No_EncFec2").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncFec20)                Then comando.Parameters("@No_EncFec20").Value             =       .NoEncFec20             Else comando.Parameters("@No_EncFec20").Value             = Convert.DBNull
            If Not IsDBNull(.NoEncFec3)                 Then comando.Parameters("@No_EncFec3").Value              =       .NoEncFec3              Else comando.Parameters("@No_EncFec3").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncFec4)                 Then comando.Parameters("@No_EncFec4").Value              =       .NoEncFec4              Else comando.Parameters("@No_EncFec4").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncFec5)                 Then comando.Parameters("@No_EncFec5").Value              =       .NoEncFec5              Else comando.Parameters("@No_EncFec5").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncFec6)                 Then comando.Parameters("@No_EncFec6").Value              =       .NoEncFec6              Else comando.Parameters("@No_EncFec6").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncFec7)                 Then comando.Parameters("@No_EncFec7").Value              =       .NoEncFec7              Else comando.Parameters("@No_EncFec7").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncFec8)                 Then comando.Parameters("@No_EncFec8").Value              =       .NoEncFec8              Else comando.Parameters("@No_EncFec8").Value              = Convert.DBNull
            If Not IsDBNull(.NoEncFec9)                 Then comando.Parameters("@No_EncFec9").Value              =       .NoEncFec9              Else comando.Parameters("@No_EncFec9").Value              = Convert.DBNull
            ' The six NF numbers and the six DtNF dates follow different null rules. A number is
            ' null only when it holds DBNull.Value, while a date is null when it equals the Date
            ' default. Each half of a pair can therefore become null independently of the other.
            If Not IsDBNull(.NoNF1)                     Then comando.Parameters("@No_NF1").Value                  =       .NoNF1                  Else comando.Parameters("@No_NF1").Value                  = Convert.DBNull
            ' Example: NoNF2 = 0 is sent as 0 under the DBNull-only rule. A DtNF2 left at the Date
            ' default is sent as null. The pair can therefore reach the database as a zero number
            ' with a null date.
            If Not IsDBNull(.NoNF2)                     Then comando.Parameters("@No_NF2").Value                  =       .NoNF2                  Else comando.Parameters("@No_NF2").Value                  = Convert.DBNull
            If Not IsDBNull(.NoNF3)                     Then comando.Parameters("@No_NF3").Value                  =       .NoNF3                  Else comando.Parameters("@No_NF3").Value                  = Convert.DBNull
            If Not IsDBNull(.NoNF4)                     Then comando.Parameters("@No_NF4").Value                  =       .NoNF4                  Else comando.Parameters("@No_NF4").Value                  = Convert.DBNull
            If Not IsDBNull(.NoNF5)                     Then comando.Parameters("@No_NF5").Value                  =       .NoNF5                  Else comando.Parameters("@No_NF5").Value                  = Convert.DBNull
            ' NoNF6 is the last numbered NF field. A seventh slot would need a NoNF7 line here and
            ' a DtNF7 line in the date block, each keeping its own null rule.
            If Not IsDBNull(.NoNF6)                     Then comando.Parameters("@No_NF6").Value                  =       .NoNF6                  Else comando.Parameters("@No_NF6").Value                  = Convert.DBNull
            ' The page number is passed through unchanged. Any numbering or uniqueness is left to
            ' whatever the stored command and the table enforce.
            If Not IsDBNull(.NoPagina)                  Then comando.Parameters("@No_Pagina").Value               =       .NoPagina               Else comando.Parameters("@No_Pagina").Value               = Convert.DBNull
            ' The six NoTanqDes lines follow the DBNull-only rule. Each value is the one LmcBO
            ' holds, and nothing here checks it against any other field or table.
            If Not IsDBNull(.NoTanqDes1)                Then comando.Parameters("@No_TanqDes1").Value             =       .NoTanqDes1             Else comando.Parameters("@No_TanqDes1").Value             = Convert.DBNull
            If Not IsDBNull(.NoTanqDes2)                Then comando.Parameters("@No_TanqDes2").Value             =       .NoTanqDes2             Else comando.Parameters("@No_TanqDes2").Value             = Convert.DBNull
            If Not IsDBNull(.NoTanqDes3)                Then comando.Parameters("@No_TanqDes3").Value             =       .NoTanqDes3             Else comando.Parameters("@No_TanqDes3").Value             = Convert.DBNull
            If Not IsDBNull(.NoTanqDes4)                Then comando.Parameters("@No_TanqDes4").Value             =       .NoTanqDes4             Else comando.Parameters("@No_TanqDes4").Value             = Convert.DBNull
            If Not IsDBNull(.NoTanqDes5)                Then comando.Parameters("@No_TanqDes5").Value             =       .NoTanqDes5             Else comando.Parameters("@No_TanqDes5").Value             = Convert.DBNull
            If Not IsDBNull(.NoTanqDes6)                Then comando.Parameters("@No_TanqDes6").Value             =       .NoTanqDes6             Else comando.Parameters("@No_TanqDes6").Value             = Convert.DBNull
            ' Unlike the NoTanqDes fields just above, these tank fields are tested with IsNot
            ' Nothing. A DBNull.Value here is not Nothing, so it goes into the parameter as is,
            ' and that still reaches the database as null.
            If .NoTanque1                               IsNot Nothing Then comando.Parameters("@No_Tanque1").Value              =       .NoTanque1              Else comando.Parameters("@No_Tanque1").Value              = Convert.DBNull
            ' The twenty NoTanque lines set the tank field for each index. Two indexes may carry
            ' the same value, because nothing here looks for duplicates across them.
            If .NoTanque10                              IsNot Nothing Then comando.Parameters("@No_Tanque10").Value             =       .NoTanque10             Else comando.Parameters("@No_Tanque10").Value             = Convert.DBNull
            If .NoTanque11                              IsNot Nothing Then comando.Parameters("@No_Tanque11").Value             =       .NoTanque11             Else comando.Parameters("@No_Tanque11").Value             = Convert.DBNull
            If .NoTanque12                              IsNot Nothing Then comando.Parameters("@No_Tanque12").Value             =       .NoTanque12             Else comando.Parameters("@No_Tanque12").Value             = Convert.DBNull
            If .NoTanque13                              IsNot Nothing Then comando.Parameters("@No_Tanque13").Value             =       .NoTanque13             Else comando.Parameters("@No_Tanque13").Value             = Convert.DBNull
            If .NoTanque14                              IsNot Nothing Then comando.Parameters("@No_Tanque14").Value             =       .NoTanque14             Else comando.Parameters("@No_Tanque14").Value             = Convert.DBNull
            If .NoTanque15                              IsNot Nothing Then comando.Parameters("@No_Tanque15").Value             =       .NoTanque15             Else comando.Parameters("@No_Tanque15").Value             = Convert.DBNull
            If .NoTanque16                              IsNot Nothing Then comando.Parameters("@No_Tanque16").Value             =       .NoTanque16             Else comando.Parameters("@No_Tanque16").Value             = Convert.DBNull
            If .NoTanque17                              IsNot Nothing Then comando.Parameters("@No_Tanque17").Value             =       .NoTanque17             Else comando.Parameters("@No_Tanque17").Value             = Convert.DBNull
            If .NoTanque18                              IsNot Nothing Then comando.Parameters("@No_Tanque18").Value             =       .NoTanque18             Else comando.Parameters("@No_Tanque18").Value             = Convert.DBNull
            If .NoTanque19                              IsNot Nothing Then comando.Parameters("@No_Tanque19").Value             =       .NoTanque19             Else comando.Parameters("@No_Tanque19").Value             = Convert.DBNull
            If .NoTanque2                               IsNot Nothing Then comando.Parameters("@No_Tanque2").Value              =       .NoTanque2              Else comando.Parameters("@No_Tanque2").Value              = Convert.DBNull
            If .NoTanque20                              IsNot Nothing Then comando.Parameters("@No_Tanque20").Value             =       .NoTanque20             Else comando.Parameters("@No_Tanque20").Value             = Convert.DBNull
            If .NoTanque3                               IsNot Nothing Then comando.Parameters("@No_Tanque3").Value              =       .NoTanque3              Else comando.Parameters("@No_Tanque3").Value              = Convert.DBNull
            If .NoTanque4                               IsNot Nothing Then comando.Parameters("@No_Tanque4").Value              =       .NoTanque4              Else comando.Parameters("@No_Tanque4").Value              = Convert.DBNull
            If .NoTanque5                               IsNot Nothing Then comando.Parameters("@No_Tanque5").Value              =       .NoTanque5              Else comando.Parameters("@No_Tanque5").Value              = Convert.DBNull
            If .NoTanque6                               IsNot Nothing Then comando.Parameters("@No_Tanque6").Value              =       .NoTanque6              Else comando.Parameters("@No_Tanque6").Value              = Convert.DBNull
            If .NoTanque7                               IsNot Nothing Then comando.Parameters("@No_Tanque7").Value              =       .NoTanque7              Else comando.Parameters("@No_Tanque7").Value              = Convert.DBNull
            If .NoTanque8                               IsNot Nothing Then comando.Parameters("@No_Tanque8").Value              =       .NoTanque8              Else comando.Parameters("@No_Tanque8").Value              = Convert.DBNull
            ' NoTanque9 is the last line of its block, and like every other line it writes only
            ' its own parameter. Under the Nothing test, an empty string, if the property holds
            ' one, is sent as an empty string rather than as null.
            If .NoTanque9                               IsNot Nothing Then comando.Parameters("@No_Tanque9").Value              =       .NoTanque9              Else comando.Parameters("@No_Tanque9").Value              = Convert.DBNull
            ' Each indexed group (Afericoes, Venda, Bico, EncAbe, EncFec, Tanque) runs from 1 to
            ' 20. The per-tank groups (EstAbeTanq, EstFecTanq, TanqDes, VolumeRec) run from 1 to
            ' 6. Adding an index means adding the property, the parameter in the command, and a
            ' line here.
            If Not IsDBNull(.QtAfericoes1)              Then comando.Parameters("@Qt_Afericoes1").Value           =       .QtAfericoes1           Else comando.Parameters("@Qt_Afericoes1").Value           = Convert.DBNull
            ' Example: QtAfericoes10 = 3 sends 3, and QtAfericoes10 = DBNull.Value sends null. The
            ' count is not clamped, so a negative number passes through as given.
            If Not IsDBNull(.QtAfericoes10)             Then comando.Parameters("@Qt_Afericoes10").Value          =       .QtAfericoes10          Else comando.Parameters("@Qt_Afericoes10").Value          = Convert.DBNull
            If Not IsDBNull(.QtAfericoes11)             Then comando.Parameters("@Qt_Afericoes11").Value          =       .QtAfericoes11          Else comando.Parameters("@Qt_Afericoes11").Value          = Convert.DBNull
            If Not IsDBNull(.QtAfericoes12)             Then comando.Parameters("@Qt_Afericoes12").Value          =       .QtAfericoes12          Else comando.Parameters("@Qt_Afericoes12").Value          = Convert.DBNull
            If Not IsDBNull(.QtAfericoes13)             Then comando.Parameters("@Qt_Afericoes13").Value          =       .QtAfericoes13          Else comando.Parameters("@Qt_Afericoes13").Value          = Convert.DBNull
            If Not IsDBNull(.QtAfericoes14)             Then comando.Parameters("@Qt_Afericoes14").Value          =       .QtAfericoes14          Else comando.Parameters("@Qt_Afericoes14").Value          = Convert.DBNull
            If Not IsDBNull(.QtAfericoes15)             Then comando.Parameters("@Qt_Afericoes15").Value          =       .QtAfericoes15          Else comando.Parameters("@Qt_Afericoes15").Value          = Convert.DBNull
            If Not IsDBNull(.QtAfericoes16)             Then comando.Parameters("@Qt_Afericoes16").Value          =       .QtAfericoes16          Else comando.Parameters("@Qt_Afericoes16").Value          = Convert.DBNull
            If Not IsDBNull(.QtAfericoes17)             Then comando.Parameters("@Qt_Afericoes17").Value          =       .QtAfericoes17          Else comando.Parameters("@Qt_Afericoes17").Value          = Convert.DBNull
            If Not IsDBNull(.QtAfericoes18)             Then comando.Parameters("@Qt_Afericoes18").Value          =       .QtAfericoes18          Else comando.Parameters("@Qt_Afericoes18").Value          = Convert.DBNull
            If Not IsDBNull(.QtAfericoes19)             Then comando.Parameters("@Qt_Afericoes19").Value          =       .QtAfericoes19          Else comando.Parameters("@Qt_Afericoes19").Value          = Convert.DBNull
            If Not IsDBNull(.QtAfericoes2)              Then comando.Parameters("@Qt_Afericoes2").Value           =       .QtAfericoes2           Else comando.Parameters("@Qt_Afericoes2").Value           = Convert.DBNull
            If Not IsDBNull(.QtAfericoes20)             Then comando.Parameters("@Qt_Afericoes20").Value          =       .QtAfericoes20          Else comando.Parameters("@Qt_Afericoes20").Value          = Convert.DBNull
            If Not IsDBNull(.QtAfericoes3)              Then comando.Parameters("@Qt_Afericoes3").Value           =       .QtAfericoes3           Else comando.Parameters("@Qt_Afericoes3").Value           = Convert.DBNull
            If Not IsDBNull(.QtAfericoes4)              Then comando.Parameters("@Qt_Afericoes4").Value           =       .QtAfericoes4           Else comando.Parameters("@Qt_Afericoes4").Value           = Convert.DBNull
            If Not IsDBNull(.QtAfericoes5)              Then comando.Parameters("@Qt_Afericoes5").Value           =       .QtAfericoes5           Else comando.Parameters("@Qt_Afericoes5").Value           = Convert.DBNull
            If Not IsDBNull(.QtAfericoes6)              Then comando.Parameters("@Qt_Afericoes6").Value           =       .QtAfericoes6           Else comando.Parameters("@Qt_Afericoes6").Value           = Convert.DBNull
            If Not IsDBNull(.QtAfericoes7)              Then comando.Parameters("@Qt_Afericoes7").Value           =       .QtAfericoes7           Else comando.Parameters("@Qt_Afericoes7").Value           = Convert.DBNull
            If Not IsDBNull(.QtAfericoes8)              Then comando.Parameters("@Qt_Afericoes8").Value           =       .QtAfericoes8           Else comando.Parameters("@Qt_Afericoes8").Value           = Convert.DBNull
            If Not IsDBNull(.QtAfericoes9)              Then comando.Parameters("@Qt_Afericoes9").Value           =       .QtAfericoes9           Else comando.Parameters("@Qt_Afericoes9").Value           = Convert.DBNull
            ' Stock quantities per tank are written exactly as held in LmcBO. This method does no
            ' rounding and no unit conversion.
            If Not IsDBNull(.QtEstAbeTanq1)             Then comando.Parameters("@Qt_EstAbeTanq1").Value          =       .QtEstAbeTanq1          Else comando.Parameters("@Qt_EstAbeTanq1").Value          = Convert.DBNull
            ' QtEstAbeTanq2 is copied without reference to NmEstAbeTanq2. A quantity can therefore
            ' be stored for a tank slot whose name field is null, and the reverse is also
            ' possible.
            If Not IsDBNull(.QtEstAbeTanq2)             Then comando.Parameters("@Qt_EstAbeTanq2").Value          =       .QtEstAbeTanq2          Else comando.Parameters("@Qt_EstAbeTanq2").Value          = Convert.DBNull
            If Not IsDBNull(.QtEstAbeTanq3)             Then comando.Parameters("@Qt_EstAbeTanq3").Value          =       .QtEstAbeTanq3          Else comando.Parameters("@Qt_EstAbeTanq3").Value          = Convert.DBNull
            If Not IsDBNull(.QtEstAbeTanq4)             Then comando.Parameters("@Qt_EstAbeTanq4").Value          =       .QtEstAbeTanq4          Else comando.Parameters("@Qt_EstAbeTanq4").Value          = Convert.DBNull
            If Not IsDBNull(.QtEstAbeTanq5)             Then comando.Parameters("@Qt_EstAbeTanq5").Value          =       .QtEstAbeTanq5          Else comando.Parameters("@Qt_EstAbeTanq5").Value          = Convert.DBNull
            If Not IsDBNull(.QtEstAbeTanq6)             Then comando.Parameters("@Qt_EstAbeTanq6").Value          =       .QtEstAbeTanq6          Else comando.Parameters("@Qt_EstAbeTanq6").Value          = Convert.DBNull
            ' QtEstFecTanq1 to QtEstFecTanq6 are copied one by one. This method does not compare
            ' them with QtEstAbeTanq of the same index.
            If Not IsDBNull(.QtEstFecTanq1)             Then comando.Parameters("@Qt_EstFecTanq1").Value          =       .QtEstFecTanq1          Else comando.Parameters("@Qt_EstFecTanq1").Value          = Convert.DBNull
            If Not IsDBNull(.QtEstFecTanq2)             Then comando.Parameters("@Qt_EstFecTanq2").Value          =       .QtEstFecTanq2          Else comando.Parameters("@Qt_EstFecTanq2").Value          = Convert.DBNull
            If Not IsDBNull(.QtEstFecTanq3)             Then comando.Parameters("@Qt_EstFecTanq3").Value          =       .QtEstFecTanq3          Else comando.Parameters("@Qt_EstFecTanq3").Value          = Convert.DBNull
            ' Example: QtEstAbeTanq4 = 5000.5 and QtEstFecTanq4 = 4200.25 are sent unchanged, each
            ' in its own parameter. No difference between them is derived in this method.
            If Not IsDBNull(.QtEstFecTanq4)             Then comando.Parameters("@Qt_EstFecTanq4").Value          =       .QtEstFecTanq4          Else comando.Parameters("@Qt_EstFecTanq4").Value          = Convert.DBNull
            If Not IsDBNull(.QtEstFecTanq5)             Then comando.Parameters("@Qt_EstFecTanq5").Value          =       .QtEstFecTanq5          Else comando.Parameters("@Qt_EstFecTanq5").Value          = Convert.DBNull
            If Not IsDBNull(.QtEstFecTanq6)             Then comando.Parameters("@Qt_EstFecTanq6").Value          =       .QtEstFecTanq6          Else comando.Parameters("@Qt_EstFecTanq6").Value          = Convert.DBNull
            ' Totals and balances are taken as already computed by the caller. They are not
            ' recomputed from the per-tank or per-nozzle values, so a total that disagrees with
            ' its parts is saved without complaint.
            If Not IsDBNull(.QtEstoqueEscritural)       Then comando.Parameters("@Qt_EstoqueEscritural").Value   =       .QtEstoqueEscritural    Else comando.Parameters("@Qt_EstoqueEscritural").Value   = Convert.DBNull
            ' QtEstoqueFechamento is filled next to QtTotEstFechamento, and the two are filled
            ' independently. Nothing here requires them to hold the same value.
            If Not IsDBNull(.QtEstoqueFechamento)       Then comando.Parameters("@Qt_EstoqueFechamento").Value   =       .QtEstoqueFechamento    Else comando.Parameters("@Qt_EstoqueFechamento").Value   = Convert.DBNull
            ' QtPerdasSobras is passed with its sign as given. Example: -12.5 is sent as -12.5 and
            ' 12.5 as 12.5. Neither is checked against any other quantity.
            If Not IsDBNull(.QtPerdasSobras)            Then comando.Parameters("@Qt_PerdasSobras").Value        =       .QtPerdasSobras         Else comando.Parameters("@Qt_PerdasSobras").Value        = Convert.DBNull
            ' Example: opening stocks of 1000 and 500 in two tanks, with QtTotEstAbertura = 1600,
            ' are saved as 1000, 500 and 1600. The total is written from its own property only.
            If Not IsDBNull(.QtTotEstAbertura)          Then comando.Parameters("@Qt_TotEstAbertura").Value      =       .QtTotEstAbertura       Else comando.Parameters("@Qt_TotEstAbertura").Value      = Convert.DBNull
            If Not IsDBNull(.QtTotEstFechamento)        Then comando.Parameters("@Qt_TotEstFechamento").Value    =       .QtTotEstFechamento     Else comando.Parameters("@Qt_TotEstFechamento").Value    = Convert.DBNull
            ' QtTotVolumeRec is written before QtVolumeRec1 to QtVolumeRec6. This method does not
            ' add those six into it; it only moves each value into its own parameter.
            If Not IsDBNull(.QtTotVolumeRec)            Then comando.Parameters("@Qt_TotVolumeRec").Value        =       .QtTotVolumeRec         Else comando.Parameters("@Qt_TotVolumeRec").Value        = Convert.DBNull
            ' Sales per nozzle index are stored one by one. QtVendaDia below is a separate field
            ' and is not derived from these twenty values here.
            If Not IsDBNull(.QtVenda1)                  Then comando.Parameters("@Qt_Venda1").Value               =       .QtVenda1               Else comando.Parameters("@Qt_Venda1").Value               = Convert.DBNull
            ' Example: QtVenda10 = 250 sends 250 whatever the other nineteen sales hold. Each
            ' sales parameter is set from its own property alone.
            If Not IsDBNull(.QtVenda10)                 Then comando.Parameters("@Qt_Venda10").Value              =       .QtVenda10              Else comando.Parameters("@Qt_Venda10").Value              = Convert.DBNull
            If Not IsDBNull(.QtVenda11)                 Then comando.Parameters("@Qt_Venda11").Value              =       .QtVenda11              Else comando.Parameters("@Qt_Venda11").Value              = Convert.DBNull
            If Not IsDBNull(.QtVenda12)                 Then comando.Parameters("@Qt_Venda12").Value              =       .QtVenda12              Else comando.Parameters("@Qt_Venda12").Value              = Convert.DBNull
            If Not IsDBNull(.QtVenda13)                 Then comando.Parameters("@Qt_Venda13").Value              =       .QtVenda13              Else comando.Parameters("@Qt_Venda13").Value              = Convert.DBNull
            If Not IsDBNull(.QtVenda14)                 Then comando.Parameters("@Qt_Venda14").Value              =       .QtVenda14              Else comando.Parameters("@Qt_Venda14").Value              = Convert.DBNull
            If Not IsDBNull(.QtVenda15)                 Then comando.Parameters("@Qt_Venda15").Value              =       .QtVenda15              Else comando.Parameters("@Qt_Venda15").Value              = Convert.DBNull
            If Not IsDBNull(.QtVenda16)                 Then comando.Parameters("@Qt_Venda16").Value              =       .QtVenda16              Else comando.Parameters("@Qt_Venda16").Value              = Convert.DBNull
            If Not IsDBNull(.QtVenda17)                 Then comando.Parameters("@Qt_Venda17").Value              =       .QtVenda17              Else comando.Parameters("@Qt_Venda17").Value              = Convert.DBNull
            If Not IsDBNull(.QtVenda18)                 Then comando.Parameters("@Qt_Venda18").Value              =       .QtVenda18              Else comando.Parameters("@Qt_Venda18").Value              = Convert.DBNull
            If Not IsDBNull(.QtVenda19)                 Then comando.Parameters("@Qt_Venda19").Value              =       .QtVenda19              Else comando.Parameters("@Qt_Venda19").Value              = Convert.DBNull
            If Not IsDBNull(.QtVenda2)                  Then comando.Parameters("@Qt_Venda2").Value               =       .QtVenda2               Else comando.Parameters("@Qt_Venda2").Value               = Convert.DBNull
            If Not IsDBNull(.QtVenda20)                 Then comando.Parameters("@Qt_Venda20").Value              =       .QtVenda20              Else comando.Parameters("@Qt_Venda20").Value              = Convert.DBNull
            If Not IsDBNull(.QtVenda3)                  Then comando.Parameters("@Qt_Venda3").Value               =       .QtVenda3               Else comando.Parameters("@Qt_Venda3").Value               = Convert.DBNull
            If Not IsDBNull(.QtVenda4)                  Then comando.Parameters("@Qt_Venda4").Value               =       .QtVenda4               Else comando.Parameters("@Qt_Venda4").Value               = Convert.DBNull
            If Not IsDBNull(.QtVenda5)                  Then comando.Parameters("@Qt_Venda5").Value               =       .QtVenda5               Else comando.Parameters("@Qt_Venda5").Value               = Convert.DBNull
            If Not IsDBNull(.QtVenda6)                  Then comando.Parameters("@Qt_Venda6").Value               =       .QtVenda6               Else comando.Parameters("@Qt_Venda6").Value               = Convert.DBNull
            If Not IsDBNull(.QtVenda7)                  Then comando.Parameters("@Qt_Venda7").Value               =       .QtVenda7               Else comando.Parameters("@Qt_Venda7").Value               = Convert.DBNull
            If Not IsDBNull(.QtVenda8)                  Then comando.Parameters("@Qt_Venda8").Value               =       .QtVenda8               Else comando.Parameters("@Qt_Venda8").Value               = Convert.DBNull
            ' After this line all twenty sales parameters are set. Changing the number of indexes
            ' must touch this block and the QtAfericoes, NoBico, NoEncAbe, NoEncFec and NoTanque
            ' blocks alike, since each of them is written out line by line.
            If Not IsDBNull(.QtVenda9)                  Then comando.Parameters("@Qt_Venda9").Value               =       .QtVenda9               Else comando.Parameters("@Qt_Venda9").Value               = Convert.DBNull
            ' QtVendaDia and QtVolumeDisp are written as given. Nothing here ties them to
            ' QtVenda1..20 or to the opening stock and received volumes.
            If Not IsDBNull(.QtVendaDia)                Then comando.Parameters("@Qt_VendaDia").Value             =       .QtVendaDia             Else comando.Parameters("@Qt_VendaDia").Value             = Convert.DBNull
            ' Example: QtTotEstAbertura = 800, QtTotVolumeRec = 200 and QtVolumeDisp = 950 are
            ' saved as 800, 200 and 950. This method does no arithmetic on these values.
            If Not IsDBNull(.QtVolumeDisp)              Then comando.Parameters("@Qt_VolumeDisp").Value           =       .QtVolumeDisp           Else comando.Parameters("@Qt_VolumeDisp").Value           = Convert.DBNull
            ' QtVolumeRec1 to QtVolumeRec6 follow the DBNull-only rule. Each is written on its own
            ' line, independent of QtTotVolumeRec above.
            If Not IsDBNull(.QtVolumeRec1)              Then comando.Parameters("@Qt_VolumeRec1").Value           =       .QtVolumeRec1           Else comando.Parameters("@Qt_VolumeRec1").Value           = Convert.DBNull
            If Not IsDBNull(.QtVolumeRec2)              Then comando.Parameters("@Qt_VolumeRec2").Value           =       .QtVolumeRec2           Else comando.Parameters("@Qt_VolumeRec2").Value           = Convert.DBNull
            If Not IsDBNull(.QtVolumeRec3)              Then comando.Parameters("@Qt_VolumeRec3").Value           =       .QtVolumeRec3           Else comando.Parameters("@Qt_VolumeRec3").Value           = Convert.DBNull
            If Not IsDBNull(.QtVolumeRec4)              Then comando.Parameters("@Qt_VolumeRec4").Value           =       .QtVolumeRec4           Else comando.Parameters("@Qt_VolumeRec4").Value           = Convert.DBNull
            If Not IsDBNull(.QtVolumeRec5)              Then comando.Parameters("@Qt_VolumeRec5").Value           =       .QtVolumeRec5           Else comando.Parameters("@Qt_VolumeRec5").Value           = Convert.DBNull
            If Not IsDBNull(.QtVolumeRec6)              Then comando.Parameters("@Qt_VolumeRec6").Value           =       .QtVolumeRec6           Else comando.Parameters("@Qt_VolumeRec6").Value           = Convert.DBNull
            ' The monetary values follow the same DBNull-only rule as the quantities, so a value
            ' of 0 is stored as 0, not as null.
            If Not IsDBNull(.VlVendasAcuMes)            Then comando.Parameters("@Vl_VendasAcuMes").Value         =       .VlVendasAcuMes         Else comando.Parameters("@Vl_VendasAcuMes").Value         = Convert.DBNull
            ' VlVendasDia is not added to VlVendasAcuMes here. Example: VlVendasAcuMes = 10000 and
            ' VlVendasDia = 500 are saved as 10000 and 500, not 10500. The monthly figure is
            ' whatever the caller has already placed in LmcBO.
            If Not IsDBNull(.VlVendasDia)               Then comando.Parameters("@Vl_VendasDia").Value            =       .VlVendasDia            Else comando.Parameters("@Vl_VendasDia").Value            = Convert.DBNull
        End With

        ' Only the execution is inside the Try. Errors raised while filling parameters above, such
        ' as a missing parameter name, leave the method without the parameter details attached.
        Try
            ' The return value, the number of rows affected, is discarded. An update that matches
            ' no row finishes without error. This method neither opens nor closes BDados.Conexao,
            ' so the connection must already be usable when this line runs.
            comando.ExecuteNonQuery()
        Catch caughtSqlException As SqlException
            ' A SqlException is replaced by an ExecuteSqlException. Its message is built from the
            ' command and the caught exception, and the original is kept as the inner exception.
            ' This Catch must stay above the general one, because the first matching Catch wins
            ' and SqlException is also an Exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, caughtSqlException), caughtSqlException)
        Catch ex As Exception
            ' Any exception that is not a SqlException leaves the method without being wrapped and
            ' without the command's parameters attached.
            Throw ex
        End Try

    End Sub


End Class
