' Builds SQL Server command text for loyalty-program gift redemptions; each function only returns
' a string, and the caller binds parameters and runs it. A redemption key is taken from a shared
' counter table, the redemption row is inserted under that key, and a separate batch then ensures
' a vehicle account exists and writes a negative points entry linked to the redemption. That batch
' reads the redemption row, so it writes an entry only once that row is stored. List and
' single-row reads join the redemption to its gift, ledger entry, account and people, and add a
' row checksum. Filter texts use parameters such as @NoResgateProgramaFidelidade, while insert,
' update and delete use underscored names such as @No_ResgateProgramaFidelidade, so bindings must
' match each text.
Option Strict On
Imports System.Text

''' <summary>
''' Has no fields, and each function builds its own StringBuilder, so calls share no state and can
''' come in any order.
''' </summary>
Friend Class ResgateProgramaFidelidadeDALSQL

#Region "IDENTIFICADOR"
    ''' <summary>
    ''' Reads the counter row for redemptions and then increments it, all in one transaction, so the
    ''' value returned by the SELECT is the key to use. For example, a stored 17 is returned and the
    ''' row is left at 18.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("BEGIN TRANSACTION")
        SQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        ' UPDLOCK with HOLDLOCK keeps the row locked until COMMIT, so a second caller waits and
        ' then reads the incremented value instead of the same number.
        SQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK)")
        SQL.AppendLine("WHERE   Nm_Atributo = 'No_ResgateProgramaFidelidade'")
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'No_ResgateProgramaFidelidade'")
        SQL.AppendLine("COMMIT TRANSACTION")

        Return SQL.ToString
    End Function
#End Region


#Region "SELECT ListaOrdenadaResgateProgramaFidelidade"
    ''' <summary>
    ''' Omitted arguments act as "no filter": integers default to 0, the dates to DateTime.MinValue,
    ''' and the vehicle to an empty string. Each active filter adds one condition and one parameter
    ''' that the caller must bind.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdBrindeFidelidade As Integer = Nothing, Optional ByVal CdClienteFidelidade As Integer = Nothing, Optional ByVal HrResgateProgramaFidelidadeInicial As DateTime = Nothing, Optional ByVal HrResgateProgramaFidelidadeFinal As DateTime = Nothing, Optional ByVal NoResgateProgramaFidelidade As Integer = Nothing, Optional ByVal CdVeiculo As String = "") As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ResgateProgramaFidelidade.No_ResgateProgramaFidelidade,")
        SQL.AppendLine("       ResgateProgramaFidelidade.Cd_BrindeFidelidade,")
        SQL.AppendLine("       ResgateProgramaFidelidade.Hr_ResgateProgramaFidelidade,")
        SQL.AppendLine("       ResgateProgramaFidelidade.Ic_Sincronizado,")
        SQL.AppendLine("       ResgateProgramaFidelidade.Qt_BrindeFidelidade,")
        SQL.AppendLine("       BrindeFidelidade.Nm_Brinde,")
        ' The CASE has no ELSE, so accounts of any type other than 1 or 2 yield a NULL
        ' description. Type 1 shows the person's name followed by their code, and type 2 shows the
        ' vehicle.
        SQL.AppendLine("	   Case ContaFidelidade.No_TipoContaFidelidade WHEN 1 THEN Convert(Varchar,Pessoa.Nm_Pessoa + ' - CÓDIGO: '+ Convert(Varchar,pessoa.Cd_Pessoa) +' ')")
        SQL.AppendLine("		                                           WHEN	2 THEN Convert(Varchar,ContaFidelidade.Cd_Veiculo)")
        SQL.AppendLine("	   End as Ds_Descricao,")
        SQL.AppendLine("	   LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade,")
        SQL.AppendLine("       PessoaFuncionario.Nm_Pessoa as Nm_Funcionario,")
        SQL.AppendLine("       ContaFidelidade.Cd_Veiculo,")
        ' Redemption entries are stored with negative points, so this negation lists them as
        ' positive amounts. For example, a stored -300 is shown as 300.
        SQL.AppendLine("       LancamentoPontoProgramaFidelidade.Qt_Ponto * -1 As Qt_Ponto,")
        SQL.AppendLine("       LancamentoPontoProgramaFidelidade.Qt_Saldo,")
        ' Computed over every column of the joined row, so a change in the redemption, gift,
        ' account, ledger entry or either person usually changes this value.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ResgateProgramaFidelidade")
        SQL.AppendLine("       INNER JOIN BrindeFidelidade  ON BrindeFidelidade.Cd_BrindeFidelidade = ResgateProgramaFidelidade.Cd_BrindeFidelidade")
        SQL.AppendLine("       INNER JOIN LancamentoPontoProgramaFidelidade ON LancamentoPontoProgramaFidelidade.No_ResgateProgramaFidelidade = ResgateProgramaFidelidade.No_ResgateProgramaFidelidade")
        SQL.AppendLine("       INNER JOIN ContaFidelidade ON ContaFidelidade.Cd_ContaFidelidade = LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade")
        SQL.AppendLine("	   LEFT JOIN  ClienteFidelidade ON ClienteFidelidade.Cd_ClienteFidelidade = ContaFidelidade.Cd_ClienteFidelidade")
        ' The LEFT JOINs keep vehicle accounts, which have no client, in the result with NULL
        ' person columns. The funcionário join below is INNER, so a ledger entry without a
        ' matching employee person drops the row.
        SQL.AppendLine("	   LEFT JOIN Pessoa ON Pessoa.Cd_Pessoa = ClienteFidelidade.Cd_ClienteFidelidade")
        SQL.AppendLine("       INNER JOIN Pessoa AS PessoaFuncionario ON PessoaFuncionario.Cd_Pessoa = LancamentoPontoProgramaFidelidade.Cd_Funcionario")

        ' Starts as False, so the first active filter writes WHERE and every later one writes And.
        ' For example, a gift of 5 and a vehicle of "ABC" produce "WHERE
        ' ...Cd_BrindeFidelidade=@CdBrindeFidelidade And Upper(...) Like @CdVeiculo".
        Dim MontaWhere As Boolean
        If CdBrindeFidelidade <> 0 Then
            If Not MontaWhere Then
                SQL.AppendLine("WHERE    ")
                MontaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ResgateProgramaFidelidade.Cd_BrindeFidelidade=@CdBrindeFidelidade")
        End If
        If CdClienteFidelidade <> 0 Then
            If Not MontaWhere Then
                SQL.AppendLine("WHERE    ")
                MontaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ContaFidelidade.Cd_ClienteFidelidade=@CdClienteFidelidade")
        End If
        ' Filters by date only when both bounds are set; if either one is left at MinValue, no
        ' date condition is added. BETWEEN includes both ends.
        If HrResgateProgramaFidelidadeInicial <> Nothing And HrResgateProgramaFidelidadeFinal <> Nothing Then
            If Not MontaWhere Then
                SQL.AppendLine("WHERE    ")
                MontaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ResgateProgramaFidelidade.Hr_ResgateProgramaFidelidade Between @HrResgateProgramaFidelidadeInicial AND @HrResgateProgramaFidelidadeFinal")
        End If
        If NoResgateProgramaFidelidade <> 0 Then
            If Not MontaWhere Then
                SQL.AppendLine("WHERE    ")
                MontaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ResgateProgramaFidelidade.No_ResgateProgramaFidelidade=@NoResgateProgramaFidelidade")
        End If
        ' A blank or whitespace-only vehicle adds no filter. Wildcards must come from the bound
        ' value, and because only the column is uppercased, the value must already be in upper
        ' case to match under a case-sensitive collation.
        If CdVeiculo.Trim() <> "" Then
            If Not MontaWhere Then
                SQL.AppendLine("WHERE    ")
                MontaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(ContaFidelidade.Cd_Veiculo) Like @CdVeiculo")
        End If

        Return SQL.ToString
    End Function
#End Region

#Region "SELECT ResgateProgramaFidelidade"

    ''' <summary>
    ''' Uses the same columns and joins as the list query, so the row has the same shape and
    ''' checksum, but it filters only by redemption number. A number of 0 adds no WHERE and returns
    ''' every redemption.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef NoResgateProgramaFidelidade As Integer) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ResgateProgramaFidelidade.No_ResgateProgramaFidelidade,")
        SQL.AppendLine("       ResgateProgramaFidelidade.Cd_BrindeFidelidade,")
        SQL.AppendLine("       ResgateProgramaFidelidade.Hr_ResgateProgramaFidelidade,")
        SQL.AppendLine("       ResgateProgramaFidelidade.Ic_Sincronizado,")
        SQL.AppendLine("       ResgateProgramaFidelidade.Qt_BrindeFidelidade,")
        SQL.AppendLine("       BrindeFidelidade.Nm_Brinde,")
        SQL.AppendLine("	   Case ContaFidelidade.No_TipoContaFidelidade WHEN 1 THEN Convert(Varchar,Pessoa.Nm_Pessoa + ' - CÓDIGO: '+ Convert(Varchar,pessoa.Cd_Pessoa) +' ')")
        SQL.AppendLine("		                                           WHEN	2 THEN Convert(Varchar,ContaFidelidade.Cd_Veiculo)")
        SQL.AppendLine("	   End as Ds_Descricao,")
        SQL.AppendLine("	   LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade,")
        SQL.AppendLine("       PessoaFuncionario.Nm_Pessoa as Nm_Funcionario,")
        SQL.AppendLine("       ContaFidelidade.Cd_Veiculo,")
        SQL.AppendLine("       LancamentoPontoProgramaFidelidade.Qt_Ponto * -1 As Qt_Ponto,")
        SQL.AppendLine("       LancamentoPontoProgramaFidelidade.Qt_Saldo,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ResgateProgramaFidelidade")
        SQL.AppendLine("       INNER JOIN BrindeFidelidade  ON BrindeFidelidade.Cd_BrindeFidelidade = ResgateProgramaFidelidade.Cd_BrindeFidelidade")
        SQL.AppendLine("       INNER JOIN LancamentoPontoProgramaFidelidade ON LancamentoPontoProgramaFidelidade.No_ResgateProgramaFidelidade = ResgateProgramaFidelidade.No_ResgateProgramaFidelidade")
        SQL.AppendLine("       INNER JOIN ContaFidelidade ON ContaFidelidade.Cd_ContaFidelidade = LancamentoPontoProgramaFidelidade.Cd_ContaFidelidade")
        SQL.AppendLine("	   LEFT JOIN  ClienteFidelidade ON ClienteFidelidade.Cd_ClienteFidelidade = ContaFidelidade.Cd_ClienteFidelidade")
        SQL.AppendLine("	   LEFT JOIN Pessoa ON Pessoa.Cd_Pessoa = ClienteFidelidade.Cd_ClienteFidelidade")
        SQL.AppendLine("       INNER JOIN Pessoa AS PessoaFuncionario ON PessoaFuncionario.Cd_Pessoa = LancamentoPontoProgramaFidelidade.Cd_Funcionario")

        Dim MontaWhere As Boolean
        If NoResgateProgramaFidelidade <> 0 Then
            If Not MontaWhere Then
                SQL.AppendLine("WHERE    ")
                MontaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ResgateProgramaFidelidade.No_ResgateProgramaFidelidade=@NoResgateProgramaFidelidade")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Reads only the redemption table without joins, so a row is returned even when it has no
    ''' ledger entry or employee. A number of 0 returns all rows.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef NoResgateProgramaFidelidade As Integer) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ResgateProgramaFidelidade.No_ResgateProgramaFidelidade,")
        SQL.AppendLine("       ResgateProgramaFidelidade.Cd_BrindeFidelidade,")
        SQL.AppendLine("       ResgateProgramaFidelidade.Hr_ResgateProgramaFidelidade,")
        SQL.AppendLine("       ResgateProgramaFidelidade.Ic_Sincronizado,")
        SQL.AppendLine("       ResgateProgramaFidelidade.Qt_BrindeFidelidade")
        SQL.AppendLine("FROM   ResgateProgramaFidelidade")

        Dim MontaWhere As Boolean
        If NoResgateProgramaFidelidade <> 0 Then
            If Not MontaWhere Then
                SQL.AppendLine("WHERE    ")
                MontaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ResgateProgramaFidelidade.No_ResgateProgramaFidelidade=@NoResgateProgramaFidelidade")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' The checksum covers only the redemption and gift columns in this join. Its value is
    ''' therefore not comparable with No_CheckSum from the list or single-row queries, which also
    ''' include the ledger, account and person columns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef NoResgateProgramaFidelidade As Integer) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ResgateProgramaFidelidade")
        SQL.AppendLine("       INNER JOIN BrindeFidelidade  On BrindeFidelidade.Cd_BrindeFidelidade = ResgateProgramaFidelidade.Cd_BrindeFidelidade")

        Dim MontaWhere As Boolean
        If NoResgateProgramaFidelidade <> 0 Then
            If Not MontaWhere Then
                SQL.AppendLine("WHERE    ")
                MontaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ResgateProgramaFidelidade.No_ResgateProgramaFidelidade=@NoResgateProgramaFidelidade")
        End If

        Return SQL.ToString
    End Function

#End Region

#Region "INCLUIR"
    ''' <summary>
    ''' The key is supplied by the caller, normally the value read through the identifier query,
    ''' because this table gets its number from the counter rather than from the database.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO ResgateProgramaFidelidade")
        SQL.AppendLine("           (Cd_BrindeFidelidade")
        SQL.AppendLine("           ,Hr_ResgateProgramaFidelidade")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_ResgateProgramaFidelidade")
        SQL.AppendLine("           ,Qt_BrindeFidelidade)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_BrindeFidelidade")
        SQL.AppendLine("           ,@Hr_ResgateProgramaFidelidade")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_ResgateProgramaFidelidade")
        SQL.AppendLine("           ,@Qt_BrindeFidelidade)")

        Return SQL.ToString
    End Function

    Friend Shared Function _incluirResgateProgramaFidelidadeSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("BEGIN TRANSACTION")
        ' Creates a type 2 (vehicle) account only when none exists for this vehicle, so repeated
        ' redemptions for the same plate reuse one account.
        SQL.AppendLine("IF NOT Exists(SELECT * FROM ContaFidelidade WHERE No_TipoContaFidelidade = 2 And Cd_Veiculo = @CdVeiculo)")
        SQL.AppendLine("INSERT INTO ContaFidelidade")
        SQL.AppendLine("           (Cd_ContaFidelidade")
        SQL.AppendLine("           ,No_TipoContaFidelidade")
        SQL.AppendLine("           ,Cd_Veiculo")
        SQL.AppendLine("           ,Cd_ClienteFidelidade)")
        SQL.AppendLine("VALUES")
        ' The account key joins the next counter value with the database number from Parametro as
        ' text. For example, a counter of 41 and No_BD 3 give '42' followed by '3', which is
        ' '423'.
        SQL.AppendLine("           ((SELECT Convert(Varchar,(SequenciadorGeral.No_Sequencial + 1)) + Convert(Varchar,Parametro.No_BD) FROM SequenciadorGeral WITH (UPDLOCK, HOLDLOCK),Parametro WHERE Nm_Atributo = 'Cd_ContaFidelidade')")
        SQL.AppendLine("           ,2 -- Tipo Conta por veículo")
        SQL.AppendLine("           ,@CdVeiculo")
        SQL.AppendLine("           ,NULL)")
        SQL.AppendLine("")
        SQL.AppendLine("Update     SequenciadorGeral")
        SQL.AppendLine("Set        No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE      Nm_Atributo = 'Cd_ContaFidelidade'")
        SQL.AppendLine("")
        SQL.AppendLine("INSERT INTO LancamentoPontoProgramaFidelidade (")
        SQL.AppendLine("       No_LancamentoPontoProgramaFidelidade")
        SQL.AppendLine("      ,Hr_Lancamento")
        SQL.AppendLine("      ,No_ModoIdentificacao")
        SQL.AppendLine("      ,No_Operacao")
        SQL.AppendLine("      ,Ds_LancamentoPontoProgramaFidelidade")
        SQL.AppendLine("      ,No_ResgateProgramaFidelidade")
        SQL.AppendLine("      ,Vl_Compra")
        SQL.AppendLine("      ,Qt_Ponto")
        SQL.AppendLine("      ,Qt_Saldo")
        SQL.AppendLine("      ,Cd_PessoaUsuaria")
        SQL.AppendLine("      ,No_Impressora")
        SQL.AppendLine("      ,No_CupomFiscal")
        SQL.AppendLine("      ,Dt_Emissao")
        SQL.AppendLine("      ,Cd_TipoNF")
        SQL.AppendLine("      ,No_Nota")
        SQL.AppendLine("      ,Cd_Abastecimento")
        SQL.AppendLine("      ,Cd_Funcionario")
        SQL.AppendLine("      ,Cd_ContaFidelidade)")
        ' The ledger key uses the same next-counter-plus-database-number scheme, applied to the
        ' ledger counter row.
        SQL.AppendLine("SELECT (SELECT Convert(Varchar,(SequenciadorGeral.No_Sequencial + 1)) + Convert(Varchar,Parametro.No_BD) FROM SequenciadorGeral WITH (UPDLOCK, HOLDLOCK),Parametro WHERE Nm_Atributo = 'No_LancamentoPontoProgramaFidelidade') As No_LancamentoPontoProgramaFidelidade")
        SQL.AppendLine("      ,Getdate() As Hr_Lancamento")
        SQL.AppendLine("      ,4 As No_ModoIdentificacao -- Placa do veículo")
        SQL.AppendLine("      ,99 As No_Operacao -- Resgate via sistema")
        ' For example, a gift named BONÉ on redemption 123 gives 'RESGATE BONÉ - 123'.
        SQL.AppendLine("      ,'RESGATE ' + BrindeFidelidade.Nm_Brinde + ' - ' + Convert(Varchar,ResgateProgramaFidelidade.No_ResgateProgramaFidelidade) As Ds_LancamentoPontoProgramaFidelidade")
        SQL.AppendLine("      ,ResgateProgramaFidelidade.No_ResgateProgramaFidelidade")
        SQL.AppendLine("      ,0 As Vl_Compra")
        ' The points cost is the quantity times the gift's points, entered as a debit. For
        ' example, 2 gifts at 150 points each record -300.
        SQL.AppendLine("      ,(ResgateProgramaFidelidade.Qt_BrindeFidelidade * BrindeFidelidade.Qt_Ponto) * -1 As Qt_Ponto")
        SQL.AppendLine("      ,0 As Qt_Saldo")
        SQL.AppendLine("      ,@CdPessoaUsuaria")
        SQL.AppendLine("      ,NULL As No_Impressora")
        SQL.AppendLine("      ,NULL As No_CupomFiscal")
        SQL.AppendLine("      ,NULL As Dt_Emissao")
        SQL.AppendLine("      ,NULL As Cd_TipoNF")
        SQL.AppendLine("      ,NULL As No_Nota")
        SQL.AppendLine("      ,NULL As Cd_Abastecimento")
        SQL.AppendLine("      ,@CdFuncionario")
        ' Finds the account either created above or already present, so the entry always targets
        ' the vehicle's type 2 account.
        SQL.AppendLine("      ,(SELECT TOP 1 Cd_ContaFidelidade FROM ContaFidelidade WHERE No_TipoContaFidelidade = 2 And Cd_Veiculo = @CdVeiculo) As Cd_ContaFidelidade")
        SQL.AppendLine("FROM   ResgateProgramaFidelidade")
        SQL.AppendLine("       INNER JOIN BrindeFidelidade ON BrindeFidelidade.Cd_BrindeFidelidade = ResgateProgramaFidelidade.Cd_BrindeFidelidade")
        ' The entry comes from a SELECT on the stored redemption, so if no redemption has this
        ' number, no ledger row is written.
        SQL.AppendLine("WHERE  ResgateProgramaFidelidade.No_ResgateProgramaFidelidade = @NoResgateProgramaFidelidade")
        SQL.AppendLine("")
        SQL.AppendLine("Update SequenciadorGeral")
        SQL.AppendLine("Set    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'No_LancamentoPontoProgramaFidelidade'")
        SQL.AppendLine("COMMIT TRANSACTION")
        SQL.AppendLine("")
        ' Runs after COMMIT and returns the vehicle's account, so the caller can read the account
        ' key whether it was just created or already existed.
        SQL.AppendLine("SELECT * ")
        SQL.AppendLine("FROM   ContaFidelidade")
        SQL.AppendLine("WHERE  No_TipoContaFidelidade = 2")
        SQL.AppendLine("       And Cd_Veiculo = @CdVeiculo")

        Return SQL.ToString
    End Function
#End Region

#Region "ALTERAR"
    ''' <summary>
    ''' Overwrites every column except the key. The caller must therefore pass current values for
    ''' any columns that should stay unchanged.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ResgateProgramaFidelidade")
        SQL.AppendLine("SET    Cd_BrindeFidelidade = @Cd_BrindeFidelidade")
        SQL.AppendLine("      ,Hr_ResgateProgramaFidelidade = @Hr_ResgateProgramaFidelidade")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Qt_BrindeFidelidade = @Qt_BrindeFidelidade")
        SQL.AppendLine("WHERE  No_ResgateProgramaFidelidade = @No_ResgateProgramaFidelidade")

        Return SQL.ToString
    End Function
#End Region

#Region "EXCLUIR"
    ''' <summary>
    ''' Removes only the redemption row. Any ledger entry that refers to it is left for the caller
    ''' or the database constraints to handle.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ResgateProgramaFidelidade")
        SQL.AppendLine("WHERE  No_ResgateProgramaFidelidade = @No_ResgateProgramaFidelidade")

        Return SQL.ToString
    End Function
#End Region

End Class
