' Builds the SQL command text for management accounts (table ContaGerencial), for their cash-flow
' and revenue/expense reports, for integrity checksums and for the ledger entries generated from
' one revenue record. Every function is Shared, returns a string and executes nothing. Values
' reach the SQL only through named parameters that the caller binds; the arguments a function
' reads decide only which clauses get appended. Accounts form a per-user tree keyed by Cd_Nivel1
' to Cd_Nivel5, and the queries rebuild each account's ancestry by joining the table to itself on
' those codes. The report builders come in pairs: a tree query returns nodes tagged 'A', 'B' or
' 'C' with their level codes, and the matching detail query takes that tag and those codes to list
' what sits under the chosen node. Several scripts create, fill and drop temporary tables, so each
' returned string has to run as one batch on one connection.
Imports System.Text
Friend Class ContaGerencialDALSQL

#Region "Consultar"

    ''' <summary>
    ''' Returns a script that reads the next Cd_ContaGerencial and advances its counter inside one
    ''' transaction. Parameter has no join condition, so the SELECT yields one row per Parametro
    ''' row. Each row carries the counter value as it was before the increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim loStrSQL As New StringBuilder

        ' The transaction holds the locks taken by the SELECT's UPDLOCK and HOLDLOCK hints until
        ' COMMIT. A second session running the same script therefore waits at its SELECT instead
        ' of reading the same counter value before this session's UPDATE lands.
        loStrSQL.AppendLine("BEGIN TRANSACTION")
        ' The counter and No_BD are converted to text, concatenated and converted back to integer.
        ' A counter of 42 with No_BD 7 gives '42' + '7' = '427', returned as 427. Convert(integer,
        ' ...) raises an error once the combined digits exceed the int range, and that happens
        ' sooner the more digits No_BD has.
        loStrSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        loStrSQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        ' The same Nm_Atributo value appears again in the UPDATE's WHERE, so the read and the
        ' increment hit the same counter row.
        loStrSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ContaGerencial'")
        ' The increment follows the read, so the caller gets the pre-increment value and the next
        ' call reads one more than this one did.
        loStrSQL.AppendLine("UPDATE SequenciadorGeral ")
        loStrSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        loStrSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ContaGerencial'")
        loStrSQL.AppendLine("COMMIT TRANSACTION")

        Return loStrSQL.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmContaGerencial As String = "", Optional ByVal NoNivel As Integer = 0, Optional ByVal IcFolha As Integer = -1) As String

        Dim lsbConsultaSQL As New StringBuilder
        ' Set once the first filter has written WHERE, so every later filter writes And instead
        ' and any subset of the five filters forms valid SQL.
        Dim lbContemParametro As Boolean

        lsbConsultaSQL.AppendLine("SELECT ")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_ContaDRE,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Despesa,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_LancDespesa,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel4,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel5,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Ic_Folha,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Ic_Sincronizado,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Nm_ContaGerencial,")
        lsbConsultaSQL.AppendLine("       Despesa.Dt_Lancamento,")
        lsbConsultaSQL.AppendLine("       ContaDRE.Ds_ContaDRE,")
        ' NmConta joins the codes and names of the ancestors found by the Nivel1 to Nivel5 joins.
        ' An account at levels 3, 1, 2 whose ancestors are named Receitas, Vendas and Balcao reads
        ' '3 . 1 . 2 - Receitas . Vendas . Balcao'. A level is left out when its ancestor was not
        ' found or has code 0. If the level-1 ancestor is missing, RTrim(NULL) turns the whole
        ' concatenation NULL under the default CONCAT_NULL_YIELDS_NULL setting.
        lsbConsultaSQL.AppendLine("       RTrim(Nivel1.Cd_Nivel1) +")
        lsbConsultaSQL.AppendLine("       Case When Nivel2.Cd_Nivel2 IS NULL Or Nivel2.Cd_Nivel2 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel2.Cd_Nivel2)")
        lsbConsultaSQL.AppendLine("       End +")
        lsbConsultaSQL.AppendLine("       Case When Nivel3.Cd_Nivel3 IS NULL Or Nivel3.Cd_Nivel3 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel3.Cd_Nivel3)")
        lsbConsultaSQL.AppendLine("       End +")
        lsbConsultaSQL.AppendLine("       Case When Nivel4.Cd_Nivel4 IS NULL Or Nivel4.Cd_Nivel4 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel4.Cd_Nivel4)")
        lsbConsultaSQL.AppendLine("       End + ")
        lsbConsultaSQL.AppendLine("       Case When Nivel5.Cd_Nivel5 IS NULL Or Nivel5.Cd_Nivel5 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel5.Cd_Nivel5)")
        lsbConsultaSQL.AppendLine("       End + ")
        lsbConsultaSQL.AppendLine("       ' - ' +")
        lsbConsultaSQL.AppendLine("       RTrim(Nivel1.Nm_ContaGerencial) +")
        lsbConsultaSQL.AppendLine("       Case When Nivel2.Cd_Nivel2 IS NULL Or Nivel2.Cd_Nivel2 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel2.Nm_ContaGerencial)")
        lsbConsultaSQL.AppendLine("       End +")
        lsbConsultaSQL.AppendLine("       Case When Nivel3.Cd_Nivel3 IS NULL Or Nivel3.Cd_Nivel3 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel3.Nm_ContaGerencial)")
        lsbConsultaSQL.AppendLine("       End +")
        lsbConsultaSQL.AppendLine("       Case When Nivel4.Cd_Nivel4 IS NULL Or Nivel4.Cd_Nivel4 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel4.Nm_ContaGerencial)")
        lsbConsultaSQL.AppendLine("       End + ")
        lsbConsultaSQL.AppendLine("       Case When Nivel5.Cd_Nivel5 IS NULL Or Nivel5.Cd_Nivel5 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel5.Nm_ContaGerencial)")
        lsbConsultaSQL.AppendLine("       End  As NmConta,")
        ' BINARY_CHECKSUM(*) covers every column of every table in the FROM clause, joined rows
        ' included. A change to the account, its Despesa, its ContaDRE or an ancestor row
        ' therefore changes the value. _obterNoCheckSumSQLSelect repeats the same FROM and joins,
        ' so its value is comparable with this one for the same account.
        lsbConsultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lsbConsultaSQL.AppendLine("FROM   ContaGerencial")
        ' LEFT JOINs keep accounts that have no Despesa or ContaDRE; the Dt_Lancamento and
        ' Ds_ContaDRE columns then come back NULL.
        lsbConsultaSQL.AppendLine("       LEFT JOIN Despesa On Despesa.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                 And Despesa.Cd_Despesa = ContaGerencial.Cd_Despesa")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaDRE On ContaDRE.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                 And ContaDRE.Cd_ContaDRE = ContaGerencial.Cd_ContaDRE")
        ' Each NivelN alias is the ancestor at depth N: it shares the first N codes with the
        ' account and has every deeper code NULL or 0. For account 3.1.2, Nivel1 is row 3, Nivel2
        ' is row 3.1 and Nivel3 is the account itself, while Nivel4 and Nivel5 add nothing to the
        ' label. If two rows carry the same codes, the account row comes back once per match.
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaGerencial As Nivel1 ON Nivel1.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel1.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And (Nivel1.Cd_Nivel2 IS NULL Or Nivel1.Cd_Nivel2 = 0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel1.Cd_Nivel3 IS NULL Or Nivel1.Cd_Nivel3 = 0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel1.Cd_Nivel4 IS NULL Or Nivel1.Cd_Nivel4 = 0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel1.Cd_Nivel5 IS NULL Or Nivel1.Cd_Nivel5 = 0)")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaGerencial As Nivel2 ON Nivel2.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel2.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel2.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And (Nivel2.Cd_Nivel3 IS NULL Or Nivel2.Cd_Nivel3 =0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel2.Cd_Nivel4 IS NULL Or Nivel2.Cd_Nivel4 =0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel2.Cd_Nivel5 IS NULL Or Nivel2.Cd_Nivel5 =0)")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaGerencial As Nivel3 ON Nivel3.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel3.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel3.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And Nivel3.Cd_Nivel3 = ContaGerencial.Cd_Nivel3")
        lsbConsultaSQL.AppendLine("                  And (Nivel3.Cd_Nivel4 IS NULL Or Nivel3.Cd_Nivel4 =0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel3.Cd_Nivel5 IS NULL Or Nivel3.Cd_Nivel5 =0)")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaGerencial As Nivel4 ON Nivel4.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel4.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel4.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And Nivel4.Cd_Nivel3 = ContaGerencial.Cd_Nivel3")
        lsbConsultaSQL.AppendLine("                  And Nivel4.Cd_Nivel4 = ContaGerencial.Cd_Nivel4")
        lsbConsultaSQL.AppendLine("                  And (Nivel4.Cd_Nivel5 IS NULL Or Nivel4.Cd_Nivel5 =0)")
        ' Nivel5 must match all five codes, so for a level-5 account it is the account row itself.
        lsbConsultaSQL.AppendLine("      LEFT JOIN ContaGerencial As Nivel5 ON Nivel5.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel3 = ContaGerencial.Cd_Nivel3")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel4 = ContaGerencial.Cd_Nivel4")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel5 = ContaGerencial.Cd_Nivel5")

        lbContemParametro = False
        ' CdContaGerencial narrows the list to one account id; 0 leaves every account in.
        If CdContaGerencial <> 0 Then

            If lbContemParametro = False Then
                lsbConsultaSQL.AppendLine("WHERE    ")
                lbContemParametro = True
            Else
                lsbConsultaSQL.AppendLine("         And ")
            End If

            lsbConsultaSQL.AppendLine("ContaGerencial.Cd_ContaGerencial=@CdContaGerencial")
        End If

        If CdPessoaUsuaria <> 0 Then

            If lbContemParametro = False Then
                lsbConsultaSQL.AppendLine("WHERE    ")
                lbContemParametro = True
            Else
                lsbConsultaSQL.AppendLine("         And ")
            End If

            lsbConsultaSQL.AppendLine("ContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The name is compared with LIKE, so wildcards inside the bound value take effect:
        ' '%Caixa%' matches any name containing Caixa, while a value without wildcards needs the
        ' whole name. Here WHERE is written with Append, so the condition lands on the same text
        ' line; the SQL means the same either way.
        If NmContaGerencial <> String.Empty Then
            If lbContemParametro = False Then
                lsbConsultaSQL.Append("WHERE    ")
                lbContemParametro = True
            Else
                lsbConsultaSQL.Append("         And ")
            End If

            lsbConsultaSQL.AppendLine("ContaGerencial.Nm_ContaGerencial LIKE @NmContaGerencial")

        End If

        ' NoNivel is compared with Cd_Nivel1, so it selects a whole top-level branch: NoNivel = 4
        ' returns account 4 and every account below it.
        If NoNivel <> 0 Then
            If lbContemParametro = False Then
                lsbConsultaSQL.Append("WHERE    ")
                lbContemParametro = True
            Else
                lsbConsultaSQL.Append("         And ")
            End If

            lsbConsultaSQL.AppendLine("ContaGerencial.Cd_Nivel1 = @NoNivel")

        End If

        ' Only the default -1 skips this filter; binding @IcFolha = 0 or 1 keeps just the accounts
        ' with that Ic_Folha.
        If IcFolha <> -1 Then
            If lbContemParametro = False Then
                lsbConsultaSQL.AppendLine("WHERE    ")
                lbContemParametro = True
            Else
                lsbConsultaSQL.AppendLine("         And ")
            End If

            lsbConsultaSQL.AppendLine("ContaGerencial.Ic_Folha =@IcFolha")

        End If
        ' Sorting by ancestor codes puts a parent before its children, because SQL Server sorts
        ' NULL first in ascending order. Row 3, with no Nivel2 match, precedes 3.1, and 3.1
        ' precedes 3.1.2. Cd_ContaGerencial breaks ties between accounts with the same path.
        lsbConsultaSQL.AppendLine("Order By Nivel1.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("         ,Nivel2.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("         ,Nivel3.Cd_Nivel3")
        lsbConsultaSQL.AppendLine("         ,Nivel4.Cd_Nivel4")
        lsbConsultaSQL.AppendLine("         ,Nivel5.Cd_Nivel5")
        lsbConsultaSQL.AppendLine("         ,ContaGerencial.Cd_ContaGerencial")

        Return lsbConsultaSQL.ToString

    End Function


    ''' <summary>
    ''' Same columns, joins and ordering as _consultarSQLSelect, limited to the two key filters; the
    ''' ByRef arguments are only read. With both set, the WHERE uses the key pair that
    ''' _consultarSQLUpdate and _consultarSQLDelete use. With both 0, no WHERE is written and every
    ''' account is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim lsbConsultaSQL As New StringBuilder
        Dim lbContemParametro As Boolean

        lsbConsultaSQL.AppendLine("SELECT ")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_ContaDRE,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Despesa,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_LancDespesa,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel4,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel5,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Ic_Folha,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Ic_Sincronizado,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Nm_ContaGerencial,")
        lsbConsultaSQL.AppendLine("       Despesa.Dt_Lancamento,")
        lsbConsultaSQL.AppendLine("       ContaDRE.Ds_ContaDRE,")
        ' Same path expression as in _consultarSQLSelect; keeping both copies identical keeps
        ' NmConta the same whichever of the two queries produced the row.
        lsbConsultaSQL.AppendLine("       RTrim(Nivel1.Cd_Nivel1) +")
        lsbConsultaSQL.AppendLine("       Case When Nivel2.Cd_Nivel2 IS NULL Or Nivel2.Cd_Nivel2 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel2.Cd_Nivel2)")
        lsbConsultaSQL.AppendLine("       End +")
        lsbConsultaSQL.AppendLine("       Case When Nivel3.Cd_Nivel3 IS NULL Or Nivel3.Cd_Nivel3 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel3.Cd_Nivel3)")
        lsbConsultaSQL.AppendLine("       End +")
        lsbConsultaSQL.AppendLine("       Case When Nivel4.Cd_Nivel4 IS NULL Or Nivel4.Cd_Nivel4 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel4.Cd_Nivel4)")
        lsbConsultaSQL.AppendLine("       End + ")
        lsbConsultaSQL.AppendLine("       Case When Nivel5.Cd_Nivel5 IS NULL Or Nivel5.Cd_Nivel5 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel5.Cd_Nivel5)")
        lsbConsultaSQL.AppendLine("       End + ")
        lsbConsultaSQL.AppendLine("       ' - ' +")
        lsbConsultaSQL.AppendLine("       RTrim(Nivel1.Nm_ContaGerencial) +")
        lsbConsultaSQL.AppendLine("       Case When Nivel2.Cd_Nivel2 IS NULL Or Nivel2.Cd_Nivel2 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel2.Nm_ContaGerencial)")
        lsbConsultaSQL.AppendLine("       End +")
        lsbConsultaSQL.AppendLine("       Case When Nivel3.Cd_Nivel3 IS NULL Or Nivel3.Cd_Nivel3 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel3.Nm_ContaGerencial)")
        lsbConsultaSQL.AppendLine("       End +")
        lsbConsultaSQL.AppendLine("       Case When Nivel4.Cd_Nivel4 IS NULL Or Nivel4.Cd_Nivel4 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel4.Nm_ContaGerencial)")
        lsbConsultaSQL.AppendLine("       End + ")
        lsbConsultaSQL.AppendLine("       Case When Nivel5.Cd_Nivel5 IS NULL Or Nivel5.Cd_Nivel5 = 0 Then ''")
        lsbConsultaSQL.AppendLine("       Else ' . ' + RTrim(Nivel5.Nm_ContaGerencial)")
        lsbConsultaSQL.AppendLine("       End  As NmConta,")
        ' The FROM list below has to stay identical to the one in _consultarSQLSelect and
        ' _obterNoCheckSumSQLSelect, since BINARY_CHECKSUM(*) depends on every joined column.
        lsbConsultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lsbConsultaSQL.AppendLine("FROM   ContaGerencial")
        lsbConsultaSQL.AppendLine("       LEFT JOIN Despesa On Despesa.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                 And Despesa.Cd_Despesa = ContaGerencial.Cd_Despesa")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaDRE On ContaDRE.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                 And ContaDRE.Cd_ContaDRE = ContaGerencial.Cd_ContaDRE")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaGerencial As Nivel1 ON Nivel1.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel1.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And (Nivel1.Cd_Nivel2 IS NULL Or Nivel1.Cd_Nivel2 = 0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel1.Cd_Nivel3 IS NULL Or Nivel1.Cd_Nivel3 = 0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel1.Cd_Nivel4 IS NULL Or Nivel1.Cd_Nivel4 = 0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel1.Cd_Nivel5 IS NULL Or Nivel1.Cd_Nivel5 = 0)")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaGerencial As Nivel2 ON Nivel2.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel2.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel2.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And (Nivel2.Cd_Nivel3 IS NULL Or Nivel2.Cd_Nivel3 =0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel2.Cd_Nivel4 IS NULL Or Nivel2.Cd_Nivel4 =0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel2.Cd_Nivel5 IS NULL Or Nivel2.Cd_Nivel5 =0)")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaGerencial As Nivel3 ON Nivel3.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel3.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel3.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And Nivel3.Cd_Nivel3 = ContaGerencial.Cd_Nivel3")
        lsbConsultaSQL.AppendLine("                  And (Nivel3.Cd_Nivel4 IS NULL Or Nivel3.Cd_Nivel4 =0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel3.Cd_Nivel5 IS NULL Or Nivel3.Cd_Nivel5 =0)")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaGerencial As Nivel4 ON Nivel4.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel4.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel4.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And Nivel4.Cd_Nivel3 = ContaGerencial.Cd_Nivel3")
        lsbConsultaSQL.AppendLine("                  And Nivel4.Cd_Nivel4 = ContaGerencial.Cd_Nivel4")
        lsbConsultaSQL.AppendLine("                  And (Nivel4.Cd_Nivel5 IS NULL Or Nivel4.Cd_Nivel5 =0)")
        lsbConsultaSQL.AppendLine("      LEFT JOIN ContaGerencial As Nivel5 ON Nivel5.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel3 = ContaGerencial.Cd_Nivel3")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel4 = ContaGerencial.Cd_Nivel4")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel5 = ContaGerencial.Cd_Nivel5")

        ' Same WHERE building as in _consultarSQLSelect: the first filter present writes WHERE and
        ' the second writes And.
        lbContemParametro = False
        If CdContaGerencial <> 0 Then

            If lbContemParametro = False Then
                lsbConsultaSQL.AppendLine("WHERE    ")
                lbContemParametro = True
            Else
                lsbConsultaSQL.AppendLine("         And ")
            End If

            lsbConsultaSQL.AppendLine("ContaGerencial.Cd_ContaGerencial=@CdContaGerencial")
        End If

        If CdPessoaUsuaria <> 0 Then

            If lbContemParametro = False Then
                lsbConsultaSQL.AppendLine("WHERE    ")
                lbContemParametro = True
            Else
                lsbConsultaSQL.AppendLine("         And ")
            End If

            lsbConsultaSQL.AppendLine("ContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        lsbConsultaSQL.AppendLine("Order By Nivel1.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("         ,Nivel2.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("         ,Nivel3.Cd_Nivel3")
        lsbConsultaSQL.AppendLine("         ,Nivel4.Cd_Nivel4")
        lsbConsultaSQL.AppendLine("         ,Nivel5.Cd_Nivel5")
        lsbConsultaSQL.AppendLine("         ,ContaGerencial.Cd_ContaGerencial")

        Return lsbConsultaSQL.ToString

    End Function

    Friend Shared Function _contasTreeViewSQLSelect(ByVal CdPessoaUsuaria As Integer, _
                                                    ByVal DtInIcial As Date, _
                                                    ByVal DtInFinal As Date) As String
        Dim lsbConsultaSQL As New StringBuilder

        ' Removes tables left from an earlier run on the same connection, because SELECT ... INTO
        ' fails when the table already exists. The name is matched with LIKE because SQL Server
        ' stores a local temporary table in tempdb under its name plus a padded suffix.
        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#NivelA%') DROP TABLE #NivelA")
        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#NivelB%') DROP TABLE #NivelB")
        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#NivelC%') DROP TABLE #NivelC")
        lsbConsultaSQL.AppendLine("")

        lsbConsultaSQL.AppendLine("SELECT   Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("         Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("         Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("         Nm_ContaGerencial,")

        ' A top-level account's paid total sums the negative entries in the period whose account
        ' shares its Cd_Nivel1 and has a Cd_Nivel2. That covers every descendant but not the top
        ' account itself. IsNull turns "no entries" into 0 so the zero-row DELETE can remove the
        ' node. Entries of -100 on 3.1, -50 on 3.1.2 and +80 on 3.2 give account 3 Vl_Pago -150
        ' and Vl_Recebido 80.
        lsbConsultaSQL.AppendLine("         IsNull((SELECT Sum(A.Vl_LancamentoFluxoCaixa)")
        lsbConsultaSQL.AppendLine("                 FROM    LancamentoFluxoCaixa As A")
        lsbConsultaSQL.AppendLine("                         INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                                And B.Cd_ContaGerencial = A.Cd_ContaGerencial")
        lsbConsultaSQL.AppendLine("                 WHERE  A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("                        And A.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
        lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                        And (NOT B.Cd_Nivel2 IS NULL)")
        lsbConsultaSQL.AppendLine("                        And (NOT B.Cd_Nivel2 IS NULL)")
        ' The < 0 test here and >= 0 in the received column place each entry in exactly one total;
        ' an entry of 0 lands in Vl_Recebido and adds nothing.
        lsbConsultaSQL.AppendLine("                        And A.Vl_LancamentoFluxoCaixa < 0")
        lsbConsultaSQL.AppendLine("                        And A.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)),0) As Vl_Pago,")
        lsbConsultaSQL.AppendLine("         IsNull((SELECT Sum(A.Vl_LancamentoFluxoCaixa)")
        lsbConsultaSQL.AppendLine("                 FROM   LancamentoFluxoCaixa As A")
        lsbConsultaSQL.AppendLine("                        INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                                                 And B.Cd_ContaGerencial = A.Cd_ContaGerencial")
        lsbConsultaSQL.AppendLine("                 WHERE  A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("                        And A.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
        lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                        And (NOT B.Cd_Nivel2 IS NULL)")
        lsbConsultaSQL.AppendLine("                        And (NOT B.Cd_Nivel2 IS NULL)")
        lsbConsultaSQL.AppendLine("                        And A.Vl_LancamentoFluxoCaixa >= 0")
        lsbConsultaSQL.AppendLine("                        And A.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)),0) As Vl_Recebido")
        ' SELECT ... INTO creates #NivelA on the fly with the column types of this select.
        lsbConsultaSQL.AppendLine("INTO    #NivelA")
        lsbConsultaSQL.AppendLine("FROM    ContaGerencial")
        lsbConsultaSQL.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Top-level accounts are those with NULL in both Cd_Nivel2 and Cd_Nivel3; this script
        ' tests for NULL only, not for 0.
        lsbConsultaSQL.AppendLine("        And Cd_Nivel2 IS NULL")
        lsbConsultaSQL.AppendLine("        And Cd_Nivel3 IS NULL")
        lsbConsultaSQL.AppendLine("")

        lsbConsultaSQL.AppendLine("SELECT    Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("          Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("          Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("          Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("          Nm_ContaGerencial,")
        ' For a level-2 account, the subquery must match both Cd_Nivel1 and Cd_Nivel2. The total
        ' therefore covers the account itself and everything beneath it: 3.1 sums entries on 3.1,
        ' 3.1.1, 3.1.2 and deeper.
        lsbConsultaSQL.AppendLine("          IsNull((SELECT Sum(A.Vl_LancamentoFluxoCaixa)")
        lsbConsultaSQL.AppendLine("                 FROM   LancamentoFluxoCaixa As A")
        lsbConsultaSQL.AppendLine("                        INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                                                 And B.Cd_ContaGerencial = A.Cd_ContaGerencial")
        lsbConsultaSQL.AppendLine("                 WHERE   A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("                         And A.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
        lsbConsultaSQL.AppendLine("                         And B.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                         And B.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                         And (NOT B.Cd_Nivel2 IS NULL)")
        lsbConsultaSQL.AppendLine("                         And A.Vl_LancamentoFluxoCaixa < 0")
        lsbConsultaSQL.AppendLine("                         And A.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)),0) As Vl_Pago,")
        lsbConsultaSQL.AppendLine("          IsNull((SELECT Sum(A.Vl_LancamentoFluxoCaixa)")
        lsbConsultaSQL.AppendLine("                  FROM   LancamentoFluxoCaixa As A")
        lsbConsultaSQL.AppendLine("                         INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                                                  And B.Cd_ContaGerencial = A.Cd_ContaGerencial")
        lsbConsultaSQL.AppendLine("                  WHERE A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("                        And A.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
        lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                        And (NOT B.Cd_Nivel2 IS NULL)")
        lsbConsultaSQL.AppendLine("                        And A.Vl_LancamentoFluxoCaixa >= 0")
        lsbConsultaSQL.AppendLine("                        And A.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)),0) As Vl_Recebido")
        lsbConsultaSQL.AppendLine("INTO     #NivelB")
        lsbConsultaSQL.AppendLine("FROM     ContaGerencial")
        lsbConsultaSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("         And (NOT Cd_Nivel2 IS NULL)")
        lsbConsultaSQL.AppendLine("         And Cd_Nivel3 IS NULL")
        lsbConsultaSQL.AppendLine("")

        ' Depth 3 is totalled with a grouped INNER JOIN, so only entries posted directly to the
        ' account count. An account with no entry in the period gets no row at all. Each group has
        ' at least one entry and the CASE yields 0 otherwise, so both sums are filled.
        lsbConsultaSQL.AppendLine("SELECT   ContaGerencial.Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Nm_ContaGerencial,")
        lsbConsultaSQL.AppendLine("         Sum(Case When LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa < 0 Then LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa")
        lsbConsultaSQL.AppendLine("                  Else 0")
        lsbConsultaSQL.AppendLine("         End) As Vl_Pago,")
        lsbConsultaSQL.AppendLine("         Sum(Case When LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa >= 0 Then LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa")
        lsbConsultaSQL.AppendLine("                  Else 0")
        lsbConsultaSQL.AppendLine("         End) As Vl_Recebido")
        lsbConsultaSQL.AppendLine("INTO     #NivelC")
        lsbConsultaSQL.AppendLine("FROM     ContaGerencial")
        lsbConsultaSQL.AppendLine("         INNER JOIN LancamentoFluxoCaixa ON LancamentoFluxoCaixa.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                                        And LancamentoFluxoCaixa.Cd_ContaGerencial = ContaGerencial.Cd_ContaGerencial")
        lsbConsultaSQL.AppendLine("WHERE    ContaGerencial.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("         And (NOT ContaGerencial.Cd_Nivel2 IS NULL)")
        lsbConsultaSQL.AppendLine("         And (NOT ContaGerencial.Cd_Nivel3 IS NULL)")
        lsbConsultaSQL.AppendLine("         And LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
        lsbConsultaSQL.AppendLine("         And LancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)")
        lsbConsultaSQL.AppendLine("GROUP BY ContaGerencial.Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Nm_ContaGerencial")
        lsbConsultaSQL.AppendLine("")

        ' Only nodes with both totals at exactly 0 are removed: a node with -50 paid and +50
        ' received stays, since each column is non-zero.
        lsbConsultaSQL.AppendLine("DELETE")
        lsbConsultaSQL.AppendLine("FROM   #NivelA")
        lsbConsultaSQL.AppendLine("WHERE  Vl_Pago = 0 And Vl_Recebido = 0")
        lsbConsultaSQL.AppendLine("")
        lsbConsultaSQL.AppendLine("DELETE")
        lsbConsultaSQL.AppendLine("FROM   #NivelB")
        lsbConsultaSQL.AppendLine("WHERE  Vl_Pago = 0 And Vl_Recebido = 0")
        lsbConsultaSQL.AppendLine("")
        lsbConsultaSQL.AppendLine("DELETE")
        lsbConsultaSQL.AppendLine("FROM   #NivelC")
        lsbConsultaSQL.AppendLine("WHERE  Vl_Pago = 0 And Vl_Recebido = 0")
        lsbConsultaSQL.AppendLine("")

        ' The three parts share one column layout, with NULL filling the levels a part lacks.
        ' Ds_Nivel tells the caller the depth of each row and is the value _contasSQLSelect
        ' expects in DsNivel. Labels come from the codes: depth 3 with codes 3, 1, 2 and name X
        ' reads '3.1.2 - X'.
        lsbConsultaSQL.AppendLine("SELECT  Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("        Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("        'A' As Ds_Nivel,")
        lsbConsultaSQL.AppendLine("        Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("        NULL As Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("        NULL As Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("        Convert(Varchar,Cd_Nivel1) + ' - ' + Nm_ContaGerencial As Nm_ContaGerencial")
        lsbConsultaSQL.AppendLine("FROM    #NivelA")
        lsbConsultaSQL.AppendLine("")
        ' UNION also merges exact duplicate rows. Rows from different parts always differ in
        ' Ds_Nivel, so a merge can only happen inside one part.
        lsbConsultaSQL.AppendLine("UNION")
        lsbConsultaSQL.AppendLine("")
        lsbConsultaSQL.AppendLine("SELECT  Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("        Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("        'B' As Ds_Nivel,")
        lsbConsultaSQL.AppendLine("        Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("        Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("        NULL As Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("        Convert(Varchar,Cd_Nivel1) + '.' + Convert(Varchar,Cd_Nivel2) + ' - ' + Nm_ContaGerencial As Nm_ContaGerencial")
        lsbConsultaSQL.AppendLine("FROM    #NivelB")
        lsbConsultaSQL.AppendLine("")
        lsbConsultaSQL.AppendLine("UNION")
        lsbConsultaSQL.AppendLine("")
        lsbConsultaSQL.AppendLine("SELECT  Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("        Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("        'C' As Ds_Nivel,")
        lsbConsultaSQL.AppendLine("        Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("        Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("        Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("        Convert(Varchar,Cd_Nivel1) + '.' + Convert(Varchar,Cd_Nivel2) + '.' + Convert(Varchar,Cd_Nivel3) + ' - ' + Nm_ContaGerencial As Nm_ContaGerencial")
        lsbConsultaSQL.AppendLine("FROM    #NivelC")
        lsbConsultaSQL.AppendLine("")
        ' ORDER BY applies to the whole union, and NULL sorts first. So 3 (NULL, NULL) comes
        ' before 3.1 (1, NULL), which comes before 3.1.2, giving parents before their children.
        lsbConsultaSQL.AppendLine("ORDER BY Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("Cd_Nivel3")
        lsbConsultaSQL.AppendLine("")
        ' The tables are dropped after the final SELECT has produced its rows; the guards at the
        ' top cover a run that stopped before reaching this point.
        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#NivelA%') DROP TABLE #NivelA")
        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#NivelB%') DROP TABLE #NivelB")
        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#NivelC%') DROP TABLE #NivelC")

        Return lsbConsultaSQL.ToString
    End Function

    ''' <summary>
    ''' Builds the detail list for one node picked from the cash-flow tree, with DsNivel carrying
    ''' the node's tag. 'A' lists the level-2 accounts under CdNivel1, 'B' the level-3 accounts
    ''' under CdNivel1.CdNivel2, and 'C' the single entries of account CdNivel1.CdNivel2.CdNivel3.
    ''' Any other value inserts nothing and gives an empty result. Each branch also adds entries
    ''' that have no account, placed under the fixed codes 5 and 1, and all rows pass through
    ''' #TempFluxoCaixa.
    ''' </summary>
    Friend Shared Function _contasSQLSelect(ByVal CdPessoaUsuaria As Integer, _
                                                    ByVal DtInIcial As Date, _
                                                    ByVal DtInFinal As Date, _
                                                    ByVal DsNivel As String, _
                                                    ByVal CdNivel1 As Integer, _
                                                    ByVal CdNivel2 As Integer, _
                                                    ByVal CdNivel3 As Integer) As String
        Dim lsbConsultaSQL As New StringBuilder

        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#TempFluxoCaixa%') DROP TABLE #TempFluxoCaixa")
        ' An explicit definition, rather than SELECT ... INTO, lets two inserts from different
        ' sources fill one table. Vl_Pago and Vl_Recebido are Decimal(13,4), which holds 9 digits
        ' before the point, so a total of 1,000,000,000 or more fails the insert with an overflow.
        lsbConsultaSQL.AppendLine("Create Table #TempFluxoCaixa(")
        lsbConsultaSQL.AppendLine("                Cd_PessoaUsuaria Int NULL,")
        lsbConsultaSQL.AppendLine("                Cd_ContaGerencial Int NULL,")
        lsbConsultaSQL.AppendLine("                Cd_Nivel1 Int NULL,")
        lsbConsultaSQL.AppendLine("                Cd_Nivel2 Int NULL,")
        lsbConsultaSQL.AppendLine("                Cd_Nivel3 Int Null,")
        lsbConsultaSQL.AppendLine("                Nm_ContaGerencial Varchar(800) NULL,")
        lsbConsultaSQL.AppendLine("                Vl_Pago Decimal(13,4) NULL,")
        lsbConsultaSQL.AppendLine("                Vl_Recebido Decimal(13,4))")
        lsbConsultaSQL.AppendLine("")

        ' Node 'A', a top-level account: one row per level-2 child, with totals over that child's
        ' whole subtree, computed the way #NivelB does in _contasTreeViewSQLSelect.
        If DsNivel = "A" Then
            lsbConsultaSQL.AppendLine("Insert Into #TempFluxoCaixa")
            lsbConsultaSQL.AppendLine("SELECT   Cd_PessoaUsuaria,")
            lsbConsultaSQL.AppendLine("         Cd_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         Cd_Nivel1,")
            lsbConsultaSQL.AppendLine("         Cd_Nivel2,")
            lsbConsultaSQL.AppendLine("         Cd_Nivel3,")
            ' Child labels show two levels, for example '3.1 - Vendas'.
            lsbConsultaSQL.AppendLine("         Convert(Varchar,Cd_Nivel1) + '.' + Convert(Varchar,Cd_Nivel2) + ' - ' + Nm_ContaGerencial As Nm_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         IsNull((SELECT Sum(A.Vl_LancamentoFluxoCaixa)")
            lsbConsultaSQL.AppendLine("                 FROM   LancamentoFluxoCaixa As A")
            lsbConsultaSQL.AppendLine("                        INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("                                   And B.Cd_ContaGerencial = A.Cd_ContaGerencial")
            lsbConsultaSQL.AppendLine("                 WHERE  A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("                        And A.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
            lsbConsultaSQL.AppendLine("                        And (NOT B.Cd_Nivel2 IS NULL)")
            lsbConsultaSQL.AppendLine("                        And A.Vl_LancamentoFluxoCaixa < 0")
            lsbConsultaSQL.AppendLine("                        And A.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)),0) As Vl_Pago,")
            lsbConsultaSQL.AppendLine("         IsNull((SELECT Sum(A.Vl_LancamentoFluxoCaixa)")
            lsbConsultaSQL.AppendLine("                 FROM   LancamentoFluxoCaixa As A")
            lsbConsultaSQL.AppendLine("                        INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("                                   And B.Cd_ContaGerencial = A.Cd_ContaGerencial")
            lsbConsultaSQL.AppendLine("                 WHERE  A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("                        And A.Dt_LancamentoFluxoCaixa Between  @DtInIcial And @DtInFinal")
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
            lsbConsultaSQL.AppendLine("                        And (NOT B.Cd_Nivel2 IS NULL)")
            lsbConsultaSQL.AppendLine("                        And A.Vl_LancamentoFluxoCaixa >= 0")
            lsbConsultaSQL.AppendLine("                        And A.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)),0) As Vl_Recebido")
            lsbConsultaSQL.AppendLine("FROM     ContaGerencial")
            lsbConsultaSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("         And Cd_Nivel1 = @CdNivel1")
            lsbConsultaSQL.AppendLine("         And (NOT Cd_Nivel2 IS NULL)")
            lsbConsultaSQL.AppendLine("         And Cd_Nivel3 IS NULL")
            lsbConsultaSQL.AppendLine("")

            ' Adds one row for entries without an account, coded 0, 5 and 1 so it behaves as node
            ' 5.1 with the fixed label in the select. EmpresaUsuaria only provides the row for the
            ' user, and the amounts come from the subqueries. The test 5 = @CdNivel1 shows the row
            ' only under top-level node 5: with @CdNivel1 = 3 the WHERE is false and nothing is
            ' inserted.
            lsbConsultaSQL.AppendLine("Insert Into #TempFluxoCaixa")
            lsbConsultaSQL.AppendLine("SELECT   Cd_PessoaUsuaria,")
            lsbConsultaSQL.AppendLine("         0 As Cd_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         5 As Cd_Nivel1,")
            lsbConsultaSQL.AppendLine("         1 As Cd_Nivel2,")
            lsbConsultaSQL.AppendLine("         NULL As Cd_Nivel3,")
            lsbConsultaSQL.AppendLine("         'CONTA NÃO IDENTIFICADA' As Nm_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         IsNull((SELECT  Sum(A.Vl_LancamentoFluxoCaixa)")
            lsbConsultaSQL.AppendLine("                 FROM    LancamentoFluxoCaixa As A")
            lsbConsultaSQL.AppendLine("                 WHERE   A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("                         And A.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
            ' A.Cd_ContaGerencial IS NULL picks entries with no account, so this subquery needs no
            ' join to ContaGerencial.
            lsbConsultaSQL.AppendLine("                         And A.Cd_ContaGerencial IS NULL")
            lsbConsultaSQL.AppendLine("                         And A.Vl_LancamentoFluxoCaixa < 0")
            lsbConsultaSQL.AppendLine("                         And A.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)),0) As Vl_Pago,")
            lsbConsultaSQL.AppendLine("         IsNull((SELECT  Sum(A.Vl_LancamentoFluxoCaixa)")
            lsbConsultaSQL.AppendLine("                 FROM    LancamentoFluxoCaixa As A")
            lsbConsultaSQL.AppendLine("                 WHERE   A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("                         And A.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
            lsbConsultaSQL.AppendLine("                         And A.Cd_ContaGerencial IS NULL")
            lsbConsultaSQL.AppendLine("                         And A.Vl_LancamentoFluxoCaixa >= 0")
            lsbConsultaSQL.AppendLine("                         And A.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)),0) As Vl_Recebido")
            lsbConsultaSQL.AppendLine("FROM     EmpresaUsuaria")
            lsbConsultaSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("         And 5 = @CdNivel1")
            lsbConsultaSQL.AppendLine("")
        ElseIf DsNivel = "B" Then
            lsbConsultaSQL.AppendLine("Insert Into #TempFluxoCaixa")
            lsbConsultaSQL.AppendLine("SELECT   Cd_PessoaUsuaria,")
            lsbConsultaSQL.AppendLine("         Cd_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         Cd_Nivel1,")
            lsbConsultaSQL.AppendLine("         Cd_Nivel2,")
            lsbConsultaSQL.AppendLine("         Cd_Nivel3,")
            lsbConsultaSQL.AppendLine("         Convert(Varchar,Cd_Nivel1) + '.' + Convert(Varchar,Cd_Nivel2) + '.' + Convert(Varchar,Cd_Nivel3) + ' - ' + Nm_ContaGerencial As Nm_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         IsNull((SELECT Sum(A.Vl_LancamentoFluxoCaixa)")
            lsbConsultaSQL.AppendLine("                 FROM   LancamentoFluxoCaixa As A")
            lsbConsultaSQL.AppendLine("                        INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("                                   And B.Cd_ContaGerencial = A.Cd_ContaGerencial")
            lsbConsultaSQL.AppendLine("                 WHERE  A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("                        And A.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel3 = ContaGerencial.Cd_Nivel3")
            lsbConsultaSQL.AppendLine("                        And A.Vl_LancamentoFluxoCaixa < 0")
            lsbConsultaSQL.AppendLine("                        And A.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)),0) As Vl_Pago,")
            lsbConsultaSQL.AppendLine("         IsNull((SELECT Sum(A.Vl_LancamentoFluxoCaixa)")
            lsbConsultaSQL.AppendLine("                 FROM   LancamentoFluxoCaixa As A")
            lsbConsultaSQL.AppendLine("                        INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("                                   And B.Cd_ContaGerencial = A.Cd_ContaGerencial")
            lsbConsultaSQL.AppendLine("                 WHERE  A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("                        And A.Dt_LancamentoFluxoCaixa Between  @DtInIcial And @DtInFinal")
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel3 = ContaGerencial.Cd_Nivel3")
            lsbConsultaSQL.AppendLine("                        And A.Vl_LancamentoFluxoCaixa >= 0")
            lsbConsultaSQL.AppendLine("                        And A.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)),0) As Vl_Recebido")
            lsbConsultaSQL.AppendLine("FROM     ContaGerencial")
            lsbConsultaSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("         And Cd_Nivel1 = @CdNivel1")
            lsbConsultaSQL.AppendLine("         And Cd_Nivel2 = @CdNivel2")
            lsbConsultaSQL.AppendLine("         And (NOT Cd_Nivel3 IS NULL)")
            lsbConsultaSQL.AppendLine("")

            ' Under node 5.1 the unassigned entries are split by type: one row per
            ' TipoLancamentoFluxoCaixa of the user, with the type code as Cd_Nivel3 and the type
            ' text as label. A type with no entries in the period gets 0 in both columns and is
            ' dropped by the final filter. So are types 11 and 13, which the subqueries exclude.
            ' The tests on @CdNivel1 and @CdNivel2 limit this insert to node 5.1.
            lsbConsultaSQL.AppendLine("Insert Into #TempFluxoCaixa")
            lsbConsultaSQL.AppendLine("SELECT   EmpresaUsuaria.Cd_PessoaUsuaria,")
            lsbConsultaSQL.AppendLine("         0 As Cd_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         5 As Cd_Nivel1,")
            lsbConsultaSQL.AppendLine("         1 As Cd_Nivel2,")
            lsbConsultaSQL.AppendLine("         TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa As Cd_Nivel3,")
            lsbConsultaSQL.AppendLine("         TipoLancamentoFluxoCaixa.Ds_TipoLancamentoFluxoCaixa As Nm_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         IsNull((SELECT  Sum(A.Vl_LancamentoFluxoCaixa)")
            lsbConsultaSQL.AppendLine("                 FROM    LancamentoFluxoCaixa As A")
            lsbConsultaSQL.AppendLine("                 WHERE   A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("                         And A.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
            lsbConsultaSQL.AppendLine("                         And A.Cd_ContaGerencial IS NULL")
            ' Ties each subquery to the type row of the outer select, so every type gets only its
            ' own entries.
            lsbConsultaSQL.AppendLine("						 And A.Cd_TipoLancamentoFluxoCaixa = TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa")
            lsbConsultaSQL.AppendLine("                         And A.Vl_LancamentoFluxoCaixa < 0")
            lsbConsultaSQL.AppendLine("                         And A.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)),0) As Vl_Pago,")
            lsbConsultaSQL.AppendLine("         IsNull((SELECT  Sum(A.Vl_LancamentoFluxoCaixa)")
            lsbConsultaSQL.AppendLine("                 FROM    LancamentoFluxoCaixa As A")
            lsbConsultaSQL.AppendLine("                 WHERE   A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("                         And A.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
            lsbConsultaSQL.AppendLine("                         And A.Cd_ContaGerencial IS NULL")
            lsbConsultaSQL.AppendLine("						 And A.Cd_TipoLancamentoFluxoCaixa = TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa")
            lsbConsultaSQL.AppendLine("                         And A.Vl_LancamentoFluxoCaixa >= 0")
            lsbConsultaSQL.AppendLine("                         And A.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)),0) As Vl_Recebido")
            lsbConsultaSQL.AppendLine("FROM     EmpresaUsuaria")
            lsbConsultaSQL.AppendLine("         INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("         And 5 = @CdNivel1")
            lsbConsultaSQL.AppendLine("		 And 1 = @CdNivel2")
            lsbConsultaSQL.AppendLine("")

        ElseIf DsNivel = "C" Then
            lsbConsultaSQL.AppendLine("Insert Into #TempFluxoCaixa")
            lsbConsultaSQL.AppendLine("SELECT   LancamentoFluxoCaixa.Cd_PessoaUsuaria,")
            lsbConsultaSQL.AppendLine("         LancamentoFluxoCaixa.Cd_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel1,")
            lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel2,")
            lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel3,")
            lsbConsultaSQL.AppendLine("         IsNull(LanCcBancaria.Ds_Historico,LanCaixaGeral.Ds_Historico) As Nm_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         Case When LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa <= 0 Then LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa")
            lsbConsultaSQL.AppendLine("              Else 0")
            lsbConsultaSQL.AppendLine("         End As Vl_Pago,")
            lsbConsultaSQL.AppendLine("         Case When LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa > 0 Then LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa")
            lsbConsultaSQL.AppendLine("              Else 0")
            lsbConsultaSQL.AppendLine("         End As Vl_Recebido")
            lsbConsultaSQL.AppendLine("FROM     LancamentoFluxoCaixa")
            lsbConsultaSQL.AppendLine("         INNER JOIN ContaGerencial ON ContaGerencial.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("                    And ContaGerencial.Cd_ContaGerencial = LancamentoFluxoCaixa.Cd_ContaGerencial")
            lsbConsultaSQL.AppendLine("         LEFT JOIN  LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("                    And LanCcBancaria.No_LanCcBancaria = LancamentoFluxoCaixa.No_LanCcBancaria")
            lsbConsultaSQL.AppendLine("         LEFT JOIN  LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("                    And LanCaixaGeral.No_LancamentoCaixaGeral = LancamentoFluxoCaixa.No_LancamentoCaixaGeral")
            lsbConsultaSQL.AppendLine("WHERE    LancamentoFluxoCaixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("         And LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
            ' The account is identified by its three level codes rather than by Cd_ContaGerencial,
            ' so every account carrying codes @CdNivel1.@CdNivel2.@CdNivel3 contributes entries.
            lsbConsultaSQL.AppendLine("         And ContaGerencial.Cd_Nivel1 = @CdNivel1")
            lsbConsultaSQL.AppendLine("         And ContaGerencial.Cd_Nivel2 = @CdNivel2")
            lsbConsultaSQL.AppendLine("         And ContaGerencial.Cd_Nivel3 = @CdNivel3")
            lsbConsultaSQL.AppendLine("         And LancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)")
            lsbConsultaSQL.AppendLine("")

            ' For node 5.1.N, the detail is the unassigned entries of type N, matched through
            ' Cd_TipoLancamentoFluxoCaixa = @CdNivel3.
            lsbConsultaSQL.AppendLine("Insert Into #TempFluxoCaixa")
            lsbConsultaSQL.AppendLine("SELECT   LancamentoFluxoCaixa.Cd_PessoaUsuaria,")
            lsbConsultaSQL.AppendLine("         0 As Cd_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         5 As Cd_Nivel1,")
            lsbConsultaSQL.AppendLine("         1 As Cd_Nivel2,")
            lsbConsultaSQL.AppendLine("         Cd_TipoLancamentoFluxoCaixa As Cd_Nivel3,")
            lsbConsultaSQL.AppendLine("         IsNull(LanCcBancaria.Ds_Historico,LanCaixaGeral.Ds_Historico) As Nm_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         Case When LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa <= 0 Then LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa")
            lsbConsultaSQL.AppendLine("              Else 0")
            lsbConsultaSQL.AppendLine("         End As Vl_Pago,")
            lsbConsultaSQL.AppendLine("         Case When LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa > 0 Then LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa")
            lsbConsultaSQL.AppendLine("              Else 0")
            lsbConsultaSQL.AppendLine("         End As Vl_Recebido")
            lsbConsultaSQL.AppendLine("FROM     LancamentoFluxoCaixa")
            lsbConsultaSQL.AppendLine("         LEFT JOIN  LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("                    And LanCcBancaria.No_LanCcBancaria = LancamentoFluxoCaixa.No_LanCcBancaria")
            lsbConsultaSQL.AppendLine("         LEFT JOIN  LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("                    And LanCaixaGeral.No_LancamentoCaixaGeral = LancamentoFluxoCaixa.No_LancamentoCaixaGeral")
            lsbConsultaSQL.AppendLine("WHERE    LancamentoFluxoCaixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("         And 5 = @CdNivel1")
            lsbConsultaSQL.AppendLine("		 And 1 = @CdNivel2")
            lsbConsultaSQL.AppendLine("		 And Cd_TipoLancamentoFluxoCaixa =  @CdNivel3")
            lsbConsultaSQL.AppendLine("		 And LancamentoFluxoCaixa.Cd_ContaGerencial IS NULL")
            lsbConsultaSQL.AppendLine("		 And LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
            lsbConsultaSQL.AppendLine("		 And LancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)")
            lsbConsultaSQL.AppendLine("ORDER BY Nm_ContaGerencial")
            lsbConsultaSQL.AppendLine("")
        End If

        ' Select * returns the columns in CREATE TABLE order. ABS keeps a row when either column
        ' is non-zero, so a row is dropped only when both are 0 or NULL.
        lsbConsultaSQL.AppendLine("Select   *")
        lsbConsultaSQL.AppendLine("From     #TempFluxoCaixa")
        lsbConsultaSQL.AppendLine("Where    ABS(Vl_Pago) > 0")
        lsbConsultaSQL.AppendLine("         Or ABS(Vl_Recebido) > 0")
        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#TempFluxoCaixa%') DROP TABLE #TempFluxoCaixa")

        Return lsbConsultaSQL.ToString
    End Function

    ''' <summary>
    ''' Flat list of single cash-flow entries in the period. The first part lists entries tied to an
    ''' account, labelled with the account path. The second part lists entries without an account by type, labelled
    ''' '5.1.' plus the type: type 7 named X gives '5.1.7 - X'. The two filters are written into
    ''' both WHERE clauses, because each part of a UNION ALL is filtered on its own.
    ''' </summary>
    Friend Shared Function _contasTotalizadasSQLSelect(ByVal CdPessoaUsuaria As Integer, _
                                                    ByVal DtInIcial As Date, _
                                                    ByVal DtInFinal As Date, _
                                                    ByVal VlValor As Decimal, _
                                                    ByVal DsDescricao As String) As String
        Dim lsbConsultaSQL As New StringBuilder

        lsbConsultaSQL.AppendLine("SELECT LancamentoFluxoCaixa.Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("       LancamentoFluxoCaixa.Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel3,")
        ' Assigned entries are labelled with their account's three codes, for example '3.1.2 -
        ' Aluguel'.
        lsbConsultaSQL.AppendLine("       Convert(Varchar,Cd_Nivel1) + '.' + Convert(Varchar,Cd_Nivel2) + '.' + Convert(Varchar,Cd_Nivel3) + ' - ' + Nm_ContaGerencial As Nm_ContaGerencial,")
        ' Nm_Historico takes the bank entry's text when a LanCcBancaria row is linked and the cash
        ' entry's otherwise, and stays NULL when neither is linked.
        lsbConsultaSQL.AppendLine("       IsNull(LanCcBancaria.Ds_Historico,LanCaixaGeral.Ds_Historico) As Nm_Historico,")
        ' Splitting by sign puts one signed value in one column: -120 gives Vl_Pago -120 and
        ' Vl_Recebido 0, and 0 gives 0 in both.
        lsbConsultaSQL.AppendLine("       Case When LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa <= 0 Then LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa")
        lsbConsultaSQL.AppendLine("            Else 0")
        lsbConsultaSQL.AppendLine("       End As Vl_Pago,")
        lsbConsultaSQL.AppendLine("       Case When LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa > 0 Then LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa")
        lsbConsultaSQL.AppendLine("            Else 0")
        lsbConsultaSQL.AppendLine("       End As Vl_Recebido")
        lsbConsultaSQL.AppendLine("FROM   LancamentoFluxoCaixa")
        ' The INNER JOIN limits this part to entries whose account exists, while the second part
        ' takes only entries with NULL Cd_ContaGerencial, so UNION ALL cannot list one entry
        ' twice.
        lsbConsultaSQL.AppendLine("       INNER JOIN ContaGerencial ON ContaGerencial.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                               And ContaGerencial.Cd_ContaGerencial = LancamentoFluxoCaixa.Cd_ContaGerencial")
        lsbConsultaSQL.AppendLine("       LEFT JOIN  LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                               And LanCcBancaria.No_LanCcBancaria = LancamentoFluxoCaixa.No_LanCcBancaria")
        lsbConsultaSQL.AppendLine("       LEFT JOIN  LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                        And LanCaixaGeral.No_LancamentoCaixaGeral = LancamentoFluxoCaixa.No_LancamentoCaixaGeral")
        lsbConsultaSQL.AppendLine("WHERE LancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)")
        lsbConsultaSQL.AppendLine("      And LancamentoFluxoCaixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("      And LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
        ' 0 means no amount filter. Abs makes a bound @VlValor of 150 find both a payment of -150
        ' and a receipt of 150.
        If VlValor <> 0 Then
            lsbConsultaSQL.AppendLine("      And Abs(LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa) = @VlValor")
        End If

        ' An empty description means no filter. Otherwise an entry passes when either history text
        ' matches the bound LIKE pattern; a NULL text from a missing join simply fails its own
        ' half.
        If DsDescricao <> String.Empty Then
            lsbConsultaSQL.AppendLine("      And (LanCcBancaria.Ds_Historico Like @DsDescricao Or LanCaixaGeral.Ds_Historico Like @DsDescricao)")
        End If

        lsbConsultaSQL.AppendLine("UNION ALL")
        lsbConsultaSQL.AppendLine("SELECT LancamentoFluxoCaixa.Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("       LancamentoFluxoCaixa.Cd_ContaGerencial,")
        ' Unassigned entries get level codes 5, 1 and their type, the same codes _contasSQLSelect
        ' uses for the 5.1.N nodes, so a row here can be matched to those nodes.
        lsbConsultaSQL.AppendLine("       5 As Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("       1 As Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("       LancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa As Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("       '5.1.' + Convert(Varchar,LancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa) + ' - ' + TipoLancamentoFluxoCaixa.Ds_TipoLancamentoFluxoCaixa As Nm_ContaGerencial,")
        lsbConsultaSQL.AppendLine("       IsNull(LanCcBancaria.Ds_Historico,LanCaixaGeral.Ds_Historico) As Nm_Historico,")
        lsbConsultaSQL.AppendLine("       Case When LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa <= 0 Then LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa")
        lsbConsultaSQL.AppendLine("            Else 0")
        lsbConsultaSQL.AppendLine("       End As Vl_Pago,")
        lsbConsultaSQL.AppendLine("       Case When LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa > 0 Then LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa")
        lsbConsultaSQL.AppendLine("            Else 0")
        lsbConsultaSQL.AppendLine("       End As Vl_Recebido")
        lsbConsultaSQL.AppendLine("FROM   LancamentoFluxoCaixa")
        ' The INNER JOIN to TipoLancamentoFluxoCaixa lists an unassigned entry only when its type
        ' exists for the same user.
        lsbConsultaSQL.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                     And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = LancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa")
        lsbConsultaSQL.AppendLine("       LEFT JOIN  LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = LancamentoFluxoCaixa.No_LanCcBancaria")
        lsbConsultaSQL.AppendLine("       LEFT JOIN  LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And LanCaixaGeral.No_LancamentoCaixaGeral = LancamentoFluxoCaixa.No_LancamentoCaixaGeral")

        lsbConsultaSQL.AppendLine("WHERE LancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa NOT IN(11,13)")
        lsbConsultaSQL.AppendLine("      And LancamentoFluxoCaixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("      And LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa Between @DtInIcial And @DtInFinal")
        lsbConsultaSQL.AppendLine("      And LancamentoFluxoCaixa.Cd_ContaGerencial IS NULL")
        If VlValor <> 0 Then
            lsbConsultaSQL.AppendLine("      And Abs(LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa) = @VlValor")
        End If

        If DsDescricao <> String.Empty Then
            lsbConsultaSQL.AppendLine("      And (LanCcBancaria.Ds_Historico Like @DsDescricao Or LanCaixaGeral.Ds_Historico Like @DsDescricao)")
        End If
        lsbConsultaSQL.AppendLine("")

        Return lsbConsultaSQL.ToString
    End Function

    ''' <summary>
    ''' Builds the revenue/expense tree from LanContaGerencial. It uses the same temp tables, tags
    ''' and parent-first order as the cash-flow tree, but one signed Vl_Lancamento per node and no
    ''' excluded entry types. Since signs are summed together, a node whose entries cancel out, such
    ''' as +100 and -100, totals 0 and is deleted; the cash-flow tree would keep it through its
    ''' separate columns.
    ''' </summary>
    Friend Shared Function _receitaDespesaTreeViewSQLSelect(ByVal CdPessoaUsuaria As Integer, _
                                                    ByVal DtInIcial As Date, _
                                                    ByVal DtInFinal As Date) As String
        Dim lsbConsultaSQL As New StringBuilder

        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#NivelA%') DROP TABLE #NivelA")
        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#NivelB%') DROP TABLE #NivelB")
        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#NivelC%') DROP TABLE #NivelC")
        lsbConsultaSQL.AppendLine("")

        lsbConsultaSQL.AppendLine("SELECT   Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("         Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("         Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("         Nm_ContaGerencial,")
        ' A top-level total sums every entry dated within the bound dates, inclusive, on any
        ' account of the branch that has a Cd_Nivel2. That covers all descendants but not the top
        ' account itself.
        lsbConsultaSQL.AppendLine("         IsNull((SELECT Sum(A.Vl_Lancamento)")
        lsbConsultaSQL.AppendLine("                 FROM   LanContaGerencial As A")
        lsbConsultaSQL.AppendLine("                        INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                        And B.Cd_ContaGerencial = A.Cd_ContaGerencial")
        lsbConsultaSQL.AppendLine("                 WHERE  A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("                        And A.Dt_Lancamento Between @DtInIcial And @DtInFinal")
        lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                        And (NOT B.Cd_Nivel2 IS NULL)")
        lsbConsultaSQL.AppendLine("                        And (NOT B.Cd_Nivel2 IS NULL)),0) As Vl_Lancamento")
        lsbConsultaSQL.AppendLine("INTO     #NivelA")
        lsbConsultaSQL.AppendLine("FROM     ContaGerencial")
        lsbConsultaSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("         And Cd_Nivel2 IS NULL")
        lsbConsultaSQL.AppendLine("         And Cd_Nivel3 IS NULL")
        lsbConsultaSQL.AppendLine("")

        lsbConsultaSQL.AppendLine("SELECT   Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("         Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("         Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("         Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("         Nm_ContaGerencial,")
        ' Both Cd_Nivel1 and Cd_Nivel2 must match, so a level-2 total includes the account itself
        ' and every account below it.
        lsbConsultaSQL.AppendLine("         IsNull((SELECT Sum(A.Vl_Lancamento)")
        lsbConsultaSQL.AppendLine("                 FROM   LanContaGerencial As A")
        lsbConsultaSQL.AppendLine("                        INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                                                      And B.Cd_ContaGerencial = A.Cd_ContaGerencial")
        lsbConsultaSQL.AppendLine("                 WHERE A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("                       And A.Dt_Lancamento Between @DtInIcial And @DtInFinal")
        lsbConsultaSQL.AppendLine("                       And B.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                       And B.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                       And (NOT B.Cd_Nivel2 IS NULL)),0) As Vl_Lancamento")
        lsbConsultaSQL.AppendLine("INTO    #NivelB")
        lsbConsultaSQL.AppendLine("FROM    ContaGerencial")
        lsbConsultaSQL.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("        And (NOT Cd_Nivel2 IS NULL)")
        lsbConsultaSQL.AppendLine("        And Cd_Nivel3 IS NULL")
        lsbConsultaSQL.AppendLine("")

        lsbConsultaSQL.AppendLine("SELECT   ContaGerencial.Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Nm_ContaGerencial,")
        ' Level 3 sums only entries posted directly to the account, and the INNER JOIN leaves out
        ' accounts with no entry in the period.
        lsbConsultaSQL.AppendLine("         Sum(LanContaGerencial.Vl_Lancamento) As Vl_Lancamento")
        lsbConsultaSQL.AppendLine("INTO     #NivelC")
        lsbConsultaSQL.AppendLine("FROM     ContaGerencial")
        lsbConsultaSQL.AppendLine("         INNER JOIN LanContaGerencial ON LanContaGerencial.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                                      And LanContaGerencial.Cd_ContaGerencial = ContaGerencial.Cd_ContaGerencial")
        lsbConsultaSQL.AppendLine("WHERE   ContaGerencial.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("        And (NOT ContaGerencial.Cd_Nivel2 IS NULL)")
        lsbConsultaSQL.AppendLine("        And (NOT ContaGerencial.Cd_Nivel3 IS NULL)")
        lsbConsultaSQL.AppendLine("        And LanContaGerencial.Dt_Lancamento Between @DtInIcial And @DtInFinal")
        lsbConsultaSQL.AppendLine("GROUP BY ContaGerencial.Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("         ContaGerencial.Nm_ContaGerencial")
        lsbConsultaSQL.AppendLine("")

        ' Zero totals are removed independently at each level, so a parent can vanish while its
        ' children remain. Children at +100 and -100 both stay, while their parent totals 0 and is
        ' deleted.
        lsbConsultaSQL.AppendLine("DELETE")
        lsbConsultaSQL.AppendLine("FROM   #NivelA")
        lsbConsultaSQL.AppendLine("WHERE  Vl_Lancamento = 0")
        lsbConsultaSQL.AppendLine("")
        lsbConsultaSQL.AppendLine("DELETE")
        lsbConsultaSQL.AppendLine("FROM   #NivelB")
        lsbConsultaSQL.AppendLine("WHERE  Vl_Lancamento = 0")
        lsbConsultaSQL.AppendLine("")
        lsbConsultaSQL.AppendLine("DELETE")
        lsbConsultaSQL.AppendLine("FROM   #NivelC")
        lsbConsultaSQL.AppendLine("WHERE  Vl_Lancamento = 0")
        lsbConsultaSQL.AppendLine("")

        ' Same stacking, labels and ordering as the cash-flow tree; Ds_Nivel carries the tag
        ' _receitaDespesaSQLSelect expects in DsNivel.
        lsbConsultaSQL.AppendLine("SELECT  Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("        Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("       'A' As Ds_Nivel,")
        lsbConsultaSQL.AppendLine("        Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("        NULL As Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("        NULL As Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("        Convert(Varchar,Cd_Nivel1) + ' - ' + Nm_ContaGerencial As Nm_ContaGerencial")
        lsbConsultaSQL.AppendLine("FROM    #NivelA")
        lsbConsultaSQL.AppendLine("")
        lsbConsultaSQL.AppendLine("UNION")
        lsbConsultaSQL.AppendLine("")
        lsbConsultaSQL.AppendLine("SELECT  Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("        Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("        'B' As Ds_Nivel,")
        lsbConsultaSQL.AppendLine("        Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("        Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("        NULL As Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("        Convert(Varchar,Cd_Nivel1) + '.' + Convert(Varchar,Cd_Nivel2) + ' - ' + Nm_ContaGerencial As Nm_ContaGerencial")
        lsbConsultaSQL.AppendLine("FROM    #NivelB")
        lsbConsultaSQL.AppendLine("")
        lsbConsultaSQL.AppendLine("UNION")
        lsbConsultaSQL.AppendLine("")
        lsbConsultaSQL.AppendLine("SELECT  Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("        Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("        'C' As Ds_Nivel,")
        lsbConsultaSQL.AppendLine("        Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("        Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("        Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("        Convert(Varchar,Cd_Nivel1) + '.' + Convert(Varchar,Cd_Nivel2) + '.' + Convert(Varchar,Cd_Nivel3) + ' - ' + Nm_ContaGerencial As Nm_ContaGerencial")
        lsbConsultaSQL.AppendLine("FROM    #NivelC")
        lsbConsultaSQL.AppendLine("ORDER BY Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("         Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("         Cd_Nivel3")
        lsbConsultaSQL.AppendLine("")
        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#NivelA%') DROP TABLE #NivelA")
        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#NivelB%') DROP TABLE #NivelB")
        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#NivelC%') DROP TABLE #NivelC")

        Return lsbConsultaSQL.ToString
    End Function

    ''' <summary>
    ''' Builds the revenue/expense detail for one tree node chosen by DsNivel. 'A' gives the level-2
    ''' accounts under CdNivel1 with subtree totals, 'B' the level-3 accounts under
    ''' CdNivel1.CdNivel2 with their totals, and 'C' each entry of account
    ''' CdNivel1.CdNivel2.CdNivel3 with its own history text. Unlike the cash-flow detail, no rows
    ''' are added for entries without an account, and any other DsNivel leaves the table empty.
    ''' </summary>
    Friend Shared Function _receitaDespesaSQLSelect(ByVal CdPessoaUsuaria As Integer, _
                                            ByVal DtInIcial As Date, _
                                            ByVal DtInFinal As Date, _
                                            ByVal DsNivel As String, _
                                            ByVal CdNivel1 As Integer, _
                                            ByVal CdNivel2 As Integer, _
                                            ByVal CdNivel3 As Integer) As String
        Dim lsbConsultaSQL As New StringBuilder

        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#TempAnaliseReceitaDespesa%') DROP TABLE #TempAnaliseReceitaDespesa")
        lsbConsultaSQL.AppendLine("Create Table #TempAnaliseReceitaDespesa(")
        lsbConsultaSQL.AppendLine("             Cd_PessoaUsuaria Int NULL,")
        lsbConsultaSQL.AppendLine("             Cd_ContaGerencial Int NULL,")
        lsbConsultaSQL.AppendLine("             Cd_Nivel1 Int NULL,")
        lsbConsultaSQL.AppendLine("             Cd_Nivel2 Int NULL,")
        lsbConsultaSQL.AppendLine("             Cd_Nivel3 Int Null,")
        lsbConsultaSQL.AppendLine("             Nm_ContaGerencial Varchar(800) NULL,")
        ' Vl_Lancamento is Decimal(13,4), so a total with more than 9 integer digits fails the
        ' insert.
        lsbConsultaSQL.AppendLine("             Vl_Lancamento Decimal(13,4))")

        If DsNivel = "A" Then
            lsbConsultaSQL.AppendLine("Insert Into #TempAnaliseReceitaDespesa")
            lsbConsultaSQL.AppendLine("SELECT  Cd_PessoaUsuaria,")
            lsbConsultaSQL.AppendLine("        Cd_ContaGerencial,")
            lsbConsultaSQL.AppendLine("        Cd_Nivel1,")
            lsbConsultaSQL.AppendLine("         Cd_Nivel2,")
            lsbConsultaSQL.AppendLine("         Cd_Nivel3,")
            lsbConsultaSQL.AppendLine("        Convert(Varchar,Cd_Nivel1) + '.' + Convert(Varchar,Cd_Nivel2) + ' - ' + Nm_ContaGerencial As Nm_ContaGerencial,")
            lsbConsultaSQL.AppendLine("        IsNull((SELECT Sum(A.Vl_Lancamento)")
            lsbConsultaSQL.AppendLine("                FROM   LanContaGerencial As A")
            lsbConsultaSQL.AppendLine("                       INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("                                                     And B.Cd_ContaGerencial = A.Cd_ContaGerencial")
            lsbConsultaSQL.AppendLine("                WHERE A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("                      And A.Dt_Lancamento Between @DtInIcial And @DtInFinal")
            lsbConsultaSQL.AppendLine("                      And B.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
            lsbConsultaSQL.AppendLine("                      And B.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
            lsbConsultaSQL.AppendLine("                          And (NOT B.Cd_Nivel2 IS NULL)),0) As Vl_Lancamento")
            lsbConsultaSQL.AppendLine("FROM    ContaGerencial")
            lsbConsultaSQL.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("        And Cd_Nivel1 = @CdNivel1")
            lsbConsultaSQL.AppendLine("        And (NOT Cd_Nivel2 IS NULL)")
            lsbConsultaSQL.AppendLine("        And Cd_Nivel3 IS NULL")
            lsbConsultaSQL.AppendLine("")
        ElseIf DsNivel = "B" Then
            lsbConsultaSQL.AppendLine("Insert Into #TempAnaliseReceitaDespesa")
            lsbConsultaSQL.AppendLine("SELECT   Cd_PessoaUsuaria,")
            lsbConsultaSQL.AppendLine("         Cd_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         Cd_Nivel1,")
            lsbConsultaSQL.AppendLine("         Cd_Nivel2,")
            lsbConsultaSQL.AppendLine("         Cd_Nivel3,")
            lsbConsultaSQL.AppendLine("         Convert(Varchar,Cd_Nivel1) + '.' + Convert(Varchar,Cd_Nivel2) + '.' + Convert(Varchar,Cd_Nivel3) + ' - ' + Nm_ContaGerencial As Nm_ContaGerencial,")
            lsbConsultaSQL.AppendLine("         IsNull((SELECT Sum(A.Vl_Lancamento)")
            lsbConsultaSQL.AppendLine("                 FROM   LanContaGerencial As A")
            lsbConsultaSQL.AppendLine("                        INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("                                       And B.Cd_ContaGerencial = A.Cd_ContaGerencial")
            lsbConsultaSQL.AppendLine("                 WHERE  A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("                        And A.Dt_Lancamento Between @DtInIcial And @DtInFinal")
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
            ' A level-3 node must match all three codes, so its total also takes in deeper
            ' accounts that share them.
            lsbConsultaSQL.AppendLine("                        And B.Cd_Nivel3 = ContaGerencial.Cd_Nivel3),0) As Vl_Lancamento")
            lsbConsultaSQL.AppendLine("FROM    ContaGerencial")
            lsbConsultaSQL.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("        And Cd_Nivel1 = @CdNivel1")
            lsbConsultaSQL.AppendLine("        And Cd_Nivel2 = @CdNivel2")
            lsbConsultaSQL.AppendLine("        And (NOT Cd_Nivel3 IS NULL)")
        ElseIf DsNivel = "C" Then
            lsbConsultaSQL.AppendLine("Insert Into #TempAnaliseReceitaDespesa")
            lsbConsultaSQL.AppendLine("SELECT LanContaGerencial.Cd_PessoaUsuaria,")
            lsbConsultaSQL.AppendLine("       LanContaGerencial.Cd_ContaGerencial,")
            lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel1,")
            lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel2,")
            lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel3,")
            ' Entry rows show the entry's history text in place of an account name, and
            ' Vl_Lancamento keeps its sign.
            lsbConsultaSQL.AppendLine("       LanContaGerencial.Nm_Historico As Nm_ContaGerencial,")
            lsbConsultaSQL.AppendLine("       LanContaGerencial.Vl_Lancamento")
            lsbConsultaSQL.AppendLine("FROM   LanContaGerencial")
            lsbConsultaSQL.AppendLine("       INNER JOIN ContaGerencial ON ContaGerencial.Cd_PessoaUsuaria = LanContaGerencial.Cd_PessoaUsuaria")
            lsbConsultaSQL.AppendLine("                                 And ContaGerencial.Cd_ContaGerencial = LanContaGerencial.Cd_ContaGerencial")
            lsbConsultaSQL.AppendLine("WHERE  LanContaGerencial.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lsbConsultaSQL.AppendLine("       And LanContaGerencial.Dt_Lancamento Between @DtInIcial And @DtInFinal")
            lsbConsultaSQL.AppendLine("       And ContaGerencial.Cd_Nivel1 = @CdNivel1")
            lsbConsultaSQL.AppendLine("       And ContaGerencial.Cd_Nivel2 = @CdNivel2")
            lsbConsultaSQL.AppendLine("       And ContaGerencial.Cd_Nivel3 = @CdNivel3")
            lsbConsultaSQL.AppendLine("")

        End If
        ' Rows whose total or amount is exactly 0 are dropped; a NULL amount also fails ABS(...) >
        ' 0 and is dropped.
        lsbConsultaSQL.AppendLine("Select *")
        lsbConsultaSQL.AppendLine("From   #TempAnaliseReceitaDespesa")
        lsbConsultaSQL.AppendLine("Where  ABS(Vl_Lancamento) > 0")

        lsbConsultaSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#TempAnaliseReceitaDespesa%') DROP TABLE #TempAnaliseReceitaDespesa")
        Return lsbConsultaSQL.ToString
    End Function

    ''' <summary>
    ''' Flat list of revenue/expense entries in the period, each with its account label and history
    ''' text; the INNER JOIN keeps only entries whose account exists. VlValor = 0 and an empty
    ''' DsDescricao add no filter. Otherwise the amount is compared by absolute value and the
    ''' history text with LIKE.
    ''' </summary>
    Friend Shared Function _receitaDespesaTotalizadasSQLSelect(ByVal CdPessoaUsuaria As Integer, _
                                                     ByVal DtInIcial As Date, _
                                                     ByVal DtInFinal As Date, _
                                                     ByVal VlValor As Decimal, _
                                                     ByVal DsDescricao As String) As String
        Dim lsbConsultaSQL As New StringBuilder

        lsbConsultaSQL.AppendLine("Select  LanContaGerencial.Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("        LanContaGerencial.Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("        Convert(Varchar,Cd_Nivel1) + '.' + Convert(Varchar,Cd_Nivel2) + '.' + Convert(Varchar,Cd_Nivel3) + ' - ' + Nm_ContaGerencial As Nm_ContaGerencial,")
        lsbConsultaSQL.AppendLine("        LanContaGerencial.Nm_Historico,")
        lsbConsultaSQL.AppendLine("        LanContaGerencial.Vl_Lancamento")
        lsbConsultaSQL.AppendLine("FROM    LanContaGerencial")
        lsbConsultaSQL.AppendLine("        INNER JOIN ContaGerencial ON ContaGerencial.Cd_PessoaUsuaria = LanContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                                 And ContaGerencial.Cd_ContaGerencial = LanContaGerencial.Cd_ContaGerencial")
        lsbConsultaSQL.AppendLine("WHERE   LanContaGerencial.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("        And LanContaGerencial.Dt_Lancamento Between @DtInIcial And @DtInFinal")
        If VlValor <> 0 Then
            ' Abs makes a bound @VlValor of 75 match both +75 and -75.
            lsbConsultaSQL.AppendLine("        And Abs(LanContaGerencial.Vl_Lancamento) = @VlValor")
        End If

        If DsDescricao <> String.Empty Then
            ' The description pattern is matched only against the entry's own Nm_Historico.
            lsbConsultaSQL.AppendLine("And (LanContaGerencial.Nm_Historico Like @DsDescricao)")
        End If

        Return lsbConsultaSQL.ToString
    End Function

    ''' <summary>
    ''' Reads the account row alone, with no joins, label or checksum, and includes
    ''' Cd_ContaPosicaoLiquidez, which the list queries leave out. An empty result means no account
    ''' matches the bound keys. With both arguments 0, no WHERE is written and every row is
    ''' returned.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim lsbConsultaSQL As New StringBuilder
        Dim lbContemParametro As Boolean

        lsbConsultaSQL.AppendLine("SELECT ")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_PessoaUsuaria,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_ContaDRE,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_ContaPosicaoLiquidez,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Despesa,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_LancDespesa,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel1,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel2,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel3,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel4,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Cd_Nivel5,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Ic_Folha,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Ic_Sincronizado,")
        lsbConsultaSQL.AppendLine("       ContaGerencial.Nm_ContaGerencial")
        lsbConsultaSQL.AppendLine("FROM   ContaGerencial")

        lbContemParametro = False
        If CdContaGerencial <> 0 Then

            If lbContemParametro = False Then
                lsbConsultaSQL.AppendLine("WHERE    ")
                lbContemParametro = True
            Else
                lsbConsultaSQL.AppendLine("         And ")
            End If

            lsbConsultaSQL.AppendLine("ContaGerencial.Cd_ContaGerencial=@CdContaGerencial")
        End If

        If CdPessoaUsuaria <> 0 Then

            If lbContemParametro = False Then
                lsbConsultaSQL.AppendLine("WHERE    ")
                lbContemParametro = True
            Else
                lsbConsultaSQL.AppendLine("         And ")
            End If

            lsbConsultaSQL.AppendLine("ContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return lsbConsultaSQL.ToString

    End Function

#End Region

#Region "No_CheckSum"

    ''' <summary>
    ''' Returns only the checksum for the given keys. The joins stay even though no joined column is
    ''' selected, because BINARY_CHECKSUM(*) covers every column in the FROM clause. Dropping one
    ''' would make the value differ from the No_CheckSum that _consultarSQLSelect and
    ''' _obterSQLSelect return for the same row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim lsbConsultaSQL As New StringBuilder
        Dim lbContemParametro As Boolean

        lsbConsultaSQL.AppendLine("SELECT ")
        lsbConsultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lsbConsultaSQL.AppendLine("FROM   ContaGerencial")
        lsbConsultaSQL.AppendLine("       LEFT JOIN Despesa On Despesa.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                 And Despesa.Cd_Despesa = ContaGerencial.Cd_Despesa")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaDRE On ContaDRE.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                 And ContaDRE.Cd_ContaDRE = ContaGerencial.Cd_ContaDRE")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaGerencial As Nivel1 ON Nivel1.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel1.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And (Nivel1.Cd_Nivel2 IS NULL Or Nivel1.Cd_Nivel2 = 0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel1.Cd_Nivel3 IS NULL Or Nivel1.Cd_Nivel3 = 0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel1.Cd_Nivel4 IS NULL Or Nivel1.Cd_Nivel4 = 0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel1.Cd_Nivel5 IS NULL Or Nivel1.Cd_Nivel5 = 0)")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaGerencial As Nivel2 ON Nivel2.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel2.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel2.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And (Nivel2.Cd_Nivel3 IS NULL Or Nivel2.Cd_Nivel3 =0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel2.Cd_Nivel4 IS NULL Or Nivel2.Cd_Nivel4 =0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel2.Cd_Nivel5 IS NULL Or Nivel2.Cd_Nivel5 =0)")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaGerencial As Nivel3 ON Nivel3.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel3.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel3.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And Nivel3.Cd_Nivel3 = ContaGerencial.Cd_Nivel3")
        lsbConsultaSQL.AppendLine("                  And (Nivel3.Cd_Nivel4 IS NULL Or Nivel3.Cd_Nivel4 =0)")
        lsbConsultaSQL.AppendLine("                  And (Nivel3.Cd_Nivel5 IS NULL Or Nivel3.Cd_Nivel5 =0)")
        lsbConsultaSQL.AppendLine("       LEFT JOIN ContaGerencial As Nivel4 ON Nivel4.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel4.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel4.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And Nivel4.Cd_Nivel3 = ContaGerencial.Cd_Nivel3")
        lsbConsultaSQL.AppendLine("                  And Nivel4.Cd_Nivel4 = ContaGerencial.Cd_Nivel4")
        lsbConsultaSQL.AppendLine("                  And (Nivel4.Cd_Nivel5 IS NULL Or Nivel4.Cd_Nivel5 =0)")
        lsbConsultaSQL.AppendLine("      LEFT JOIN ContaGerencial As Nivel5 ON Nivel5.Cd_PessoaUsuaria = ContaGerencial.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel1 = ContaGerencial.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel2 = ContaGerencial.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel3 = ContaGerencial.Cd_Nivel3")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel4 = ContaGerencial.Cd_Nivel4")
        lsbConsultaSQL.AppendLine("                  And Nivel5.Cd_Nivel5 = ContaGerencial.Cd_Nivel5")

        lbContemParametro = False
        If CdContaGerencial <> 0 Then

            If lbContemParametro = False Then
                lsbConsultaSQL.AppendLine("WHERE    ")
                lbContemParametro = True
            Else
                lsbConsultaSQL.AppendLine("         And ")
            End If

            lsbConsultaSQL.AppendLine("ContaGerencial.Cd_ContaGerencial=@CdContaGerencial")
        End If

        If CdPessoaUsuaria <> 0 Then

            If lbContemParametro = False Then
                lsbConsultaSQL.AppendLine("WHERE    ")
                lbContemParametro = True
            Else
                lsbConsultaSQL.AppendLine("         And ")
            End If

            lsbConsultaSQL.AppendLine("ContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return lsbConsultaSQL.ToString

    End Function

#End Region

#Region "Gravar"

    Friend Shared Function _consultarSQLInsert() As String

        Dim lsbSQL As New StringBuilder

        lsbSQL.AppendLine("INSERT INTO ContaGerencial")
        lsbSQL.AppendLine("           (Cd_ContaDRE")
        lsbSQL.AppendLine("           ,Cd_ContaGerencial")
        lsbSQL.AppendLine("           ,Cd_ContaPosicaoLiquidez")
        lsbSQL.AppendLine("           ,Cd_Despesa")
        lsbSQL.AppendLine("           ,Cd_LancDespesa")
        lsbSQL.AppendLine("           ,Cd_Nivel1")
        lsbSQL.AppendLine("           ,Cd_Nivel2")
        lsbSQL.AppendLine("           ,Cd_Nivel3")
        lsbSQL.AppendLine("           ,Cd_Nivel4")
        lsbSQL.AppendLine("           ,Cd_Nivel5")
        lsbSQL.AppendLine("           ,Cd_PessoaUsuaria")
        lsbSQL.AppendLine("           ,Ic_Folha")
        lsbSQL.AppendLine("           ,Ic_Sincronizado")
        lsbSQL.AppendLine("           ,Nm_ContaGerencial)")
        lsbSQL.AppendLine("VALUES")
        lsbSQL.AppendLine("           (@Cd_ContaDRE")
        lsbSQL.AppendLine("           ,@Cd_ContaGerencial")
        lsbSQL.AppendLine("           ,@Cd_ContaPosicaoLiquidez")
        lsbSQL.AppendLine("           ,@Cd_Despesa")
        lsbSQL.AppendLine("           ,@Cd_LancDespesa")
        lsbSQL.AppendLine("           ,@Cd_Nivel1")
        lsbSQL.AppendLine("           ,@Cd_Nivel2")
        lsbSQL.AppendLine("           ,@Cd_Nivel3")
        lsbSQL.AppendLine("           ,@Cd_Nivel4")
        lsbSQL.AppendLine("           ,@Cd_Nivel5")
        lsbSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        lsbSQL.AppendLine("           ,@Ic_Folha")
        lsbSQL.AppendLine("           ,@Ic_Sincronizado")
        lsbSQL.AppendLine("           ,@Nm_ContaGerencial)")

        Return lsbSQL.ToString

    End Function

    ''' <summary>
    ''' Sets every non-key column. The key pair appears only in WHERE, so this statement cannot move
    ''' an account to another id or user. A pair that matches nothing updates zero rows without
    ''' raising an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim lsbSQL As New StringBuilder

        lsbSQL.AppendLine("Update ContaGerencial")
        lsbSQL.AppendLine("SET    Cd_ContaDRE = @Cd_ContaDRE")
        lsbSQL.AppendLine("      ,Cd_ContaPosicaoLiquidez = @Cd_ContaPosicaoLiquidez")
        lsbSQL.AppendLine("      ,Cd_Despesa = @Cd_Despesa")
        lsbSQL.AppendLine("      ,Cd_LancDespesa = @Cd_LancDespesa")
        lsbSQL.AppendLine("      ,Cd_Nivel1 = @Cd_Nivel1")
        lsbSQL.AppendLine("      ,Cd_Nivel2 = @Cd_Nivel2")
        lsbSQL.AppendLine("      ,Cd_Nivel3 = @Cd_Nivel3")
        lsbSQL.AppendLine("      ,Cd_Nivel4 = @Cd_Nivel4")
        lsbSQL.AppendLine("      ,Cd_Nivel5 = @Cd_Nivel5")
        lsbSQL.AppendLine("      ,Ic_Folha = @Ic_Folha")
        lsbSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        lsbSQL.AppendLine("      ,Nm_ContaGerencial = @Nm_ContaGerencial")
        lsbSQL.AppendLine("WHERE  Cd_ContaGerencial = @Cd_ContaGerencial")
        lsbSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return lsbSQL.ToString

    End Function

    ''' <summary>
    ''' Deletes the account row for the key pair only. Accounts below it in the tree are separate
    ''' rows and remain, and this statement touches no entries that refer to it.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim lsbSQL As New StringBuilder

        lsbSQL.AppendLine("DELETE ")
        lsbSQL.AppendLine("FROM   ContaGerencial")
        lsbSQL.AppendLine("WHERE  Cd_ContaGerencial = @Cd_ContaGerencial")
        lsbSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return lsbSQL.ToString

    End Function
#End Region

#Region "Registro PAF"

    ''' <summary>
    ''' Stores a per-row checksum in No_CheckSumPAF for one account. The argument list here and the
    ''' one in _selectValidarCheckSumDeRegistroPAFSQL hold the same items in the same order. A
    ''' column added to or moved in one list has to change the same way in the other. Columns
    ''' outside the list, such as Cd_ContaPosicaoLiquidez, do not affect the stored value.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim lsbSQL As New StringBuilder


        lsbSQL.AppendLine("Update ContaGerencial")
        lsbSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_ContaDRE")
        lsbSQL.AppendLine("      ,Cd_Despesa")
        lsbSQL.AppendLine("      ,Cd_LancDespesa")
        lsbSQL.AppendLine("      ,Cd_Nivel1")
        lsbSQL.AppendLine("      ,Cd_Nivel2")
        lsbSQL.AppendLine("      ,Cd_Nivel3")
        lsbSQL.AppendLine("      ,Cd_Nivel4")
        lsbSQL.AppendLine("      ,Cd_Nivel5")
        lsbSQL.AppendLine("      ,Ic_Folha")
        lsbSQL.AppendLine("      ,Ic_Sincronizado")
        lsbSQL.AppendLine("      ,Nm_ContaGerencial")
        lsbSQL.AppendLine("WHERE  Cd_ContaGerencial = @Cd_ContaGerencial")
        lsbSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return lsbSQL.ToString

    End Function

    ''' <summary>
    ''' Stores the current row count of ContaGerencial as the table's reference value: with 120
    ''' accounts, No_CheckSum becomes 120. Only the CheckSumTabela row named 'ContaGerencial' is
    ''' updated, and if it does not exist nothing changes.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim lsbSQL As New StringBuilder

        lsbSQL.AppendLine("UPDATE CheckSumTabela")
        lsbSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ContaGerencial)")
        lsbSQL.AppendLine("WHERE  Nm_Tabela = 'ContaGerencial'")

        Return lsbSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored reference: 125 rows against a stored 120
    ''' gives 5, and 0 means the counts agree. With no 'ContaGerencial' row in CheckSumTabela the
    ''' subquery is NULL, and so is the result. The reference has to be refreshed by
    ''' _selectUpDateCheckSumDeTabelaPAFSQL after rows are added or removed for this check to return
    ''' 0.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim lsbSQL As New StringBuilder

        lsbSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        lsbSQL.AppendLine("                             FROM   CheckSumTabela")
        lsbSQL.AppendLine("                            WHERE  Nm_Tabela = 'ContaGerencial') As Qt_DiferencaCheckSum")
        lsbSQL.AppendLine("FROM   ContaGerencial")

        Return lsbSQL.ToString

    End Function

    ''' <summary>
    ''' Subtracts a checksum over the same column list as _selectUpDateCheckSumDeRegistroPAFSQL from
    ''' the stored No_ChecksumPAF, so equal values give 0.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim lsbSQL As New StringBuilder

        lsbSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_ContaDRE")
        lsbSQL.AppendLine("      ,Cd_Despesa")
        lsbSQL.AppendLine("      ,Cd_LancDespesa")
        lsbSQL.AppendLine("      ,Cd_Nivel1")
        lsbSQL.AppendLine("      ,Cd_Nivel2")
        lsbSQL.AppendLine("      ,Cd_Nivel3")
        lsbSQL.AppendLine("      ,Cd_Nivel4")
        lsbSQL.AppendLine("      ,Cd_Nivel5")
        lsbSQL.AppendLine("      ,Ic_Folha")
        lsbSQL.AppendLine("      ,Ic_Sincronizado")
        lsbSQL.AppendLine("      ,Nm_ContaGerencial")
        lsbSQL.AppendLine("WHERE  Cd_ContaGerencial = @Cd_ContaGerencial")
        lsbSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return lsbSQL.ToString

    End Function

#End Region

#Region "Fechamento Diario"

    Friend Shared Function ConsultarSaldoDiarioContaGerencialSQLDelete() As String

        Dim lsbConsultaSQL As New StringBuilder

        lsbConsultaSQL.AppendLine("Delete From  SaldoDiarioContaGerencial")
        lsbConsultaSQL.AppendLine("Where  Cd_PessoaUsuaria =@Cd_PessoaUsuaria")

        Return lsbConsultaSQL.ToString
    End Function


#End Region

#Region "Consultar Conta Gerencial de Despesas"

    ''' <summary>
    ''' Lists the leaf accounts (Ic_Folha not 0) of top-level branch 4 for one user, sorted by a
    ''' label that joins the level-1, level-2 and own names with dots. For example, Despesas,
    ''' Pessoal and Salarios give 'Despesas.Pessoal.Salarios'. Both ancestors are INNER JOINed with
    ''' NULL deeper codes, so an account missing either ancestor row is left out.
    ''' </summary>
    Friend Shared Function _consultarContaGerencialDespesasSQLSelect(ByVal CdPessoaUsuaria As Integer) As String

        Dim lsbConsultaSQL As New StringBuilder
        lsbConsultaSQL.AppendLine("SELECT ")
        lsbConsultaSQL.AppendLine("       Nivel3.Cd_ContaGerencial,")
        lsbConsultaSQL.AppendLine("       Rtrim(Nivel1.Nm_ContaGerencial) + '.' + Rtrim(Nivel2.Nm_ContaGerencial) + '.' + Rtrim(Nivel3.Nm_ContaGerencial) As Nm_ContaGerencial")
        lsbConsultaSQL.AppendLine("FROM   ContaGerencial As Nivel3")
        lsbConsultaSQL.AppendLine("       INNER JOIN ContaGerencial Nivel2 On Nivel2.Cd_PessoaUsuaria = Nivel3.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel2.Cd_Nivel1 = Nivel3.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel2.Cd_Nivel2 = Nivel3.Cd_Nivel2")
        lsbConsultaSQL.AppendLine("                  And Nivel2.Cd_Nivel3 Is Null")
        lsbConsultaSQL.AppendLine("       INNER JOIN ContaGerencial Nivel1 On Nivel1.Cd_PessoaUsuaria = Nivel3.Cd_PessoaUsuaria")
        lsbConsultaSQL.AppendLine("                  And Nivel1.Cd_Nivel1 = Nivel3.Cd_Nivel1")
        lsbConsultaSQL.AppendLine("                  And Nivel1.Cd_Nivel2 Is Null")
        lsbConsultaSQL.AppendLine("                  And Nivel1.Cd_Nivel3 Is Null")
        lsbConsultaSQL.AppendLine("WHERE Nivel3.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        lsbConsultaSQL.AppendLine("AND Nivel3.Ic_Folha <> 0")
        lsbConsultaSQL.AppendLine("AND Nivel3.Cd_Nivel1 = 4 --conta gerencial despesa")
        lsbConsultaSQL.AppendLine("Order By Nm_ContaGerencial")

        Return lsbConsultaSQL.ToString

    End Function

#End Region

#Region "Lancamentos em ContaGerencial"

    ''' <summary>
    ''' Deletes the entries of one revenue record that carry process codes 33 to 36, the codes
    ''' _incluirLancamentoContaGerencialSQL writes. Running this first lets that script replace the
    ''' generated entries instead of adding a second set. Entries of the record with other process
    ''' codes stay.
    ''' </summary>
    Friend Shared Function _excluirLancamentoContaGerencialSQL() As String

        Dim lsbSQL As New StringBuilder

        lsbSQL.AppendLine("DELETE")
        lsbSQL.AppendLine("FROM   LanContaGerencial")
        lsbSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbSQL.AppendLine("       And Cd_ProcessoContaGerencial IN (33,34,35,36)")
        lsbSQL.AppendLine("       And No_Receita = @NoReceita")
        lsbSQL.AppendLine("")

        Return lsbSQL.ToString

    End Function

    Friend Shared Function _incluirLancamentoContaGerencialSQL() As String

        Dim lsbSQL As New StringBuilder

        ' Four sources fill this one table. It is created without a prior drop, so it must not
        ' already exist on the connection when the script starts.
        lsbSQL.AppendLine("CREATE TABLE #tempLanContaGerencial(")
        lsbSQL.AppendLine("    Cd_PessoaUsuaria int NOT NULL,")
        lsbSQL.AppendLine("    No_Lancamento int NOT NULL,")
        lsbSQL.AppendLine("    Cd_ContaGerencial int NOT NULL,")
        lsbSQL.AppendLine("    Dt_Lancamento datetime NOT NULL,")
        lsbSQL.AppendLine("    Nm_Historico varchar(80) NULL,")
        lsbSQL.AppendLine("    Vl_Lancamento money NULL,")
        lsbSQL.AppendLine("    Fl_IncluidoPorFecDiario bit NULL,")
        lsbSQL.AppendLine("    No_OrdemLancFecDiario tinyint NULL,")
        lsbSQL.AppendLine("    Cd_CentroDeResultado int NOT NULL,")
        lsbSQL.AppendLine("    Cd_Pessoa int NULL,")
        lsbSQL.AppendLine("    Cd_Caixa int NULL,")
        lsbSQL.AppendLine("    Cd_Produto int NULL,")
        lsbSQL.AppendLine("    Cd_ConBan int NULL,")
        lsbSQL.AppendLine("    Cd_ContaAReceber int NULL,")
        lsbSQL.AppendLine("    No_Receita int NULL,")
        lsbSQL.AppendLine("    Cd_ProcessoContaGerencial int NULL)")
        lsbSQL.AppendLine("")

        'Itens da Receita
        lsbSQL.AppendLine("INSERT INTO #tempLanContaGerencial")
        ' Item rows keep the item's amount and complementary history; No_Lancamento is a
        ' placeholder 0 replaced during the final copy.
        lsbSQL.AppendLine("SELECT      Receita.Cd_PessoaUsuaria,")
        lsbSQL.AppendLine("            0 As No_Lancamento,")
        lsbSQL.AppendLine("            ItemReceita.Cd_ContaGerencial As Cd_ContaGerencial,")
        lsbSQL.AppendLine("            Receita.Dt_Lancamento As Dt_Lancamento,")
        lsbSQL.AppendLine("            ItemReceita.Nm_HistoricoComplementar As Nm_Historico,")
        lsbSQL.AppendLine("            ItemReceita.Vl_Lancamento As Vl_Lancamento,")
        lsbSQL.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        lsbSQL.AppendLine("            0 As No_OrdemLancFecDiario,")
        lsbSQL.AppendLine("            1 As Cd_CentroDeResultado,")
        lsbSQL.AppendLine("            NULL As Cd_Pessoa,")
        lsbSQL.AppendLine("            NULL As Cd_Caixa,")
        lsbSQL.AppendLine("            NULL As Cd_Produto,")
        lsbSQL.AppendLine("            NULL As Cd_ConBan,")
        lsbSQL.AppendLine("            NULL As Cd_ContaAReceber,")
        lsbSQL.AppendLine("            Receita.No_Receita,")
        lsbSQL.AppendLine("            33 As Cd_ProcessoContaGerencial --Outras Receitas")
        lsbSQL.AppendLine("FROM        Receita")
        ' ParametroContaGerencial supplies no column to this part; the join only requires the user
        ' to have a parameter row. The other three parts read Cd_ContaCaixa from it, so without
        ' that row the script generates nothing.
        lsbSQL.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("            INNER JOIN ItemReceita ON ItemReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("                       And ItemReceita.Cd_SeqReceita = Receita.Cd_SeqReceita")
        lsbSQL.AppendLine("WHERE       Receita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbSQL.AppendLine("            And Receita.No_Receita = @NoReceita")
        lsbSQL.AppendLine("")

        'Caixa Financeiro Recebimento de Outras Receitas
        lsbSQL.AppendLine("INSERT INTO #tempLanContaGerencial")
        lsbSQL.AppendLine("SELECT      Receita.Cd_PessoaUsuaria,")
        lsbSQL.AppendLine("            0 As No_Lancamento,")
        lsbSQL.AppendLine("            ParametroContaGerencial.Cd_ContaCaixa As Cd_ContaGerencial,")
        lsbSQL.AppendLine("            Receita.Dt_Lancamento As Dt_Lancamento,")
        lsbSQL.AppendLine("            '' As Nm_Historico,")
        ' Receipts are negated so they offset the items: an item of 100 received through a cash
        ' entry of 100 adds a row of -100, and the record's entries then sum to 0 in
        ' _somarLancamentoContaGerencialSQL.
        lsbSQL.AppendLine("            LanCaixaGeral.Vl_Lancamento * -1 As Vl_Lancamento,")
        lsbSQL.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        lsbSQL.AppendLine("            0 As No_OrdemLancFecDiario,")
        lsbSQL.AppendLine("            1 As Cd_CentroDeResultado,")
        lsbSQL.AppendLine("            NULL As Cd_Pessoa,")
        lsbSQL.AppendLine("            NULL As Cd_Caixa,")
        lsbSQL.AppendLine("            NULL As Cd_Produto,")
        lsbSQL.AppendLine("            NULL As Cd_ConBan,")
        lsbSQL.AppendLine("            NULL As Cd_ContaAReceber,")
        lsbSQL.AppendLine("            Receita.No_Receita,")
        lsbSQL.AppendLine("            34 As Cd_ProcessoContaGerencial --RECEBIMENTO DE OUTRAS RECEITA PELO CAIXA")
        lsbSQL.AppendLine("FROM        Receita")
        lsbSQL.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("            INNER JOIN RecebimentoDeReceita ON RecebimentoDeReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("                       And RecebimentoDeReceita.No_Receita = Receita.No_Receita")
        lsbSQL.AppendLine("            INNER JOIN RecebimentoPorCaixa ON RecebimentoPorCaixa.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("                       And RecebimentoPorCaixa.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        lsbSQL.AppendLine("            INNER JOIN LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = RecebimentoPorCaixa.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("                       And LanCaixaGeral.No_LancamentoCaixaGeral = RecebimentoPorCaixa.No_LancamentoCaixaGeral")
        lsbSQL.AppendLine("WHERE       Receita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbSQL.AppendLine("            And Receita.No_Receita = @NoReceita")
        lsbSQL.AppendLine("")

        'Conta Banco Recebimento de Outras Receitas
        lsbSQL.AppendLine("INSERT INTO #tempLanContaGerencial")
        lsbSQL.AppendLine("SELECT      Receita.Cd_PessoaUsuaria,")
        lsbSQL.AppendLine("            0 As No_Lancamento,")
        lsbSQL.AppendLine("            ParametroContaGerencial.Cd_ContaCaixa As Cd_ContaGerencial,")
        lsbSQL.AppendLine("            Receita.Dt_Lancamento As Dt_Lancamento,")
        lsbSQL.AppendLine("            '' As Nm_Historico,")
        lsbSQL.AppendLine("            LanCcBancaria.Vl_Lancamento * -1 As Vl_Lancamento,")
        lsbSQL.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        lsbSQL.AppendLine("            0 As No_OrdemLancFecDiario,")
        lsbSQL.AppendLine("            1 As Cd_CentroDeResultado,")
        lsbSQL.AppendLine("            NULL As Cd_Pessoa,")
        lsbSQL.AppendLine("            NULL As Cd_Caixa,")
        lsbSQL.AppendLine("            NULL As Cd_Produto,")
        ' The bank part records the ConBan account matched on Cd_Banco, Cd_Agencia and Cd_Conta,
        ' so a bank entry whose account is not in ConBan produces no row.
        lsbSQL.AppendLine("            ConBan.Cd_ConBan As Cd_ConBan,")
        lsbSQL.AppendLine("            NULL As Cd_ContaAReceber,")
        lsbSQL.AppendLine("            Receita.No_Receita,")
        lsbSQL.AppendLine("            35 As Cd_ProcessoContaGerencial --RECEBIMENTO DE OUTRAS RECEITA PELO BANCO")
        lsbSQL.AppendLine("FROM        Receita")
        lsbSQL.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("            INNER JOIN RecebimentoDeReceita ON RecebimentoDeReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("                       And RecebimentoDeReceita.No_Receita = Receita.No_Receita")
        lsbSQL.AppendLine("            INNER JOIN RecebimentoPorLanCcBancaria ON RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("                       And RecebimentoPorLanCcBancaria.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        lsbSQL.AppendLine("            INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("                       And LanCcBancaria.No_LanCcBancaria = RecebimentoPorLanCcBancaria.No_LanCcBancaria")
        lsbSQL.AppendLine("            INNER JOIN ConBan ON ConBan.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("                       And ConBan.Cd_Banco = LanCcBancaria.Cd_Banco")
        lsbSQL.AppendLine("                       And ConBan.Cd_Agencia = LanCcBancaria.Cd_Agencia")
        lsbSQL.AppendLine("                       And ConBan.Cd_Conta = LanCcBancaria.Cd_Conta")
        lsbSQL.AppendLine("WHERE       Receita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbSQL.AppendLine("            And Receita.No_Receita = @NoReceita")
        lsbSQL.AppendLine("")

        'Contas a Receber de Outras Receitas
        lsbSQL.AppendLine("INSERT INTO #tempLanContaGerencial")
        lsbSQL.AppendLine("SELECT      Receita.Cd_PessoaUsuaria,")
        lsbSQL.AppendLine("            0 As No_Lancamento,")
        lsbSQL.AppendLine("            ParametroContaGerencial.Cd_ContaCaixa As Cd_ContaGerencial,")
        lsbSQL.AppendLine("            Receita.Dt_Lancamento As Dt_Lancamento,")
        lsbSQL.AppendLine("            '' As Nm_Historico,")
        ' Receivable rows use Vl_Debito negated and record the debtor and the receivable id, which
        ' the other parts leave NULL.
        lsbSQL.AppendLine("            ContaAReceber.Vl_Debito * -1 As Vl_Lancamento,")
        lsbSQL.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        lsbSQL.AppendLine("            0 As No_OrdemLancFecDiario,")
        lsbSQL.AppendLine("            1 As Cd_CentroDeResultado,")
        lsbSQL.AppendLine("            ContaAReceber.Cd_Pessoa As Cd_Pessoa,")
        lsbSQL.AppendLine("            NULL As Cd_Caixa,")
        lsbSQL.AppendLine("            NULL As Cd_Produto,")
        lsbSQL.AppendLine("            NULL As Cd_ConBan,")
        lsbSQL.AppendLine("            ContaAReceber.Cd_ContaAReceber As Cd_ContaAReceber,")
        lsbSQL.AppendLine("            Receita.No_Receita,")
        lsbSQL.AppendLine("            36 As Cd_ProcessoContaGerencial --CONTA A RECEBER DE RECEITA")
        lsbSQL.AppendLine("FROM        Receita")
        lsbSQL.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("            INNER JOIN ContaAReceberDeReceita ON ContaAReceberDeReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("                       And ContaAReceberDeReceita.No_Receita = Receita.No_Receita")
        lsbSQL.AppendLine("            INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = ContaAReceberDeReceita.Cd_PessoaUsuaria")
        lsbSQL.AppendLine("                       And ContaAReceber.Cd_ContaAReceber = ContaAReceberDeReceita.Cd_ContaAReceber")
        lsbSQL.AppendLine("WHERE       Receita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbSQL.AppendLine("            And Receita.No_Receita = @NoReceita")
        lsbSQL.AppendLine("")

        lsbSQL.AppendLine("INSERT INTO LanContaGerencial(")
        lsbSQL.AppendLine("            Cd_PessoaUsuaria,")
        lsbSQL.AppendLine("            No_Lancamento,")
        lsbSQL.AppendLine("            Cd_ContaGerencial,")
        lsbSQL.AppendLine("            No_LoteLanContaGerencial,")
        lsbSQL.AppendLine("            Dt_Lancamento,")
        lsbSQL.AppendLine("            Nm_Historico,")
        lsbSQL.AppendLine("            Vl_Lancamento,")
        lsbSQL.AppendLine("            Fl_IncluidoPorFecDiario,")
        lsbSQL.AppendLine("            No_OrdemLancFecDiario,")
        lsbSQL.AppendLine("            Cd_CentroDeResultado,")
        lsbSQL.AppendLine("            Cd_Pessoa,")
        lsbSQL.AppendLine("            Cd_Caixa,")
        lsbSQL.AppendLine("            Cd_Produto,")
        lsbSQL.AppendLine("            Cd_ConBan,")
        lsbSQL.AppendLine("            Cd_ContaAReceber,")
        lsbSQL.AppendLine("            No_Receita,")
        lsbSQL.AppendLine("            Cd_ProcessoContaGerencial)")
        lsbSQL.AppendLine("SELECT      Cd_PessoaUsuaria,")
        ' Numbers continue from the 'No_Lancamento' counter. With the counter at 500 and three
        ' rows of processes 33, 34 and 36, ROW_NUMBER gives 1, 2, 3, so the rows get 501, 502 and
        ' 503. Rows sharing a process code are numbered in no set order among themselves.
        lsbSQL.AppendLine("            SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY Cd_ProcessoContaGerencial) As No_Lancamento,")
        lsbSQL.AppendLine("            Cd_ContaGerencial,")
        ' The lot number is read from its counter before that counter is raised, so every row of
        ' one call shares the same lot.
        lsbSQL.AppendLine("            (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'No_LoteLanContaGerencial') As No_LoteLanContaGerencial,")
        lsbSQL.AppendLine("            Dt_Lancamento,")
        lsbSQL.AppendLine("            Nm_Historico,")
        lsbSQL.AppendLine("            Vl_Lancamento,")
        lsbSQL.AppendLine("            Fl_IncluidoPorFecDiario,")
        lsbSQL.AppendLine("            No_OrdemLancFecDiario,")
        lsbSQL.AppendLine("            Cd_CentroDeResultado,")
        lsbSQL.AppendLine("            Cd_Pessoa,")
        lsbSQL.AppendLine("            Cd_Caixa,")
        lsbSQL.AppendLine("            Cd_Produto,")
        lsbSQL.AppendLine("            Cd_ConBan,")
        lsbSQL.AppendLine("            Cd_ContaAReceber,")
        lsbSQL.AppendLine("            No_Receita,")
        lsbSQL.AppendLine("            Cd_ProcessoContaGerencial")
        lsbSQL.AppendLine("FROM        #tempLanContaGerencial,SequenciadorGeral")
        ' SequenciadorGeral is cross-joined and narrowed to its 'No_Lancamento' row, pairing each
        ' temp row with that single counter value.
        lsbSQL.AppendLine("WHERE       SequenciadorGeral.Nm_Atributo = 'No_Lancamento'")
        ' Rows with amount 0 are skipped, and so are rows with a NULL amount, since NULL <> 0 is
        ' not true.
        lsbSQL.AppendLine("            And Vl_Lancamento <> 0")
        lsbSQL.AppendLine("")
        lsbSQL.AppendLine("Update      SequenciadorGeral")
        ' The counter is set to the highest number in the whole table rather than incremented, so
        ' after the example above it holds 503 and the next call starts at 504.
        lsbSQL.AppendLine("SET         No_Sequencial = (SELECT MAX(No_Lancamento) FROM LanContaGerencial)")
        lsbSQL.AppendLine("WHERE       Nm_Atributo = 'No_Lancamento'")
        lsbSQL.AppendLine("")
        lsbSQL.AppendLine("Update      SequenciadorGeral")
        ' Advancing the lot counter after the insert gives the next call a new lot number.
        lsbSQL.AppendLine("SET         No_Sequencial = No_Sequencial + 1")
        lsbSQL.AppendLine("WHERE       Nm_Atributo = 'No_LoteLanContaGerencial'")
        lsbSQL.AppendLine("")
        lsbSQL.AppendLine("DROP TABLE #tempLanContaGerencial")
        Return lsbSQL.ToString

    End Function

    ''' <summary>
    ''' Totals every entry of the revenue record, whatever its process code; IsNull makes a record
    ''' with no entries return 0 instead of NULL.
    ''' </summary>
    Friend Shared Function _somarLancamentoContaGerencialSQL() As String

        Dim lsbSQL As New StringBuilder

        lsbSQL.AppendLine("SELECT  IsNull(Sum(Vl_Lancamento),0) As Vl_Lancamento")
        lsbSQL.AppendLine("FROM    LanContaGerencial")
        lsbSQL.AppendLine("WHERE   Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lsbSQL.AppendLine("        And No_Receita = @NoReceita")
        lsbSQL.AppendLine("")
        Return lsbSQL.ToString

    End Function

#End Region

End Class
