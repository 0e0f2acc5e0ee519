Friend Class ChequeTrocoDALSQL

#Region "Select"

#Region "Identificador"

    ''' <summary>
    ''' Returns the next No_LoteChequeTroco batch number and advances the counter in one script, so
    ''' the caller reads the result of the SELECT and gets no value from the UPDATE.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim strSQL As New Text.StringBuilder
        ' The counter and No_BD are joined as text and then converted back to an integer. For
        ' example, counter 41 with No_BD 7 gives '41' + '7' = '417', so the result is 417, not 48.
        ' A concatenation beyond the integer range makes the outer Convert fail. Parametro is
        ' cross-joined with no filter of its own, so each of its rows yields one result row.
        strSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        strSQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        strSQL.AppendLine("WHERE  Nm_Atributo = 'No_LoteChequeTroco'")
        ' The UPDATE comes after the SELECT, so the number returned is the value before the
        ' increment. Swapping the two statements would return the already-advanced number.
        strSQL.AppendLine("UPDATE SequenciadorGeral ")
        strSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        strSQL.AppendLine("WHERE  Nm_Atributo = 'No_LoteChequeTroco'")
        Return strSQL.ToString
    End Function

#End Region

#Region "Cadastro"

    ''' <summary>
    ''' Each optional argument left at 0 drops its filter, so a call with no arguments lists every
    ''' cheque. A nonzero value only switches a condition on; its actual value never enters the
    ''' text, and the caller must still bind the matching parameter.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                        Optional ByVal NoLanCcBancaria As Integer = 0,
                                        Optional ByVal CdBanco As Integer = 0,
                                        Optional ByVal CdAgencia As Integer = 0,
                                        Optional ByVal CdConta As Integer = 0,
                                        Optional ByVal IdLancamento As Integer = 0) As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       ChequeTroco.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       ChequeTroco.No_LanCcBancaria,")
        strSQL.AppendLine("       ChequeTroco.Cd_Funcionario,")
        strSQL.AppendLine("       ChequeTroco.Dt_Inclusao,")
        strSQL.AppendLine("       ChequeTroco.Ic_Sincronizado,")
        strSQL.AppendLine("       ChequeTroco.No_Estado,")
        strSQL.AppendLine("       ChequeTroco.No_LoteChequeTroco,")
        strSQL.AppendLine("       ChequeTroco.No_RecebimentoSuprimento,")
        strSQL.AppendLine("       ChequeTroco.No_RecebimentoTroco,")
        strSQL.AppendLine("       ChequeTroco.Ds_Extenso1,")
        strSQL.AppendLine("       ChequeTroco.Ds_Extenso2,")
        ' Any No_Estado outside 0 to 5 maps to an empty label, not to null.
        strSQL.AppendLine("       Case No_Estado When 0 Then 'INDEFINIDO' When 1 Then 'DEVOLVIDO PELO CAIXA' When 2 Then 'GERADO' When 3 Then 'FEITO SUPRIMENTO' When 4 Then 'ENTREGUE COMO TROCO AO CLIENTE' When 5 Then 'RECEBIDO DE VOLTADO CLIENTE' Else '' End As Ds_Estado,") 'REGISTRO QUE IDENTIFICA O ESTADO ATUAL DO CHEQUE.
        strSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        strSQL.AppendLine("       LanCcBancaria.Cd_Banco,")
        strSQL.AppendLine("       LanCcBancaria.Cd_Agencia,")
        strSQL.AppendLine("       LanCcBancaria.Cd_Conta,")
        strSQL.AppendLine("       LanCcBancaria.Id_Lancamento,")
        strSQL.AppendLine("       LanCcBancaria.Vl_Lancamento,")
        strSQL.AppendLine("       HistoricoChequeTroco.No_SequenciaHistoricoChequeTroco,")
        ' BINARY_CHECKSUM(*) covers every column of all four joined tables.
        ' _obterNoCheckSumSQLSelect recomputes it with identical joins, so a caller can compare
        ' the two values to see whether any joined column changed in between.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' The inner joins drop any cheque that lacks a Pessoa, LanCcBancaria or
        ' HistoricoChequeTroco row. A cheque with several history rows appears once per history
        ' row.
        strSQL.AppendLine("FROM   ChequeTroco")
        strSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ChequeTroco.Cd_Funcionario")
        strSQL.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        strSQL.AppendLine("       INNER JOIN  HistoricoChequeTroco On HistoricoChequeTroco.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                   And HistoricoChequeTroco.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")

        ' blnWhere starts False, so the first active filter opens the WHERE clause and each later
        ' one is prefixed with And. Keep this pattern when adding a filter, or the text will hold
        ' two WHERE keywords or a leading And.
        Dim blnWhere As Boolean
        ' Example: with CdPessoaUsuaria 5, CdConta 12 and the rest 0, the text ends with WHERE,
        ' then the Cd_PessoaUsuaria condition, then And, then the Cd_Conta condition, each on its
        ' own line.
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ChequeTroco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLanCcBancaria <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("ChequeTroco.No_LanCcBancaria=@NoLanCcBancaria")
        End If

        ' The bank, agency, account and entry filters test the joined LanCcBancaria columns, not
        ' ChequeTroco, so they only work because of the LanCcBancaria join above.
        If CdBanco <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("LanCcBancaria.Cd_Banco=@CdBanco")
        End If

        If CdAgencia <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("LanCcBancaria.Cd_Agencia=@CdAgencia")
        End If

        If CdConta <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("LanCcBancaria.Cd_Conta=@CdConta")
        End If

        If IdLancamento <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("LanCcBancaria.Id_Lancamento=@IdLancamento")
        End If
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same columns and joins as _consultarSQLSelect but filters only by the key pair. The
    ''' ByRef arguments are only tested for zero and never assigned. With both keys nonzero, it
    ''' reads one cheque, once per history row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                    ByRef NoLanCcBancaria As Integer) As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       ChequeTroco.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       ChequeTroco.No_LanCcBancaria,")
        strSQL.AppendLine("       ChequeTroco.Cd_Funcionario,")
        strSQL.AppendLine("       ChequeTroco.Dt_Inclusao,")
        strSQL.AppendLine("       ChequeTroco.Ic_Sincronizado,")
        strSQL.AppendLine("       ChequeTroco.No_Estado,")
        strSQL.AppendLine("       ChequeTroco.No_LoteChequeTroco,")
        strSQL.AppendLine("       ChequeTroco.No_RecebimentoSuprimento,")
        strSQL.AppendLine("       ChequeTroco.No_RecebimentoTroco,")
        strSQL.AppendLine("       ChequeTroco.Ds_Extenso1,")
        strSQL.AppendLine("       ChequeTroco.Ds_Extenso2,")
        strSQL.AppendLine("       Case No_Estado When 0 Then 'INDEFINIDO' When 1 Then 'DEVOLVIDO PELO CAIXA' When 2 Then 'GERADO' When 3 Then 'FEITO SUPRIMENTO' When 4 Then 'ENTREGUE COMO TROCO AO CLIENTE' When 5 Then 'RECEBIDO DE VOLTADO CLIENTE' Else '' End As Ds_Estado,") 'REGISTRO QUE IDENTIFICA O ESTADO ATUAL DO CHEQUE.
        strSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        strSQL.AppendLine("       LanCcBancaria.Cd_Banco,")
        strSQL.AppendLine("       LanCcBancaria.Cd_Agencia,")
        strSQL.AppendLine("       LanCcBancaria.Cd_Conta,")
        strSQL.AppendLine("       LanCcBancaria.Id_Lancamento,")
        strSQL.AppendLine("       LanCcBancaria.Vl_Lancamento,")
        strSQL.AppendLine("       HistoricoChequeTroco.No_SequenciaHistoricoChequeTroco,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   ChequeTroco")
        strSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ChequeTroco.Cd_Funcionario")
        strSQL.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        strSQL.AppendLine("       INNER JOIN  HistoricoChequeTroco On HistoricoChequeTroco.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And HistoricoChequeTroco.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")

        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ChequeTroco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLanCcBancaria <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("ChequeTroco.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Reads ChequeTroco alone, with no joins, so a cheque still appears when its person, bank
    ''' entry or history row is missing. Both keys at 0 return every row. There is no checksum
    ''' column here, unlike the joined selects.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                     ByRef NoLanCcBancaria As Integer) As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       ChequeTroco.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       ChequeTroco.Cd_Funcionario,")
        strSQL.AppendLine("       ChequeTroco.Dt_Inclusao,")
        strSQL.AppendLine("       ChequeTroco.Ic_Sincronizado,")
        strSQL.AppendLine("       ChequeTroco.No_Estado,")  'REGISTRO QUE IDENTIFICA O ESTADO ATUAL DO CHEQUE.
        strSQL.AppendLine("       ChequeTroco.No_LanCcBancaria,")
        strSQL.AppendLine("       ChequeTroco.No_LoteChequeTroco,")
        strSQL.AppendLine("       ChequeTroco.No_RecebimentoSuprimento,")
        strSQL.AppendLine("       ChequeTroco.No_RecebimentoTroco,")
        strSQL.AppendLine("       ChequeTroco.Ds_Extenso1,")
        strSQL.AppendLine("       ChequeTroco.Ds_Extenso2")
        strSQL.AppendLine("FROM   ChequeTroco")

        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ChequeTroco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLanCcBancaria <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("ChequeTroco.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum, over the same joins and key filters as _obterSQLSelect. Its value
    ''' therefore equals the No_CheckSum read earlier for the same cheque as long as no joined
    ''' column has changed. A cheque with several history rows yields several checksums.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                              ByRef NoLanCcBancaria As Integer) As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   ChequeTroco")
        strSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ChequeTroco.Cd_Funcionario")
        strSQL.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        strSQL.AppendLine("       INNER JOIN  HistoricoChequeTroco On HistoricoChequeTroco.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                   And HistoricoChequeTroco.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")

        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ChequeTroco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLanCcBancaria <> 0 Then
            If Not blnWhere Then
                strSQL.AppendLine("WHERE    ")
                blnWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If

            strSQL.AppendLine("ChequeTroco.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' The placeholders here use underscores, unlike the select filters. No_CheckSumPAF is not in
    ''' the column list; _selectUpDateCheckSumDeRegistroPAFSQL sets it with its own UPDATE.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("INSERT INTO ChequeTroco")
        strSQL.AppendLine("           (Cd_Funcionario")
        strSQL.AppendLine("           ,Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,Dt_Inclusao")
        strSQL.AppendLine("           ,Ic_Sincronizado")
        strSQL.AppendLine("           ,No_Estado")
        strSQL.AppendLine("           ,No_LanCcBancaria")
        strSQL.AppendLine("           ,No_LoteChequeTroco")
        strSQL.AppendLine("           ,No_RecebimentoSuprimento")
        strSQL.AppendLine("           ,No_RecebimentoTroco")
        strSQL.AppendLine("           ,Ds_Extenso1")
        strSQL.AppendLine("           ,Ds_Extenso2)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Cd_Funcionario")
        strSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,@Dt_Inclusao")
        strSQL.AppendLine("           ,@Ic_Sincronizado")
        strSQL.AppendLine("           ,@No_Estado")
        strSQL.AppendLine("           ,@No_LanCcBancaria")
        strSQL.AppendLine("           ,@No_LoteChequeTroco")
        strSQL.AppendLine("           ,@No_RecebimentoSuprimento")
        strSQL.AppendLine("           ,@No_RecebimentoTroco")
        strSQL.AppendLine("           ,@Ds_Extenso1")
        strSQL.AppendLine("           ,@Ds_Extenso2)")

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' The key pair appears only in the WHERE clause, so this update cannot move a cheque to
    ''' another key. It rewrites every other column, so the caller binds all eleven placeholders
    ''' even when only one value changes.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("Update ChequeTroco")
        strSQL.AppendLine("SET    Cd_Funcionario = @Cd_Funcionario")
        strSQL.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        strSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("      ,No_Estado = @No_Estado")
        strSQL.AppendLine("      ,No_LoteChequeTroco = @No_LoteChequeTroco")
        strSQL.AppendLine("      ,No_RecebimentoSuprimento = @No_RecebimentoSuprimento")
        strSQL.AppendLine("      ,No_RecebimentoTroco = @No_RecebimentoTroco")
        strSQL.AppendLine("      ,Ds_Extenso1 = @Ds_Extenso1")
        strSQL.AppendLine("      ,Ds_Extenso2 = @Ds_Extenso2")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Deletes only the ChequeTroco row; its history, receipts and bank entry remain.
    ''' _excluirChequeTrocoLancamentoBancarioERecebimentoSQL is the script that also clears those.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   ChequeTroco")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum over the listed cheque columns for one key pair.
    ''' _selectValidarCheckSumDeRegistroPAFSQL recomputes the same expression, so the two column
    ''' lists must change together. Ds_Extenso1, Ds_Extenso2 and the key columns are outside the
    ''' list, so editing them leaves the stored value matching.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("Update ChequeTroco")
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Funcionario")
        strSQL.AppendLine("      ,Dt_Inclusao")
        strSQL.AppendLine("      ,Ic_Sincronizado")
        strSQL.AppendLine("      ,No_Estado")
        strSQL.AppendLine("      ,No_LoteChequeTroco")
        strSQL.AppendLine("      ,No_RecebimentoSuprimento")
        strSQL.AppendLine("      ,No_RecebimentoTroco")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' The table-level value is the row count of ChequeTroco, written to the CheckSumTabela row
    ''' whose Nm_Tabela is ChequeTroco. If that row does not exist, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("UPDATE CheckSumTabela")
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ChequeTroco)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'ChequeTroco'")
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Returns the current count minus the stored count. With 120 rows now and 118 stored,
    ''' Qt_DiferencaCheckSum is 2; zero means the counts agree. One insert plus one delete also
    ''' gives zero. If no CheckSumTabela row is named ChequeTroco, the subquery is null and so is
    ''' the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                             FROM   CheckSumTabela")
        strSQL.AppendLine("                            WHERE  Nm_Tabela = 'ChequeTroco') As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM   ChequeTroco")
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Subtracts the recomputed checksum from the stored No_ChecksumPAF, so zero means the listed
    ''' columns still hold what they held when the store script last ran for that key pair.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Funcionario")
        strSQL.AppendLine("      ,Dt_Inclusao")
        strSQL.AppendLine("      ,Ic_Sincronizado")
        strSQL.AppendLine("      ,No_Estado")
        strSQL.AppendLine("      ,No_LoteChequeTroco")
        strSQL.AppendLine("      ,No_RecebimentoSuprimento")
        strSQL.AppendLine("      ,No_RecebimentoTroco")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")
        Return strSQL.ToString
    End Function


#End Region

#Region "Cheque Troco"

    Friend Shared Function _funcionarioComChequeTrocoEmSuprimentoSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("Select Distinct")
        strSQL.AppendLine("       Pessoa.Cd_Pessoa As Cd_Funcionario,")
        strSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario")
        strSQL.AppendLine("From   ChequeTroco")
        strSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ChequeTroco.Cd_Funcionario")
        ' Joining on No_RecebimentoSuprimento ties the cheque to its supply receipt, whose
        ' Cd_Caixa the last condition compares. A cheque with a null supply receipt drops out of
        ' the result.
        strSQL.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And  Recebimento.No_Recebimento = ChequeTroco.No_RecebimentoSuprimento")
        strSQL.AppendLine("WHERE  ChequeTroco.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And ChequeTroco.No_Estado = 3")
        strSQL.AppendLine("       And ChequeTroco.No_RecebimentoTroco Is NULL")
        ' The inequality leaves out cheques supplied to @CdCaixa itself, so only cheques held at
        ' other caixas are listed.
        strSQL.AppendLine("       And Recebimento.Cd_Caixa <> @CdCaixa")
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Applies the same filter as _funcionarioComChequeTrocoEmSuprimentoSQL, but returns each
    ''' cheque with its bank, agency, account, number and value instead of the employee.
    ''' </summary>
    Friend Shared Function _chequesTrocoEmSuprimentoSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT   LanCcBancaria.Cd_Banco,")
        strSQL.AppendLine("         LanCcBancaria.Cd_Agencia,")
        strSQL.AppendLine("         LanCcBancaria.Cd_Conta,")
        strSQL.AppendLine("         ChequeTroco.No_LanCcBancaria,")
        strSQL.AppendLine("         LanCcBancaria.Id_Lancamento As No_Cheque,")
        ' The sign flip turns the stored entry value into the cheque value: an entry of -50.00 is
        ' shown as 50.00.
        strSQL.AppendLine("         LanCcBancaria.Vl_Lancamento * -1 As Vl_Cheque")
        strSQL.AppendLine("FROM     ChequeTroco")
        strSQL.AppendLine("         INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        strSQL.AppendLine("         INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    And  Recebimento.No_Recebimento = ChequeTroco.No_RecebimentoSuprimento")
        strSQL.AppendLine("WHERE ChequeTroco.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("      And ChequeTroco.No_Estado = 3")
        strSQL.AppendLine("      And ChequeTroco.No_RecebimentoTroco Is NULL")
        strSQL.AppendLine("      And Recebimento.Cd_Caixa <> @CdCaixa")
        ' The sort uses the raw signed Vl_Lancamento, not Vl_Cheque, so entries of -10 and -50
        ' list the 10.00 cheque first. Ties are ordered by cheque number as an integer, so an
        ' Id_Lancamento that cannot convert makes the query fail.
        strSQL.AppendLine("ORDER BY LanCcBancaria.Vl_Lancamento Desc,")
        strSQL.AppendLine("         Convert(Int, LanCcBancaria.Id_Lancamento)")
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Moves a run of supply cheques from one employee and caixa to another, with one update per
    ''' table. A cheque qualifies only if it is in state 3, held by the old employee, from the given
    ''' bank, with a numeric cheque number inside the inclusive range and a value equal to VlCheque.
    ''' </summary>
    Friend Shared Function _transferirChequeTrocoSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdBanco As Integer, ByVal NoChequeInicial As Integer, ByVal NoChequeFinal As Integer, ByVal QtCheque As Integer, ByVal VlCheque As Decimal, ByVal CdFuncionarioAntigo As Integer, ByVal CdFuncionarioNovo As Integer, ByVal CdCaixaNovo As Integer) As String
        Dim strSQL As New System.Text.StringBuilder

        ' The Recebimento update must run first. Its subquery finds cheques by Cd_Funcionario =
        ' @CdFuncionarioAntigo, which the second update overwrites. In the reverse order it would
        ' match nothing, and the supply receipts would stay in the old caixa.
        strSQL.AppendLine("UPDATE Recebimento")
        strSQL.AppendLine("SET    Cd_Caixa = @CdCaixaNovo")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria And No_Recebimento IN (SELECT No_Recebimento")
        strSQL.AppendLine("                          FROM ChequeTroco")
        strSQL.AppendLine("                          	   INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                          And  Recebimento.No_Recebimento = ChequeTroco.No_RecebimentoSuprimento")
        strSQL.AppendLine("                               INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                          And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        strSQL.AppendLine("                          WHERE  ChequeTroco.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("                                 And ChequeTroco.No_Estado = 3")
        strSQL.AppendLine("                                 And ChequeTroco.Cd_Funcionario = @CdFuncionarioAntigo")
        strSQL.AppendLine("                                 And LanCcBancaria.Cd_Banco = @CdBanco")
        strSQL.AppendLine("                                 And IsNumeric(LanCcBancaria.Id_Lancamento) = 1")
        ' Entries hold the cheque value negated, so VlCheque 50 matches a Vl_Lancamento of -50.
        ' With NoChequeInicial 1001 and NoChequeFinal 1005, the numbers 1001 through 1005 qualify.
        strSQL.AppendLine("                                 And LanCcBancaria.Vl_Lancamento = @VlCheque * -1")
        strSQL.AppendLine("                                 And CONVERT(int, LanCcBancaria.Id_Lancamento) Between @NoChequeInicial and @NoChequeFinal)")
        strSQL.AppendLine("")
        ' This update repeats the same conditions as the first, so the cheques that change
        ' employee are exactly those whose supply receipts were just moved to the new caixa.
        strSQL.AppendLine("UPDATE ChequeTroco")
        strSQL.AppendLine("SET    Cd_Funcionario = @CdFuncionarioNovo")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria And No_LanCcBancaria In (SELECT ChequeTroco.No_LanCcBancaria")
        strSQL.AppendLine("                            FROM   ChequeTroco")
        strSQL.AppendLine("                                   INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                              And  Recebimento.No_Recebimento = ChequeTroco.No_RecebimentoSuprimento")
        strSQL.AppendLine("                                   INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                              And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        strSQL.AppendLine("                            WHERE  ChequeTroco.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("                                   And ChequeTroco.No_Estado = 3")
        strSQL.AppendLine("                                   And ChequeTroco.Cd_Funcionario = @CdFuncionarioAntigo")
        strSQL.AppendLine("                                   And LanCcBancaria.Cd_Banco = @CdBanco")
        strSQL.AppendLine("                                   And LanCcBancaria.Vl_Lancamento = @VlCheque * -1")
        strSQL.AppendLine("                                   And IsNumeric(LanCcBancaria.Id_Lancamento) = 1")
        strSQL.AppendLine("                                   And CONVERT(int, LanCcBancaria.Id_Lancamento) Between @NoChequeInicial and @NoChequeFinal)")
        strSQL.AppendLine("")

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Looks up a cheque by user, bank, agency, account and entry number and returns its
    ''' Id_Lancamento. An empty result, not a zero, means no such cheque is registered.
    ''' </summary>
    Friend Shared Function _existeSQL(ByVal CdPessoaUsuaria As Integer,
                               ByVal CdBanco As Integer,
                               ByVal CdAgencia As Integer,
                               ByVal CdConta As Integer,
                               ByVal IdLancamento As Integer) As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("SELECT IsNULL(Id_Lancamento,0) As Id_Lancamento")
        strSQL.AppendLine("FROM   ChequeTroco")
        strSQL.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        strSQL.AppendLine("WHERE LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("      And LanCcBancaria.Cd_Banco = @CdBanco")
        strSQL.AppendLine("      And LanCcBancaria.Cd_Agencia = @CdAgencia")
        strSQL.AppendLine("      And LanCcBancaria.Cd_Conta = @CdConta")
        strSQL.AppendLine("      And LanCcBancaria.Id_Lancamento = @IdLancamento")

        Return strSQL.ToString
    End Function

#End Region

#Region "Cadastro"

    ''' <summary>
    ''' Returns Cd_Caixa from every receipt linked to the given bank entry. A cheque with both a
    ''' supply and a troco receipt still pointing at it yields two rows, which may name different
    ''' caixas.
    ''' </summary>
    Friend Shared Function _consultarCaixaDoChequeTrocoSQL(ByVal CdPessoaUsuaria As Integer, ByVal NoLanCcBancaria As Integer) As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Recebimento.Cd_Caixa")
        strSQL.AppendLine("FROM   Recebimento")
        strSQL.AppendLine("Where  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And  Recebimento.No_LanCcBancaria =@NoLanCcBancaria")
        Return strSQL.ToString
    End Function

    Friend Shared Function _excluirChequeTrocoLancamentoBancarioERecebimentoSQL() As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("Declare @NoRecebimentoSuprimento As int")
        strSQL.AppendLine("Declare @NoRecebimentoTroco As int")
        strSQL.AppendLine("")
        strSQL.AppendLine("-- Encontra o suprimento    ")
        ' Both receipt numbers are captured before any change, because the lookups join through
        ' ChequeTroco and Recebimento.No_LanCcBancaria, which later statements clear or delete. A
        ' lookup that finds no row leaves its variable null, and the statements that use it then
        ' touch nothing. A lookup that finds two rows makes the Set fail.
        strSQL.AppendLine("Set @NoRecebimentoSuprimento = (SELECT   Recebimento.No_Recebimento")
        strSQL.AppendLine("                                FROM     ChequeTroco")
        strSQL.AppendLine("                                         INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                    And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        strSQL.AppendLine("                                         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                    And Recebimento.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        ' The inner joins to TipoRecebimento, Caixa and Pessoa mean a receipt lacking any of those
        ' rows is not found, leaving the variable null.
        strSQL.AppendLine("                                         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        strSQL.AppendLine("                                         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                    And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        strSQL.AppendLine("                                         INNER JOIN pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        strSQL.AppendLine("                                WHERE    LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("                                         And LanCcBancaria.No_LanCcBancaria = @NoLanCcBancaria")
        ' A nonzero Ic_Suprimento marks the supply receipt. The troco lookup below instead takes
        ' the receipt with Ic_Suprimento 0 whose type has Fl_eChequeTroco set.
        strSQL.AppendLine("                                         And Recebimento.Ic_Suprimento <> 0)")
        strSQL.AppendLine("")
        strSQL.AppendLine("-- Encontra o recebimento troco")
        strSQL.AppendLine("Set @NoRecebimentoTroco = (SELECT   Recebimento.No_Recebimento ")
        strSQL.AppendLine("                           FROM     ChequeTroco")
        strSQL.AppendLine("                                    INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                               And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        strSQL.AppendLine("                                    INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                               And Recebimento.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        strSQL.AppendLine("                                    INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                               And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        strSQL.AppendLine("                                    INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                               And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        strSQL.AppendLine("                                    INNER JOIN pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        strSQL.AppendLine("                           WHERE    LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("                                    And LanCcBancaria.No_LanCcBancaria = @NoLanCcBancaria")
        strSQL.AppendLine("                                    And Recebimento.Ic_Suprimento = 0")
        strSQL.AppendLine("                                    And TipoRecebimento.Fl_eChequeTroco <> 0)")
        strSQL.AppendLine("")
        strSQL.AppendLine("-- Desvincula o recebimento de suprimento ao cheque troco")
        ' Clearing this link first leaves no ChequeTroco row pointing at the supply receipt that
        ' the next statement deletes.
        strSQL.AppendLine("UPDATE   ChequeTroco")
        strSQL.AppendLine("SET      No_RecebimentoSuprimento = NULL")
        strSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("         And No_LanCcBancaria = @NoLanCcBancaria")
        strSQL.AppendLine("")
        strSQL.AppendLine("--Exclui o recebimento de suprimento")
        strSQL.AppendLine("DELETE")
        strSQL.AppendLine("FROM     Recebimento")
        strSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("         And No_Recebimento = @NoRecebimentoSuprimento")
        strSQL.AppendLine("")
        strSQL.AppendLine("-- Altera o recebimento troco para dinheiro")
        ' The troco receipt is kept, with its bank fields and entry link blanked, so it survives
        ' the deletion of the cheque and the bank entry below.
        strSQL.AppendLine("UPDATE Recebimento")
        strSQL.AppendLine("SET    Cd_BancoRec = NULL,")
        strSQL.AppendLine("       Cd_AgenciaRec = NULL,")
        strSQL.AppendLine("       Cd_ContaAReceber = NULL,")
        strSQL.AppendLine("       Nm_IdDocumentoRec = NULL,")
        strSQL.AppendLine("       Cd_TipoRecebimento = 5,")
        strSQL.AppendLine("       No_LanCcBancaria = NULL")
        strSQL.AppendLine("FROM   Recebimento")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And No_Recebimento = @NoRecebimentoTroco")
        strSQL.AppendLine("")
        ' Any receipt still linked to the entry, beyond the two found above, loses its link here,
        ' so no receipt keeps pointing at the entry deleted at the end.
        strSQL.AppendLine("UPDATE Recebimento")
        strSQL.AppendLine("SET    No_LanCcBancaria = NULL")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And No_LanCcBancaria = @NoLanCcBancaria")
        strSQL.AppendLine("")
        strSQL.AppendLine("")
        ' History rows go before the cheque, and the cheque before its bank entry, so each child
        ' is removed ahead of the row it references.
        strSQL.AppendLine("DELETE")
        strSQL.AppendLine("FROM     HistoricoChequeTroco")
        strSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("         And No_LanCcBancaria = @NoLanCcBancaria")
        strSQL.AppendLine("")
        strSQL.AppendLine("-- Excluir o cheque troco")
        strSQL.AppendLine("DELETE")
        strSQL.AppendLine("FROM     ChequeTroco")
        strSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("         And No_LanCcBancaria = @NoLanCcBancaria")
        strSQL.AppendLine("")
        strSQL.AppendLine("DELETE")
        strSQL.AppendLine("FROM     LanCcBancaria")
        strSQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("         And No_LanCcBancaria = @NoLanCcBancaria")
        strSQL.AppendLine("")
        Return strSQL.ToString
    End Function

#End Region

#End Region

#Region "Exist"

    'esta sobrecarga procura com base na chave novíssima(Cd_pessoaUsuaria, No_LanCcBancaria)
    Friend Shared Function _existeSQL(ByVal CdPessoaUsuaria As Integer, ByVal NoLanCcBancaria As Integer, ByVal CdBanco As Integer, ByVal CdAgencia As Integer, ByVal CdConta As Integer, ByVal IdLancamento As String) As String
        Dim strSQL As New System.Text.StringBuilder

        ' The key pair is used when both parts are nonzero. Otherwise the natural identity is used
        ' when all five parts are set. If neither applies, no branch runs and the function returns
        ' an empty string. In Visual Basic, an IdLancamento of Nothing compares equal to "", so it
        ' also falls through. Both branches select * over the two joined tables, so same-named
        ' columns appear twice.
        If CdPessoaUsuaria <> 0 AndAlso NoLanCcBancaria <> 0 Then
            strSQL.AppendLine("SELECT *")
            strSQL.AppendLine("FROM   ChequeTroco")
            strSQL.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
            strSQL.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
            strSQL.AppendLine("WHERE  ChequeTroco.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            strSQL.AppendLine("       And ChequeTroco.No_LanCcBancaria = @NoLanCcBancaria")
            strSQL.AppendLine("")
        ElseIf CdPessoaUsuaria <> 0 AndAlso CdBanco <> 0 AndAlso CdAgencia <> 0 AndAlso CdConta <> 0 AndAlso IdLancamento <> "" Then
            strSQL.AppendLine("SELECT *")
            strSQL.AppendLine("FROM   ChequeTroco")
            strSQL.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
            strSQL.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
            strSQL.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            strSQL.AppendLine("       And LanCcBancaria.Cd_Banco = @CdBanco")
            strSQL.AppendLine("       And LanCcBancaria.Cd_Agencia = @CdAgencia")
            strSQL.AppendLine("       And LanCcBancaria.Cd_Conta = @CdConta")
            strSQL.AppendLine("       And LanCcBancaria.Id_Lancamento = @IdLancamento")
            strSQL.AppendLine("")
        End If

        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Lists, newest receipt number first, the receipts linked to a cheque's bank entry whose
    ''' absolute value equals the entry's, with the cheque state and any invoice. The Abs comparison
    ''' matches a receipt of 50.00 to an entry of -50.00 and skips linked receipts of other amounts.
    ''' </summary>
    Friend Shared Function _consultarLancamentoChequeTrocoSQL() As String
        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT ChequeTroco.No_Estado,")
        strSQL.AppendLine("       Recebimento.No_Recebimento,")
        strSQL.AppendLine("       Recebimento.Vl_Recebimento,")
        strSQL.AppendLine("       LanCCBancaria.Vl_Lancamento,")
        strSQL.AppendLine("       IsNull(NotaSaida.No_Nota,0) As No_Nota,")
        strSQL.AppendLine("       NotaSaida.Dt_Emissao,")
        strSQL.AppendLine("       Recebimento.Cd_Caixa")
        strSQL.AppendLine("FROM   LanCCBancaria")
        strSQL.AppendLine("       INNER JOIN ChequeTroco ON ChequeTroco.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And ChequeTroco.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        strSQL.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And Recebimento.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        ' The left joins keep receipts with no invoice, giving No_Nota 0 and a null Dt_Emissao. A
        ' receipt tied to several invoices appears once per invoice.
        strSQL.AppendLine("       LEFT  JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        strSQL.AppendLine("       LEFT JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        strSQL.AppendLine("                  And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
        strSQL.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And LanCCBancaria.No_LanCCBancaria = @NoLanCCBancaria")
        strSQL.AppendLine("       And Abs(Recebimento.Vl_Recebimento) = Abs(LanCCBancaria.Vl_Lancamento)")
        strSQL.AppendLine("Order By Recebimento.No_Recebimento desc")

        Return strSQL.ToString
    End Function


    ''' <summary>
    ''' Finds cheques by entry number alone for the user, so the same number in two banks or
    ''' accounts returns two rows, each with its bank name. A bank code missing from Banco drops the
    ''' row.
    ''' </summary>
    Friend Shared Function _consultarChequeTrocoSQL() As String
        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       LanCcBancaria.Cd_Banco,")
        strSQL.AppendLine("       LanCcBancaria.Cd_Agencia,")
        strSQL.AppendLine("       LanCcBancaria.Cd_Conta,")
        strSQL.AppendLine("       LanCcBancaria.Id_Lancamento,")
        strSQL.AppendLine("       LanCcBancaria.Vl_Lancamento,")
        strSQL.AppendLine("       Banco.Nm_Banco")
        strSQL.AppendLine("FROM   ChequeTroco")
        strSQL.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        strSQL.AppendLine("       INNER JOIN Banco ON Banco.Cd_Banco = LanCcBancaria.Cd_Banco")
        strSQL.AppendLine("Where  LanCcBancaria.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        strSQL.AppendLine("       And LanCcBancaria.Id_Lancamento =@IdLancamento")
        Return strSQL.ToString
    End Function

    ''' <summary>
    ''' Lists every cheque in one batch number with its bank name and planned date. The ConBan join
    ''' drops cheques whose bank, agency and account combination is not registered there.
    ''' </summary>
    Friend Shared Function _consultarLoteChequeTrocoSQL() As String
        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       LanCcBancaria.Id_Lancamento,")
        strSQL.AppendLine("       Banco.Nm_Banco,")
        strSQL.AppendLine("       LanCcBancaria.Cd_Banco,")
        strSQL.AppendLine("       LanCcBancaria.Cd_Agencia,")
        strSQL.AppendLine("       LanCcBancaria.Cd_Conta,")
        strSQL.AppendLine("       LanCcBancaria.Dt_LanPrevisto,")
        strSQL.AppendLine("       ChequeTroco.No_LoteChequeTroco,")
        strSQL.AppendLine("       LanCcBancaria.Vl_Lancamento,")
        strSQL.AppendLine("       LanCcBancaria.No_LanCcBancaria")
        strSQL.AppendLine("FROM   ChequeTroco ")
        strSQL.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        strSQL.AppendLine("       INNER JOIN ConBan  On ConBan.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        strSQL.AppendLine("                  And ConBan.Cd_Banco = LanCcBancaria.Cd_Banco")
        strSQL.AppendLine("                  And ConBan.Cd_Agencia = LanCcBancaria.Cd_Agencia")
        strSQL.AppendLine("                  And ConBan.Cd_Conta = LanCcBancaria.Cd_Conta")
        strSQL.AppendLine("       INNER JOIN Banco  ON Banco.Cd_Banco = ConBan.Cd_Banco")
        strSQL.AppendLine("WHERE  ChequeTroco.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        strSQL.AppendLine("       And ChequeTroco.No_LoteChequeTroco =@NoLoteChequeTroco")
        ' The sort is on Id_Lancamento as stored, unlike the integer Convert order used in
        ' _chequesTrocoEmSuprimentoSQL.
        strSQL.AppendLine("ORDER BY LanCcBancaria.Id_Lancamento ASC")

        Return strSQL.ToString
    End Function

#End Region

End Class
