' Sends one LmcEmAndamentoBO to the database through a non-query command that
' _consultarComandoIncluir prepares on the BDados connection. Incluir fills that command's named
' parameters from the object's properties, then executes it. Absent values follow one of three
' rules, depending on the check used. Codes and dates equal to their type's default go out as
' NULL. Properties tested with Is Nothing go out as empty strings. Everything else is passed as
' held, so only an actual DBNull becomes NULL. A SqlException from the execution is rewrapped in
' ExecuteSqlException, with a message built from the command and the error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum

Partial Public Class LmcEmAndamentoDALSqlServer
    Implements ILmcEmAndamentoDAL


#Region "Incluir"

    ''' <summary>
    ''' Callers reach this through the ILmcEmAndamentoDAL._incluir interface member, because the
    ''' method itself is Private. Neither ByRef argument is reassigned here: the method only reads
    ''' LmcEmAndamentoBO's properties and uses BDados for its connection, so the caller's references
    ''' come back unchanged. The work has three strict phases: fetch the prepared command, fill
    ''' every parameter, then execute once. It returns nothing, and failure is reported only by an
    ''' exception.
    ''' </summary>
    Private Sub Incluir(ByRef BDados As BancoDeDados, ByRef LmcEmAndamentoBO As LmcEmAndamentoBO) Implements ILmcEmAndamentoDAL._incluir
        ' It is typed as the provider-neutral DbCommand, so the parameter lookups below go through
        ' DbParameterCollection by name. The SqlClient import and the SqlException handler show
        ' that a SQL Server command is expected at run time.
        Dim com As System.Data.Common.DbCommand

        ' The returned command must already contain a parameter for every name used below, with
        ' matching spelling. Each block only assigns Value to an existing entry and never adds
        ' one, so a name absent from the command fails at that assignment. That failure happens
        ' before the Try block and is therefore not wrapped in ExecuteSqlException.
        com = _consultarComandoIncluir(BDados.Conexao)

        ' Every assignment in this With block addresses its parameter by name rather than by
        ' position. Reordering or regrouping these blocks therefore does not change which value
        ' lands in which parameter. A new column needs both a parameter on the prepared command
        ' and a block here.
        With LmcEmAndamentoBO
            ' Comparing with = Nothing in VB compares against the type's default value, not only
            ' against a null reference. For a numeric code, CdKardex = 0 therefore takes the Else
            ' branch and is stored as NULL, while CdKardex = 7 is sent as 7. A real code of zero
            ' cannot be stored through this method.
            If Not .CdKardex = Nothing Then
                com.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                com.Parameters("@Cd_Kardex").Value = Convert.DBNull
            End If
            ' CdPessoaUsuaria follows the same default-equals-absent rule as CdKardex, so a value
            ' of 0 is written as NULL. Any other value is sent unchanged.
            If Not .CdPessoaUsuaria = Nothing Then
                com.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                com.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' CdProduto also maps its default value to NULL. A caller that needs a product code
            ' recorded must set a value other than the type default before calling.
            If Not .CdProduto = Nothing Then
                com.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                com.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            ' Unlike the three Cd fields above, this one is tested with IsDBNull, which is true
            ' only when the value is a DBNull. A CdSisTubulacao of 0 is therefore sent as 0, not
            ' NULL. A NULL is written only when the property itself holds DBNull.
            If Not IsDBNull(.CdSisTubulacao) Then
                com.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                com.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If
            ' For the Ds fields a Nothing reference is replaced by String.Empty, so the column
            ' receives an empty string rather than NULL. An empty string set by the caller is sent
            ' as is. Consequently these parameters never carry NULL from the Else branch: a
            ' Nothing DsJustificativa and a "" DsJustificativa produce the same stored value.
            If Not .DsJustificativa Is Nothing Then
                com.Parameters("@Ds_Justificativa").Value = .DsJustificativa
            Else
                com.Parameters("@Ds_Justificativa").Value = String.Empty
            End If
            ' The property name and the parameter name here share the same spelling. The lookup is
            ' by exact string, so renaming either the property, this parameter name, or the
            ' parameter on the prepared command without the others breaks this block.
            If Not .DsJustifivativaQueJaExistia Is Nothing Then
                com.Parameters("@Ds_JustifivativaQueJaExistia").Value = .DsJustifivativaQueJaExistia
            Else
                com.Parameters("@Ds_JustifivativaQueJaExistia").Value = String.Empty
            End If
            ' The five DsObservacao slots are handled independently. Leaving, for example,
            ' DsObservacao3 as Nothing stores an empty string in that slot only, and the other
            ' four still carry whatever the object holds.
            If Not .DsObservacao1 Is Nothing Then
                com.Parameters("@Ds_Observacao1").Value = .DsObservacao1
            Else
                com.Parameters("@Ds_Observacao1").Value = String.Empty
            End If
            If Not .DsObservacao2 Is Nothing Then
                com.Parameters("@Ds_Observacao2").Value = .DsObservacao2
            Else
                com.Parameters("@Ds_Observacao2").Value = String.Empty
            End If
            If Not .DsObservacao3 Is Nothing Then
                com.Parameters("@Ds_Observacao3").Value = .DsObservacao3
            Else
                com.Parameters("@Ds_Observacao3").Value = String.Empty
            End If
            If Not .DsObservacao4 Is Nothing Then
                com.Parameters("@Ds_Observacao4").Value = .DsObservacao4
            Else
                com.Parameters("@Ds_Observacao4").Value = String.Empty
            End If
            If Not .DsObservacao5 Is Nothing Then
                com.Parameters("@Ds_Observacao5").Value = .DsObservacao5
            Else
                com.Parameters("@Ds_Observacao5").Value = String.Empty
            End If
            ' DsPrecos and DsTanques follow the same Nothing-to-empty-string rule. A caller that
            ' later reads these columns back will see "" where nothing was set, never NULL.
            If Not .DsPrecos Is Nothing Then
                com.Parameters("@Ds_Precos").Value = .DsPrecos
            Else
                com.Parameters("@Ds_Precos").Value = String.Empty
            End If
            If Not .DsTanques Is Nothing Then
                com.Parameters("@Ds_Tanques").Value = .DsTanques
            Else
                com.Parameters("@Ds_Tanques").Value = String.Empty
            End If
            ' As with the Cd fields, = Nothing on a Date compares with the default Date value. An
            ' unset DtLmc, still at that default, goes out as NULL, and any other date is sent
            ' unchanged. This keeps the type's minimum value out of the date column, which on SQL
            ' Server may not accept it.
            If Not .DtLmc = Nothing Then
                com.Parameters("@Dt_Lmc").Value = .DtLmc
            Else
                com.Parameters("@Dt_Lmc").Value = Convert.DBNull
            End If
            ' DtNF1 through DtNF6 use the same default-date-to-NULL rule, one slot per number.
            ' Each slot is tested on its own, so slot 2 can be NULL while slot 1 carries a date.
            If Not .DtNF1 = Nothing Then
                com.Parameters("@Dt_NF1").Value = .DtNF1
            Else
                com.Parameters("@Dt_NF1").Value = Convert.DBNull
            End If
            If Not .DtNF2 = Nothing Then
                com.Parameters("@Dt_NF2").Value = .DtNF2
            Else
                com.Parameters("@Dt_NF2").Value = Convert.DBNull
            End If
            If Not .DtNF3 = Nothing Then
                com.Parameters("@Dt_NF3").Value = .DtNF3
            Else
                com.Parameters("@Dt_NF3").Value = Convert.DBNull
            End If
            If Not .DtNF4 = Nothing Then
                com.Parameters("@Dt_NF4").Value = .DtNF4
            Else
                com.Parameters("@Dt_NF4").Value = Convert.DBNull
            End If
            If Not .DtNF5 = Nothing Then
                com.Parameters("@Dt_NF5").Value = .DtNF5
            Else
                com.Parameters("@Dt_NF5").Value = Convert.DBNull
            End If
            If Not .DtNF6 = Nothing Then
                com.Parameters("@Dt_NF6").Value = .DtNF6
            Else
                com.Parameters("@Dt_NF6").Value = Convert.DBNull
            End If
            ' The Ic fields are passed through as held. False, or any non-DBNull value, is sent
            ' unchanged, and only a DBNull in the property produces NULL. In this Else branch
            ' Convert.DBNull is the same DBNull.Value, so a DBNull property and this branch send
            ' the identical value.
            If Not IsDBNull(.IcAjustarDiferencaLMC) Then
                com.Parameters("@Ic_AjustarDiferencaLMC").Value = .IcAjustarDiferencaLMC
            Else
                com.Parameters("@Ic_AjustarDiferencaLMC").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcDiferencaMenorQuePermitido) Then
                com.Parameters("@Ic_DiferencaMenorQuePermitido").Value = .IcDiferencaMenorQuePermitido
            Else
                com.Parameters("@Ic_DiferencaMenorQuePermitido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcIgnorarEstoqueAcimaCapacidadeTanque) Then
                com.Parameters("@Ic_IgnorarEstoqueAcimaCapacidadeTanque").Value = .IcIgnorarEstoqueAcimaCapacidadeTanque
            Else
                com.Parameters("@Ic_IgnorarEstoqueAcimaCapacidadeTanque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcNaoConcluir) Then
                com.Parameters("@Ic_NaoConcluir").Value = .IcNaoConcluir
            Else
                com.Parameters("@Ic_NaoConcluir").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcPerguntarDiferencaAcimaPermitido) Then
                com.Parameters("@Ic_PerguntarDiferencaAcimaPermitido").Value = .IcPerguntarDiferencaAcimaPermitido
            Else
                com.Parameters("@Ic_PerguntarDiferencaAcimaPermitido").Value = Convert.DBNull
            End If
            ' IcSincronizado is written from the object like the other Ic fields. Nothing in this
            ' method sets or changes it, so whatever the caller placed on the object is what gets
            ' stored.
            If Not IsDBNull(.IcSincronizado) Then
                com.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                com.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' The six NmEstAbeTanq slots use the Nothing-to-empty-string rule. An unused slot is
            ' stored as "" rather than NULL, which matters for any query that tests these columns
            ' with IS NULL.
            If Not .NmEstAbeTanq1 Is Nothing Then
                com.Parameters("@Nm_EstAbeTanq1").Value = .NmEstAbeTanq1
            Else
                com.Parameters("@Nm_EstAbeTanq1").Value = String.Empty
            End If
            If Not .NmEstAbeTanq2 Is Nothing Then
                com.Parameters("@Nm_EstAbeTanq2").Value = .NmEstAbeTanq2
            Else
                com.Parameters("@Nm_EstAbeTanq2").Value = String.Empty
            End If
            If Not .NmEstAbeTanq3 Is Nothing Then
                com.Parameters("@Nm_EstAbeTanq3").Value = .NmEstAbeTanq3
            Else
                com.Parameters("@Nm_EstAbeTanq3").Value = String.Empty
            End If
            If Not .NmEstAbeTanq4 Is Nothing Then
                com.Parameters("@Nm_EstAbeTanq4").Value = .NmEstAbeTanq4
            Else
                com.Parameters("@Nm_EstAbeTanq4").Value = String.Empty
            End If
            If Not .NmEstAbeTanq5 Is Nothing Then
                com.Parameters("@Nm_EstAbeTanq5").Value = .NmEstAbeTanq5
            Else
                com.Parameters("@Nm_EstAbeTanq5").Value = String.Empty
            End If
            If Not .NmEstAbeTanq6 Is Nothing Then
                com.Parameters("@Nm_EstAbeTanq6").Value = .NmEstAbeTanq6
            Else
                com.Parameters("@Nm_EstAbeTanq6").Value = String.Empty
            End If
            ' NmEstFecTanq1 through 6 mirror the NmEstAbeTanq slots above, with the same
            ' empty-string default. Slot n here is set independently of slot n there.
            If Not .NmEstFecTanq1 Is Nothing Then
                com.Parameters("@Nm_EstFecTanq1").Value = .NmEstFecTanq1
            Else
                com.Parameters("@Nm_EstFecTanq1").Value = String.Empty
            End If
            If Not .NmEstFecTanq2 Is Nothing Then
                com.Parameters("@Nm_EstFecTanq2").Value = .NmEstFecTanq2
            Else
                com.Parameters("@Nm_EstFecTanq2").Value = String.Empty
            End If
            If Not .NmEstFecTanq3 Is Nothing Then
                com.Parameters("@Nm_EstFecTanq3").Value = .NmEstFecTanq3
            Else
                com.Parameters("@Nm_EstFecTanq3").Value = String.Empty
            End If
            If Not .NmEstFecTanq4 Is Nothing Then
                com.Parameters("@Nm_EstFecTanq4").Value = .NmEstFecTanq4
            Else
                com.Parameters("@Nm_EstFecTanq4").Value = String.Empty
            End If
            If Not .NmEstFecTanq5 Is Nothing Then
                com.Parameters("@Nm_EstFecTanq5").Value = .NmEstFecTanq5
            Else
                com.Parameters("@Nm_EstFecTanq5").Value = String.Empty
            End If
            If Not .NmEstFecTanq6 Is Nothing Then
                com.Parameters("@Nm_EstFecTanq6").Value = .NmEstFecTanq6
            Else
                com.Parameters("@Nm_EstFecTanq6").Value = String.Empty
            End If
            ' NmProduto is written as an empty string when Nothing. This differs from CdProduto
            ' above, which becomes NULL when at its default value.
            If Not .NmProduto Is Nothing Then
                com.Parameters("@Nm_Produto").Value = .NmProduto
            Else
                com.Parameters("@Nm_Produto").Value = String.Empty
            End If
            ' From here through NoTanqDes6 the No fields use IsDBNull, so a numeric 0 is stored as
            ' 0. This contrasts with the Cd codes, where 0 becomes NULL. Only a property holding
            ' DBNull writes NULL.
            If Not IsDBNull(.NoBDFezAtualizacao) Then
                com.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                com.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If
            ' The twenty NoBico blocks, like the other twenty-slot groups below, appear in
            ' text-sort order: 1, 10 through 19, 2, 20, then 3 through 9. When editing slot 2 or
            ' 20, look after slot 19, not after slot 1. Each slot maps one property to the
            ' parameter with the same suffix.
            If Not IsDBNull(.NoBico1) Then
                com.Parameters("@No_Bico1").Value = .NoBico1
            Else
                com.Parameters("@No_Bico1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico10) Then
                com.Parameters("@No_Bico10").Value = .NoBico10
            Else
                com.Parameters("@No_Bico10").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico11) Then
                com.Parameters("@No_Bico11").Value = .NoBico11
            Else
                com.Parameters("@No_Bico11").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico12) Then
                com.Parameters("@No_Bico12").Value = .NoBico12
            Else
                com.Parameters("@No_Bico12").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico13) Then
                com.Parameters("@No_Bico13").Value = .NoBico13
            Else
                com.Parameters("@No_Bico13").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico14) Then
                com.Parameters("@No_Bico14").Value = .NoBico14
            Else
                com.Parameters("@No_Bico14").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico15) Then
                com.Parameters("@No_Bico15").Value = .NoBico15
            Else
                com.Parameters("@No_Bico15").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico16) Then
                com.Parameters("@No_Bico16").Value = .NoBico16
            Else
                com.Parameters("@No_Bico16").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico17) Then
                com.Parameters("@No_Bico17").Value = .NoBico17
            Else
                com.Parameters("@No_Bico17").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico18) Then
                com.Parameters("@No_Bico18").Value = .NoBico18
            Else
                com.Parameters("@No_Bico18").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico19) Then
                com.Parameters("@No_Bico19").Value = .NoBico19
            Else
                com.Parameters("@No_Bico19").Value = Convert.DBNull
            End If
            ' The NoBico2 block sits after NoBico19 because of the text-sort ordering. Its
            ' handling is the same pass-through rule.
            If Not IsDBNull(.NoBico2) Then
                com.Parameters("@No_Bico2").Value = .NoBico2
            Else
                com.Parameters("@No_Bico2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico20) Then
                com.Parameters("@No_Bico20").Value = .NoBico20
            Else
                com.Parameters("@No_Bico20").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico3) Then
                com.Parameters("@No_Bico3").Value = .NoBico3
            Else
                com.Parameters("@No_Bico3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico4) Then
                com.Parameters("@No_Bico4").Value = .NoBico4
            Else
                com.Parameters("@No_Bico4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico5) Then
                com.Parameters("@No_Bico5").Value = .NoBico5
            Else
                com.Parameters("@No_Bico5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico6) Then
                com.Parameters("@No_Bico6").Value = .NoBico6
            Else
                com.Parameters("@No_Bico6").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico7) Then
                com.Parameters("@No_Bico7").Value = .NoBico7
            Else
                com.Parameters("@No_Bico7").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico8) Then
                com.Parameters("@No_Bico8").Value = .NoBico8
            Else
                com.Parameters("@No_Bico8").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBico9) Then
                com.Parameters("@No_Bico9").Value = .NoBico9
            Else
                com.Parameters("@No_Bico9").Value = Convert.DBNull
            End If
            ' NoEncAbe1 through 20 follow the same pass-through rule and the same 1, 10..19, 2,
            ' 20, 3..9 ordering. A value of 0 is sent as 0, and only DBNull is stored as NULL.
            If Not IsDBNull(.NoEncAbe1) Then
                com.Parameters("@No_EncAbe1").Value = .NoEncAbe1
            Else
                com.Parameters("@No_EncAbe1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe10) Then
                com.Parameters("@No_EncAbe10").Value = .NoEncAbe10
            Else
                com.Parameters("@No_EncAbe10").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe11) Then
                com.Parameters("@No_EncAbe11").Value = .NoEncAbe11
            Else
                com.Parameters("@No_EncAbe11").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe12) Then
                com.Parameters("@No_EncAbe12").Value = .NoEncAbe12
            Else
                com.Parameters("@No_EncAbe12").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe13) Then
                com.Parameters("@No_EncAbe13").Value = .NoEncAbe13
            Else
                com.Parameters("@No_EncAbe13").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe14) Then
                com.Parameters("@No_EncAbe14").Value = .NoEncAbe14
            Else
                com.Parameters("@No_EncAbe14").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe15) Then
                com.Parameters("@No_EncAbe15").Value = .NoEncAbe15
            Else
                com.Parameters("@No_EncAbe15").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe16) Then
                com.Parameters("@No_EncAbe16").Value = .NoEncAbe16
            Else
                com.Parameters("@No_EncAbe16").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe17) Then
                com.Parameters("@No_EncAbe17").Value = .NoEncAbe17
            Else
                com.Parameters("@No_EncAbe17").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe18) Then
                com.Parameters("@No_EncAbe18").Value = .NoEncAbe18
            Else
                com.Parameters("@No_EncAbe18").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe19) Then
                com.Parameters("@No_EncAbe19").Value = .NoEncAbe19
            Else
                com.Parameters("@No_EncAbe19").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe2) Then
                com.Parameters("@No_EncAbe2").Value = .NoEncAbe2
            Else
                com.Parameters("@No_EncAbe2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe20) Then
                com.Parameters("@No_EncAbe20").Value = .NoEncAbe20
            Else
                com.Parameters("@No_EncAbe20").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe3) Then
                com.Parameters("@No_EncAbe3").Value = .NoEncAbe3
            Else
                com.Parameters("@No_EncAbe3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe4) Then
                com.Parameters("@No_EncAbe4").Value = .NoEncAbe4
            Else
                com.Parameters("@No_EncAbe4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe5) Then
                com.Parameters("@No_EncAbe5").Value = .NoEncAbe5
            Else
                com.Parameters("@No_EncAbe5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe6) Then
                com.Parameters("@No_EncAbe6").Value = .NoEncAbe6
            Else
                com.Parameters("@No_EncAbe6").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe7) Then
                com.Parameters("@No_EncAbe7").Value = .NoEncAbe7
            Else
                com.Parameters("@No_EncAbe7").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe8) Then
                com.Parameters("@No_EncAbe8").Value = .NoEncAbe8
            Else
                com.Parameters("@No_EncAbe8").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncAbe9) Then
                com.Parameters("@No_EncAbe9").Value = .NoEncAbe9
            Else
                com.Parameters("@No_EncAbe9").Value = Convert.DBNull
            End If
            ' NoEncFec1 through 20 repeat the NoEncAbe pattern slot for slot. Each number is
            ' written independently, so a closing value can be present for a slot whose opening
            ' value is DBNull, and the reverse.
            If Not IsDBNull(.NoEncFec1) Then
                com.Parameters("@No_EncFec1").Value = .NoEncFec1
            Else
                com.Parameters("@No_EncFec1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec10) Then
                com.Parameters("@No_EncFec10").Value = .NoEncFec10
            Else
                com.Parameters("@No_EncFec10").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec11) Then
                com.Parameters("@No_EncFec11").Value = .NoEncFec11
            Else
                com.Parameters("@No_EncFec11").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec12) Then
                com.Parameters("@No_EncFec12").Value = .NoEncFec12
            Else
                com.Parameters("@No_EncFec12").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec13) Then
                com.Parameters("@No_EncFec13").Value = .NoEncFec13
            Else
                com.Parameters("@No_EncFec13").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec14) Then
                com.Parameters("@No_EncFec14").Value = .NoEncFec14
            Else
                com.Parameters("@No_EncFec14").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec15) Then
                com.Parameters("@No_EncFec15").Value = .NoEncFec15
            Else
                com.Parameters("@No_EncFec15").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec16) Then
                com.Parameters("@No_EncFec16").Value = .NoEncFec16
            Else
                com.Parameters("@No_EncFec16").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec17) Then
                com.Parameters("@No_EncFec17").Value = .NoEncFec17
            Else
                com.Parameters("@No_EncFec17").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec18) Then
                com.Parameters("@No_EncFec18").Value = .NoEncFec18
            Else
                com.Parameters("@No_EncFec18").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec19) Then
                com.Parameters("@No_EncFec19").Value = .NoEncFec19
            Else
                com.Parameters("@No_EncFec19").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec2) Then
                com.Parameters("@No_EncFec2").Value = .NoEncFec2
            Else
                com.Parameters("@No_EncFec2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec20) Then
                com.Parameters("@No_EncFec20").Value = .NoEncFec20
            Else
                com.Parameters("@No_EncFec20").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec3) Then
                com.Parameters("@No_EncFec3").Value = .NoEncFec3
            Else
                com.Parameters("@No_EncFec3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec4) Then
                com.Parameters("@No_EncFec4").Value = .NoEncFec4
            Else
                com.Parameters("@No_EncFec4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec5) Then
                com.Parameters("@No_EncFec5").Value = .NoEncFec5
            Else
                com.Parameters("@No_EncFec5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec6) Then
                com.Parameters("@No_EncFec6").Value = .NoEncFec6
            Else
                com.Parameters("@No_EncFec6").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec7) Then
                com.Parameters("@No_EncFec7").Value = .NoEncFec7
            Else
                com.Parameters("@No_EncFec7").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec8) Then
                com.Parameters("@No_EncFec8").Value = .NoEncFec8
            Else
                com.Parameters("@No_EncFec8").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncFec9) Then
                com.Parameters("@No_EncFec9").Value = .NoEncFec9
            Else
                com.Parameters("@No_EncFec9").Value = Convert.DBNull
            End If
            ' NoNF1 through NoNF6 share suffixes with DtNF1 through DtNF6, but the two use
            ' different absence rules. A NoNF of 0 is stored as 0, while a DtNF at its default is
            ' stored as NULL. No check here ties a number slot to its date slot.
            If Not IsDBNull(.NoNF1) Then
                com.Parameters("@No_NF1").Value = .NoNF1
            Else
                com.Parameters("@No_NF1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNF2) Then
                com.Parameters("@No_NF2").Value = .NoNF2
            Else
                com.Parameters("@No_NF2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNF3) Then
                com.Parameters("@No_NF3").Value = .NoNF3
            Else
                com.Parameters("@No_NF3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNF4) Then
                com.Parameters("@No_NF4").Value = .NoNF4
            Else
                com.Parameters("@No_NF4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNF5) Then
                com.Parameters("@No_NF5").Value = .NoNF5
            Else
                com.Parameters("@No_NF5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNF6) Then
                com.Parameters("@No_NF6").Value = .NoNF6
            Else
                com.Parameters("@No_NF6").Value = Convert.DBNull
            End If
            ' NoPagina passes through unchanged, including 0. Only a DBNull in the property writes
            ' NULL.
            If Not IsDBNull(.NoPagina) Then
                com.Parameters("@No_Pagina").Value = .NoPagina
            Else
                com.Parameters("@No_Pagina").Value = Convert.DBNull
            End If
            ' The six NoTanqDes slots use the pass-through rule. They are separate from the twenty
            ' NoTanque slots below, which use the empty-string rule instead.
            If Not IsDBNull(.NoTanqDes1) Then
                com.Parameters("@No_TanqDes1").Value = .NoTanqDes1
            Else
                com.Parameters("@No_TanqDes1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTanqDes2) Then
                com.Parameters("@No_TanqDes2").Value = .NoTanqDes2
            Else
                com.Parameters("@No_TanqDes2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTanqDes3) Then
                com.Parameters("@No_TanqDes3").Value = .NoTanqDes3
            Else
                com.Parameters("@No_TanqDes3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTanqDes4) Then
                com.Parameters("@No_TanqDes4").Value = .NoTanqDes4
            Else
                com.Parameters("@No_TanqDes4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTanqDes5) Then
                com.Parameters("@No_TanqDes5").Value = .NoTanqDes5
            Else
                com.Parameters("@No_TanqDes5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTanqDes6) Then
                com.Parameters("@No_TanqDes6").Value = .NoTanqDes6
            Else
                com.Parameters("@No_TanqDes6").Value = Convert.DBNull
            End If
            ' The NoTanque slots are tested with Is Nothing, not IsDBNull, so an unset slot is
            ' stored as an empty string, never NULL. The No prefix does not imply numeric handling
            ' here. The twenty slots follow the same 1, 10..19, 2, 20, 3..9 text-sort order as the
            ' NoBico group.
            If Not .NoTanque1 Is Nothing Then
                com.Parameters("@No_Tanque1").Value = .NoTanque1
            Else
                com.Parameters("@No_Tanque1").Value = String.Empty
            End If
            If Not .NoTanque10 Is Nothing Then
                com.Parameters("@No_Tanque10").Value = .NoTanque10
            Else
                com.Parameters("@No_Tanque10").Value = String.Empty
            End If
            If Not .NoTanque11 Is Nothing Then
                com.Parameters("@No_Tanque11").Value = .NoTanque11
            Else
                com.Parameters("@No_Tanque11").Value = String.Empty
            End If
            If Not .NoTanque12 Is Nothing Then
                com.Parameters("@No_Tanque12").Value = .NoTanque12
            Else
                com.Parameters("@No_Tanque12").Value = String.Empty
            End If
            If Not .NoTanque13 Is Nothing Then
                com.Parameters("@No_Tanque13").Value = .NoTanque13
            Else
                com.Parameters("@No_Tanque13").Value = String.Empty
            End If
            If Not .NoTanque14 Is Nothing Then
                com.Parameters("@No_Tanque14").Value = .NoTanque14
            Else
                com.Parameters("@No_Tanque14").Value = String.Empty
            End If
            If Not .NoTanque15 Is Nothing Then
                com.Parameters("@No_Tanque15").Value = .NoTanque15
            Else
                com.Parameters("@No_Tanque15").Value = String.Empty
            End If
            If Not .NoTanque16 Is Nothing Then
                com.Parameters("@No_Tanque16").Value = .NoTanque16
            Else
                com.Parameters("@No_Tanque16").Value = String.Empty
            End If
            If Not .NoTanque17 Is Nothing Then
                com.Parameters("@No_Tanque17").Value = .NoTanque17
            Else
                com.Parameters("@No_Tanque17").Value = String.Empty
            End If
            If Not .NoTanque18 Is Nothing Then
                com.Parameters("@No_Tanque18").Value = .NoTanque18
            Else
                com.Parameters("@No_Tanque18").Value = String.Empty
            End If
            If Not .NoTanque19 Is Nothing Then
                com.Parameters("@No_Tanque19").Value = .NoTanque19
            Else
                com.Parameters("@No_Tanque19").Value = String.Empty
            End If
            If Not .NoTanque2 Is Nothing Then
                com.Parameters("@No_Tanque2").Value = .NoTanque2
            Else
                com.Parameters("@No_Tanque2").Value = String.Empty
            End If
            If Not .NoTanque20 Is Nothing Then
                com.Parameters("@No_Tanque20").Value = .NoTanque20
            Else
                com.Parameters("@No_Tanque20").Value = String.Empty
            End If
            If Not .NoTanque3 Is Nothing Then
                com.Parameters("@No_Tanque3").Value = .NoTanque3
            Else
                com.Parameters("@No_Tanque3").Value = String.Empty
            End If
            If Not .NoTanque4 Is Nothing Then
                com.Parameters("@No_Tanque4").Value = .NoTanque4
            Else
                com.Parameters("@No_Tanque4").Value = String.Empty
            End If
            If Not .NoTanque5 Is Nothing Then
                com.Parameters("@No_Tanque5").Value = .NoTanque5
            Else
                com.Parameters("@No_Tanque5").Value = String.Empty
            End If
            If Not .NoTanque6 Is Nothing Then
                com.Parameters("@No_Tanque6").Value = .NoTanque6
            Else
                com.Parameters("@No_Tanque6").Value = String.Empty
            End If
            If Not .NoTanque7 Is Nothing Then
                com.Parameters("@No_Tanque7").Value = .NoTanque7
            Else
                com.Parameters("@No_Tanque7").Value = String.Empty
            End If
            If Not .NoTanque8 Is Nothing Then
                com.Parameters("@No_Tanque8").Value = .NoTanque8
            Else
                com.Parameters("@No_Tanque8").Value = String.Empty
            End If
            If Not .NoTanque9 Is Nothing Then
                com.Parameters("@No_Tanque9").Value = .NoTanque9
            Else
                com.Parameters("@No_Tanque9").Value = String.Empty
            End If
            ' QtAfericoes1 through 20 pass through as held, so a quantity of 0 is stored as 0, not
            ' NULL. The slots are ordered 1, 10..19, 2, 20, 3..9 like the other twenty-slot
            ' groups.
            If Not IsDBNull(.QtAfericoes1) Then
                com.Parameters("@Qt_Afericoes1").Value = .QtAfericoes1
            Else
                com.Parameters("@Qt_Afericoes1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes10) Then
                com.Parameters("@Qt_Afericoes10").Value = .QtAfericoes10
            Else
                com.Parameters("@Qt_Afericoes10").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes11) Then
                com.Parameters("@Qt_Afericoes11").Value = .QtAfericoes11
            Else
                com.Parameters("@Qt_Afericoes11").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes12) Then
                com.Parameters("@Qt_Afericoes12").Value = .QtAfericoes12
            Else
                com.Parameters("@Qt_Afericoes12").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes13) Then
                com.Parameters("@Qt_Afericoes13").Value = .QtAfericoes13
            Else
                com.Parameters("@Qt_Afericoes13").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes14) Then
                com.Parameters("@Qt_Afericoes14").Value = .QtAfericoes14
            Else
                com.Parameters("@Qt_Afericoes14").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes15) Then
                com.Parameters("@Qt_Afericoes15").Value = .QtAfericoes15
            Else
                com.Parameters("@Qt_Afericoes15").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes16) Then
                com.Parameters("@Qt_Afericoes16").Value = .QtAfericoes16
            Else
                com.Parameters("@Qt_Afericoes16").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes17) Then
                com.Parameters("@Qt_Afericoes17").Value = .QtAfericoes17
            Else
                com.Parameters("@Qt_Afericoes17").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes18) Then
                com.Parameters("@Qt_Afericoes18").Value = .QtAfericoes18
            Else
                com.Parameters("@Qt_Afericoes18").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes19) Then
                com.Parameters("@Qt_Afericoes19").Value = .QtAfericoes19
            Else
                com.Parameters("@Qt_Afericoes19").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes2) Then
                com.Parameters("@Qt_Afericoes2").Value = .QtAfericoes2
            Else
                com.Parameters("@Qt_Afericoes2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes20) Then
                com.Parameters("@Qt_Afericoes20").Value = .QtAfericoes20
            Else
                com.Parameters("@Qt_Afericoes20").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes3) Then
                com.Parameters("@Qt_Afericoes3").Value = .QtAfericoes3
            Else
                com.Parameters("@Qt_Afericoes3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes4) Then
                com.Parameters("@Qt_Afericoes4").Value = .QtAfericoes4
            Else
                com.Parameters("@Qt_Afericoes4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes5) Then
                com.Parameters("@Qt_Afericoes5").Value = .QtAfericoes5
            Else
                com.Parameters("@Qt_Afericoes5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes6) Then
                com.Parameters("@Qt_Afericoes6").Value = .QtAfericoes6
            Else
                com.Parameters("@Qt_Afericoes6").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes7) Then
                com.Parameters("@Qt_Afericoes7").Value = .QtAfericoes7
            Else
                com.Parameters("@Qt_Afericoes7").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes8) Then
                com.Parameters("@Qt_Afericoes8").Value = .QtAfericoes8
            Else
                com.Parameters("@Qt_Afericoes8").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtAfericoes9) Then
                com.Parameters("@Qt_Afericoes9").Value = .QtAfericoes9
            Else
                com.Parameters("@Qt_Afericoes9").Value = Convert.DBNull
            End If
            ' The four difference quantities are each written independently from the object. This
            ' method neither computes nor cross-checks them: a QtDiferenca of 5 and a
            ' QtDiferencaConstatada of 3 are both stored exactly as given.
            If Not IsDBNull(.QtDiferenca) Then
                com.Parameters("@Qt_Diferenca").Value = .QtDiferenca
            Else
                com.Parameters("@Qt_Diferenca").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDiferencaAConsiderar) Then
                com.Parameters("@Qt_DiferencaAConsiderar").Value = .QtDiferencaAConsiderar
            Else
                com.Parameters("@Qt_DiferencaAConsiderar").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDiferencaConstatada) Then
                com.Parameters("@Qt_DiferencaConstatada").Value = .QtDiferencaConstatada
            Else
                com.Parameters("@Qt_DiferencaConstatada").Value = Convert.DBNull
            End If
            ' The parameter name and the property name share this exact spelling. It must also
            ' match the prepared command for the by-name lookup to succeed.
            If Not IsDBNull(.QtDifrencaPermitida) Then
                com.Parameters("@Qt_DifrencaPermitida").Value = .QtDifrencaPermitida
            Else
                com.Parameters("@Qt_DifrencaPermitida").Value = Convert.DBNull
            End If
            ' QtEstAbeTanq1 through 6 pass through unchanged. No total is formed here, so
            ' QtTotEstAbertura further down is whatever the caller stored, not a sum of these six.
            If Not IsDBNull(.QtEstAbeTanq1) Then
                com.Parameters("@Qt_EstAbeTanq1").Value = .QtEstAbeTanq1
            Else
                com.Parameters("@Qt_EstAbeTanq1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstAbeTanq2) Then
                com.Parameters("@Qt_EstAbeTanq2").Value = .QtEstAbeTanq2
            Else
                com.Parameters("@Qt_EstAbeTanq2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstAbeTanq3) Then
                com.Parameters("@Qt_EstAbeTanq3").Value = .QtEstAbeTanq3
            Else
                com.Parameters("@Qt_EstAbeTanq3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstAbeTanq4) Then
                com.Parameters("@Qt_EstAbeTanq4").Value = .QtEstAbeTanq4
            Else
                com.Parameters("@Qt_EstAbeTanq4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstAbeTanq5) Then
                com.Parameters("@Qt_EstAbeTanq5").Value = .QtEstAbeTanq5
            Else
                com.Parameters("@Qt_EstAbeTanq5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstAbeTanq6) Then
                com.Parameters("@Qt_EstAbeTanq6").Value = .QtEstAbeTanq6
            Else
                com.Parameters("@Qt_EstAbeTanq6").Value = Convert.DBNull
            End If
            ' QtEstFecTanq1 through 6 follow the same rule. They are likewise not summed into
            ' QtTotEstFechamento by this method.
            If Not IsDBNull(.QtEstFecTanq1) Then
                com.Parameters("@Qt_EstFecTanq1").Value = .QtEstFecTanq1
            Else
                com.Parameters("@Qt_EstFecTanq1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstFecTanq2) Then
                com.Parameters("@Qt_EstFecTanq2").Value = .QtEstFecTanq2
            Else
                com.Parameters("@Qt_EstFecTanq2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstFecTanq3) Then
                com.Parameters("@Qt_EstFecTanq3").Value = .QtEstFecTanq3
            Else
                com.Parameters("@Qt_EstFecTanq3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstFecTanq4) Then
                com.Parameters("@Qt_EstFecTanq4").Value = .QtEstFecTanq4
            Else
                com.Parameters("@Qt_EstFecTanq4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstFecTanq5) Then
                com.Parameters("@Qt_EstFecTanq5").Value = .QtEstFecTanq5
            Else
                com.Parameters("@Qt_EstFecTanq5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstFecTanq6) Then
                com.Parameters("@Qt_EstFecTanq6").Value = .QtEstFecTanq6
            Else
                com.Parameters("@Qt_EstFecTanq6").Value = Convert.DBNull
            End If
            ' QtEstoque, QtEstoqueEscritural, QtEstoqueFechamento and
            ' QtEstoqueSisTubulacaoAntesAlteracao are sent as held. Negative values are not
            ' rejected here and reach the command unchanged.
            If Not IsDBNull(.QtEstoque) Then
                com.Parameters("@Qt_Estoque").Value = .QtEstoque
            Else
                com.Parameters("@Qt_Estoque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstoqueEscritural) Then
                com.Parameters("@Qt_EstoqueEscritural").Value = .QtEstoqueEscritural
            Else
                com.Parameters("@Qt_EstoqueEscritural").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstoqueFechamento) Then
                com.Parameters("@Qt_EstoqueFechamento").Value = .QtEstoqueFechamento
            Else
                com.Parameters("@Qt_EstoqueFechamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtEstoqueSisTubulacaoAntesAlteracao) Then
                com.Parameters("@Qt_EstoqueSisTubulacaoAntesAlteracao").Value = .QtEstoqueSisTubulacaoAntesAlteracao
            Else
                com.Parameters("@Qt_EstoqueSisTubulacaoAntesAlteracao").Value = Convert.DBNull
            End If
            ' QtPerdasSobras is stored exactly as the object holds it, with DBNull becoming NULL.
            ' Its sign is not checked here.
            If Not IsDBNull(.QtPerdasSobras) Then
                com.Parameters("@Qt_PerdasSobras").Value = .QtPerdasSobras
            Else
                com.Parameters("@Qt_PerdasSobras").Value = Convert.DBNull
            End If
            ' The three QtTot fields are copied, not derived. If the caller changes a per-tank or
            ' per-receipt quantity, it must update the matching total itself before calling.
            If Not IsDBNull(.QtTotEstAbertura) Then
                com.Parameters("@Qt_TotEstAbertura").Value = .QtTotEstAbertura
            Else
                com.Parameters("@Qt_TotEstAbertura").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtTotEstFechamento) Then
                com.Parameters("@Qt_TotEstFechamento").Value = .QtTotEstFechamento
            Else
                com.Parameters("@Qt_TotEstFechamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtTotVolumeRec) Then
                com.Parameters("@Qt_TotVolumeRec").Value = .QtTotVolumeRec
            Else
                com.Parameters("@Qt_TotVolumeRec").Value = Convert.DBNull
            End If
            ' QtVenda1 through 20 pass through in the usual text-sort slot order. QtVendaDia below
            ' is a separate property and is not computed from these twenty.
            If Not IsDBNull(.QtVenda1) Then
                com.Parameters("@Qt_Venda1").Value = .QtVenda1
            Else
                com.Parameters("@Qt_Venda1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda10) Then
                com.Parameters("@Qt_Venda10").Value = .QtVenda10
            Else
                com.Parameters("@Qt_Venda10").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda11) Then
                com.Parameters("@Qt_Venda11").Value = .QtVenda11
            Else
                com.Parameters("@Qt_Venda11").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda12) Then
                com.Parameters("@Qt_Venda12").Value = .QtVenda12
            Else
                com.Parameters("@Qt_Venda12").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda13) Then
                com.Parameters("@Qt_Venda13").Value = .QtVenda13
            Else
                com.Parameters("@Qt_Venda13").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda14) Then
                com.Parameters("@Qt_Venda14").Value = .QtVenda14
            Else
                com.Parameters("@Qt_Venda14").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda15) Then
                com.Parameters("@Qt_Venda15").Value = .QtVenda15
            Else
                com.Parameters("@Qt_Venda15").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda16) Then
                com.Parameters("@Qt_Venda16").Value = .QtVenda16
            Else
                com.Parameters("@Qt_Venda16").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda17) Then
                com.Parameters("@Qt_Venda17").Value = .QtVenda17
            Else
                com.Parameters("@Qt_Venda17").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda18) Then
                com.Parameters("@Qt_Venda18").Value = .QtVenda18
            Else
                com.Parameters("@Qt_Venda18").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda19) Then
                com.Parameters("@Qt_Venda19").Value = .QtVenda19
            Else
                com.Parameters("@Qt_Venda19").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda2) Then
                com.Parameters("@Qt_Venda2").Value = .QtVenda2
            Else
                com.Parameters("@Qt_Venda2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda20) Then
                com.Parameters("@Qt_Venda20").Value = .QtVenda20
            Else
                com.Parameters("@Qt_Venda20").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda3) Then
                com.Parameters("@Qt_Venda3").Value = .QtVenda3
            Else
                com.Parameters("@Qt_Venda3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda4) Then
                com.Parameters("@Qt_Venda4").Value = .QtVenda4
            Else
                com.Parameters("@Qt_Venda4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda5) Then
                com.Parameters("@Qt_Venda5").Value = .QtVenda5
            Else
                com.Parameters("@Qt_Venda5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda6) Then
                com.Parameters("@Qt_Venda6").Value = .QtVenda6
            Else
                com.Parameters("@Qt_Venda6").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda7) Then
                com.Parameters("@Qt_Venda7").Value = .QtVenda7
            Else
                com.Parameters("@Qt_Venda7").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda8) Then
                com.Parameters("@Qt_Venda8").Value = .QtVenda8
            Else
                com.Parameters("@Qt_Venda8").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVenda9) Then
                com.Parameters("@Qt_Venda9").Value = .QtVenda9
            Else
                com.Parameters("@Qt_Venda9").Value = Convert.DBNull
            End If
            ' QtVendaDia and QtVolumeDisp are copied as held, so 0 stays 0. Only DBNull becomes
            ' NULL.
            If Not IsDBNull(.QtVendaDia) Then
                com.Parameters("@Qt_VendaDia").Value = .QtVendaDia
            Else
                com.Parameters("@Qt_VendaDia").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVolumeDisp) Then
                com.Parameters("@Qt_VolumeDisp").Value = .QtVolumeDisp
            Else
                com.Parameters("@Qt_VolumeDisp").Value = Convert.DBNull
            End If
            ' QtVolumeRec1 through 6 pass through unchanged. QtTotVolumeRec above is written from
            ' its own property, not summed from these slots.
            If Not IsDBNull(.QtVolumeRec1) Then
                com.Parameters("@Qt_VolumeRec1").Value = .QtVolumeRec1
            Else
                com.Parameters("@Qt_VolumeRec1").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVolumeRec2) Then
                com.Parameters("@Qt_VolumeRec2").Value = .QtVolumeRec2
            Else
                com.Parameters("@Qt_VolumeRec2").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVolumeRec3) Then
                com.Parameters("@Qt_VolumeRec3").Value = .QtVolumeRec3
            Else
                com.Parameters("@Qt_VolumeRec3").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVolumeRec4) Then
                com.Parameters("@Qt_VolumeRec4").Value = .QtVolumeRec4
            Else
                com.Parameters("@Qt_VolumeRec4").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVolumeRec5) Then
                com.Parameters("@Qt_VolumeRec5").Value = .QtVolumeRec5
            Else
                com.Parameters("@Qt_VolumeRec5").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtVolumeRec6) Then
                com.Parameters("@Qt_VolumeRec6").Value = .QtVolumeRec6
            Else
                com.Parameters("@Qt_VolumeRec6").Value = Convert.DBNull
            End If
            ' VlVendasAcuMes and VlVendasDia are the last parameters filled. They use the same
            ' pass-through rule as the Qt fields, and no accumulation is done here, so the stored
            ' values are exactly those on the object.
            If Not IsDBNull(.VlVendasAcuMes) Then
                com.Parameters("@Vl_VendasAcuMes").Value = .VlVendasAcuMes
            Else
                com.Parameters("@Vl_VendasAcuMes").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlVendasDia) Then
                com.Parameters("@Vl_VendasDia").Value = .VlVendasDia
            Else
                com.Parameters("@Vl_VendasDia").Value = Convert.DBNull
            End If
        End With

        ' Only the execution sits inside this Try. Errors from the parameter assignments above
        ' propagate without being wrapped.
        Try
            ' The affected-row count returned by ExecuteNonQuery is discarded, so the caller gets
            ' no indication of how many rows changed and only an exception signals failure. The
            ' command's connection must be open by this point, since this method never opens it.
            com.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            ' A server-side error is rethrown as ExecuteSqlException, with the original
            ' SqlException kept as the inner exception. The message comes from
            ' ParaString.MergeSqlEParametro, which receives the command with its parameters
            ' already filled, so callers can inspect both the wrapped error and the message built
            ' from the command.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(com, ex), ex)
        Catch ex As Exception
            ' Any error that is not a SqlException goes to this handler instead and is thrown
            ' again without wrapping, for example one raised before the server is reached. Callers
            ' must therefore be prepared for both ExecuteSqlException and other exception types.
            Throw ex
        End Try
    End Sub

#End Region

End Class
