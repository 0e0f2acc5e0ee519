' Builds SQL Server statement text for the CarCob table, and each function returns a string for
' the caller to run with its own parameters. The SELECT builders share one pattern: a key argument
' of zero adds no filter, and boWhere decides whether a condition opens a WHERE or joins with And.
' INSERT, UPDATE and DELETE bind @Cd_CarCob and @Cd_PessoaUsuaria, while the SELECT filters bind
' @CdCarCob and @CdPessoaUsuaria, so callers must name parameters to match each builder. The PAF
' functions store and re-check a per-row checksum and a per-table row count.
Imports System.Data.SqlClient

Friend Class CarCobDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim Sql As New Text.StringBuilder

        Return Sql.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCarCob As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As String

        Dim Sql As New Text.StringBuilder
        ' Starts False, so the first condition added writes WHERE and any later one writes And.
        Dim boWhere As Boolean

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       CarCob.Cd_CarCob,")
        Sql.AppendLine("       CarCob.Cd_PessoaUsuaria,")
        Sql.AppendLine("       CarCob.Ic_Sincronizado,")
        Sql.AppendLine("       CarCob.Nm_CarCob,")
        ' BINARY_CHECKSUM(*) covers every column of the CarCob row, not just the four listed, so
        ' it changes whenever any stored column changes.
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   CarCob")

        If CdCarCob <> 0 Then
            If Not boWhere Then
                Sql.AppendLine("WHERE    ")
                boWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("CarCob.Cd_CarCob=@CdCarCob")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not boWhere Then
                Sql.AppendLine("WHERE    ")
                boWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("CarCob.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Builds the same text as _consultarSQLSelect, but both keys are required. The ByRef arguments
    ''' are only read, and zero still drops that filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCarCob As Int32,
                                           ByRef CdPessoaUsuaria As Int32) As String

        Dim Sql As New Text.StringBuilder
        Dim boWhere As Boolean

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       CarCob.Cd_CarCob,")
        Sql.AppendLine("       CarCob.Cd_PessoaUsuaria,")
        Sql.AppendLine("       CarCob.Ic_Sincronizado,")
        Sql.AppendLine("       CarCob.Nm_CarCob,")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   CarCob")

        If CdCarCob <> 0 Then
            If Not boWhere Then
                Sql.AppendLine("WHERE    ")
                boWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("CarCob.Cd_CarCob=@CdCarCob")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not boWhere Then
                Sql.AppendLine("WHERE    ")
                boWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("CarCob.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Lists the four data columns without the checksum, with Cd_PessoaUsuaria first. A reader that
    ''' uses ordinals must follow this order.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCarCob As Int32,
                                            ByRef CdPessoaUsuaria As Int32) As String

        Dim Sql As New Text.StringBuilder
        Dim boWhere As Boolean

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       CarCob.Cd_PessoaUsuaria,")
        Sql.AppendLine("       CarCob.Cd_CarCob,")
        Sql.AppendLine("       CarCob.Ic_Sincronizado,")
        Sql.AppendLine("       CarCob.Nm_CarCob")
        Sql.AppendLine("FROM   CarCob")

        If CdCarCob <> 0 Then
            If Not boWhere Then
                Sql.AppendLine("WHERE    ")
                boWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("CarCob.Cd_CarCob=@CdCarCob")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not boWhere Then
                Sql.AppendLine("WHERE    ")
                boWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("CarCob.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Returns only the whole-row checksum for the filtered rows. Callers can compare it with a
    ''' No_CheckSum value read earlier to see whether a row changed.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCarCob As Int32,
                                                     ByRef CdPessoaUsuaria As Int32) As String

        Dim Sql As New Text.StringBuilder
        Dim boWhere As Boolean

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   CarCob")

        If CdCarCob <> 0 Then
            If Not boWhere Then
                Sql.AppendLine("WHERE    ")
                boWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("CarCob.Cd_CarCob=@CdCarCob")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not boWhere Then
                Sql.AppendLine("WHERE    ")
                boWhere = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("CarCob.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Both key columns are inserted explicitly, so the caller supplies Cd_CarCob rather than the
    ''' database generating it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("INSERT INTO CarCob")
        Sql.AppendLine("           (Cd_CarCob")
        Sql.AppendLine("           ,Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Ic_Sincronizado")
        Sql.AppendLine("           ,Nm_CarCob)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@Cd_CarCob")
        Sql.AppendLine("           ,@Cd_PessoaUsuaria")
        Sql.AppendLine("           ,@Ic_Sincronizado")
        Sql.AppendLine("           ,@Nm_CarCob)")

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado and Nm_CarCob change. The key pair locates the row and is never
    ''' rewritten, and a key pair that matches nothing updates zero rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("Update CarCob")
        Sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        Sql.AppendLine("      ,Nm_CarCob = @Nm_CarCob")
        Sql.AppendLine("WHERE  Cd_CarCob = @Cd_CarCob")
        Sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Both keys are required in the WHERE clause, so exactly the row with that key pair is
    ''' removed, if it exists.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("DELETE ")
        Sql.AppendLine("FROM   CarCob")
        Sql.AppendLine("WHERE  Cd_CarCob = @Cd_CarCob")
        Sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return Sql.ToString()

    End Function


    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum of a fixed literal plus Ic_Sincronizado and Nm_CarCob.
    ''' The key columns are not part of it. It must run after a row's data is written, or the row
    ''' check below will report a difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("Update CarCob")
        Sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        Sql.AppendLine("      ,Nm_CarCob)")
        Sql.AppendLine("WHERE  Cd_CarCob = @Cd_CarCob")
        Sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Records the current CarCob row count as the table checksum. Rows added or removed without
    ''' rerunning this make the table check non-zero.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("UPDATE CheckSumTabela")
        Sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM CarCob)")
        Sql.AppendLine("WHERE  Nm_Tabela = 'CarCob'")

        Return Sql.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim Sql As New Text.StringBuilder

        ' Current row count minus the stored count. For example, 12 rows against a stored 10 gives
        ' 2, and 0 means the counts agree. If CheckSumTabela has no 'CarCob' row, the subquery is
        ' NULL and so is the result.
        Sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        Sql.AppendLine("                             FROM   CheckSumTabela")
        Sql.AppendLine("                            WHERE  Nm_Tabela = 'CarCob') As Qt_DiferencaCheckSum")
        Sql.AppendLine("FROM   CarCob")

        Return Sql.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim Sql As New Text.StringBuilder

        ' Stored minus freshly computed checksum over the same literal and columns, so 0 means the
        ' two data columns match what the store step saw. If the key pair matches no row, the
        ' query returns no row at all.
        Sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        Sql.AppendLine("      ,Nm_CarCob)")
        Sql.AppendLine("FROM   CarCob")
        Sql.AppendLine("WHERE  Cd_CarCob = @Cd_CarCob")
        Sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return Sql.ToString()

    End Function

End Class
