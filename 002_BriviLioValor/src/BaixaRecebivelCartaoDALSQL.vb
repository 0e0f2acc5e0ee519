' Builds SQL strings for BaixaRecebivelCartao rows, which are keyed by the pair
' Cd_BaixaRecebivelCartao and Cd_PessoaUsuaria; the caller runs them and binds the named
' parameters. The select variants add a WHERE condition only for each key part that is non-zero,
' using a local Boolean so that just one WHERE is written and further conditions are joined by
' And. Update and delete always match on both key parts. The table is read on its own, with no
' join, so the BINARY_CHECKSUM it returns covers only this table's columns.
Imports System
Imports System.Text

''' <summary>
''' All members are Shared string builders that hold no state between calls.
''' </summary>
Friend Class BaixaRecebivelCartaoDALSQL

#Region " Declaração de Métodos SQL "

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim StrSQL As New StringBuilder()


        Return StrSQL.ToString

    End Function


    ''' <summary>
    ''' Both parameters default to Nothing, which is 0 for Integer. Either key part can be left out,
    ''' so a call with only CdPessoaUsuaria lists every row for that user.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdBaixaRecebivelCartao As Integer = Nothing,
                                            Optional ByVal CdPessoaUsuaria As Integer = Nothing) As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT ")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Cd_BaixaRecebivelCartao,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Cd_PessoaUsuaria,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Cd_RecebivelCartao,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Dt_Recebimento,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Ic_Atualizar,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Ic_Sincronizado,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.No_TipoBaixaRecebivelCartao,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Vl_Ajuste,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Vl_Desconto,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Vl_JurosAntecipacao,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Vl_Recebido,")
        StrSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StrSQL.AppendLine("FROM   BaixaRecebivelCartao")

        ' Starts False, so whichever key part comes first in the checks writes WHERE and a second
        ' one writes And.
        Dim Where As Boolean

        ' Trace: CdBaixaRecebivelCartao 0 and CdPessoaUsuaria 9 skip this block, so the next block
        ' writes WHERE BaixaRecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria. With 4 and 9, it
        ' writes WHERE ...Cd_BaixaRecebivelCartao=@CdBaixaRecebivelCartao followed by And
        ' ...Cd_PessoaUsuaria=@CdPessoaUsuaria.
        If CdBaixaRecebivelCartao <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("BaixaRecebivelCartao.Cd_BaixaRecebivelCartao=@CdBaixaRecebivelCartao")

        End If

        ' Only a non-zero user code adds this condition. With both arguments 0 the query has no
        ' WHERE and returns the whole table.
        If CdPessoaUsuaria <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("BaixaRecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' The keys are passed ByRef but are only read. To select one row, both parts must be non-zero,
    ''' because a 0 drops that part of the match and more than one row can come back.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdBaixaRecebivelCartao As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT ")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Cd_BaixaRecebivelCartao,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Cd_PessoaUsuaria,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Cd_RecebivelCartao,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Dt_Recebimento,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Ic_Atualizar,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Ic_Sincronizado,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.No_TipoBaixaRecebivelCartao,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Vl_Ajuste,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Vl_Desconto,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Vl_JurosAntecipacao,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Vl_Recebido,")
        ' BINARY_CHECKSUM(*) here is taken over this table's columns only.
        ' _obterNoCheckSumSQLSelect uses the same FROM, so both give the same value for an
        ' unchanged row.
        StrSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        ' Without a join, the checksum does not change when related records in other tables
        ' change.
        StrSQL.AppendLine("FROM   BaixaRecebivelCartao")

        Dim Where As Boolean

        If CdBaixaRecebivelCartao <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("BaixaRecebivelCartao.Cd_BaixaRecebivelCartao=@CdBaixaRecebivelCartao")

        End If

        If CdPessoaUsuaria <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("BaixaRecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the same columns as _obterSQLSelect without No_CheckSum, under the same rule that a
    ''' 0 key part adds no condition.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdBaixaRecebivelCartao As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT ")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Cd_BaixaRecebivelCartao,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Cd_PessoaUsuaria,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Cd_RecebivelCartao,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Dt_Recebimento,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Ic_Atualizar,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Ic_Sincronizado,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.No_TipoBaixaRecebivelCartao,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Vl_Ajuste,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Vl_Desconto,")
        StrSQL.AppendLine("       BaixaRecebivelCartao.Vl_JurosAntecipacao,")
        ' No trailing comma on this line, because it is the last column in the list.
        StrSQL.AppendLine("       BaixaRecebivelCartao.Vl_Recebido")
        StrSQL.AppendLine("FROM   BaixaRecebivelCartao")

        Dim Where As Boolean

        If CdBaixaRecebivelCartao <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("BaixaRecebivelCartao.Cd_BaixaRecebivelCartao=@CdBaixaRecebivelCartao")

        End If

        If CdPessoaUsuaria <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("BaixaRecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Returns just the checksum for the given keys. A caller can compare it with the No_CheckSum
    ''' read earlier to see whether any column of the row changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBaixaRecebivelCartao As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT ")
        StrSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StrSQL.AppendLine("FROM   BaixaRecebivelCartao")

        Dim Where As Boolean

        ' The filtering follows the other selects, so the keys given here must match those used
        ' for the earlier read, or the two checksums describe different rows.
        If CdBaixaRecebivelCartao <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("BaixaRecebivelCartao.Cd_BaixaRecebivelCartao=@CdBaixaRecebivelCartao")

        End If

        If CdPessoaUsuaria <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("BaixaRecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return StrSQL.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("INSERT INTO BaixaRecebivelCartao")
        StrSQL.AppendLine("           (Cd_BaixaRecebivelCartao")
        StrSQL.AppendLine("           ,Cd_PessoaUsuaria")
        StrSQL.AppendLine("           ,Cd_RecebivelCartao")
        StrSQL.AppendLine("           ,Dt_Recebimento")
        StrSQL.AppendLine("           ,Ic_Atualizar")
        StrSQL.AppendLine("           ,Ic_Sincronizado")
        StrSQL.AppendLine("           ,No_TipoBaixaRecebivelCartao")
        StrSQL.AppendLine("           ,Vl_Ajuste")
        StrSQL.AppendLine("           ,Vl_Desconto")
        StrSQL.AppendLine("           ,Vl_JurosAntecipacao")
        StrSQL.AppendLine("           ,Vl_Recebido)")
        StrSQL.AppendLine("VALUES")
        StrSQL.AppendLine("           (@Cd_BaixaRecebivelCartao")
        StrSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        StrSQL.AppendLine("           ,@Cd_RecebivelCartao")
        StrSQL.AppendLine("           ,@Dt_Recebimento")
        StrSQL.AppendLine("           ,@Ic_Atualizar")
        StrSQL.AppendLine("           ,@Ic_Sincronizado")
        StrSQL.AppendLine("           ,@No_TipoBaixaRecebivelCartao")
        StrSQL.AppendLine("           ,@Vl_Ajuste")
        StrSQL.AppendLine("           ,@Vl_Desconto")
        StrSQL.AppendLine("           ,@Vl_JurosAntecipacao")
        StrSQL.AppendLine("           ,@Vl_Recebido)")

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Both key columns appear only in the WHERE, so an update changes the row's data but never its
    ''' identity.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("Update BaixaRecebivelCartao")
        StrSQL.AppendLine("SET    Cd_RecebivelCartao = @Cd_RecebivelCartao")
        StrSQL.AppendLine("      ,Dt_Recebimento = @Dt_Recebimento")
        StrSQL.AppendLine("      ,Ic_Atualizar = @Ic_Atualizar")
        StrSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        StrSQL.AppendLine("      ,No_TipoBaixaRecebivelCartao = @No_TipoBaixaRecebivelCartao")
        StrSQL.AppendLine("      ,Vl_Ajuste = @Vl_Ajuste")
        StrSQL.AppendLine("      ,Vl_Desconto = @Vl_Desconto")
        StrSQL.AppendLine("      ,Vl_JurosAntecipacao = @Vl_JurosAntecipacao")
        StrSQL.AppendLine("      ,Vl_Recebido = @Vl_Recebido")
        StrSQL.AppendLine("WHERE  Cd_BaixaRecebivelCartao = @Cd_BaixaRecebivelCartao")
        ' Matching on both key parts limits the update to the single row with that pair, not every
        ' row with the same Cd_BaixaRecebivelCartao.
        StrSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Deletes by the full composite key, so both parameters must be bound for the statement to
    ''' run.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("DELETE ")
        StrSQL.AppendLine("FROM   BaixaRecebivelCartao")
        StrSQL.AppendLine("WHERE  Cd_BaixaRecebivelCartao = @Cd_BaixaRecebivelCartao")
        StrSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return StrSQL.ToString

    End Function

#End Region

End Class
