' Builds SQL text for the Banco table as strings that callers execute with their own bound
' parameters. The select builders add a WHERE clause only for filters that are set, using a local
' Boolean to choose between WHERE and And. The insert, update and delete statements address a row
' by Cd_Banco. Two PAF pairs store a value and later subtract it from a fresh one: a table row
' count in CheckSumTabela, and a per-row hash in No_CheckSumPAF; a result of 0 means nothing
' changed.
Imports System
Imports System.Text

Friend Class BancoDALSQL

#Region " Declaração de Métodos SQL "

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim StrSQL As New StringBuilder()


        Return StrSQL.ToString

    End Function


    ''' <summary>
    ''' CdBanco 0 and an empty NmBanco each mean "no filter", so a call with no arguments lists
    ''' every bank.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdBanco As Integer = Nothing,
                                            Optional ByVal NmBanco As String = "") As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT ")
        StrSQL.AppendLine("       Banco.Cd_Banco,")
        StrSQL.AppendLine("       Banco.Ic_Sincronizado,")
        StrSQL.AppendLine("       Banco.Nm_Banco,")
        StrSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StrSQL.AppendLine("FROM   Banco")

        Dim Where As Boolean

        If CdBanco <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("Banco.Cd_Banco=@CdBanco")

        End If

        ' In VB, comparing a string with = or <> treats Nothing as empty, so Nothing also skips
        ' this filter. A name made only of spaces is not trimmed and does add a Like condition.
        If NmBanco <> String.Empty Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            ' There is no Upper here, so case matching follows the column's collation. The caller
            ' supplies any wildcards in @NmBanco.
            StrSQL.AppendLine("Banco.Nm_Banco Like @NmBanco")

        End If


        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' The code is only read despite ByRef. A value of 0 yields a query without WHERE that matches
    ''' every bank.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdBanco As Integer) As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT ")
        StrSQL.AppendLine("       Banco.Cd_Banco,")
        StrSQL.AppendLine("       Banco.Ic_Sincronizado,")
        StrSQL.AppendLine("       Banco.Nm_Banco,")
        StrSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StrSQL.AppendLine("FROM   Banco")

        Dim Where As Boolean

        If CdBanco <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("Banco.Cd_Banco=@CdBanco")

        End If

        Return StrSQL.ToString

    End Function

    Friend Shared Function _existeSQLSelect(ByRef CdBanco As Integer) As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT ")
        StrSQL.AppendLine("       Banco.Cd_Banco,")
        StrSQL.AppendLine("       Banco.Ic_Sincronizado,")
        StrSQL.AppendLine("       Banco.Nm_Banco")
        StrSQL.AppendLine("FROM   Banco")

        Dim Where As Boolean

        If CdBanco <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("Banco.Cd_Banco=@CdBanco")

        End If


        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Uses the same FROM as _obterSQLSelect, so an unchanged row returns the same No_CheckSum in
    ''' both.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBanco As Integer) As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT ")
        StrSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StrSQL.AppendLine("FROM   Banco")

        Dim Where As Boolean

        If CdBanco <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("Banco.Cd_Banco=@CdBanco")

        End If


        Return StrSQL.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("INSERT INTO Banco")
        StrSQL.AppendLine("           (Cd_Banco")
        StrSQL.AppendLine("           ,Ic_Sincronizado")
        StrSQL.AppendLine("           ,Nm_Banco)")
        StrSQL.AppendLine("VALUES")
        StrSQL.AppendLine("           (@Cd_Banco")
        StrSQL.AppendLine("           ,@Ic_Sincronizado")
        StrSQL.AppendLine("           ,@Nm_Banco)")

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Cd_Banco is only matched, never set, so the key of a bank cannot be changed through this
    ''' statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("Update Banco")
        StrSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        StrSQL.AppendLine("      ,Nm_Banco = @Nm_Banco")
        StrSQL.AppendLine("WHERE  Cd_Banco = @Cd_Banco")

        Return StrSQL.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("DELETE ")
        StrSQL.AppendLine("FROM   Banco")
        StrSQL.AppendLine("WHERE  Cd_Banco = @Cd_Banco")

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Stores a hash of a fixed literal plus Ic_Sincronizado and Nm_Banco in the row's
    ''' No_CheckSumPAF. Cd_Banco is not part of the hash, and a change to either hashed column
    ''' alters it.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("Update Banco")
        StrSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        StrSQL.AppendLine("      ,Nm_Banco)")
        StrSQL.AppendLine("WHERE  Cd_Banco = @Cd_Banco")

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Stores the current number of Banco rows under the 'Banco' entry in CheckSumTabela.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("UPDATE CheckSumTabela")
        StrSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Banco)")
        StrSQL.AppendLine("WHERE  Nm_Tabela = 'Banco'")

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Current count minus stored count: 5 stored and 4 rows now gives -1. If CheckSumTabela has no
    ''' 'Banco' row, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        StrSQL.AppendLine("                             FROM   CheckSumTabela")
        StrSQL.AppendLine("                            WHERE  Nm_Tabela = 'Banco') As Qt_DiferencaCheckSum")
        StrSQL.AppendLine("FROM   Banco")

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Recomputes the hash with the same literal and column order used by
    ''' _selectUpDateCheckSumDeRegistroPAFSQL. The result is 0 while neither column has changed
    ''' since the hash was stored, and changing either list in one builder but not the other makes
    ''' every row report a difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        StrSQL.AppendLine("      ,Nm_Banco)")
        StrSQL.AppendLine("FROM   Banco")
        StrSQL.AppendLine("WHERE  Cd_Banco = @Cd_Banco")

        Return StrSQL.ToString

    End Function

#End Region

End Class
