' Builds SQL command text for the NotaSaida table and returns it as strings; nothing here opens a
' connection, so callers must bind the named parameters each text uses (@NoNota, @CdTipoNF,
' @CdPessoaUsuaria, or the underscored @Cd_PessoaUsuaria, @Cd_TipoNF and @No_Nota for the
' per-record checksum). The table checksum pair works together: the update method stores the
' current row count in CheckSumTabela, and the validation method later returns the difference
' between the live count and that stored value. The observation and coupon methods each return one
' DsObservacao column by joining several SELECTs with UNION ALL. The totalization text rounds item
' unit prices before recomputing the note's totals from them.
Partial Class NotaSaidaDALSQL

#Region "Comum"

    ''' <summary>
    ''' Returns an UPDATE that copies the current NotaSaida row count into the CheckSumTabela row
    ''' named 'NotaSaida'; after it runs, _selectValidarCheckSumDeTabelaPAFSQL yields 0 until rows
    ''' are added or removed. If that CheckSumTabela row does not exist, the UPDATE affects no rows.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("UPDATE CheckSumTabela")
        ' Count(No_Nota) ignores rows whose No_Nota is null; with 120 numbered notes the stored
        ' value becomes 120.
        Sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(No_Nota),0) FROM NotaSaida)")
        Sql.AppendLine("WHERE  Nm_Tabela = 'NotaSaida'")

        Return Sql.ToString


    End Function

    ''' <summary>
    ''' Returns one row with Qt_DiferencaCheckSum, the live count minus the stored count. With 125
    ''' notes and 120 stored the result is 5; if no 'NotaSaida' row exists in CheckSumTabela, the
    ''' subquery gives null, IsNull turns it into 0, and the result is the full count.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim Sql As New Text.StringBuilder

        ' An aggregate without GROUP BY always returns exactly one row, so even an empty NotaSaida
        ' yields a value (0 minus the stored count) rather than an empty result.
        Sql.AppendLine("SELECT ABS(IsNull(Count(No_Nota),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        Sql.AppendLine("                                                   FROM   CheckSumTabela")
        Sql.AppendLine("                                                   WHERE  CheckSumTabela.Nm_Tabela = 'NotaSaida'),0)) As Qt_DiferencaCheckSum")
        Sql.AppendLine("FROM NotaSaida")

        Return Sql.ToString

    End Function

    ''' <summary>
    ''' Compares the stored No_ChecksumPAF of one note with a BINARY_CHECKSUM freshly computed over
    ''' a fixed literal and the listed columns; 0 means they agree, and a change to any listed
    ''' column normally makes it nonzero. The literal and the column list and order must match
    ''' whatever wrote No_ChecksumPAF, since a different list yields a different value. A null
    ''' stored checksum counts as 0, and no matching note gives an empty result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_Operacao,Cd_Pessoa,Cd_PessoaUsuaria,Cd_TipoNF,Ds_ChaveNfe,Ds_ProtocoloNfe,Dt_Emissao,")
        Sql.AppendLine("                                                    Dt_Saida,Hr_Emissao,Ic_Cancelada,No_CupomFinal,No_Nota,Tx_Iss,Vl_BasCalIcms,Vl_BasCalIcmsST,")
        Sql.AppendLine("                                                    Vl_BasCalIss,Vl_Icms,Vl_IcmsStAnterior,Vl_Isentas,Vl_Iss,Vl_OutrasDespesas,Vl_SubTrib,Vl_Total,")
        Sql.AppendLine("                                                    Vl_TotalLiquido,Vl_TotProd,Vl_TotSer)) As Qt_DiferencaCheckSum")
        Sql.AppendLine("FROM   NotaSaida")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria =@Cd_PessoaUsuaria")
        Sql.AppendLine("       And Cd_TipoNF =@Cd_TipoNF")
        Sql.AppendLine("       And No_Nota =@No_Nota")

        Return Sql.ToString

    End Function

    Friend Shared Function _selectObterObservacoesSQL(CdTipoNF As Integer, NoNota As Integer) As String

        Dim Sql As New Text.StringBuilder

        ' The rate is recovered as ST tax over ST base times 100, rounded to one decimal; for 18
        ' over a base of 100 it shows 18. The > 0 test avoids a division by zero, and a zero or
        ' null base falls into Else and yields an empty string. This segment has no Ic_Cancelada
        ' filter, so it returns a row for cancelled notes too.
        Sql.AppendLine("SELECT  Case When Vl_BaseCalculoIcmsStAnterior > 0 Then 'ICMS ST, ALIQ.=' + Cast(Round(Vl_IcmsStAnterior / Vl_BaseCalculoIcmsStAnterior * 100,1) As Varchar) + '% BC ST=' + Cast(Round(Vl_BaseCalculoIcmsStAnterior,2) As Varchar) + ' ICMS ST=' + Cast(Round(Vl_IcmsStAnterior,2) As Varchar) + '. '")
        Sql.AppendLine("        Else ''")
        Sql.AppendLine("        End As DsObservacao")
        Sql.AppendLine("FROM    NotaSaida")

        ' Both branches append the same clause; the comparison decides whether a WHERE clause is
        ' written at all, and only these two types write it.
        If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
            Sql.Append("WHERE       Cd_TipoNF = @CdTipoNF")
        ElseIf CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
            Sql.Append("WHERE       Cd_TipoNF = @CdTipoNF")
        End If

        ' The WHERE was written with Append, so this empty AppendLine ends that line before the
        ' And condition is added.
        Sql.AppendLine("")
        Sql.AppendLine("        And No_Nota = @NoNota")
        Sql.AppendLine("")
        ' UNION ALL keeps duplicate lines, and with no ORDER BY the order of the combined rows is
        ' not guaranteed.
        Sql.AppendLine("UNION ALL")
        Sql.AppendLine("")

        ' Plate, KM and client id lines are added only for NFe own-emission notes.
        If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
            ' A null Cd_Veiculo becomes an empty string, so a non-cancelled note still yields a
            ' line that is just 'PLACA:'.
            Sql.AppendLine("SELECT 'PLACA:' + LTrim(RTrim(IsNull(NotaSaida.Cd_Veiculo,''))) As DsObservacao")
            Sql.AppendLine("FROM   NotaSaida")
            Sql.Append("WHERE       Cd_TipoNF = @CdTipoNF")
            Sql.AppendLine("")
            Sql.AppendLine("       And No_Nota = @NoNota")
            Sql.AppendLine("       And Ic_Cancelada = 0")
            Sql.AppendLine("")
            Sql.AppendLine("UNION ALL")
            Sql.AppendLine("")

            ' The line is produced only when No_Km is positive; a reading of 15230 gives
            ' 'KM:15230'.
            Sql.AppendLine("SELECT  'KM:' + Cast(ISNULL(No_Km,0) As Varchar) As DsObservacao")
            Sql.AppendLine("FROM    NotaSaida")
            Sql.Append("WHERE       Cd_TipoNF = @CdTipoNF")
            Sql.AppendLine("")
            Sql.AppendLine("        And No_Nota = @NoNota")
            Sql.AppendLine("        And Ic_Cancelada = 0")
            Sql.AppendLine("        And No_Km > 0")
            Sql.AppendLine("")
            Sql.AppendLine("UNION ALL")
            Sql.AppendLine("")

            ' Nm_IdCliente is trimmed; a null value stays null, so the row is still returned with
            ' a null DsObservacao.
            Sql.AppendLine("SELECT LTrim(RTrim(NotaSaida.Nm_IdCliente)) As DsObservacao")
            Sql.AppendLine("FROM   NotaSaida")

            If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
                Sql.Append("WHERE       Cd_TipoNF = @CdTipoNF")
            ElseIf CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                Sql.Append("WHERE       Cd_TipoNF = @CdTipoNF")
            End If

            Sql.AppendLine("")
            Sql.AppendLine("       And No_Nota = @NoNota")
            Sql.AppendLine("       And Ic_Cancelada = 0")
            Sql.AppendLine("")
            Sql.AppendLine("UNION ALL")
            Sql.AppendLine("")


        End If

        ' The free-text observation is included for both note types, trimmed on both sides.
        Sql.AppendLine("SELECT  LTrim(RTrim(NotaSaida.Nm_Observacao)) As DsObservacao")
        Sql.AppendLine("FROM    NotaSaida")

        If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
            Sql.Append("WHERE       Cd_TipoNF = @CdTipoNF")
        ElseIf CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
            Sql.Append("WHERE       Cd_TipoNF = @CdTipoNF")
        End If

        Sql.AppendLine("")
        Sql.AppendLine("        And No_Nota = @NoNota")
        Sql.AppendLine("        And Ic_Cancelada = 0")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ALL")
        Sql.AppendLine("")

        ' CHARINDEX finds 'IPR' anywhere in Cd_IEstRg (a start position of 0 searches from the
        ' first character), and then the whole field is returned; otherwise the line is empty. The
        ' INNER JOIN means a note with no matching Pessoa contributes no row here.
        Sql.AppendLine("SELECT  Case When CHARINDEX('IPR',Cd_IEstRg,0) > 0 Then Cd_IEstRg")
        Sql.AppendLine("        Else ''")
        Sql.AppendLine("        End As DsObservacao")
        Sql.AppendLine("FROM    Pessoa")
        Sql.AppendLine("        INNER JOIN NotaSaida On NotaSaida.Cd_Pessoa = Pessoa.Cd_Pessoa")

        If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
            Sql.Append("WHERE       Cd_TipoNF = @CdTipoNF")
        ElseIf CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
            Sql.Append("WHERE       Cd_TipoNF = @CdTipoNF")
        End If

        Sql.AppendLine("")
        Sql.AppendLine("        And No_Nota = @NoNota")
        Sql.AppendLine("        And Ic_Cancelada = 0")

        Return Sql.ToString

    End Function

    Friend Shared Function _selectObterRelacaoDeCuponsSQL() As String

        Dim Sql As New Text.StringBuilder
        'Cupons vinculado Nfe - PX
        Sql.AppendLine("SELECT Top 60")
        ' A null or 1 No_ModoRelacionarCupomNfe gives the bare coupon number; any other mode gives
        ' a composite such as 'COO:4512-HOD.88000-A1' for coupon 4512, km 88000 and fleet 'A1'.
        ' Under default SQL Server settings a null No_Km or Ds_Frota makes the whole composite
        ' string null.
        Sql.AppendLine("       Case When IsNull(Cliente.No_ModoRelacionarCupomNfe,1) = 1 Then Cast(CupomFiscal.No_CupomFiscal As Varchar)")
        Sql.AppendLine("       Else 'COO:' + CONVERT(Varchar,CupomFiscal.No_CupomFiscal) + '-HOD.' + CONVERT(Varchar,CupomFiscal.No_Km) + '-' + Ds_Frota")
        Sql.AppendLine("       End As DsObservacao")
        Sql.AppendLine("FROM   CupomFiscal")
        ' In this source coupons reach the note through a shared receivable: same user and
        ' Cd_ContaAReceber on both CupomFiscal and NotaSaida.
        Sql.AppendLine("       INNER JOIN ContaAReceber On  ContaAReceber.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Sql.AppendLine("                                And ContaAReceber.Cd_ContaAReceber = CupomFiscal.Cd_ContaAReceber")
        Sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        Sql.AppendLine("                            And NotaSaida.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber")
        ' LEFT JOIN keeps coupons with no Cliente row; they fall back to mode 1 through IsNull.
        Sql.AppendLine("       LEFT JOIN  Cliente ON Cliente.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Sql.AppendLine("                          And Cliente.Cd_Cliente = CupomFiscal.Cd_Cliente")
        ' The type number is appended as text rather than bound as a parameter, so it is fixed
        ' whatever the caller passes.
        Sql.Append("WHERE       NotaSaida.Cd_TipoNF =").Append(103)
        Sql.AppendLine("")
        Sql.AppendLine("        And No_Nota = @NoNota")
        Sql.AppendLine("        And CupomFiscal.Ic_Excluido = 0")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ALL")
        Sql.AppendLine("")

        'Cupons vinculado Nfp - PX
        Sql.AppendLine("SELECT Top 60")
        Sql.AppendLine("       Case When IsNull(Cliente.No_ModoRelacionarCupomNfe,1) = 1 Then Cast(CupomFiscal.No_CupomFiscal As Varchar)")
        Sql.AppendLine("       Else 'COO:' + CONVERT(Varchar,CupomFiscal.No_CupomFiscal) + '-HOD.' + CONVERT(Varchar,CupomFiscal.No_Km) + '-' + Ds_Frota")
        Sql.AppendLine("       End As DsObservacao")
        Sql.AppendLine("FROM   CupomFiscal")
        ' In this source a coupon points directly at the note through its own Cd_TipoNF and No_NF.
        Sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_TipoNF = CupomFiscal.Cd_TipoNF")
        Sql.AppendLine("                            And NotaSaida.No_Nota = CupomFiscal.No_NF")
        Sql.AppendLine("       LEFT JOIN  Cliente ON Cliente.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Sql.AppendLine("                          And Cliente.Cd_Cliente = CupomFiscal.Cd_Cliente")
        Sql.Append("WHERE      NotaSaida.Cd_TipoNF =").Append(103)
        Sql.AppendLine("")
        Sql.AppendLine("       And No_Nota = @NoNota")
        Sql.AppendLine("       And CupomFiscal.Ic_Excluido = 0")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ALL")
        Sql.AppendLine("")

        'Cupons de resgate - GoodCard
        Sql.AppendLine("SELECT Top 60")
        ' This source follows redemption links NotaSaida, ContaAReceber,
        ' ResgateFidelidadeAdministradora, Recebimento, RecebimentoCupom, then CupomFiscal,
        ' matching the coupon on printer, number and issue date; the output always carries the
        ' 'COO:' prefix.
        Sql.AppendLine("       'COO:' + CONVERT(Varchar,CupomFiscal.No_CupomFiscal) As DsObservacao")
        Sql.AppendLine("FROM NotaSaida")
        Sql.AppendLine("     INNER JOIN ContaAReceber On  ContaAReceber.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                              And ContaAReceber.Cd_ContaAReceber = NotaSaida.Cd_ContaAReceber")
        Sql.AppendLine("     INNER JOIN ResgateFidelidadeAdministradora ON ResgateFidelidadeAdministradora.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        Sql.AppendLine("                                                And ResgateFidelidadeAdministradora.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber")
        Sql.AppendLine("     INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = ResgateFidelidadeAdministradora.Cd_PessoaUsuaria")
        Sql.AppendLine("                            And Recebimento.No_Recebimento = ResgateFidelidadeAdministradora.No_Recebimento")
        Sql.AppendLine("     INNER JOIN RecebimentoCupom ON RecebimentoCupom.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Sql.AppendLine("                                 And RecebimentoCupom.No_Recebimento = Recebimento.No_Recebimento")
        Sql.AppendLine("     INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        Sql.AppendLine("                            And CupomFiscal.No_Impressora = RecebimentoCupom.No_Impressora")
        Sql.AppendLine("                            And CupomFiscal.No_CupomFiscal = RecebimentoCupom.No_CupomFiscal")
        Sql.AppendLine("                            And CupomFiscal.Dt_Emissao = RecebimentoCupom.Dt_Emissao")
        Sql.AppendLine("     LEFT JOIN  Cliente ON Cliente.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                        And Cliente.Cd_Cliente = NotaSaida.Cd_Pessoa")
        Sql.Append("WHERE NotaSaida.Cd_TipoNF =").Append(103)
        Sql.AppendLine("")
        Sql.AppendLine("      And NotaSaida.No_Nota = @NoNota")
        Sql.AppendLine("      And CupomFiscal.Ic_Excluido = 0")


        Return Sql.ToString

    End Function

    Friend Shared Function _selectObterRelacaoDeCuponsXMLSQL() As String

        Dim Sql As New Text.StringBuilder
        'Cupons vinculado Nfe - PX
        Sql.AppendLine("SELECT Top 500")
        ' Both CASE branches produce the same text, so the client's relation mode does not change
        ' the output here.
        Sql.AppendLine("       Case When IsNull(Cliente.No_ModoRelacionarCupomNfe,1) = 1 Then Cast(CupomFiscal.No_CupomFiscal As Varchar)")
        Sql.AppendLine("       Else CONVERT(Varchar,CupomFiscal.No_CupomFiscal)")
        Sql.AppendLine("       End As DsObservacao")
        Sql.AppendLine("FROM   CupomFiscal")
        Sql.AppendLine("       INNER JOIN ContaAReceber On  ContaAReceber.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Sql.AppendLine("                                And ContaAReceber.Cd_ContaAReceber = CupomFiscal.Cd_ContaAReceber")
        Sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        Sql.AppendLine("                            And NotaSaida.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber")
        Sql.AppendLine("       LEFT JOIN  Cliente ON Cliente.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Sql.AppendLine("                          And Cliente.Cd_Cliente = CupomFiscal.Cd_Cliente")
        ' Unlike the printed variant, each source here is restricted to the user bound in
        ' @CdPessoaUsuaria.
        Sql.AppendLine("WHERE       NotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        Sql.Append("                And NotaSaida.Cd_TipoNF =").Append(103)
        Sql.AppendLine("")
        Sql.AppendLine("        And No_Nota = @NoNota")
        Sql.AppendLine("        And CupomFiscal.Ic_Excluido = 0")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ALL")
        Sql.AppendLine("")

        'Cupons vinculado Nfp - PX
        Sql.AppendLine("SELECT Top 500")
        Sql.AppendLine("       Case When IsNull(Cliente.No_ModoRelacionarCupomNfe,1) = 1 Then Cast(CupomFiscal.No_CupomFiscal As Varchar)")
        Sql.AppendLine("       Else CONVERT(Varchar,CupomFiscal.No_CupomFiscal)")
        Sql.AppendLine("       End As DsObservacao")
        Sql.AppendLine("FROM   CupomFiscal")
        Sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_TipoNF = CupomFiscal.Cd_TipoNF")
        Sql.AppendLine("                            And NotaSaida.No_Nota = CupomFiscal.No_NF")
        Sql.AppendLine("       LEFT JOIN  Cliente ON Cliente.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Sql.AppendLine("                          And Cliente.Cd_Cliente = CupomFiscal.Cd_Cliente")
        Sql.AppendLine("WHERE       NotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        Sql.Append("                And NotaSaida.Cd_TipoNF =").Append(103)
        Sql.AppendLine("")
        Sql.AppendLine("       And No_Nota = @NoNota")
        Sql.AppendLine("       And CupomFiscal.Ic_Excluido = 0")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ALL")
        Sql.AppendLine("")

        'Cupons de resgate - GoodCard
        Sql.AppendLine("SELECT Top 500")
        ' Redemption coupons come through the same join chain as in the printed variant, but
        ' without the 'COO:' prefix.
        Sql.AppendLine("       CONVERT(Varchar,CupomFiscal.No_CupomFiscal) As DsObservacao")
        Sql.AppendLine("FROM NotaSaida")
        Sql.AppendLine("     INNER JOIN ContaAReceber On  ContaAReceber.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                              And ContaAReceber.Cd_ContaAReceber = NotaSaida.Cd_ContaAReceber")
        Sql.AppendLine("     INNER JOIN ResgateFidelidadeAdministradora ON ResgateFidelidadeAdministradora.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        Sql.AppendLine("                                                And ResgateFidelidadeAdministradora.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber")
        Sql.AppendLine("     INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = ResgateFidelidadeAdministradora.Cd_PessoaUsuaria")
        Sql.AppendLine("                            And Recebimento.No_Recebimento = ResgateFidelidadeAdministradora.No_Recebimento")
        Sql.AppendLine("     INNER JOIN RecebimentoCupom ON RecebimentoCupom.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Sql.AppendLine("                                 And RecebimentoCupom.No_Recebimento = Recebimento.No_Recebimento")
        Sql.AppendLine("     INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        Sql.AppendLine("                            And CupomFiscal.No_Impressora = RecebimentoCupom.No_Impressora")
        Sql.AppendLine("                            And CupomFiscal.No_CupomFiscal = RecebimentoCupom.No_CupomFiscal")
        Sql.AppendLine("                            And CupomFiscal.Dt_Emissao = RecebimentoCupom.Dt_Emissao")
        Sql.AppendLine("     LEFT JOIN  Cliente ON Cliente.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                        And Cliente.Cd_Cliente = NotaSaida.Cd_Pessoa")
        Sql.AppendLine("WHERE       NotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        Sql.Append("                And NotaSaida.Cd_TipoNF =").Append(103)
        Sql.AppendLine("")
        Sql.AppendLine("      And NotaSaida.No_Nota = @NoNota")
        Sql.AppendLine("      And CupomFiscal.Ic_Excluido = 0")

        Sql.AppendLine("")
        Sql.AppendLine("UNION ALL")
        Sql.AppendLine("")
        ' Items whose Cd_TipoNFFaturamento and No_NotaFaturamento point at this note belong to
        ' other notes; Distinct collapses their repeated numbers, so three items from note 500 and
        ' two from note 501 give '500' and '501'. TOP is applied after Distinct.
        Sql.AppendLine("SELECT Distinct")
        Sql.AppendLine("       Top 500")
        Sql.AppendLine("       Case When IsNull(Cliente.No_ModoRelacionarCupomNfe, 1) = 1 Then CONVERT(Varchar,ItemNotaSaida.No_Nota)")
        Sql.AppendLine("                        Else CONVERT(Varchar,ItemNotaSaida.No_Nota)")
        Sql.AppendLine("       End As DsObservacao ")
        Sql.AppendLine("FROM   NotaSaida")
        Sql.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                                And ItemNotaSaida.Cd_TipoNFFaturamento = NotaSaida.Cd_TipoNF")
        Sql.AppendLine("                                And ItemNotaSaida.No_NotaFaturamento = NotaSaida.No_Nota")
        Sql.AppendLine("       LEFT JOIN  Cliente ON Cliente.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                          And Cliente.Cd_Cliente = NotaSaida.Cd_Pessoa")
        Sql.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        Sql.AppendLine("       And NotaSaida.No_Nota  = @NoNota")
        Sql.Append("           And NotaSaida.Cd_TipoNF =").Append(103)
        Sql.AppendLine("")

        Return Sql.ToString

    End Function

    Friend Shared Function _totalizarNotaSaidaSQL(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As String

        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("-- Query de totalização da nota")
        Sql.AppendLine("Update ItemNotaSaida")
        ' Rounds each unit price to three decimals, e.g. 2.34567 becomes 2.346.
        Sql.AppendLine("Set    Vl_UnitVenda = Round(Vl_UnitVenda,3)")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        Sql.AppendLine("       And No_Nota = @NoNota")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE NotaSaida")
        ' Each item contributes Round(quantity times price, 2) plus its ST and IPI, and the sum is
        ' added to other expenses and freight. With expenses 5, freight 10 and one item of 3 at
        ' 2.346 (7.038, rounded to 7.04) with ST 1.00 and IPI 0.50, the total is 23.54. A note
        ' with no items gets only expenses plus freight, through IsNull, and SUM skips an item
        ' whose ST or IPI is null.
        Sql.AppendLine("SET    Vl_TotalLiquido = Vl_OutrasDespesas + Vl_Frete + IsNull((SELECT Sum(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) + ItemNotaSaida.Vl_IcmsSTItem + ItemNotaSaida.Vl_IPIItem)")
        Sql.AppendLine("                                                                FROM   ItemNotaSaida")
        Sql.AppendLine("                                                                WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                                                                       And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Sql.AppendLine("                                                                       And ItemNotaSaida.No_Nota = NotaSaida.No_Nota),0),")
        ' Vl_Total uses the same formula as Vl_TotalLiquido, so both fields end up equal.
        Sql.AppendLine("       Vl_Total = Vl_OutrasDespesas  + Vl_Frete +  IsNull((SELECT Sum(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) + ItemNotaSaida.Vl_IcmsSTItem + ItemNotaSaida.Vl_IPIItem)")
        Sql.AppendLine("                                                           FROM   ItemNotaSaida")
        Sql.AppendLine("                                                           WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                                                                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Sql.AppendLine("                                                                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota),0),")
        ' Product total without ST, IPI, freight or expenses; the example above gives 7.04.
        ' Rounding each line before summing keeps the total equal to the sum of the line values.
        Sql.AppendLine("       Vl_TotProd = IsNull((SELECT Sum(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2))")
        Sql.AppendLine("                            FROM   ItemNotaSaida")
        Sql.AppendLine("                            WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                                   And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Sql.AppendLine("                                   And ItemNotaSaida.No_Nota = NotaSaida.No_Nota),0),")
        ' The ICMS base takes Tx_BaseCalculo percent of each line; 7.038 at 60% is 4.2228, rounded
        ' to 4.22.
        Sql.AppendLine("       Vl_BasCalIcms = IsNull((SELECT Sum(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Tx_BaseCalculo / 100,2))")
        Sql.AppendLine("                               FROM   ItemNotaSaida")
        Sql.AppendLine("                               WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                                      And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Sql.AppendLine("                                      And ItemNotaSaida.No_Nota = NotaSaida.No_Nota),0),")
        ' The tax rounds the base first and then applies the rate, so it matches the per-item
        ' base: 4.22 at 18% is 0.7596, rounded to 0.76.
        Sql.AppendLine("       Vl_Icms = IsNull((SELECT Sum(Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Tx_BaseCalculo / 100,2) * (ItemNotaSaida.Tx_Icms / 100),2))")
        Sql.AppendLine("                         FROM   ItemNotaSaida")
        Sql.AppendLine("                         WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                                And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Sql.AppendLine("                                And ItemNotaSaida.No_Nota = NotaSaida.No_Nota),0),")
        ' These ST sums are what _selectObterObservacoesSQL reads to print the ST rate, base and
        ' value line.
        Sql.AppendLine("       Vl_BaseCalculoIcmsStAnterior = IsNull((SELECT Sum(Round(Convert(Decimal(18,10),Vl_BaseCalculoIcmsStAnterior),2))")
        Sql.AppendLine("                                              FROM   ItemNotaSaida")
        Sql.AppendLine("                                              WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                                                     And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Sql.AppendLine("                                                     And ItemNotaSaida.No_Nota = NotaSaida.No_Nota),0),")
        Sql.AppendLine("       Vl_IcmsStAnterior = IsNull((SELECT Sum(Round(Convert(Decimal(18,10),Vl_IcmsStAnterior),2))")
        Sql.AppendLine("                                   FROM   ItemNotaSaida")
        Sql.AppendLine("                                   WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                                          And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Sql.AppendLine("                                          And ItemNotaSaida.No_Nota = NotaSaida.No_Nota),0)")
        ' The subqueries are correlated to the NotaSaida row being updated, and this WHERE limits
        ' the update to the one requested note.
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_TipoNF = @CdTipoNF")
        Sql.AppendLine("       And No_Nota = @NoNota")
        Sql.AppendLine("")

        Return Sql.ToString

    End Function

#End Region

End Class
