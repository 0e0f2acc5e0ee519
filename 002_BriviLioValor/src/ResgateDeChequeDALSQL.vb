' Builds parameterized SQL for ResgateDeCheque rows, which reference Cliente, ContaAReceber and
' Recebimento rows under a Cd_PessoaUsuaria. A sequencer batch produces new Cd_ResgateDeCheque
' values. The full reads join Recebimento, ContaAReceber, Pessoa and Cliente to add amount, name
' and client columns, while the existence and checksum reads use the base table alone. Insert,
' update and delete key on Cd_PessoaUsuaria plus Cd_ResgateDeCheque through underscored parameter
' names, whereas the filtered reads use names without underscores. Two last statements read and
' set the Ic_Depositado flag of the linked Recebimento row.
Imports System.Text

Friend Class ResgateDeChequeDALSQL

    ''' <summary>
    ''' Returns a two-statement batch whose order matters: the SELECT reads No_Sequencial before the
    ''' UPDATE increments it, so each run hands out the value from before the increment. The result
    ''' is the sequence digits followed by the Parametro.No_BD digits; for example, sequence 15 and
    ''' No_BD 3 give '15'+'3' = '153', converted to 153. Convert(integer, ...) raises an error once
    ''' the joined digits exceed the int range, and the comma join yields one row for each Parametro
    ''' row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New StringBuilder
        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_ResgateDeCheque'")

        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_ResgateDeCheque'")

        Return sql.ToString

    End Function    'Gerar SQL de sequencial

    ''' <summary>
    ''' Each filter is skipped when its argument holds the type's default: 0 for the codes and
    ''' VlRecebimento, the minimum Date value for DtResgateCheque, and an empty string for NmPessoa.
    ''' VB string comparison treats Nothing as empty, so Nothing is skipped too, and none of these
    ''' defaults can be searched for.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = Nothing,
                                               Optional CdResgateDeCheque As Int32 = Nothing,
                                               Optional DtResgateCheque As Date = Nothing,
                                               Optional VlRecebimento As Decimal = Nothing,
                                               Optional NmPessoa As String = "") As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ResgateDeCheque.Cd_Cliente,")
        sql.AppendLine("       ResgateDeCheque.Cd_ContaAReceber,")
        sql.AppendLine("       ResgateDeCheque.Cd_PessoaUsuaria,")
        sql.AppendLine("       ResgateDeCheque.Cd_ResgateDeCheque,")
        sql.AppendLine("       ResgateDeCheque.Dt_ResgateCheque,")
        sql.AppendLine("       ResgateDeCheque.Ic_Sincronizado,")
        sql.AppendLine("       ResgateDeCheque.No_Recebimento,")
        sql.AppendLine("       Recebimento.Cd_Cmc7Rec,")
        sql.AppendLine("       Recebimento.Vl_Recebimento,")
        sql.AppendLine("       Recebimento.Dt_Recebimento,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        sql.AppendLine("       Pessoa.Cd_CgcCpf,")
        sql.AppendLine("       Cliente.Cd_CarCob,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' The INNER JOINs drop any ResgateDeCheque row that lacks a matching Recebimento,
        ' ContaAReceber, Pessoa or Cliente, so this can return fewer rows than _existeSQLSelect
        ' for the same codes. Pessoa is joined on Cd_Cliente, so Nm_Pessoa and Cd_CgcCpf come from
        ' the Pessoa whose Cd_Pessoa equals the row's Cd_Cliente.
        sql.AppendLine("FROM   ResgateDeCheque")
        sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = ResgateDeCheque.Cd_PessoaUsuaria")
        sql.AppendLine("       And Recebimento.No_Recebimento = ResgateDeCheque.No_Recebimento")
        sql.AppendLine("       INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = ResgateDeCheque.Cd_PessoaUsuaria")
        sql.AppendLine("       And ContaAReceber.Cd_ContaAReceber = ResgateDeCheque.Cd_ContaAReceber")
        sql.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = ResgateDeCheque.Cd_Cliente")
        sql.AppendLine("       INNER JOIN Cliente On Cliente.Cd_Cliente = ResgateDeCheque.Cd_Cliente")

        'CdPessoaUsuaria, CdResgateDeCheque, 
        'DtResgateCheque, VlRecebimento, NmPessoa

        Dim where As Boolean
        ' The first active filter writes WHERE and sets the flag, and each later one writes And;
        ' for example, CdPessoaUsuaria=2 plus a NmPessoa value give WHERE, the Cd_PessoaUsuaria
        ' condition, And, and then the Nm_Pessoa Like condition.
        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ResgateDeCheque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdResgateDeCheque <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ResgateDeCheque.Cd_ResgateDeCheque=@CdResgateDeCheque")
        End If

        ' The date is compared with =, so when the column also stores a time of day, only rows
        ' with that exact date and time match.
        If DtResgateCheque <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ResgateDeCheque.Dt_ResgateCheque=@DtResgateCheque")
        End If

        ' Filters on the joined Recebimento amount with exact equality, so an amount of 0 cannot
        ' be searched for.
        If VlRecebimento <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Recebimento.Vl_Recebimento=@VlRecebimento")
        End If

        ' Like matches patterns only when the caller puts wildcards such as % into the bound
        ' value; without them it behaves as an exact comparison.
        If NmPessoa <> String.Empty Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Pessoa.Nm_Pessoa Like @NmPessoa")
        End If

        ' Order By is appended after every filter, so it always follows any WHERE clause; rows
        ' with the same date come back in no set order.
        sql.AppendLine("Order By ResgateDeCheque.Dt_ResgateCheque ASC")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Uses the same joins and columns as _consultarSQLSelect but filters only by the two key codes
    ''' and adds no ordering; the ByRef codes are read and never assigned, and with both at 0 no
    ''' WHERE is written and every joined row is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32,
                                           ByRef CdResgateDeCheque As Int32) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ResgateDeCheque.Cd_Cliente,")
        sql.AppendLine("       ResgateDeCheque.Cd_ContaAReceber,")
        sql.AppendLine("       ResgateDeCheque.Cd_PessoaUsuaria,")
        sql.AppendLine("       ResgateDeCheque.Cd_ResgateDeCheque,")
        sql.AppendLine("       ResgateDeCheque.Dt_ResgateCheque,")
        sql.AppendLine("       ResgateDeCheque.Ic_Sincronizado,")
        sql.AppendLine("       ResgateDeCheque.No_Recebimento,")
        sql.AppendLine("       Recebimento.Cd_Cmc7Rec,")
        sql.AppendLine("       Recebimento.Vl_Recebimento,")
        sql.AppendLine("       Recebimento.Dt_Recebimento,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        sql.AppendLine("       Pessoa.Cd_CgcCpf,")
        sql.AppendLine("       Cliente.Cd_CarCob,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ResgateDeCheque")
        sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = ResgateDeCheque.Cd_PessoaUsuaria")
        sql.AppendLine("                             And Recebimento.No_Recebimento = ResgateDeCheque.No_Recebimento")
        sql.AppendLine("       INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = ResgateDeCheque.Cd_PessoaUsuaria")
        sql.AppendLine("       And ContaAReceber.Cd_ContaAReceber = ResgateDeCheque.Cd_ContaAReceber")
        sql.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = ResgateDeCheque.Cd_Cliente")
        sql.AppendLine("       INNER JOIN Cliente On Cliente.Cd_Cliente = ResgateDeCheque.Cd_Cliente")

        Dim where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ResgateDeCheque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdResgateDeCheque <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ResgateDeCheque.Cd_ResgateDeCheque=@CdResgateDeCheque")
        End If

        Return sql.ToString

    End Function
    ''' <summary>
    ''' Reads the base table alone, with no joins and without Ic_Sincronizado or the checksum, so a
    ''' row is found even when its related Recebimento, ContaAReceber, Pessoa or Cliente row is
    ''' absent.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32,
                                            ByRef CdResgateDeCheque As Int32) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ResgateDeCheque.Cd_PessoaUsuaria,")
        sql.AppendLine("       ResgateDeCheque.Cd_Cliente,")
        sql.AppendLine("       ResgateDeCheque.Cd_ContaAReceber,")
        sql.AppendLine("       ResgateDeCheque.Cd_ResgateDeCheque,")
        sql.AppendLine("       ResgateDeCheque.Dt_ResgateCheque,")
        sql.AppendLine("       ResgateDeCheque.No_Recebimento")
        sql.AppendLine("FROM   ResgateDeCheque")

        Dim where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ResgateDeCheque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdResgateDeCheque <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ResgateDeCheque.Cd_ResgateDeCheque=@CdResgateDeCheque")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns one checksum per matching ResgateDeCheque row, computed from that table alone; with
    ''' both codes at 0 it gives one per row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32,
                                                     ByRef CdResgateDeCheque As Int32) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ResgateDeCheque")

        Dim where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ResgateDeCheque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdResgateDeCheque <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ResgateDeCheque.Cd_ResgateDeCheque=@CdResgateDeCheque")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Cd_ResgateDeCheque is bound by the caller, not generated by the statement;
    ''' _consultarSQLSelectIdentificador reads the sequencer entry named after this column.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO ResgateDeCheque")
        sql.AppendLine("           (Cd_Cliente")
        sql.AppendLine("           ,Cd_ContaAReceber")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_ResgateDeCheque")
        sql.AppendLine("           ,Dt_ResgateCheque")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_Recebimento)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Cliente")
        sql.AppendLine("           ,@Cd_ContaAReceber")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_ResgateDeCheque")
        sql.AppendLine("           ,@Dt_ResgateCheque")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_Recebimento)")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' The two key columns appear only in WHERE, so an update never moves a row to another key;
    ''' every other stored column is overwritten, so the caller binds all of them, not only the
    ''' changed ones.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update ResgateDeCheque")
        sql.AppendLine("SET    Cd_Cliente = @Cd_Cliente")
        sql.AppendLine("      ,Cd_ContaAReceber = @Cd_ContaAReceber")
        sql.AppendLine("      ,Dt_ResgateCheque = @Dt_ResgateCheque")
        sql.AppendLine("      ,No_Recebimento = @No_Recebimento")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ResgateDeCheque = @Cd_ResgateDeCheque")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Deletes by the full two-part key; only the ResgateDeCheque row is removed, and this
    ''' statement leaves the linked Recebimento row and its Ic_Depositado flag unchanged.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ResgateDeCheque")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ResgateDeCheque = @Cd_ResgateDeCheque")

        Return sql.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update ResgateDeCheque")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Cliente")
        sql.AppendLine("      ,Cd_ContaAReceber")
        sql.AppendLine("      ,Dt_ResgateCheque")
        sql.AppendLine("      ,No_Recebimento")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ResgateDeCheque = @Cd_ResgateDeCheque")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Stores the table's row count in the CheckSumTabela entry named 'ResgateDeCheque'; with no
    ''' such entry, zero rows are updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ResgateDeCheque)")
        sql.AppendLine("WHERE  Nm_Tabela = 'ResgateDeCheque'")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Gives the current count minus the stored count; for example, 40 rows against 38 stored gives
    ''' 2. Zero means the count is unchanged, and a missing CheckSumTabela entry gives null.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'ResgateDeCheque') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   ResgateDeCheque")

        Return sql.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Cliente")
        sql.AppendLine("      ,Cd_ContaAReceber")
        sql.AppendLine("      ,Dt_ResgateCheque")
        sql.AppendLine("      ,No_Recebimento")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_ResgateDeCheque = @Cd_ResgateDeCheque")

        Return sql.ToString

    End Function

    Friend Shared Function _consutarSituacaoRecebimentoSQL(CdPessoaUsuaria As Integer, NoRecebimento As Integer) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT Ic_Depositado")
        sql.AppendLine("FROM   Recebimento")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       AND No_Recebimento = @No_Recebimento")

        Return sql.ToString

    End Function

    Friend Shared Function _atualizarSituacaoRecebimentoSQL(CdPessoaUsuaria As Integer, NoRecebimento As Integer, IcDepositado As Boolean) As String
        Dim sql As New StringBuilder

        sql.AppendLine("UPDATE Recebimento")
        sql.AppendLine("SET    Ic_Depositado = @Ic_Depositado")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Recebimento = @No_Recebimento")

        Return sql.ToString

    End Function

End Class
