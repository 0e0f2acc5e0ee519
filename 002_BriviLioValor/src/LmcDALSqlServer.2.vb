' Writes one register entry as a new row by filling the named parameters of a prepared insert
' command and running it once. _incluir asks _consultarComandoIncluir for a command bound to the
' connection held in BDados, copies 189 fields of the LmcBO entry into it one block at a time, and
' only then executes it. Each field decides on its own whether it goes out as its value or as SQL
' NULL, using one of four tests that depend on the field group. Server errors come back wrapped in
' ExecuteSqlException together with the parameter values, while other errors pass through
' unwrapped.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class LmcDALSqlServer
    Implements ILmcDAL

#Region " Incluir "

    ''' <summary>
    ''' Fills every parameter of the insert command from one register entry and runs it once. What
    ''' counts as "no value" depends on the field: zero for the two codes, Nothing for text fields,
    ''' the default date for dates, and DBNull for the other fields. A field that is not in its
    ''' empty state is sent exactly as it is.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LmcBO As LmcBO) Implements ILmcDAL._incluir
        ' The command comes ready-made, with its parameters and the connection taken from BDados.
        ' This method only assigns values, so every name used below must already exist in that
        ' command. A name that is missing fails at its own assignment, before anything is sent to
        ' the server.
        Dim Cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        ' The leading-dot accesses below only read LmcBO. No property of the entry is written and
        ' the variable is never reassigned, so the caller's entry leaves this method exactly as it
        ' came in, even though it is passed ByRef. Every block that follows writes its parameter
        ' in both branches, so no parameter can keep a value from an earlier use of the same
        ' command object.
        With LmcBO

            ' Zero is treated as "no user", so a code of 0 is stored as null and never as the
            ' number 0. Any other value, including a negative one, is sent unchanged.
            If .CdPessoaUsuaria <> 0 Then
                ' Example: a user code of 15 is assigned as 15, and a code of -3 is assigned as
                ' -3. The value is not range-checked here. Conversion to the database type happens
                ' when the command runs, not at this assignment.
                Cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                ' The provider turns DBNull.Value into SQL NULL. Leaving Value as Nothing is not
                ' the same thing in ADO.NET, because a parameter whose Value is null is treated as
                ' not supplied. That is why every null branch in this method assigns DBNull.Value
                ' explicitly.
                Cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            ' Follows the same rule as the user code: a product code of 0 goes out as null.
            If .CdProduto <> 0 Then
                ' Example: CdProduto = 0 gives NULL in @Cd_Produto, and CdProduto = 8 gives 8.
                ' Because 0 and unset mean the same thing here, a product whose code really is 0
                ' reaches the row as NULL.
                Cmd.Parameters.Item("@Cd_Produto").Value = .CdProduto
            Else
                Cmd.Parameters.Item("@Cd_Produto").Value = DBNull.Value
            End If

            ' The five remark fields become null only when they are Nothing. An empty string is
            ' not Nothing, so it is sent as an empty string and not as null.
            If Not .DsObservacao1 Is Nothing Then
                ' In Visual Basic, Not binds more loosely than Is, so this test reads as Not
                ' (DsObservacao1 Is Nothing). Example: Nothing gives NULL, and a string of three
                ' spaces is sent with its three spaces, because nothing here trims the text.
                Cmd.Parameters.Item("@Ds_Observacao1").Value = .DsObservacao1
            Else
                Cmd.Parameters.Item("@Ds_Observacao1").Value = DBNull.Value
            End If

            If Not .DsObservacao2 Is Nothing Then
                ' Remark 2 is decided without looking at remark 1. Remarks can therefore be stored
                ' with gaps: with remarks 1 and 3 filled and remark 2 left as Nothing, the row
                ' gets text, NULL, text, and later remarks are not shifted forward to fill the
                ' gap.
                Cmd.Parameters.Item("@Ds_Observacao2").Value = .DsObservacao2
            Else
                Cmd.Parameters.Item("@Ds_Observacao2").Value = DBNull.Value
            End If

            If Not .DsObservacao3 Is Nothing Then
                ' Nothing here trims, shortens or checks the remark text, so whatever length and
                ' content the entry holds reaches the command unchanged.
                Cmd.Parameters.Item("@Ds_Observacao3").Value = .DsObservacao3
            Else
                Cmd.Parameters.Item("@Ds_Observacao3").Value = DBNull.Value
            End If

            If Not .DsObservacao4 Is Nothing Then
                ' Remarks 4 and 5 use the same test. Each of the five remarks has its own named
                ' parameter, so a sixth remark would need a new parameter in the command as well
                ' as a new block here.
                Cmd.Parameters.Item("@Ds_Observacao4").Value = .DsObservacao4
            Else
                Cmd.Parameters.Item("@Ds_Observacao4").Value = DBNull.Value
            End If

            If Not .DsObservacao5 Is Nothing Then
                Cmd.Parameters.Item("@Ds_Observacao5").Value = .DsObservacao5
            Else
                Cmd.Parameters.Item("@Ds_Observacao5").Value = DBNull.Value
            End If

            ' The price text follows the remark rule: only Nothing becomes null.
            If Not .DsPrecos Is Nothing Then
                ' The prices go out as a single text value, not as numbers. This method neither
                ' parses nor formats DsPrecos, so the command receives whatever layout the entry
                ' holds.
                Cmd.Parameters.Item("@Ds_Precos").Value = .DsPrecos
            Else
                Cmd.Parameters.Item("@Ds_Precos").Value = DBNull.Value
            End If

            ' When a date is compared with Nothing, Nothing means the type's default value. So a
            ' date that was never set is sent as null, and any other date is sent unchanged.
            If .DtLmc <> Nothing Then
                ' A Date that carries a time of day is sent with that time, because nothing here
                ' strips it. A Date explicitly set to Date.MinValue cannot be told apart from one
                ' that was never set, so it also becomes NULL.
                Cmd.Parameters.Item("@Dt_Lmc").Value = .DtLmc
            Else
                Cmd.Parameters.Item("@Dt_Lmc").Value = DBNull.Value
            End If

            ' The six invoice dates each follow the Dt_Lmc rule on their own. An invoice slot left
            ' at the default date is stored as null, even when other slots beside it are filled.
            If .DtNF1 <> Nothing Then
                ' The date of invoice 1 is tested on its own, without looking at NoNF1 or
                ' QtVolumeRec1. The date, number and received volume of one invoice slot can
                ' therefore arrive in any mix of NULL and filled.
                Cmd.Parameters.Item("@Dt_NF1").Value = .DtNF1
            Else
                Cmd.Parameters.Item("@Dt_NF1").Value = DBNull.Value
            End If

            If .DtNF2 <> Nothing Then
                ' Example: with DtNF1 holding a date and DtNF2 left unset, @Dt_NF1 gets the date
                ' and @Dt_NF2 gets NULL. The order of the filled slots is not checked, so slot 1
                ' may be the empty one while slot 2 is filled.
                Cmd.Parameters.Item("@Dt_NF2").Value = .DtNF2
            Else
                Cmd.Parameters.Item("@Dt_NF2").Value = DBNull.Value
            End If

            If .DtNF3 <> Nothing Then
                Cmd.Parameters.Item("@Dt_NF3").Value = .DtNF3
            Else
                Cmd.Parameters.Item("@Dt_NF3").Value = DBNull.Value
            End If

            If .DtNF4 <> Nothing Then
                Cmd.Parameters.Item("@Dt_NF4").Value = .DtNF4
            Else
                Cmd.Parameters.Item("@Dt_NF4").Value = DBNull.Value
            End If

            If .DtNF5 <> Nothing Then
                Cmd.Parameters.Item("@Dt_NF5").Value = .DtNF5
            Else
                Cmd.Parameters.Item("@Dt_NF5").Value = DBNull.Value
            End If

            If .DtNF6 <> Nothing Then
                ' Slot 6 is the last invoice slot. A seventh invoice would need @Dt_NF7, @No_NF7
                ' and @Qt_VolumeRec7 in the command, each with its own block here, because every
                ' slot is a separate named parameter.
                Cmd.Parameters.Item("@Dt_NF6").Value = .DtNF6
            Else
                Cmd.Parameters.Item("@Dt_NF6").Value = DBNull.Value
            End If

            ' IsDBNull is true only for DBNull.Value. Every other value, including 0, False or
            ' Nothing, reaches the else-less branch and is assigned as it is.
            If Not IsDBNull(.IcSincronizado) Then
                ' The flag is passed through exactly as the property returns it. This method does
                ' not convert it to Boolean or to a number; the provider converts it according to
                ' the parameter's type when the command runs.
                Cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ' This branch runs only when the flag itself is DBNull.Value. The method never
                ' puts a false or zero value in place of a missing flag.
                Cmd.Parameters.Item("@Ic_Sincronizado").Value = DBNull.Value
            End If

            ' The six tank opening names and the six closing names are tested against Nothing,
            ' like the remarks, not with IsDBNull. An empty string is therefore kept as an empty
            ' string.
            If Not .NmEstAbeTanq1 Is Nothing Then
                ' Example: with NmEstAbeTanq4 = Nothing and the other five opening names set, only
                ' @Nm_EstAbeTanq4 receives NULL. The other five names are sent as text.
                Cmd.Parameters.Item("@Nm_EstAbeTanq1").Value = .NmEstAbeTanq1
            Else
                Cmd.Parameters.Item("@Nm_EstAbeTanq1").Value = DBNull.Value
            End If

            If Not .NmEstAbeTanq2 Is Nothing Then
                Cmd.Parameters.Item("@Nm_EstAbeTanq2").Value = .NmEstAbeTanq2
            Else
                Cmd.Parameters.Item("@Nm_EstAbeTanq2").Value = DBNull.Value
            End If

            If Not .NmEstAbeTanq3 Is Nothing Then
                Cmd.Parameters.Item("@Nm_EstAbeTanq3").Value = .NmEstAbeTanq3
            Else
                Cmd.Parameters.Item("@Nm_EstAbeTanq3").Value = DBNull.Value
            End If

            If Not .NmEstAbeTanq4 Is Nothing Then
                Cmd.Parameters.Item("@Nm_EstAbeTanq4").Value = .NmEstAbeTanq4
            Else
                Cmd.Parameters.Item("@Nm_EstAbeTanq4").Value = DBNull.Value
            End If

            If Not .NmEstAbeTanq5 Is Nothing Then
                Cmd.Parameters.Item("@Nm_EstAbeTanq5").Value = .NmEstAbeTanq5
            Else
                Cmd.Parameters.Item("@Nm_EstAbeTanq5").Value = DBNull.Value
            End If

            If Not .NmEstAbeTanq6 Is Nothing Then
                Cmd.Parameters.Item("@Nm_EstAbeTanq6").Value = .NmEstAbeTanq6
            Else
                Cmd.Parameters.Item("@Nm_EstAbeTanq6").Value = DBNull.Value
            End If

            ' The closing names use the same Nothing test as the opening names above.
            If Not .NmEstFecTanq1 Is Nothing Then
                ' A closing name is not compared with the opening name of the same slot.
                ' NmEstFecTanq1 and NmEstAbeTanq1 are each sent as their own value, so they may
                ' differ or be NULL independently.
                Cmd.Parameters.Item("@Nm_EstFecTanq1").Value = .NmEstFecTanq1
            Else
                Cmd.Parameters.Item("@Nm_EstFecTanq1").Value = DBNull.Value
            End If

            If Not .NmEstFecTanq2 Is Nothing Then
                Cmd.Parameters.Item("@Nm_EstFecTanq2").Value = .NmEstFecTanq2
            Else
                Cmd.Parameters.Item("@Nm_EstFecTanq2").Value = DBNull.Value
            End If

            If Not .NmEstFecTanq3 Is Nothing Then
                Cmd.Parameters.Item("@Nm_EstFecTanq3").Value = .NmEstFecTanq3
            Else
                Cmd.Parameters.Item("@Nm_EstFecTanq3").Value = DBNull.Value
            End If

            If Not .NmEstFecTanq4 Is Nothing Then
                Cmd.Parameters.Item("@Nm_EstFecTanq4").Value = .NmEstFecTanq4
            Else
                Cmd.Parameters.Item("@Nm_EstFecTanq4").Value = DBNull.Value
            End If

            If Not .NmEstFecTanq5 Is Nothing Then
                Cmd.Parameters.Item("@Nm_EstFecTanq5").Value = .NmEstFecTanq5
            Else
                Cmd.Parameters.Item("@Nm_EstFecTanq5").Value = DBNull.Value
            End If

            If Not .NmEstFecTanq6 Is Nothing Then
                Cmd.Parameters.Item("@Nm_EstFecTanq6").Value = .NmEstFecTanq6
            Else
                Cmd.Parameters.Item("@Nm_EstFecTanq6").Value = DBNull.Value
            End If

            ' From here on, numeric fields use the IsDBNull test. A reading or quantity of 0 is
            ' stored as 0 and is not turned into null, unlike the two codes at the top.
            If Not IsDBNull(.NoBico1) Then
                ' The null branch is reached only when the property returns DBNull.Value itself.
                ' To store NULL for a nozzle, an entry must carry DBNull.Value in that property. A
                ' property whose type cannot hold DBNull always reaches the first branch.
                Cmd.Parameters.Item("@No_Bico1").Value = .NoBico1
            Else
                Cmd.Parameters.Item("@No_Bico1").Value = DBNull.Value
            End If

            ' The blocks are listed in text order of the names, so 10 to 19 come right after 1,
            ' and 2 comes after 19. Parameters are looked up by name, so this order has no effect
            ' on the command. A new slot can be added anywhere, as long as its name matches a
            ' parameter in the command.
            If Not IsDBNull(.NoBico10) Then
                ' Slot 10 does not depend on slot 1 being filled. Each nozzle slot is judged on
                ' its own value, so an entry can send NULL in slot 1 and a figure in slot 10 in
                ' the same row.
                Cmd.Parameters.Item("@No_Bico10").Value = .NoBico10
            Else
                Cmd.Parameters.Item("@No_Bico10").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico11) Then
                Cmd.Parameters.Item("@No_Bico11").Value = .NoBico11
            Else
                Cmd.Parameters.Item("@No_Bico11").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico12) Then
                Cmd.Parameters.Item("@No_Bico12").Value = .NoBico12
            Else
                Cmd.Parameters.Item("@No_Bico12").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico13) Then
                Cmd.Parameters.Item("@No_Bico13").Value = .NoBico13
            Else
                Cmd.Parameters.Item("@No_Bico13").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico14) Then
                Cmd.Parameters.Item("@No_Bico14").Value = .NoBico14
            Else
                Cmd.Parameters.Item("@No_Bico14").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico15) Then
                Cmd.Parameters.Item("@No_Bico15").Value = .NoBico15
            Else
                Cmd.Parameters.Item("@No_Bico15").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico16) Then
                Cmd.Parameters.Item("@No_Bico16").Value = .NoBico16
            Else
                Cmd.Parameters.Item("@No_Bico16").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico17) Then
                Cmd.Parameters.Item("@No_Bico17").Value = .NoBico17
            Else
                Cmd.Parameters.Item("@No_Bico17").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico18) Then
                Cmd.Parameters.Item("@No_Bico18").Value = .NoBico18
            Else
                Cmd.Parameters.Item("@No_Bico18").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico19) Then
                Cmd.Parameters.Item("@No_Bico19").Value = .NoBico19
            Else
                Cmd.Parameters.Item("@No_Bico19").Value = DBNull.Value
            End If

            ' This is slot 2 of the 1-to-20 series. It sits here only because of the text ordering
            ' of the names.
            If Not IsDBNull(.NoBico2) Then
                Cmd.Parameters.Item("@No_Bico2").Value = .NoBico2
            Else
                Cmd.Parameters.Item("@No_Bico2").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico20) Then
                ' Slot 20 is the highest nozzle slot sent. A twenty-first slot would need its own
                ' parameter in the command and its own block here, because no loop or array drives
                ' these assignments.
                Cmd.Parameters.Item("@No_Bico20").Value = .NoBico20
            Else
                Cmd.Parameters.Item("@No_Bico20").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico3) Then
                Cmd.Parameters.Item("@No_Bico3").Value = .NoBico3
            Else
                Cmd.Parameters.Item("@No_Bico3").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico4) Then
                Cmd.Parameters.Item("@No_Bico4").Value = .NoBico4
            Else
                Cmd.Parameters.Item("@No_Bico4").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico5) Then
                Cmd.Parameters.Item("@No_Bico5").Value = .NoBico5
            Else
                Cmd.Parameters.Item("@No_Bico5").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico6) Then
                Cmd.Parameters.Item("@No_Bico6").Value = .NoBico6
            Else
                Cmd.Parameters.Item("@No_Bico6").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico7) Then
                Cmd.Parameters.Item("@No_Bico7").Value = .NoBico7
            Else
                Cmd.Parameters.Item("@No_Bico7").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico8) Then
                Cmd.Parameters.Item("@No_Bico8").Value = .NoBico8
            Else
                Cmd.Parameters.Item("@No_Bico8").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoBico9) Then
                Cmd.Parameters.Item("@No_Bico9").Value = .NoBico9
            Else
                Cmd.Parameters.Item("@No_Bico9").Value = DBNull.Value
            End If

            ' The twenty opening meter readings use the IsDBNull rule. A reading of 0 is stored as
            ' 0.
            If Not IsDBNull(.NoEncAbe1) Then
                ' Example: an opening reading of 104500 goes out as 104500 in @No_EncAbe1. No
                ' rounding, scaling or unit conversion is applied before the assignment.
                Cmd.Parameters.Item("@No_EncAbe1").Value = .NoEncAbe1
            Else
                Cmd.Parameters.Item("@No_EncAbe1").Value = DBNull.Value
            End If

            ' The opening and closing readings of one slot do not have to be present together.
            ' NoEncAbe10 and NoEncFec10 each become NULL or not on their own.
            If Not IsDBNull(.NoEncAbe10) Then
                Cmd.Parameters.Item("@No_EncAbe10").Value = .NoEncAbe10
            Else
                Cmd.Parameters.Item("@No_EncAbe10").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe11) Then
                Cmd.Parameters.Item("@No_EncAbe11").Value = .NoEncAbe11
            Else
                Cmd.Parameters.Item("@No_EncAbe11").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe12) Then
                Cmd.Parameters.Item("@No_EncAbe12").Value = .NoEncAbe12
            Else
                Cmd.Parameters.Item("@No_EncAbe12").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe13) Then
                Cmd.Parameters.Item("@No_EncAbe13").Value = .NoEncAbe13
            Else
                Cmd.Parameters.Item("@No_EncAbe13").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe14) Then
                Cmd.Parameters.Item("@No_EncAbe14").Value = .NoEncAbe14
            Else
                Cmd.Parameters.Item("@No_EncAbe14").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe15) Then
                Cmd.Parameters.Item("@No_EncAbe15").Value = .NoEncAbe15
            Else
                Cmd.Parameters.Item("@No_EncAbe15").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe16) Then
                Cmd.Parameters.Item("@No_EncAbe16").Value = .NoEncAbe16
            Else
                Cmd.Parameters.Item("@No_EncAbe16").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe17) Then
                Cmd.Parameters.Item("@No_EncAbe17").Value = .NoEncAbe17
            Else
                Cmd.Parameters.Item("@No_EncAbe17").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe18) Then
                Cmd.Parameters.Item("@No_EncAbe18").Value = .NoEncAbe18
            Else
                Cmd.Parameters.Item("@No_EncAbe18").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe19) Then
                Cmd.Parameters.Item("@No_EncAbe19").Value = .NoEncAbe19
            Else
                Cmd.Parameters.Item("@No_EncAbe19").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe2) Then
                Cmd.Parameters.Item("@No_EncAbe2").Value = .NoEncAbe2
            Else
                Cmd.Parameters.Item("@No_EncAbe2").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe20) Then
                Cmd.Parameters.Item("@No_EncAbe20").Value = .NoEncAbe20
            Else
                Cmd.Parameters.Item("@No_EncAbe20").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe3) Then
                Cmd.Parameters.Item("@No_EncAbe3").Value = .NoEncAbe3
            Else
                Cmd.Parameters.Item("@No_EncAbe3").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe4) Then
                Cmd.Parameters.Item("@No_EncAbe4").Value = .NoEncAbe4
            Else
                Cmd.Parameters.Item("@No_EncAbe4").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe5) Then
                Cmd.Parameters.Item("@No_EncAbe5").Value = .NoEncAbe5
            Else
                Cmd.Parameters.Item("@No_EncAbe5").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe6) Then
                Cmd.Parameters.Item("@No_EncAbe6").Value = .NoEncAbe6
            Else
                Cmd.Parameters.Item("@No_EncAbe6").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe7) Then
                Cmd.Parameters.Item("@No_EncAbe7").Value = .NoEncAbe7
            Else
                Cmd.Parameters.Item("@No_EncAbe7").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe8) Then
                Cmd.Parameters.Item("@No_EncAbe8").Value = .NoEncAbe8
            Else
                Cmd.Parameters.Item("@No_EncAbe8").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncAbe9) Then
                Cmd.Parameters.Item("@No_EncAbe9").Value = .NoEncAbe9
            Else
                Cmd.Parameters.Item("@No_EncAbe9").Value = DBNull.Value
            End If

            ' The twenty closing readings are stored as given. Nothing here checks them against
            ' the opening readings of the same slot.
            If Not IsDBNull(.NoEncFec1) Then
                ' Example: an opening reading of 1000 and a closing reading of 1250 in slot 1 are
                ' both stored as given. The difference of 250 between them is not worked out in
                ' this method.
                Cmd.Parameters.Item("@No_EncFec1").Value = .NoEncFec1
            Else
                Cmd.Parameters.Item("@No_EncFec1").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec10) Then
                Cmd.Parameters.Item("@No_EncFec10").Value = .NoEncFec10
            Else
                Cmd.Parameters.Item("@No_EncFec10").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec11) Then
                Cmd.Parameters.Item("@No_EncFec11").Value = .NoEncFec11
            Else
                Cmd.Parameters.Item("@No_EncFec11").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec12) Then
                Cmd.Parameters.Item("@No_EncFec12").Value = .NoEncFec12
            Else
                Cmd.Parameters.Item("@No_EncFec12").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec13) Then
                Cmd.Parameters.Item("@No_EncFec13").Value = .NoEncFec13
            Else
                Cmd.Parameters.Item("@No_EncFec13").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec14) Then
                Cmd.Parameters.Item("@No_EncFec14").Value = .NoEncFec14
            Else
                Cmd.Parameters.Item("@No_EncFec14").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec15) Then
                Cmd.Parameters.Item("@No_EncFec15").Value = .NoEncFec15
            Else
                Cmd.Parameters.Item("@No_EncFec15").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec16) Then
                Cmd.Parameters.Item("@No_EncFec16").Value = .NoEncFec16
            Else
                Cmd.Parameters.Item("@No_EncFec16").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec17) Then
                Cmd.Parameters.Item("@No_EncFec17").Value = .NoEncFec17
            Else
                Cmd.Parameters.Item("@No_EncFec17").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec18) Then
                Cmd.Parameters.Item("@No_EncFec18").Value = .NoEncFec18
            Else
                Cmd.Parameters.Item("@No_EncFec18").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec19) Then
                Cmd.Parameters.Item("@No_EncFec19").Value = .NoEncFec19
            Else
                Cmd.Parameters.Item("@No_EncFec19").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec2) Then
                Cmd.Parameters.Item("@No_EncFec2").Value = .NoEncFec2
            Else
                Cmd.Parameters.Item("@No_EncFec2").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec20) Then
                Cmd.Parameters.Item("@No_EncFec20").Value = .NoEncFec20
            Else
                Cmd.Parameters.Item("@No_EncFec20").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec3) Then
                Cmd.Parameters.Item("@No_EncFec3").Value = .NoEncFec3
            Else
                Cmd.Parameters.Item("@No_EncFec3").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec4) Then
                Cmd.Parameters.Item("@No_EncFec4").Value = .NoEncFec4
            Else
                Cmd.Parameters.Item("@No_EncFec4").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec5) Then
                Cmd.Parameters.Item("@No_EncFec5").Value = .NoEncFec5
            Else
                Cmd.Parameters.Item("@No_EncFec5").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec6) Then
                Cmd.Parameters.Item("@No_EncFec6").Value = .NoEncFec6
            Else
                Cmd.Parameters.Item("@No_EncFec6").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec7) Then
                Cmd.Parameters.Item("@No_EncFec7").Value = .NoEncFec7
            Else
                Cmd.Parameters.Item("@No_EncFec7").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec8) Then
                Cmd.Parameters.Item("@No_EncFec8").Value = .NoEncFec8
            Else
                Cmd.Parameters.Item("@No_EncFec8").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoEncFec9) Then
                Cmd.Parameters.Item("@No_EncFec9").Value = .NoEncFec9
            Else
                Cmd.Parameters.Item("@No_EncFec9").Value = DBNull.Value
            End If

            ' The six invoice numbers pair with the six invoice dates by their suffix. Each one is
            ' nulled independently, so a number can be stored with a null date, or the other way
            ' round.
            If Not IsDBNull(.NoNF1) Then
                ' Example: NoNF2 = 3301 with DtNF2 left at the default date gives 3301 in @No_NF2
                ' and NULL in @Dt_NF2.
                Cmd.Parameters.Item("@No_NF1").Value = .NoNF1
            Else
                Cmd.Parameters.Item("@No_NF1").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoNF2) Then
                Cmd.Parameters.Item("@No_NF2").Value = .NoNF2
            Else
                Cmd.Parameters.Item("@No_NF2").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoNF3) Then
                Cmd.Parameters.Item("@No_NF3").Value = .NoNF3
            Else
                Cmd.Parameters.Item("@No_NF3").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoNF4) Then
                Cmd.Parameters.Item("@No_NF4").Value = .NoNF4
            Else
                Cmd.Parameters.Item("@No_NF4").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoNF5) Then
                Cmd.Parameters.Item("@No_NF5").Value = .NoNF5
            Else
                Cmd.Parameters.Item("@No_NF5").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoNF6) Then
                Cmd.Parameters.Item("@No_NF6").Value = .NoNF6
            Else
                Cmd.Parameters.Item("@No_NF6").Value = DBNull.Value
            End If

            ' The page number also uses the IsDBNull test, so a page of 0 is sent as 0.
            If Not IsDBNull(.NoPagina) Then
                Cmd.Parameters.Item("@No_Pagina").Value = .NoPagina
            Else
                Cmd.Parameters.Item("@No_Pagina").Value = DBNull.Value
            End If

            ' These six fields use IsDBNull, while the twenty NoTanque fields below use Is
            ' Nothing. The two groups therefore treat an unset value differently.
            If Not IsDBNull(.NoTanqDes1) Then
                ' Example: NoTanqDes1 = 2 goes out as 2. The value is not matched against any of
                ' the NoTanque values further down.
                Cmd.Parameters.Item("@No_TanqDes1").Value = .NoTanqDes1
            Else
                Cmd.Parameters.Item("@No_TanqDes1").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoTanqDes2) Then
                Cmd.Parameters.Item("@No_TanqDes2").Value = .NoTanqDes2
            Else
                Cmd.Parameters.Item("@No_TanqDes2").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoTanqDes3) Then
                Cmd.Parameters.Item("@No_TanqDes3").Value = .NoTanqDes3
            Else
                Cmd.Parameters.Item("@No_TanqDes3").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoTanqDes4) Then
                Cmd.Parameters.Item("@No_TanqDes4").Value = .NoTanqDes4
            Else
                Cmd.Parameters.Item("@No_TanqDes4").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoTanqDes5) Then
                Cmd.Parameters.Item("@No_TanqDes5").Value = .NoTanqDes5
            Else
                Cmd.Parameters.Item("@No_TanqDes5").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoTanqDes6) Then
                Cmd.Parameters.Item("@No_TanqDes6").Value = .NoTanqDes6
            Else
                Cmd.Parameters.Item("@No_TanqDes6").Value = DBNull.Value
            End If

            ' The twenty tank fields are tested with Is Nothing. An empty string is sent as an
            ' empty string, not as null.
            If Not .NoTanque1 Is Nothing Then
                ' Each NoTanque slot is assigned without looking at the NoBico, NoEncAbe or
                ' QtVenda slot with the same suffix. The twenty-slot groups can therefore be
                ' filled to different depths in one row.
                Cmd.Parameters.Item("@No_Tanque1").Value = .NoTanque1
            Else
                Cmd.Parameters.Item("@No_Tanque1").Value = DBNull.Value
            End If

            If Not .NoTanque10 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque10").Value = .NoTanque10
            Else
                Cmd.Parameters.Item("@No_Tanque10").Value = DBNull.Value
            End If

            If Not .NoTanque11 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque11").Value = .NoTanque11
            Else
                Cmd.Parameters.Item("@No_Tanque11").Value = DBNull.Value
            End If

            If Not .NoTanque12 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque12").Value = .NoTanque12
            Else
                Cmd.Parameters.Item("@No_Tanque12").Value = DBNull.Value
            End If

            If Not .NoTanque13 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque13").Value = .NoTanque13
            Else
                Cmd.Parameters.Item("@No_Tanque13").Value = DBNull.Value
            End If

            If Not .NoTanque14 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque14").Value = .NoTanque14
            Else
                Cmd.Parameters.Item("@No_Tanque14").Value = DBNull.Value
            End If

            If Not .NoTanque15 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque15").Value = .NoTanque15
            Else
                Cmd.Parameters.Item("@No_Tanque15").Value = DBNull.Value
            End If

            If Not .NoTanque16 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque16").Value = .NoTanque16
            Else
                Cmd.Parameters.Item("@No_Tanque16").Value = DBNull.Value
            End If

            If Not .NoTanque17 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque17").Value = .NoTanque17
            Else
                Cmd.Parameters.Item("@No_Tanque17").Value = DBNull.Value
            End If

            If Not .NoTanque18 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque18").Value = .NoTanque18
            Else
                Cmd.Parameters.Item("@No_Tanque18").Value = DBNull.Value
            End If

            If Not .NoTanque19 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque19").Value = .NoTanque19
            Else
                Cmd.Parameters.Item("@No_Tanque19").Value = DBNull.Value
            End If

            ' This is slot 2 of the tank series, placed here by the text ordering of the names,
            ' like the other slot 2 entries.
            If Not .NoTanque2 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque2").Value = .NoTanque2
            Else
                Cmd.Parameters.Item("@No_Tanque2").Value = DBNull.Value
            End If

            If Not .NoTanque20 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque20").Value = .NoTanque20
            Else
                Cmd.Parameters.Item("@No_Tanque20").Value = DBNull.Value
            End If

            If Not .NoTanque3 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque3").Value = .NoTanque3
            Else
                Cmd.Parameters.Item("@No_Tanque3").Value = DBNull.Value
            End If

            If Not .NoTanque4 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque4").Value = .NoTanque4
            Else
                Cmd.Parameters.Item("@No_Tanque4").Value = DBNull.Value
            End If

            If Not .NoTanque5 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque5").Value = .NoTanque5
            Else
                Cmd.Parameters.Item("@No_Tanque5").Value = DBNull.Value
            End If

            If Not .NoTanque6 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque6").Value = .NoTanque6
            Else
                Cmd.Parameters.Item("@No_Tanque6").Value = DBNull.Value
            End If

            If Not .NoTanque7 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque7").Value = .NoTanque7
            Else
                Cmd.Parameters.Item("@No_Tanque7").Value = DBNull.Value
            End If

            If Not .NoTanque8 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque8").Value = .NoTanque8
            Else
                Cmd.Parameters.Item("@No_Tanque8").Value = DBNull.Value
            End If

            If Not .NoTanque9 Is Nothing Then
                Cmd.Parameters.Item("@No_Tanque9").Value = .NoTanque9
            Else
                Cmd.Parameters.Item("@No_Tanque9").Value = DBNull.Value
            End If

            ' The twenty calibration quantities follow the IsDBNull rule. A quantity of 0 is
            ' stored as 0.
            If Not IsDBNull(.QtAfericoes1) Then
                ' Example: QtAfericoes3 = 20 is sent as 20. This method does not subtract it from
                ' QtVenda3 or from any other slot.
                Cmd.Parameters.Item("@Qt_Afericoes1").Value = .QtAfericoes1
            Else
                Cmd.Parameters.Item("@Qt_Afericoes1").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes10) Then
                Cmd.Parameters.Item("@Qt_Afericoes10").Value = .QtAfericoes10
            Else
                Cmd.Parameters.Item("@Qt_Afericoes10").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes11) Then
                Cmd.Parameters.Item("@Qt_Afericoes11").Value = .QtAfericoes11
            Else
                Cmd.Parameters.Item("@Qt_Afericoes11").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes12) Then
                Cmd.Parameters.Item("@Qt_Afericoes12").Value = .QtAfericoes12
            Else
                Cmd.Parameters.Item("@Qt_Afericoes12").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes13) Then
                Cmd.Parameters.Item("@Qt_Afericoes13").Value = .QtAfericoes13
            Else
                Cmd.Parameters.Item("@Qt_Afericoes13").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes14) Then
                Cmd.Parameters.Item("@Qt_Afericoes14").Value = .QtAfericoes14
            Else
                Cmd.Parameters.Item("@Qt_Afericoes14").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes15) Then
                Cmd.Parameters.Item("@Qt_Afericoes15").Value = .QtAfericoes15
            Else
                Cmd.Parameters.Item("@Qt_Afericoes15").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes16) Then
                Cmd.Parameters.Item("@Qt_Afericoes16").Value = .QtAfericoes16
            Else
                Cmd.Parameters.Item("@Qt_Afericoes16").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes17) Then
                Cmd.Parameters.Item("@Qt_Afericoes17").Value = .QtAfericoes17
            Else
                Cmd.Parameters.Item("@Qt_Afericoes17").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes18) Then
                Cmd.Parameters.Item("@Qt_Afericoes18").Value = .QtAfericoes18
            Else
                Cmd.Parameters.Item("@Qt_Afericoes18").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes19) Then
                Cmd.Parameters.Item("@Qt_Afericoes19").Value = .QtAfericoes19
            Else
                Cmd.Parameters.Item("@Qt_Afericoes19").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes2) Then
                Cmd.Parameters.Item("@Qt_Afericoes2").Value = .QtAfericoes2
            Else
                Cmd.Parameters.Item("@Qt_Afericoes2").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes20) Then
                Cmd.Parameters.Item("@Qt_Afericoes20").Value = .QtAfericoes20
            Else
                Cmd.Parameters.Item("@Qt_Afericoes20").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes3) Then
                Cmd.Parameters.Item("@Qt_Afericoes3").Value = .QtAfericoes3
            Else
                Cmd.Parameters.Item("@Qt_Afericoes3").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes4) Then
                Cmd.Parameters.Item("@Qt_Afericoes4").Value = .QtAfericoes4
            Else
                Cmd.Parameters.Item("@Qt_Afericoes4").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes5) Then
                Cmd.Parameters.Item("@Qt_Afericoes5").Value = .QtAfericoes5
            Else
                Cmd.Parameters.Item("@Qt_Afericoes5").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes6) Then
                Cmd.Parameters.Item("@Qt_Afericoes6").Value = .QtAfericoes6
            Else
                Cmd.Parameters.Item("@Qt_Afericoes6").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes7) Then
                Cmd.Parameters.Item("@Qt_Afericoes7").Value = .QtAfericoes7
            Else
                Cmd.Parameters.Item("@Qt_Afericoes7").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes8) Then
                Cmd.Parameters.Item("@Qt_Afericoes8").Value = .QtAfericoes8
            Else
                Cmd.Parameters.Item("@Qt_Afericoes8").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtAfericoes9) Then
                Cmd.Parameters.Item("@Qt_Afericoes9").Value = .QtAfericoes9
            Else
                Cmd.Parameters.Item("@Qt_Afericoes9").Value = DBNull.Value
            End If

            ' The six opening stock quantities are stored as given. The total opening stock
            ' further down is a separate parameter, and it is not computed from these six values
            ' here.
            If Not IsDBNull(.QtEstAbeTanq1) Then
                ' Example: opening stocks of 1000, 2000 and then four DBNull.Value entries go out
                ' as 1000, 2000 and four NULLs. QtTotEstAbertura is still sent from its own
                ' property, so it reaches the row as it is, even when it is not 3000.
                Cmd.Parameters.Item("@Qt_EstAbeTanq1").Value = .QtEstAbeTanq1
            Else
                Cmd.Parameters.Item("@Qt_EstAbeTanq1").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtEstAbeTanq2) Then
                Cmd.Parameters.Item("@Qt_EstAbeTanq2").Value = .QtEstAbeTanq2
            Else
                Cmd.Parameters.Item("@Qt_EstAbeTanq2").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtEstAbeTanq3) Then
                Cmd.Parameters.Item("@Qt_EstAbeTanq3").Value = .QtEstAbeTanq3
            Else
                Cmd.Parameters.Item("@Qt_EstAbeTanq3").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtEstAbeTanq4) Then
                Cmd.Parameters.Item("@Qt_EstAbeTanq4").Value = .QtEstAbeTanq4
            Else
                Cmd.Parameters.Item("@Qt_EstAbeTanq4").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtEstAbeTanq5) Then
                Cmd.Parameters.Item("@Qt_EstAbeTanq5").Value = .QtEstAbeTanq5
            Else
                Cmd.Parameters.Item("@Qt_EstAbeTanq5").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtEstAbeTanq6) Then
                Cmd.Parameters.Item("@Qt_EstAbeTanq6").Value = .QtEstAbeTanq6
            Else
                Cmd.Parameters.Item("@Qt_EstAbeTanq6").Value = DBNull.Value
            End If

            ' The closing quantities work the same way. Qt_TotEstFechamento further down is passed
            ' on from the entry and is not added up here.
            If Not IsDBNull(.QtEstFecTanq1) Then
                ' Example: closing stocks of 900 and 1800 in slots 1 and 2, with the rest
                ' DBNull.Value, give 900, 1800 and four NULLs. A slot without a tank needs
                ' DBNull.Value, not 0, to become NULL.
                Cmd.Parameters.Item("@Qt_EstFecTanq1").Value = .QtEstFecTanq1
            Else
                Cmd.Parameters.Item("@Qt_EstFecTanq1").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtEstFecTanq2) Then
                Cmd.Parameters.Item("@Qt_EstFecTanq2").Value = .QtEstFecTanq2
            Else
                Cmd.Parameters.Item("@Qt_EstFecTanq2").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtEstFecTanq3) Then
                Cmd.Parameters.Item("@Qt_EstFecTanq3").Value = .QtEstFecTanq3
            Else
                Cmd.Parameters.Item("@Qt_EstFecTanq3").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtEstFecTanq4) Then
                Cmd.Parameters.Item("@Qt_EstFecTanq4").Value = .QtEstFecTanq4
            Else
                Cmd.Parameters.Item("@Qt_EstFecTanq4").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtEstFecTanq5) Then
                Cmd.Parameters.Item("@Qt_EstFecTanq5").Value = .QtEstFecTanq5
            Else
                Cmd.Parameters.Item("@Qt_EstFecTanq5").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtEstFecTanq6) Then
                Cmd.Parameters.Item("@Qt_EstFecTanq6").Value = .QtEstFecTanq6
            Else
                Cmd.Parameters.Item("@Qt_EstFecTanq6").Value = DBNull.Value
            End If

            ' The derived figures (book stock, closing stock, losses and gains, totals) are taken
            ' from the entry as they are. This method does no arithmetic, so any figure that
            ' disagrees with the slot values is stored as it is.
            If Not IsDBNull(.QtEstoqueEscritural) Then
                ' Example: QtEstoqueEscritural = 5400 goes out as 5400, whatever the opening
                ' stock, receipt and sales slots add up to.
                Cmd.Parameters.Item("@Qt_EstoqueEscritural").Value = .QtEstoqueEscritural
            Else
                Cmd.Parameters.Item("@Qt_EstoqueEscritural").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtEstoqueFechamento) Then
                ' QtEstoqueFechamento and QtTotEstFechamento are separate parameters and may carry
                ' different figures. Neither is copied into the other here.
                Cmd.Parameters.Item("@Qt_EstoqueFechamento").Value = .QtEstoqueFechamento
            Else
                Cmd.Parameters.Item("@Qt_EstoqueFechamento").Value = DBNull.Value
            End If

            ' The losses-and-gains figure can be below zero. Only DBNull becomes null, so a
            ' negative value is sent unchanged.
            If Not IsDBNull(.QtPerdasSobras) Then
                ' Example: -35 goes to @Qt_PerdasSobras as -35, and 12 goes as 12. The sign is
                ' kept as it is.
                Cmd.Parameters.Item("@Qt_PerdasSobras").Value = .QtPerdasSobras
            Else
                Cmd.Parameters.Item("@Qt_PerdasSobras").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtTotEstAbertura) Then
                ' The opening total and the closing total are independent parameters. This method
                ' does not derive the closing total from the opening total plus receipts minus
                ' sales.
                Cmd.Parameters.Item("@Qt_TotEstAbertura").Value = .QtTotEstAbertura
            Else
                Cmd.Parameters.Item("@Qt_TotEstAbertura").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtTotEstFechamento) Then
                ' Example: tank closings of 900 and 1800 are sent the same way whether the closing
                ' total says 2700 or 2600. The total is sent as the entry holds it.
                Cmd.Parameters.Item("@Qt_TotEstFechamento").Value = .QtTotEstFechamento
            Else
                Cmd.Parameters.Item("@Qt_TotEstFechamento").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtTotVolumeRec) Then
                ' Example: received volumes of 5000 and 3000 in slots 1 and 2 do not turn this
                ' total into 8000. QtTotVolumeRec goes out as whatever the entry holds.
                Cmd.Parameters.Item("@Qt_TotVolumeRec").Value = .QtTotVolumeRec
            Else
                Cmd.Parameters.Item("@Qt_TotVolumeRec").Value = DBNull.Value
            End If

            ' The twenty sales quantities use the IsDBNull rule. Qt_VendaDia below is a separate
            ' parameter and is not summed from them here.
            If Not IsDBNull(.QtVenda1) Then
                ' Example: QtVenda1 = 350.5 is assigned as 350.5, with the fraction kept. This
                ' method does not round the value.
                Cmd.Parameters.Item("@Qt_Venda1").Value = .QtVenda1
            Else
                Cmd.Parameters.Item("@Qt_Venda1").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda10) Then
                Cmd.Parameters.Item("@Qt_Venda10").Value = .QtVenda10
            Else
                Cmd.Parameters.Item("@Qt_Venda10").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda11) Then
                Cmd.Parameters.Item("@Qt_Venda11").Value = .QtVenda11
            Else
                Cmd.Parameters.Item("@Qt_Venda11").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda12) Then
                Cmd.Parameters.Item("@Qt_Venda12").Value = .QtVenda12
            Else
                Cmd.Parameters.Item("@Qt_Venda12").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda13) Then
                Cmd.Parameters.Item("@Qt_Venda13").Value = .QtVenda13
            Else
                Cmd.Parameters.Item("@Qt_Venda13").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda14) Then
                Cmd.Parameters.Item("@Qt_Venda14").Value = .QtVenda14
            Else
                Cmd.Parameters.Item("@Qt_Venda14").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda15) Then
                Cmd.Parameters.Item("@Qt_Venda15").Value = .QtVenda15
            Else
                Cmd.Parameters.Item("@Qt_Venda15").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda16) Then
                Cmd.Parameters.Item("@Qt_Venda16").Value = .QtVenda16
            Else
                Cmd.Parameters.Item("@Qt_Venda16").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda17) Then
                Cmd.Parameters.Item("@Qt_Venda17").Value = .QtVenda17
            Else
                Cmd.Parameters.Item("@Qt_Venda17").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda18) Then
                Cmd.Parameters.Item("@Qt_Venda18").Value = .QtVenda18
            Else
                Cmd.Parameters.Item("@Qt_Venda18").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda19) Then
                Cmd.Parameters.Item("@Qt_Venda19").Value = .QtVenda19
            Else
                Cmd.Parameters.Item("@Qt_Venda19").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda2) Then
                Cmd.Parameters.Item("@Qt_Venda2").Value = .QtVenda2
            Else
                Cmd.Parameters.Item("@Qt_Venda2").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda20) Then
                ' As in the other twenty-slot groups, a slot that the entry leaves as DBNull.Value
                ' is stored as NULL, even when the slots next to it hold figures.
                Cmd.Parameters.Item("@Qt_Venda20").Value = .QtVenda20
            Else
                Cmd.Parameters.Item("@Qt_Venda20").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda3) Then
                Cmd.Parameters.Item("@Qt_Venda3").Value = .QtVenda3
            Else
                Cmd.Parameters.Item("@Qt_Venda3").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda4) Then
                Cmd.Parameters.Item("@Qt_Venda4").Value = .QtVenda4
            Else
                Cmd.Parameters.Item("@Qt_Venda4").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda5) Then
                Cmd.Parameters.Item("@Qt_Venda5").Value = .QtVenda5
            Else
                Cmd.Parameters.Item("@Qt_Venda5").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda6) Then
                Cmd.Parameters.Item("@Qt_Venda6").Value = .QtVenda6
            Else
                Cmd.Parameters.Item("@Qt_Venda6").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda7) Then
                Cmd.Parameters.Item("@Qt_Venda7").Value = .QtVenda7
            Else
                Cmd.Parameters.Item("@Qt_Venda7").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda8) Then
                Cmd.Parameters.Item("@Qt_Venda8").Value = .QtVenda8
            Else
                Cmd.Parameters.Item("@Qt_Venda8").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVenda9) Then
                Cmd.Parameters.Item("@Qt_Venda9").Value = .QtVenda9
            Else
                Cmd.Parameters.Item("@Qt_Venda9").Value = DBNull.Value
            End If

            ' The day's sales total and the available volume come straight from the entry.
            If Not IsDBNull(.QtVendaDia) Then
                ' Example: sales of 350 in slot 1 and 200 in slot 2 do not make QtVendaDia 550
                ' here. The day total is sent as the entry holds it.
                Cmd.Parameters.Item("@Qt_VendaDia").Value = .QtVendaDia
            Else
                Cmd.Parameters.Item("@Qt_VendaDia").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVolumeDisp) Then
                ' The available volume is also passed straight through. It is not worked out here
                ' from the opening stock and the receipts.
                Cmd.Parameters.Item("@Qt_VolumeDisp").Value = .QtVolumeDisp
            Else
                Cmd.Parameters.Item("@Qt_VolumeDisp").Value = DBNull.Value
            End If

            ' The six received volumes line up with the six invoices by their suffix.
            ' Qt_TotVolumeRec above is passed separately and is not recalculated from these
            ' values.
            If Not IsDBNull(.QtVolumeRec1) Then
                ' Example: QtVolumeRec1 = 5000 with NoNF1 = DBNull.Value gives 5000 in
                ' @Qt_VolumeRec1 and NULL in @No_NF1. A received volume does not need an invoice
                ' number to be stored.
                Cmd.Parameters.Item("@Qt_VolumeRec1").Value = .QtVolumeRec1
            Else
                Cmd.Parameters.Item("@Qt_VolumeRec1").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVolumeRec2) Then
                Cmd.Parameters.Item("@Qt_VolumeRec2").Value = .QtVolumeRec2
            Else
                Cmd.Parameters.Item("@Qt_VolumeRec2").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVolumeRec3) Then
                Cmd.Parameters.Item("@Qt_VolumeRec3").Value = .QtVolumeRec3
            Else
                Cmd.Parameters.Item("@Qt_VolumeRec3").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVolumeRec4) Then
                Cmd.Parameters.Item("@Qt_VolumeRec4").Value = .QtVolumeRec4
            Else
                Cmd.Parameters.Item("@Qt_VolumeRec4").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVolumeRec5) Then
                Cmd.Parameters.Item("@Qt_VolumeRec5").Value = .QtVolumeRec5
            Else
                Cmd.Parameters.Item("@Qt_VolumeRec5").Value = DBNull.Value
            End If

            If Not IsDBNull(.QtVolumeRec6) Then
                Cmd.Parameters.Item("@Qt_VolumeRec6").Value = .QtVolumeRec6
            Else
                Cmd.Parameters.Item("@Qt_VolumeRec6").Value = DBNull.Value
            End If

            ' The monthly running sales value and the day's sales value are taken from the entry
            ' as they are. Nothing here checks them against each other or against earlier entries.
            If Not IsDBNull(.VlVendasAcuMes) Then
                ' Example: a monthly running value of 12000 and a day value of 800 are sent as
                ' 12000 and 800. The monthly figure is not rebuilt by adding the day's value to an
                ' earlier total.
                Cmd.Parameters.Item("@Vl_VendasAcuMes").Value = .VlVendasAcuMes
            Else
                Cmd.Parameters.Item("@Vl_VendasAcuMes").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlVendasDia) Then
                ' The day's sales value is separate from the quantity QtVendaDia above. The two
                ' are sent side by side, and neither is converted into the other.
                Cmd.Parameters.Item("@Vl_VendasDia").Value = .VlVendasDia
            Else
                Cmd.Parameters.Item("@Vl_VendasDia").Value = DBNull.Value
            End If

        End With

        ' The command runs only after every parameter has been assigned. A failure during the
        ' assignments above leaves the database untouched.
        Try
            ' ExecuteNonQuery needs the connection from BDados to be open already. This method
            ' neither opens nor closes that connection, and Cmd is not disposed here, so the
            ' connection's lifetime stays with BDados and its caller. The affected-row count that
            ' ExecuteNonQuery returns is not read. The Catch clauses are tried from top to bottom,
            ' so the SqlException clause must stay before the general Exception clause; otherwise
            ' server errors would be rethrown without the parameter values attached.
            Cmd.ExecuteNonQuery()
        Catch Ex As SqlException
            ' The new message combines the server error with the parameter values that were sent,
            ' built from Cmd, so the failing entry can be seen in the report. The original
            ' SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Ex), Ex)
        Catch Ex As Exception
            ' Errors other than SqlException are not wrapped and reach the caller with their own
            ' type.
            Throw Ex
        End Try

    End Sub

#End Region

End Class
