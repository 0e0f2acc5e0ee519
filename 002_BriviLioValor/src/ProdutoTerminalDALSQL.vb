' Builds SQL for ProdutoTerminal, whose rows are identified by Cd_PessoaUsuaria and
' Cd_ProdutoTerminal. It follows the same pattern of optional nonzero select filters and fully
' keyed writes. It adds two check schemes: a per-record value in No_CheckSumPAF derived from
' Ic_Sincronizado and Nm_ProdutoTerminal, and a per-table value in CheckSumTabela that is simply
' the row count. Each validation query returns 0 only if its update builder ran after the last
' relevant write.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DAO

Imports System.Text

Friend Class ProdutoTerminalDALSQL 

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim mySQL = New StringBuilder()

        ' SQL para consulta
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' A code left at 0 is not filtered. Example: CdPessoaUsuaria=0 and CdProdutoTerminal=9 skip
    ''' the first block, so WHERE precedes the Cd_ProdutoTerminal condition alone.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = Nothing, Optional CdProdutoTerminal As Integer = Nothing) As String
        Dim mySQL = New StringBuilder()
        Dim canRestrict As Boolean

        mySQL.AppendLine("SELECT ")
        mySQL.AppendLine("       ProdutoTerminal.Cd_PessoaUsuaria,")
        mySQL.AppendLine("       ProdutoTerminal.Cd_ProdutoTerminal,")
        mySQL.AppendLine("       ProdutoTerminal.Ic_Sincronizado,")
        mySQL.AppendLine("       ProdutoTerminal.Nm_ProdutoTerminal,")
        ' BINARY_CHECKSUM(*) spans every column, No_CheckSumPAF included, so refreshing the record
        ' check can also change this value.
        mySQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        mySQL.AppendLine("FROM   ProdutoTerminal")
        If CdPessoaUsuaria Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoTerminal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProdutoTerminal Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoTerminal.Cd_ProdutoTerminal=@CdProdutoTerminal")
        End If
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect. The ByRef codes are only read, and a zero
    ''' code drops its condition instead of matching 0.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoTerminal As Integer) As String
        Dim mySQL = New StringBuilder()
        Dim canRestrict As Boolean

        mySQL.AppendLine("SELECT ")
        mySQL.AppendLine("       ProdutoTerminal.Cd_PessoaUsuaria,")
        mySQL.AppendLine("       ProdutoTerminal.Cd_ProdutoTerminal,")
        mySQL.AppendLine("       ProdutoTerminal.Ic_Sincronizado,")
        mySQL.AppendLine("       ProdutoTerminal.Nm_ProdutoTerminal,")
        mySQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        mySQL.AppendLine("FROM   ProdutoTerminal")
        If CdPessoaUsuaria Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoTerminal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProdutoTerminal Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoTerminal.Cd_ProdutoTerminal=@CdProdutoTerminal")
        End If
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Omits the checksum, so existence is judged by whether any row returns.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoTerminal As Integer) As String
        Dim mySQL = New StringBuilder()
        Dim canRestrict As Boolean

        mySQL.AppendLine("SELECT ")
        mySQL.AppendLine("       ProdutoTerminal.Cd_PessoaUsuaria,")
        mySQL.AppendLine("       ProdutoTerminal.Cd_ProdutoTerminal,")
        mySQL.AppendLine("       ProdutoTerminal.Ic_Sincronizado,")
        mySQL.AppendLine("       ProdutoTerminal.Nm_ProdutoTerminal")
        mySQL.AppendLine("FROM   ProdutoTerminal")
        If CdPessoaUsuaria Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoTerminal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProdutoTerminal Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoTerminal.Cd_ProdutoTerminal=@CdProdutoTerminal")
        End If
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Selects only the per-row checksum under the same filter rules.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoTerminal As Integer) As String
        Dim mySQL = New StringBuilder()
        Dim canRestrict As Boolean

        mySQL.AppendLine("SELECT ")
        mySQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        mySQL.AppendLine("FROM   ProdutoTerminal")
        If CdPessoaUsuaria Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoTerminal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProdutoTerminal Then
            If Not canRestrict Then
                mySQL.AppendLine("WHERE    ")
                canRestrict = True
            Else
                mySQL.AppendLine("         And ")
            End If
            mySQL.AppendLine("ProdutoTerminal.Cd_ProdutoTerminal=@CdProdutoTerminal")
        End If
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' The insert leaves No_CheckSumPAF out of its column list, and the stored row count is not
    ''' touched. Both update builders below must therefore run before the validations return 0 for
    ''' the new row.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim mySQL = New StringBuilder()

        mySQL.AppendLine("INSERT INTO ProdutoTerminal")
        mySQL.AppendLine("           (Cd_PessoaUsuaria")
        mySQL.AppendLine("           ,Cd_ProdutoTerminal")
        mySQL.AppendLine("           ,Ic_Sincronizado")
        mySQL.AppendLine("           ,Nm_ProdutoTerminal)")
        mySQL.AppendLine("VALUES")
        mySQL.AppendLine("           (@Cd_PessoaUsuaria")
        mySQL.AppendLine("           ,@Cd_ProdutoTerminal")
        mySQL.AppendLine("           ,@Ic_Sincronizado")
        mySQL.AppendLine("           ,@Nm_ProdutoTerminal)")
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Changing Ic_Sincronizado or Nm_ProdutoTerminal makes the record validation nonzero until
    ''' _selectUpDateCheckSumDeRegistroPAFSQL runs. The row count is unchanged, so the table check
    ''' still holds.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim mySQL = New StringBuilder()

        mySQL.AppendLine("Update ProdutoTerminal")
        mySQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        mySQL.AppendLine("      ,Nm_ProdutoTerminal = @Nm_ProdutoTerminal")
        mySQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        mySQL.AppendLine("       And Cd_ProdutoTerminal = @Cd_ProdutoTerminal")
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Each delete lowers the row count. Example: a stored count of 5 followed by one delete gives
    ''' 4 − 5 = −1 from the table validation until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim mySQL = New StringBuilder()

        mySQL.AppendLine("DELETE ")
        mySQL.AppendLine("FROM   ProdutoTerminal")
        mySQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        mySQL.AppendLine("       And Cd_ProdutoTerminal = @Cd_ProdutoTerminal")


        Return mySQL.ToString
    End Function


    ''' <summary>
    ''' Refreshes the stored value for the one record matching both codes. Only Ic_Sincronizado and
    ''' Nm_ProdutoTerminal feed it, so edits to other columns never affect the record check.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim mySQL = New StringBuilder()

        ' SQL para atualizar o CheckSum do registro
        mySQL.AppendLine("Update ProdutoTerminal")
        ' The fixed literal first argument and the column list must stay identical to the ones in
        ' _selectValidarCheckSumDeRegistroPAFSQL, or the subtraction there stops yielding 0 for
        ' unchanged rows.
        mySQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        mySQL.AppendLine("      ,Nm_ProdutoTerminal)")
        mySQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        mySQL.AppendLine("       And Cd_ProdutoTerminal = @Cd_ProdutoTerminal")
        Return mySQL.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim mySQL = New StringBuilder()

        ' SQL para atualizar o CheckSum da tabela.
        ' Obs: Para tabelas filhas, o CheckSum é calculado pelas chaves estrangeiras
        mySQL.AppendLine("UPDATE CheckSumTabela")
        ' Stores the current row count rather than a hash; for example, 8 rows set No_CheckSum to
        ' 8. If CheckSumTabela has no row with Nm_Tabela 'ProdutoTerminal', no row is updated.
        mySQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ProdutoTerminal)")
        mySQL.AppendLine("WHERE  Nm_Tabela = 'ProdutoTerminal'")
        Return mySQL.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim mySQL = New StringBuilder()

        ' SQL para validacao do CheckSum da tabela.
        ' Obs: Retorna 0 se estiver OK.
        ' Obs: Para tabelas filhas, o CheckSum é calculado pelas chaves estrangeiras
        mySQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        mySQL.AppendLine("                             FROM   CheckSumTabela")
        mySQL.AppendLine("                            WHERE  Nm_Tabela = 'ProdutoTerminal') As Qt_DiferencaCheckSum")
        mySQL.AppendLine("FROM   ProdutoTerminal")
        Return mySQL.ToString
    End Function

    ''' <summary>
    ''' Compares the stored No_ChecksumPAF with the checksum recomputed now. The result is 0 when
    ''' neither Ic_Sincronizado nor Nm_ProdutoTerminal changed since the last refresh, checksum
    ''' collisions aside. Example: stored 1234 and recomputed 1234 give 0. No row returns when the
    ''' codes match none.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim mySQL = New StringBuilder()

        ' SQL para validacao do CheckSum de registro filho.
        ' Obs: Retorna 0 se estiver OK.
        ' Obs: Para tabelas filhas, o CheckSum é calculado pelas chaves estrangeiras
        mySQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        mySQL.AppendLine("      ,Nm_ProdutoTerminal)")
        mySQL.AppendLine("FROM   ProdutoTerminal")
        mySQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        mySQL.AppendLine("       And Cd_ProdutoTerminal = @Cd_ProdutoTerminal")
        Return mySQL.ToString
    End Function

End Class
