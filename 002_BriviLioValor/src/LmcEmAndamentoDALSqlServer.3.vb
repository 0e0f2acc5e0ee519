' Writes the property values of one LmcEmAndamentoBO to the database by running the command that
' _consultarComandoAtualizar returns, inside the interface method _alterar of this part of the
' partial class. Control runs in a straight line. The command is obtained on the connection held
' by the caller's BancoDeDados, each named parameter is filled from one property, and the command
' runs once. That connection is the only state shared with the caller, and nothing here changes it
' beyond running that one command on it. The method is a Sub with no result, so success shows only
' as the absence of an exception.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class LmcEmAndamentoDALSqlServer
    Implements ILmcEmAndamentoDAL

    ''' <summary>
    ''' Writes every column of one in-progress daily record in a single UPDATE built by
    ''' _consultarComandoAtualizar, using the connection held by BDados. Each property is mapped by
    ''' one of three rules: codes of zero and default dates become NULL, unset text becomes an empty
    ''' string, and every other field becomes NULL only when it already holds DBNull.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LmcEmAndamentoBO As LmcEmAndamentoBO) Implements ILmcEmAndamentoDAL._alterar
        ' Cmd is typed as the provider-neutral DbCommand, so the code below uses only the name
        ' indexer of DbParameterCollection. The SqlException handler at the end matches only when
        ' the command underneath belongs to SqlClient. If _consultarComandoAtualizar returned
        ' another provider's command, that provider's errors would leave through the general Catch
        ' instead.
        Dim Cmd As DbCommand
        ' Every parameter name assigned below must match, letter for letter, a name declared on
        ' this command. Looking up a name the command does not have throws before any SQL runs.
        Cmd = _consultarComandoAtualizar(BDados.Conexao)
        ' Inside this With block every leading dot reads a property of LmcEmAndamentoBO, and no
        ' property is assigned, so the caller's object comes back with the same values. Neither
        ' ByRef argument is reassigned anywhere in the method, so passing them ByRef has no
        ' visible effect on the caller's variables. Setting a parameter's Value does not check it
        ' against the parameter's declared type. Conversion happens when the command executes, so
        ' a value of the wrong type or size fails inside the Try at the end, not at its assignment
        ' here.
        With LmcEmAndamentoBO
            ' Cd_Kardex, Cd_PessoaUsuaria and Cd_Produto share one rule: a code of 0 means "not
            ' chosen" and is stored as NULL. These three columns therefore never receive a 0 from
            ' this method.
            If .CdKardex <> 0 Then
                ' Worked example: CdKardex = 37 sends 37, and CdKardex = 0 sends NULL. The test is
                ' <> 0, not > 0, so a negative code such as -5 is not treated as "not chosen" and
                ' is sent unchanged as -5.
                Cmd.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                ' SqlClient treats a parameter whose Value is Nothing as not supplied, so
                ' Convert.DBNull, the same object as DBNull.Value, is what makes the server
                ' receive NULL. This holds here and in every other NULL branch below.
                Cmd.Parameters("@Cd_Kardex").Value = Convert.DBNull
            End If
            ' Because 0 and "no user" both end up as NULL, a real code of 0 can never be saved in
            ' Cd_PessoaUsuaria through this method. Any code that reads the column back must
            ' expect NULL for such records.
            If .CdPessoaUsuaria <> 0 Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                ' Code that later loads this column into a numeric variable has to check for the
                ' NULL written here first, since converting DBNull to a number throws.
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' Cd_Produto is mapped without looking at NmProduto further down. A record can
            ' therefore be saved with a NULL product code next to a non-empty product name, or the
            ' reverse, and nothing here checks that the two agree.
            If .CdProduto <> 0 Then
                Cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                Cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            ' Unlike the three codes above, this code only becomes NULL when the property already
            ' holds DBNull. A value of 0 is sent as 0.
            If Not IsDBNull(.CdSisTubulacao) Then
                ' IsDBNull is True only when the value is a DBNull object. If CdSisTubulacao is
                ' declared as a numeric type, its boxed value is never DBNull and this branch
                ' always runs, so NULL can come only from a property able to hold DBNull. Example:
                ' 0 sends 0, 12 sends 12, and DBNull.Value sends NULL. The same reasoning applies
                ' to every IsDBNull test below.
                Cmd.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                ' The NULL here comes only from an explicit DBNull in the object. This contrasts
                ' with Cd_Kardex, where a 0 is turned into NULL.
                Cmd.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If
            ' Text fields go in as an empty string when unset, never as NULL. Anything that reads
            ' these columns back should test for an empty string to find an unset value.
            If .DsJustificativa IsNot Nothing Then
                ' IsNot Nothing tests only for a null reference. An empty string passes the test
                ' and is sent as itself, which gives the same column value as the Else branch. A
                ' string of spaces is sent untrimmed, so "   " and "" are stored as different
                ' values.
                Cmd.Parameters("@Ds_Justificativa").Value = .DsJustificativa
            Else
                Cmd.Parameters("@Ds_Justificativa").Value = String.Empty
            End If
            ' The parameter is used under the name the command declares, spelling included.
            ' Correcting only one side would break the lookup.
            If .DsJustifivativaQueJaExistia IsNot Nothing Then
                ' A value is always supplied for this parameter, so leaving the property as
                ' Nothing sends an empty string rather than keeping whatever the column held
                ' before. DsJustificativa and this field never copy into or clear each other. A
                ' caller that wants both columns unchanged must load and resend both.
                Cmd.Parameters("@Ds_JustifivativaQueJaExistia").Value = .DsJustifivativaQueJaExistia
            Else
                Cmd.Parameters("@Ds_JustifivativaQueJaExistia").Value = String.Empty
            End If
            ' Each of the five note slots is tested on its own, so gaps are kept. With only
            ' DsObservacao3 set, slots 1, 2, 4 and 5 are sent as empty strings and slot 3 keeps
            ' its text in place. Nothing moves notes down into lower slots.
            If .DsObservacao1 IsNot Nothing Then
                Cmd.Parameters("@Ds_Observacao1").Value = .DsObservacao1
            Else
                Cmd.Parameters("@Ds_Observacao1").Value = String.Empty
            End If
            If .DsObservacao2 IsNot Nothing Then
                Cmd.Parameters("@Ds_Observacao2").Value = .DsObservacao2
            Else
                Cmd.Parameters("@Ds_Observacao2").Value = String.Empty
            End If
            If .DsObservacao3 IsNot Nothing Then
                Cmd.Parameters("@Ds_Observacao3").Value = .DsObservacao3
            Else
                Cmd.Parameters("@Ds_Observacao3").Value = String.Empty
            End If
            If .DsObservacao4 IsNot Nothing Then
                Cmd.Parameters("@Ds_Observacao4").Value = .DsObservacao4
            Else
                Cmd.Parameters("@Ds_Observacao4").Value = String.Empty
            End If
            If .DsObservacao5 IsNot Nothing Then
                Cmd.Parameters("@Ds_Observacao5").Value = .DsObservacao5
            Else
                Cmd.Parameters("@Ds_Observacao5").Value = String.Empty
            End If
            ' Ds_Precos and Ds_Tanques are text columns and follow the same empty-string rule as
            ' the notes above.
            If .DsPrecos IsNot Nothing Then
                ' The text in DsPrecos is sent verbatim. Nothing here parses, formats or validates
                ' its contents, so whatever layout the caller used to build the string is what
                ' gets stored.
                Cmd.Parameters("@Ds_Precos").Value = .DsPrecos
            Else
                Cmd.Parameters("@Ds_Precos").Value = String.Empty
            End If
            If .DsTanques IsNot Nothing Then
                ' DsTanques is filled independently of the per-tank fields further down. Nothing
                ' here rebuilds it from Nm_EstAbeTanq, No_Tanque or the stock quantities, so it
                ' can hold text that no longer matches them.
                Cmd.Parameters("@Ds_Tanques").Value = .DsTanques
            Else
                Cmd.Parameters("@Ds_Tanques").Value = String.Empty
            End If
            ' A date equal to its default value (Nothing) is stored as NULL. For example, a record
            ' whose DtLmc was never assigned saves NULL, not the default date.
            If .DtLmc <> Nothing Then
                ' The comparison with Nothing checks only against Date.MinValue. Any other value,
                ' including one with a time of day, is sent as it is. Nothing here strips the
                ' time, so two records on the same calendar day can still hold different Dt_Lmc
                ' values.
                Cmd.Parameters("@Dt_Lmc").Value = .DtLmc
            Else
                Cmd.Parameters("@Dt_Lmc").Value = Convert.DBNull
            End If
            ' The six invoice dates follow the same default-to-NULL rule. Each slot k pairs with
            ' No_NFk further down, but the two are mapped independently.
            If .DtNF1 <> Nothing Then
                ' Gaps are kept across the six invoice slots. Slots 1 and 3 can carry dates while
                ' slot 2 is still at its default, which sends a NULL Dt_NF2 between two real
                ' dates. Nothing here compacts the slots or checks that the dates are in order.
                Cmd.Parameters("@Dt_NF1").Value = .DtNF1
            Else
                Cmd.Parameters("@Dt_NF1").Value = Convert.DBNull
            End If
            If .DtNF2 <> Nothing Then
                Cmd.Parameters("@Dt_NF2").Value = .DtNF2
            Else
                Cmd.Parameters("@Dt_NF2").Value = Convert.DBNull
            End If
            If .DtNF3 <> Nothing Then
                Cmd.Parameters("@Dt_NF3").Value = .DtNF3
            Else
                Cmd.Parameters("@Dt_NF3").Value = Convert.DBNull
            End If
            If .DtNF4 <> Nothing Then
                Cmd.Parameters("@Dt_NF4").Value = .DtNF4
            Else
                Cmd.Parameters("@Dt_NF4").Value = Convert.DBNull
            End If
            If .DtNF5 <> Nothing Then
                Cmd.Parameters("@Dt_NF5").Value = .DtNF5
            Else
                Cmd.Parameters("@Dt_NF5").Value = Convert.DBNull
            End If
            If .DtNF6 <> Nothing Then
                Cmd.Parameters("@Dt_NF6").Value = .DtNF6
            Else
                Cmd.Parameters("@Dt_NF6").Value = Convert.DBNull
            End If
            ' The Ic_ flags become NULL only when the property holds DBNull. A value of False is
            ' written as False, so False and NULL stay distinct in the table.
            If Not IsDBNull(.IcAjustarDiferencaLMC) Then
                ' Each flag is written independently of the others. Nothing here enforces any
                ' combination, so IcNaoConcluir and IcSincronizado, for instance, can both be True
                ' in the same saved record.
                Cmd.Parameters("@Ic_AjustarDiferencaLMC").Value = .IcAjustarDiferencaLMC
            Else
                Cmd.Parameters("@Ic_AjustarDiferencaLMC").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcDiferencaMenorQuePermitido) Then
                ' This flag is written exactly as the caller set it. It is not compared here with
                ' Qt_DiferencaConstatada or Qt_DifrencaPermitida, so the flag and those two
                ' quantities can disagree in the saved row if the caller did not keep them in
                ' step.
                Cmd.Parameters("@Ic_DiferencaMenorQuePermitido").Value = .IcDiferencaMenorQuePermitido
            Else
                Cmd.Parameters("@Ic_DiferencaMenorQuePermitido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcIgnorarEstoqueAcimaCapacidadeTanque) Then
                Cmd.Parameters("@Ic_IgnorarEstoqueAcimaCapacidadeTanque").Value = .IcIgnorarEstoqueAcimaCapacidadeTanque
            Else
                Cmd.Parameters("@Ic_IgnorarEstoqueAcimaCapacidadeTanque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcNaoConcluir) Then
                Cmd.Parameters("@Ic_NaoConcluir").Value = .IcNaoConcluir
            Else
                Cmd.Parameters("@Ic_NaoConcluir").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPerguntarDiferencaAcimaPermitido) Then
                Cmd.Parameters("@Ic_PerguntarDiferencaAcimaPermitido").Value = .IcPerguntarDiferencaAcimaPermitido
            Else
                Cmd.Parameters("@Ic_PerguntarDiferencaAcimaPermitido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                ' IcSincronizado is neither set nor reset on saving. The column receives whatever
                ' the object holds, so running this method does not by itself change that flag.
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' The six opening-stock names per tank are text and become an empty string when unset.
            ' The matching numeric quantities are Qt_EstAbeTanq1 to 6, further down, and those use
            ' the DBNull rule instead.
            If .NmEstAbeTanq1 IsNot Nothing Then
                ' Only slots 1 to 6 are filled. Adding a seventh needs a matching parameter both
                ' here and in the command from _consultarComandoAtualizar. Adding it only here
                ' makes the name lookup throw. Adding it only to the command leaves that parameter
                ' with whatever value the command gave it.
                Cmd.Parameters("@Nm_EstAbeTanq1").Value = .NmEstAbeTanq1
            Else
                Cmd.Parameters("@Nm_EstAbeTanq1").Value = String.Empty
            End If
            If .NmEstAbeTanq2 IsNot Nothing Then
                Cmd.Parameters("@Nm_EstAbeTanq2").Value = .NmEstAbeTanq2
            Else
                Cmd.Parameters("@Nm_EstAbeTanq2").Value = String.Empty
            End If
            If .NmEstAbeTanq3 IsNot Nothing Then
                Cmd.Parameters("@Nm_EstAbeTanq3").Value = .NmEstAbeTanq3
            Else
                Cmd.Parameters("@Nm_EstAbeTanq3").Value = String.Empty
            End If
            If .NmEstAbeTanq4 IsNot Nothing Then
                Cmd.Parameters("@Nm_EstAbeTanq4").Value = .NmEstAbeTanq4
            Else
                Cmd.Parameters("@Nm_EstAbeTanq4").Value = String.Empty
            End If
            If .NmEstAbeTanq5 IsNot Nothing Then
                Cmd.Parameters("@Nm_EstAbeTanq5").Value = .NmEstAbeTanq5
            Else
                Cmd.Parameters("@Nm_EstAbeTanq5").Value = String.Empty
            End If
            If .NmEstAbeTanq6 IsNot Nothing Then
                Cmd.Parameters("@Nm_EstAbeTanq6").Value = .NmEstAbeTanq6
            Else
                Cmd.Parameters("@Nm_EstAbeTanq6").Value = String.Empty
            End If
            ' The closing-stock names per tank mirror the opening ones: six slots, text, with an
            ' empty string when unset.
            If .NmEstFecTanq1 IsNot Nothing Then
                ' Opening and closing names for the same slot are not compared. A slot can be
                ' saved with one name in Nm_EstAbeTanqk and a different one in Nm_EstFecTanqk, and
                ' an empty opening name can sit beside a filled closing one.
                Cmd.Parameters("@Nm_EstFecTanq1").Value = .NmEstFecTanq1
            Else
                Cmd.Parameters("@Nm_EstFecTanq1").Value = String.Empty
            End If
            If .NmEstFecTanq2 IsNot Nothing Then
                Cmd.Parameters("@Nm_EstFecTanq2").Value = .NmEstFecTanq2
            Else
                Cmd.Parameters("@Nm_EstFecTanq2").Value = String.Empty
            End If
            If .NmEstFecTanq3 IsNot Nothing Then
                Cmd.Parameters("@Nm_EstFecTanq3").Value = .NmEstFecTanq3
            Else
                Cmd.Parameters("@Nm_EstFecTanq3").Value = String.Empty
            End If
            If .NmEstFecTanq4 IsNot Nothing Then
                Cmd.Parameters("@Nm_EstFecTanq4").Value = .NmEstFecTanq4
            Else
                Cmd.Parameters("@Nm_EstFecTanq4").Value = String.Empty
            End If
            If .NmEstFecTanq5 IsNot Nothing Then
                Cmd.Parameters("@Nm_EstFecTanq5").Value = .NmEstFecTanq5
            Else
                Cmd.Parameters("@Nm_EstFecTanq5").Value = String.Empty
            End If
            If .NmEstFecTanq6 IsNot Nothing Then
                Cmd.Parameters("@Nm_EstFecTanq6").Value = .NmEstFecTanq6
            Else
                Cmd.Parameters("@Nm_EstFecTanq6").Value = String.Empty
            End If
            ' A product name of Nothing is sent as an empty string, like the other text fields. A
            ' saved empty Nm_Produto can therefore mean either an unset name or an explicitly
            ' empty one. It is also written regardless of whether Cd_Produto went in as NULL.
            If .NmProduto IsNot Nothing Then
                Cmd.Parameters("@Nm_Produto").Value = .NmProduto
            Else
                Cmd.Parameters("@Nm_Produto").Value = String.Empty
            End If
            ' This field follows the DBNull rule, so a value of 0 is stored as 0.
            If Not IsDBNull(.NoBDFezAtualizacao) Then
                ' No_BDFezAtualizacao is copied from the object as it stands. This method does not
                ' fill it from the connection or from BDados, so the caller decides what it
                ' records.
                Cmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                Cmd.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If
            ' Nozzles 1 to 20 are assigned in text order of their names (1, 10 to 19, 2, 20, 3 to
            ' 9). Order does not matter because parameters are looked up by name, but each index
            ' from 1 to 20 must appear exactly once.
            If Not IsDBNull(.NoBico1) Then
                ' All twenty nozzle parameters are sent on every call, even when the record uses
                ' only a few slots. For example, a record using slots 1 to 4 still sends slots 5
                ' to 20 with whatever the object holds, 0 included if the properties are numeric.
                ' A 21st slot would need its parameter both here and in the command, or the lookup
                ' fails.
                Cmd.Parameters("@No_Bico1").Value = .NoBico1
            Else
                Cmd.Parameters("@No_Bico1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico10) Then
                Cmd.Parameters("@No_Bico10").Value = .NoBico10
            Else
                Cmd.Parameters("@No_Bico10").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico11) Then
                Cmd.Parameters("@No_Bico11").Value = .NoBico11
            Else
                Cmd.Parameters("@No_Bico11").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico12) Then
                Cmd.Parameters("@No_Bico12").Value = .NoBico12
            Else
                Cmd.Parameters("@No_Bico12").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico13) Then
                Cmd.Parameters("@No_Bico13").Value = .NoBico13
            Else
                Cmd.Parameters("@No_Bico13").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico14) Then
                Cmd.Parameters("@No_Bico14").Value = .NoBico14
            Else
                Cmd.Parameters("@No_Bico14").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico15) Then
                Cmd.Parameters("@No_Bico15").Value = .NoBico15
            Else
                Cmd.Parameters("@No_Bico15").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico16) Then
                Cmd.Parameters("@No_Bico16").Value = .NoBico16
            Else
                Cmd.Parameters("@No_Bico16").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico17) Then
                Cmd.Parameters("@No_Bico17").Value = .NoBico17
            Else
                Cmd.Parameters("@No_Bico17").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico18) Then
                Cmd.Parameters("@No_Bico18").Value = .NoBico18
            Else
                Cmd.Parameters("@No_Bico18").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico19) Then
                Cmd.Parameters("@No_Bico19").Value = .NoBico19
            Else
                Cmd.Parameters("@No_Bico19").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico2) Then
                Cmd.Parameters("@No_Bico2").Value = .NoBico2
            Else
                Cmd.Parameters("@No_Bico2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico20) Then
                Cmd.Parameters("@No_Bico20").Value = .NoBico20
            Else
                Cmd.Parameters("@No_Bico20").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico3) Then
                Cmd.Parameters("@No_Bico3").Value = .NoBico3
            Else
                Cmd.Parameters("@No_Bico3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico4) Then
                Cmd.Parameters("@No_Bico4").Value = .NoBico4
            Else
                Cmd.Parameters("@No_Bico4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico5) Then
                Cmd.Parameters("@No_Bico5").Value = .NoBico5
            Else
                Cmd.Parameters("@No_Bico5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico6) Then
                Cmd.Parameters("@No_Bico6").Value = .NoBico6
            Else
                Cmd.Parameters("@No_Bico6").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico7) Then
                Cmd.Parameters("@No_Bico7").Value = .NoBico7
            Else
                Cmd.Parameters("@No_Bico7").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico8) Then
                Cmd.Parameters("@No_Bico8").Value = .NoBico8
            Else
                Cmd.Parameters("@No_Bico8").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico9) Then
                Cmd.Parameters("@No_Bico9").Value = .NoBico9
            Else
                Cmd.Parameters("@No_Bico9").Value = Convert.DBNull
            End If
            ' The opening meter readings for slots 1 to 20 use the same text ordering as the
            ' nozzle block. A reading of 0 is stored as 0, not NULL.
            If Not IsDBNull(.NoEncAbe1) Then
                ' Opening and closing readings of the same slot are sent side by side without
                ' being compared. A closing reading below the opening one, such as 1500 at opening
                ' and 1450 at closing, is stored unchanged.
                Cmd.Parameters("@No_EncAbe1").Value = .NoEncAbe1
            Else
                Cmd.Parameters("@No_EncAbe1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe10) Then
                Cmd.Parameters("@No_EncAbe10").Value = .NoEncAbe10
            Else
                Cmd.Parameters("@No_EncAbe10").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe11) Then
                Cmd.Parameters("@No_EncAbe11").Value = .NoEncAbe11
            Else
                Cmd.Parameters("@No_EncAbe11").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe12) Then
                Cmd.Parameters("@No_EncAbe12").Value = .NoEncAbe12
            Else
                Cmd.Parameters("@No_EncAbe12").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe13) Then
                Cmd.Parameters("@No_EncAbe13").Value = .NoEncAbe13
            Else
                Cmd.Parameters("@No_EncAbe13").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe14) Then
                Cmd.Parameters("@No_EncAbe14").Value = .NoEncAbe14
            Else
                Cmd.Parameters("@No_EncAbe14").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe15) Then
                Cmd.Parameters("@No_EncAbe15").Value = .NoEncAbe15
            Else
                Cmd.Parameters("@No_EncAbe15").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe16) Then
                Cmd.Parameters("@No_EncAbe16").Value = .NoEncAbe16
            Else
                Cmd.Parameters("@No_EncAbe16").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe17) Then
                Cmd.Parameters("@No_EncAbe17").Value = .NoEncAbe17
            Else
                Cmd.Parameters("@No_EncAbe17").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe18) Then
                Cmd.Parameters("@No_EncAbe18").Value = .NoEncAbe18
            Else
                Cmd.Parameters("@No_EncAbe18").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe19) Then
                Cmd.Parameters("@No_EncAbe19").Value = .NoEncAbe19
            Else
                Cmd.Parameters("@No_EncAbe19").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe2) Then
                Cmd.Parameters("@No_EncAbe2").Value = .NoEncAbe2
            Else
                Cmd.Parameters("@No_EncAbe2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe20) Then
                Cmd.Parameters("@No_EncAbe20").Value = .NoEncAbe20
            Else
                Cmd.Parameters("@No_EncAbe20").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe3) Then
                Cmd.Parameters("@No_EncAbe3").Value = .NoEncAbe3
            Else
                Cmd.Parameters("@No_EncAbe3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe4) Then
                Cmd.Parameters("@No_EncAbe4").Value = .NoEncAbe4
            Else
                Cmd.Parameters("@No_EncAbe4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe5) Then
                Cmd.Parameters("@No_EncAbe5").Value = .NoEncAbe5
            Else
                Cmd.Parameters("@No_EncAbe5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe6) Then
                Cmd.Parameters("@No_EncAbe6").Value = .NoEncAbe6
            Else
                Cmd.Parameters("@No_EncAbe6").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe7) Then
                Cmd.Parameters("@No_EncAbe7").Value = .NoEncAbe7
            Else
                Cmd.Parameters("@No_EncAbe7").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe8) Then
                Cmd.Parameters("@No_EncAbe8").Value = .NoEncAbe8
            Else
                Cmd.Parameters("@No_EncAbe8").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe9) Then
                Cmd.Parameters("@No_EncAbe9").Value = .NoEncAbe9
            Else
                Cmd.Parameters("@No_EncAbe9").Value = Convert.DBNull
            End If
            ' The closing meter readings for slots 1 to 20 follow the same ordering and DBNull
            ' rule as the opening readings.
            If Not IsDBNull(.NoEncFec1) Then
                ' Together with the opening block this fills forty reading parameters. If the
                ' properties are numeric, a slot whose readings were never set is saved as two
                ' zeros, not as two NULLs, because only a DBNull object produces NULL.
                Cmd.Parameters("@No_EncFec1").Value = .NoEncFec1
            Else
                Cmd.Parameters("@No_EncFec1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec10) Then
                Cmd.Parameters("@No_EncFec10").Value = .NoEncFec10
            Else
                Cmd.Parameters("@No_EncFec10").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec11) Then
                Cmd.Parameters("@No_EncFec11").Value = .NoEncFec11
            Else
                Cmd.Parameters("@No_EncFec11").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec12) Then
                Cmd.Parameters("@No_EncFec12").Value = .NoEncFec12
            Else
                Cmd.Parameters("@No_EncFec12").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec13) Then
                Cmd.Parameters("@No_EncFec13").Value = .NoEncFec13
            Else
                Cmd.Parameters("@No_EncFec13").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec14) Then
                Cmd.Parameters("@No_EncFec14").Value = .NoEncFec14
            Else
                Cmd.Parameters("@No_EncFec14").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec15) Then
                Cmd.Parameters("@No_EncFec15").Value = .NoEncFec15
            Else
                Cmd.Parameters("@No_EncFec15").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec16) Then
                Cmd.Parameters("@No_EncFec16").Value = .NoEncFec16
            Else
                Cmd.Parameters("@No_EncFec16").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec17) Then
                Cmd.Parameters("@No_EncFec17").Value = .NoEncFec17
            Else
                Cmd.Parameters("@No_EncFec17").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec18) Then
                Cmd.Parameters("@No_EncFec18").Value = .NoEncFec18
            Else
                Cmd.Parameters("@No_EncFec18").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec19) Then
                Cmd.Parameters("@No_EncFec19").Value = .NoEncFec19
            Else
                Cmd.Parameters("@No_EncFec19").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec2) Then
                Cmd.Parameters("@No_EncFec2").Value = .NoEncFec2
            Else
                Cmd.Parameters("@No_EncFec2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec20) Then
                Cmd.Parameters("@No_EncFec20").Value = .NoEncFec20
            Else
                Cmd.Parameters("@No_EncFec20").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec3) Then
                Cmd.Parameters("@No_EncFec3").Value = .NoEncFec3
            Else
                Cmd.Parameters("@No_EncFec3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec4) Then
                Cmd.Parameters("@No_EncFec4").Value = .NoEncFec4
            Else
                Cmd.Parameters("@No_EncFec4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec5) Then
                Cmd.Parameters("@No_EncFec5").Value = .NoEncFec5
            Else
                Cmd.Parameters("@No_EncFec5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec6) Then
                Cmd.Parameters("@No_EncFec6").Value = .NoEncFec6
            Else
                Cmd.Parameters("@No_EncFec6").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec7) Then
                Cmd.Parameters("@No_EncFec7").Value = .NoEncFec7
            Else
                Cmd.Parameters("@No_EncFec7").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec8) Then
                Cmd.Parameters("@No_EncFec8").Value = .NoEncFec8
            Else
                Cmd.Parameters("@No_EncFec8").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec9) Then
                Cmd.Parameters("@No_EncFec9").Value = .NoEncFec9
            Else
                Cmd.Parameters("@No_EncFec9").Value = Convert.DBNull
            End If
            ' Invoice numbers use the DBNull rule, while invoice dates use the default-to-NULL
            ' rule. As a result, an unused invoice slot can be saved with a NULL date next to a
            ' number of 0.
            If Not IsDBNull(.NoNF1) Then
                Cmd.Parameters("@No_NF1").Value = .NoNF1
            Else
                Cmd.Parameters("@No_NF1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNF2) Then
                ' Slots 2 to 6 repeat the test used for slot 1. Where the number properties are
                ' numeric, an unused slot and a real invoice number of 0 look the same once
                ' stored.
                Cmd.Parameters("@No_NF2").Value = .NoNF2
            Else
                Cmd.Parameters("@No_NF2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNF3) Then
                Cmd.Parameters("@No_NF3").Value = .NoNF3
            Else
                Cmd.Parameters("@No_NF3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNF4) Then
                Cmd.Parameters("@No_NF4").Value = .NoNF4
            Else
                Cmd.Parameters("@No_NF4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNF5) Then
                Cmd.Parameters("@No_NF5").Value = .NoNF5
            Else
                Cmd.Parameters("@No_NF5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNF6) Then
                Cmd.Parameters("@No_NF6").Value = .NoNF6
            Else
                Cmd.Parameters("@No_NF6").Value = Convert.DBNull
            End If
            ' The page number follows the DBNull rule, so 0 is written as 0.
            If Not IsDBNull(.NoPagina) Then
                Cmd.Parameters("@No_Pagina").Value = .NoPagina
            Else
                Cmd.Parameters("@No_Pagina").Value = Convert.DBNull
            End If
            ' No_TanqDes1 to 6 are mapped as values that become NULL only from DBNull. This
            ' differs from No_Tanque1 to 20 below.
            If Not IsDBNull(.NoTanqDes1) Then
                ' Nothing here checks that a value in No_TanqDes1 to 6 appears among the
                ' No_Tanque1 to 20 texts written further down. The two blocks also use different
                ' kinds of test, so their unset forms differ in the table.
                Cmd.Parameters("@No_TanqDes1").Value = .NoTanqDes1
            Else
                Cmd.Parameters("@No_TanqDes1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTanqDes2) Then
                Cmd.Parameters("@No_TanqDes2").Value = .NoTanqDes2
            Else
                Cmd.Parameters("@No_TanqDes2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTanqDes3) Then
                Cmd.Parameters("@No_TanqDes3").Value = .NoTanqDes3
            Else
                Cmd.Parameters("@No_TanqDes3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTanqDes4) Then
                Cmd.Parameters("@No_TanqDes4").Value = .NoTanqDes4
            Else
                Cmd.Parameters("@No_TanqDes4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTanqDes5) Then
                Cmd.Parameters("@No_TanqDes5").Value = .NoTanqDes5
            Else
                Cmd.Parameters("@No_TanqDes5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTanqDes6) Then
                Cmd.Parameters("@No_TanqDes6").Value = .NoTanqDes6
            Else
                Cmd.Parameters("@No_TanqDes6").Value = Convert.DBNull
            End If
            ' No_Tanque1 to 20 are text despite the No_ prefix, so an unset tank is stored as an
            ' empty string rather than NULL. They follow the same 1, 10 to 19, 2, 20, 3 to 9
            ' ordering as the other twenty-slot blocks.
            If .NoTanque1 IsNot Nothing Then
                ' Nothing ties slot k of this block to slot k of the nozzle, reading or sale
                ' blocks. Each parameter receives only its own property, so renumbering tanks in
                ' the object does not move any other slot's data.
                Cmd.Parameters("@No_Tanque1").Value = .NoTanque1
            Else
                Cmd.Parameters("@No_Tanque1").Value = String.Empty
            End If
            If .NoTanque10 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque10").Value = .NoTanque10
            Else
                Cmd.Parameters("@No_Tanque10").Value = String.Empty
            End If
            If .NoTanque11 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque11").Value = .NoTanque11
            Else
                Cmd.Parameters("@No_Tanque11").Value = String.Empty
            End If
            If .NoTanque12 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque12").Value = .NoTanque12
            Else
                Cmd.Parameters("@No_Tanque12").Value = String.Empty
            End If
            If .NoTanque13 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque13").Value = .NoTanque13
            Else
                Cmd.Parameters("@No_Tanque13").Value = String.Empty
            End If
            If .NoTanque14 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque14").Value = .NoTanque14
            Else
                Cmd.Parameters("@No_Tanque14").Value = String.Empty
            End If
            If .NoTanque15 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque15").Value = .NoTanque15
            Else
                Cmd.Parameters("@No_Tanque15").Value = String.Empty
            End If
            If .NoTanque16 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque16").Value = .NoTanque16
            Else
                Cmd.Parameters("@No_Tanque16").Value = String.Empty
            End If
            If .NoTanque17 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque17").Value = .NoTanque17
            Else
                Cmd.Parameters("@No_Tanque17").Value = String.Empty
            End If
            If .NoTanque18 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque18").Value = .NoTanque18
            Else
                Cmd.Parameters("@No_Tanque18").Value = String.Empty
            End If
            If .NoTanque19 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque19").Value = .NoTanque19
            Else
                Cmd.Parameters("@No_Tanque19").Value = String.Empty
            End If
            If .NoTanque2 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque2").Value = .NoTanque2
            Else
                Cmd.Parameters("@No_Tanque2").Value = String.Empty
            End If
            If .NoTanque20 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque20").Value = .NoTanque20
            Else
                Cmd.Parameters("@No_Tanque20").Value = String.Empty
            End If
            If .NoTanque3 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque3").Value = .NoTanque3
            Else
                Cmd.Parameters("@No_Tanque3").Value = String.Empty
            End If
            If .NoTanque4 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque4").Value = .NoTanque4
            Else
                Cmd.Parameters("@No_Tanque4").Value = String.Empty
            End If
            If .NoTanque5 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque5").Value = .NoTanque5
            Else
                Cmd.Parameters("@No_Tanque5").Value = String.Empty
            End If
            If .NoTanque6 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque6").Value = .NoTanque6
            Else
                Cmd.Parameters("@No_Tanque6").Value = String.Empty
            End If
            If .NoTanque7 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque7").Value = .NoTanque7
            Else
                Cmd.Parameters("@No_Tanque7").Value = String.Empty
            End If
            If .NoTanque8 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque8").Value = .NoTanque8
            Else
                Cmd.Parameters("@No_Tanque8").Value = String.Empty
            End If
            If .NoTanque9 IsNot Nothing Then
                Cmd.Parameters("@No_Tanque9").Value = .NoTanque9
            Else
                Cmd.Parameters("@No_Tanque9").Value = String.Empty
            End If
            ' The twenty calibration quantities use the DBNull rule and the same slot ordering as
            ' the nozzles.
            If Not IsDBNull(.QtAfericoes1) Then
                ' Calibration quantities are sent as held. Nothing here subtracts them from
                ' Qt_Venda1 to 20 or from the meter readings, so any netting between them must
                ' already be in the values the caller set.
                Cmd.Parameters("@Qt_Afericoes1").Value = .QtAfericoes1
            Else
                Cmd.Parameters("@Qt_Afericoes1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes10) Then
                Cmd.Parameters("@Qt_Afericoes10").Value = .QtAfericoes10
            Else
                Cmd.Parameters("@Qt_Afericoes10").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes11) Then
                Cmd.Parameters("@Qt_Afericoes11").Value = .QtAfericoes11
            Else
                Cmd.Parameters("@Qt_Afericoes11").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes12) Then
                Cmd.Parameters("@Qt_Afericoes12").Value = .QtAfericoes12
            Else
                Cmd.Parameters("@Qt_Afericoes12").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes13) Then
                Cmd.Parameters("@Qt_Afericoes13").Value = .QtAfericoes13
            Else
                Cmd.Parameters("@Qt_Afericoes13").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes14) Then
                Cmd.Parameters("@Qt_Afericoes14").Value = .QtAfericoes14
            Else
                Cmd.Parameters("@Qt_Afericoes14").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes15) Then
                Cmd.Parameters("@Qt_Afericoes15").Value = .QtAfericoes15
            Else
                Cmd.Parameters("@Qt_Afericoes15").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes16) Then
                Cmd.Parameters("@Qt_Afericoes16").Value = .QtAfericoes16
            Else
                Cmd.Parameters("@Qt_Afericoes16").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes17) Then
                Cmd.Parameters("@Qt_Afericoes17").Value = .QtAfericoes17
            Else
                Cmd.Parameters("@Qt_Afericoes17").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes18) Then
                Cmd.Parameters("@Qt_Afericoes18").Value = .QtAfericoes18
            Else
                Cmd.Parameters("@Qt_Afericoes18").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes19) Then
                Cmd.Parameters("@Qt_Afericoes19").Value = .QtAfericoes19
            Else
                Cmd.Parameters("@Qt_Afericoes19").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes2) Then
                Cmd.Parameters("@Qt_Afericoes2").Value = .QtAfericoes2
            Else
                Cmd.Parameters("@Qt_Afericoes2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes20) Then
                Cmd.Parameters("@Qt_Afericoes20").Value = .QtAfericoes20
            Else
                Cmd.Parameters("@Qt_Afericoes20").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes3) Then
                Cmd.Parameters("@Qt_Afericoes3").Value = .QtAfericoes3
            Else
                Cmd.Parameters("@Qt_Afericoes3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes4) Then
                Cmd.Parameters("@Qt_Afericoes4").Value = .QtAfericoes4
            Else
                Cmd.Parameters("@Qt_Afericoes4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes5) Then
                Cmd.Parameters("@Qt_Afericoes5").Value = .QtAfericoes5
            Else
                Cmd.Parameters("@Qt_Afericoes5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes6) Then
                Cmd.Parameters("@Qt_Afericoes6").Value = .QtAfericoes6
            Else
                Cmd.Parameters("@Qt_Afericoes6").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes7) Then
                Cmd.Parameters("@Qt_Afericoes7").Value = .QtAfericoes7
            Else
                Cmd.Parameters("@Qt_Afericoes7").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes8) Then
                Cmd.Parameters("@Qt_Afericoes8").Value = .QtAfericoes8
            Else
                Cmd.Parameters("@Qt_Afericoes8").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes9) Then
                Cmd.Parameters("@Qt_Afericoes9").Value = .QtAfericoes9
            Else
                Cmd.Parameters("@Qt_Afericoes9").Value = Convert.DBNull
            End If
            ' The four difference quantities are stored as given. No value is computed or checked
            ' here, so any agreement between them depends on the values the caller has already
            ' set.
            If Not IsDBNull(.QtDiferenca) Then
                Cmd.Parameters("@Qt_Diferenca").Value = .QtDiferenca
            Else
                Cmd.Parameters("@Qt_Diferenca").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDiferencaAConsiderar) Then
                Cmd.Parameters("@Qt_DiferencaAConsiderar").Value = .QtDiferencaAConsiderar
            Else
                Cmd.Parameters("@Qt_DiferencaAConsiderar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDiferencaConstatada) Then
                Cmd.Parameters("@Qt_DiferencaConstatada").Value = .QtDiferencaConstatada
            Else
                Cmd.Parameters("@Qt_DiferencaConstatada").Value = Convert.DBNull
            End If
            ' Qt_DifrencaPermitida is used under the spelling the command declares. Renaming
            ' either the property or the parameter alone breaks this line. The lookup would throw,
            ' or the property reference would fail to compile.
            If Not IsDBNull(.QtDifrencaPermitida) Then
                Cmd.Parameters("@Qt_DifrencaPermitida").Value = .QtDifrencaPermitida
            Else
                Cmd.Parameters("@Qt_DifrencaPermitida").Value = Convert.DBNull
            End If
            ' The opening stock per tank covers six slots, matching Nm_EstAbeTanq1 to 6 and
            ' Qt_EstFecTanq1 to 6.
            If Not IsDBNull(.QtEstAbeTanq1) Then
                Cmd.Parameters("@Qt_EstAbeTanq1").Value = .QtEstAbeTanq1
            Else
                Cmd.Parameters("@Qt_EstAbeTanq1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstAbeTanq2) Then
                Cmd.Parameters("@Qt_EstAbeTanq2").Value = .QtEstAbeTanq2
            Else
                Cmd.Parameters("@Qt_EstAbeTanq2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstAbeTanq3) Then
                Cmd.Parameters("@Qt_EstAbeTanq3").Value = .QtEstAbeTanq3
            Else
                Cmd.Parameters("@Qt_EstAbeTanq3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstAbeTanq4) Then
                Cmd.Parameters("@Qt_EstAbeTanq4").Value = .QtEstAbeTanq4
            Else
                Cmd.Parameters("@Qt_EstAbeTanq4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstAbeTanq5) Then
                Cmd.Parameters("@Qt_EstAbeTanq5").Value = .QtEstAbeTanq5
            Else
                Cmd.Parameters("@Qt_EstAbeTanq5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstAbeTanq6) Then
                Cmd.Parameters("@Qt_EstAbeTanq6").Value = .QtEstAbeTanq6
            Else
                Cmd.Parameters("@Qt_EstAbeTanq6").Value = Convert.DBNull
            End If
            ' Closing quantities for slots 1 to 6 are written without comparing them to the
            ' opening ones or to Qt_TotEstAbertura and Qt_TotEstFechamento. For example, openings
            ' of 1000 and 2000 can be stored next to a Qt_TotEstAbertura of 2500.
            If Not IsDBNull(.QtEstFecTanq1) Then
                Cmd.Parameters("@Qt_EstFecTanq1").Value = .QtEstFecTanq1
            Else
                Cmd.Parameters("@Qt_EstFecTanq1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstFecTanq2) Then
                Cmd.Parameters("@Qt_EstFecTanq2").Value = .QtEstFecTanq2
            Else
                Cmd.Parameters("@Qt_EstFecTanq2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstFecTanq3) Then
                Cmd.Parameters("@Qt_EstFecTanq3").Value = .QtEstFecTanq3
            Else
                Cmd.Parameters("@Qt_EstFecTanq3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstFecTanq4) Then
                Cmd.Parameters("@Qt_EstFecTanq4").Value = .QtEstFecTanq4
            Else
                Cmd.Parameters("@Qt_EstFecTanq4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstFecTanq5) Then
                Cmd.Parameters("@Qt_EstFecTanq5").Value = .QtEstFecTanq5
            Else
                Cmd.Parameters("@Qt_EstFecTanq5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstFecTanq6) Then
                Cmd.Parameters("@Qt_EstFecTanq6").Value = .QtEstFecTanq6
            Else
                Cmd.Parameters("@Qt_EstFecTanq6").Value = Convert.DBNull
            End If
            ' The totals and book stock are stored as the caller set them. Nothing here recomputes
            ' them from the per-tank or per-nozzle values.
            If Not IsDBNull(.QtEstoque) Then
                Cmd.Parameters("@Qt_Estoque").Value = .QtEstoque
            Else
                Cmd.Parameters("@Qt_Estoque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstoqueEscritural) Then
                ' Qt_EstoqueEscritural and Qt_EstoqueFechamento are sent as separate values, and
                ' Qt_PerdasSobras is not recomputed from them. For example, 5000 and 4980 are
                ' stored with whatever Qt_PerdasSobras the caller holds, not necessarily 20.
                Cmd.Parameters("@Qt_EstoqueEscritural").Value = .QtEstoqueEscritural
            Else
                Cmd.Parameters("@Qt_EstoqueEscritural").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstoqueFechamento) Then
                Cmd.Parameters("@Qt_EstoqueFechamento").Value = .QtEstoqueFechamento
            Else
                Cmd.Parameters("@Qt_EstoqueFechamento").Value = Convert.DBNull
            End If
            ' This stock value is written in the same statement as Cd_SisTubulacao. The method
            ' does not read the stored row first, so the value saved here is whatever the caller
            ' captured earlier, not the value in the table at the moment of the update.
            If Not IsDBNull(.QtEstoqueSisTubulacaoAntesAlteracao) Then
                Cmd.Parameters("@Qt_EstoqueSisTubulacaoAntesAlteracao").Value = .QtEstoqueSisTubulacaoAntesAlteracao
            Else
                Cmd.Parameters("@Qt_EstoqueSisTubulacaoAntesAlteracao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPerdasSobras) Then
                Cmd.Parameters("@Qt_PerdasSobras").Value = .QtPerdasSobras
            Else
                Cmd.Parameters("@Qt_PerdasSobras").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtTotEstAbertura) Then
                Cmd.Parameters("@Qt_TotEstAbertura").Value = .QtTotEstAbertura
            Else
                Cmd.Parameters("@Qt_TotEstAbertura").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtTotEstFechamento) Then
                Cmd.Parameters("@Qt_TotEstFechamento").Value = .QtTotEstFechamento
            Else
                Cmd.Parameters("@Qt_TotEstFechamento").Value = Convert.DBNull
            End If
            ' Qt_TotVolumeRec is not summed from Qt_VolumeRec1 to 6, which are written later. A
            ' caller that changes one received volume must update this total itself if the two
            ' should agree.
            If Not IsDBNull(.QtTotVolumeRec) Then
                Cmd.Parameters("@Qt_TotVolumeRec").Value = .QtTotVolumeRec
            Else
                Cmd.Parameters("@Qt_TotVolumeRec").Value = Convert.DBNull
            End If
            ' The per-slot sale quantities cover slots 1 to 20, in the same text ordering as the
            ' nozzles and meter readings.
            If Not IsDBNull(.QtVenda1) Then
                Cmd.Parameters("@Qt_Venda1").Value = .QtVenda1
            Else
                Cmd.Parameters("@Qt_Venda1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda10) Then
                Cmd.Parameters("@Qt_Venda10").Value = .QtVenda10
            Else
                Cmd.Parameters("@Qt_Venda10").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda11) Then
                Cmd.Parameters("@Qt_Venda11").Value = .QtVenda11
            Else
                Cmd.Parameters("@Qt_Venda11").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda12) Then
                Cmd.Parameters("@Qt_Venda12").Value = .QtVenda12
            Else
                Cmd.Parameters("@Qt_Venda12").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda13) Then
                Cmd.Parameters("@Qt_Venda13").Value = .QtVenda13
            Else
                Cmd.Parameters("@Qt_Venda13").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda14) Then
                Cmd.Parameters("@Qt_Venda14").Value = .QtVenda14
            Else
                Cmd.Parameters("@Qt_Venda14").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda15) Then
                Cmd.Parameters("@Qt_Venda15").Value = .QtVenda15
            Else
                Cmd.Parameters("@Qt_Venda15").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda16) Then
                Cmd.Parameters("@Qt_Venda16").Value = .QtVenda16
            Else
                Cmd.Parameters("@Qt_Venda16").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda17) Then
                Cmd.Parameters("@Qt_Venda17").Value = .QtVenda17
            Else
                Cmd.Parameters("@Qt_Venda17").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda18) Then
                Cmd.Parameters("@Qt_Venda18").Value = .QtVenda18
            Else
                Cmd.Parameters("@Qt_Venda18").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda19) Then
                Cmd.Parameters("@Qt_Venda19").Value = .QtVenda19
            Else
                Cmd.Parameters("@Qt_Venda19").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda2) Then
                Cmd.Parameters("@Qt_Venda2").Value = .QtVenda2
            Else
                Cmd.Parameters("@Qt_Venda2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda20) Then
                Cmd.Parameters("@Qt_Venda20").Value = .QtVenda20
            Else
                Cmd.Parameters("@Qt_Venda20").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda3) Then
                Cmd.Parameters("@Qt_Venda3").Value = .QtVenda3
            Else
                Cmd.Parameters("@Qt_Venda3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda4) Then
                Cmd.Parameters("@Qt_Venda4").Value = .QtVenda4
            Else
                Cmd.Parameters("@Qt_Venda4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda5) Then
                Cmd.Parameters("@Qt_Venda5").Value = .QtVenda5
            Else
                Cmd.Parameters("@Qt_Venda5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda6) Then
                Cmd.Parameters("@Qt_Venda6").Value = .QtVenda6
            Else
                Cmd.Parameters("@Qt_Venda6").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda7) Then
                Cmd.Parameters("@Qt_Venda7").Value = .QtVenda7
            Else
                Cmd.Parameters("@Qt_Venda7").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda8) Then
                Cmd.Parameters("@Qt_Venda8").Value = .QtVenda8
            Else
                Cmd.Parameters("@Qt_Venda8").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda9) Then
                Cmd.Parameters("@Qt_Venda9").Value = .QtVenda9
            Else
                Cmd.Parameters("@Qt_Venda9").Value = Convert.DBNull
            End If
            ' Qt_VendaDia is not summed from the twenty per-slot quantities here. Example:
            ' QtVenda1 = 100, QtVenda2 = 50 and QtVendaDia = 120 are stored exactly as 100, 50 and
            ' 120.
            If Not IsDBNull(.QtVendaDia) Then
                Cmd.Parameters("@Qt_VendaDia").Value = .QtVendaDia
            Else
                Cmd.Parameters("@Qt_VendaDia").Value = Convert.DBNull
            End If
            ' Qt_VolumeDisp is likewise stored as given. Nothing in this method derives it from
            ' the stock, sale or received-volume fields.
            If Not IsDBNull(.QtVolumeDisp) Then
                Cmd.Parameters("@Qt_VolumeDisp").Value = .QtVolumeDisp
            Else
                Cmd.Parameters("@Qt_VolumeDisp").Value = Convert.DBNull
            End If
            ' Received volumes have six slots, matching the six invoice number and date slots
            ' above.
            If Not IsDBNull(.QtVolumeRec1) Then
                ' Each received-volume slot k is tested on its own, apart from Dt_NFk and No_NFk.
                ' A slot can therefore be saved with a volume but a NULL date, or with a date but
                ' a NULL volume.
                Cmd.Parameters("@Qt_VolumeRec1").Value = .QtVolumeRec1
            Else
                Cmd.Parameters("@Qt_VolumeRec1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVolumeRec2) Then
                Cmd.Parameters("@Qt_VolumeRec2").Value = .QtVolumeRec2
            Else
                Cmd.Parameters("@Qt_VolumeRec2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVolumeRec3) Then
                Cmd.Parameters("@Qt_VolumeRec3").Value = .QtVolumeRec3
            Else
                Cmd.Parameters("@Qt_VolumeRec3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVolumeRec4) Then
                Cmd.Parameters("@Qt_VolumeRec4").Value = .QtVolumeRec4
            Else
                Cmd.Parameters("@Qt_VolumeRec4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVolumeRec5) Then
                Cmd.Parameters("@Qt_VolumeRec5").Value = .QtVolumeRec5
            Else
                Cmd.Parameters("@Qt_VolumeRec5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVolumeRec6) Then
                Cmd.Parameters("@Qt_VolumeRec6").Value = .QtVolumeRec6
            Else
                Cmd.Parameters("@Qt_VolumeRec6").Value = Convert.DBNull
            End If
            ' The monetary totals follow the DBNull rule, so a value of 0 is written as 0.
            If Not IsDBNull(.VlVendasAcuMes) Then
                Cmd.Parameters("@Vl_VendasAcuMes").Value = .VlVendasAcuMes
            Else
                Cmd.Parameters("@Vl_VendasAcuMes").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlVendasDia) Then
                ' Vl_VendasDia and Vl_VendasAcuMes are independent parameters. Saving a new daily
                ' value does not add it to the accumulated monthly value here, so the caller must
                ' update both.
                Cmd.Parameters("@Vl_VendasDia").Value = .VlVendasDia
            Else
                Cmd.Parameters("@Vl_VendasDia").Value = Convert.DBNull
            End If
        End With
        ' Only ExecuteNonQuery is inside the Try. An unknown parameter name in the assignments
        ' above raises its exception outside this block, so it reaches the caller unchanged and
        ' not as ExecuteSqlException. A value that fails conversion at execution time is caught
        ' here, but it becomes ExecuteSqlException only if it surfaces as a SqlException.
        Try
            ' BDados.Conexao must already be open when this runs, since this method neither opens
            ' nor closes it. The affected-row count is not read, so an update that matches no row
            ' returns without an error.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            ' SQL Server errors are rethrown as ExecuteSqlException with the command text and
            ' parameter values merged into the message. The original SqlException is kept as the
            ' inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            ' Errors other than SqlException reach the caller as the same exception object,
            ' without wrapping.
            Throw ex
        End Try
    End Sub

End Class
