' Builds SQL Server statement text for the SubGrupoContaDRE table. The statements cover a
' read-and-advance of the code sequence, filtered selects, and an insert, update and delete keyed
' by person and sub-group code. They also cover row-count and per-row checksum statements tied to
' CheckSumTabela. Each function returns a new string and the caller binds the parameters it names.
' The selects use names like @CdPessoaUsuaria, while the insert, update, delete and checksum texts
' use @Cd_PessoaUsuaria, so binding must follow the statement being run.
Imports System.Text

''' <summary>
''' Holds only shared SQL builders and keeps no state between calls.
''' </summary>
Class SubGrupoContaDREDALSQL


#Region "Select"

    ''' <summary>
    ''' Returns the current sequence value for Cd_SubGrupoContaDRE, joined as digits with
    ''' Parametro.No_BD, then advances the sequence in the same batch. The SELECT runs first, so the
    ''' value returned is the one before the increment. Example: No_Sequencial 42 and No_BD 7 give
    ''' '42' + '7', which is 427. The conversion to integer fails once the joined digits pass the
    ''' integer range.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim strQuery As New StringBuilder

        strQuery.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' The comma join pairs the sequence row with every Parametro row, so one result row comes
        ' back per Parametro row.
        strQuery.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        strQuery.AppendLine("WHERE  Nm_Atributo = 'Cd_SubGrupoContaDRE'")
        strQuery.AppendLine("UPDATE SequenciadorGeral ")
        strQuery.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        strQuery.AppendLine("WHERE  Nm_Atributo = 'Cd_SubGrupoContaDRE'")

        Return strQuery.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdGrupoContaDRE As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSubGrupoContaDRE As Integer = 0, Optional ByVal NmSubGrupoContaDRE As String = "") As String
        Dim strQuery As New StringBuilder
        ' Stays False until the first condition is written and decides whether WHERE or And comes
        ' before the next one. Each keyword and its condition go on separate lines.
        Dim blnPrimeiro As Boolean


        strQuery.AppendLine("SELECT ")
        strQuery.AppendLine("       SubGrupoContaDRE.Cd_GrupoContaDRE,")
        strQuery.AppendLine("       SubGrupoContaDRE.Cd_PessoaUsuaria,")
        strQuery.AppendLine("       SubGrupoContaDRE.Cd_SubGrupoContaDRE,")
        strQuery.AppendLine("       SubGrupoContaDRE.Ic_Sincronizado,")
        strQuery.AppendLine("       SubGrupoContaDRE.Nm_SubGrupoContaDRE,")
        ' BINARY_CHECKSUM(*) is computed over every column of the row, so a change to any column
        ' usually changes No_CheckSum.
        strQuery.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strQuery.AppendLine("FROM   SubGrupoContaDRE")


        If CdGrupoContaDRE <> 0 Then
            If blnPrimeiro = False Then
                strQuery.AppendLine("WHERE    ")
                blnPrimeiro = True
            Else
                strQuery.AppendLine("         And ")
            End If
            strQuery.AppendLine("SubGrupoContaDRE.Cd_GrupoContaDRE=@CdGrupoContaDRE")
        End If


        If CdPessoaUsuaria <> 0 Then
            If blnPrimeiro = False Then
                strQuery.AppendLine("WHERE    ")
                blnPrimeiro = True
            Else
                strQuery.AppendLine("         And ")
            End If
            strQuery.AppendLine("SubGrupoContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdSubGrupoContaDRE <> 0 Then
            If blnPrimeiro = False Then
                strQuery.AppendLine("WHERE    ")
                blnPrimeiro = True
            Else
                strQuery.AppendLine("         And ")
            End If
            strQuery.AppendLine("SubGrupoContaDRE.Cd_SubGrupoContaDRE=@CdSubGrupoContaDRE")
        End If

        If NmSubGrupoContaDRE.Trim <> "" Then
            If blnPrimeiro = False Then
                strQuery.AppendLine("WHERE    ")
                blnPrimeiro = True
            Else
                strQuery.AppendLine("         And ")
            End If
            ' No wildcards are added here, so unless @NmSubGrupoContaDRE carries them, this
            ' compares the bound value with the whole uppercased name.
            strQuery.AppendLine("Upper(SubGrupoContaDRE.Nm_SubGrupoContaDRE) Like @NmSubGrupoContaDRE")
        End If

        Return strQuery.ToString
    End Function

    ''' <summary>
    ''' Both arguments are ByRef but only read. A zero in either leaves that filter out, so zero in
    ''' both selects every row rather than one.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, _
             ByRef CdSubGrupoContaDRE As Int32) As String

        Dim strQuery As New StringBuilder
        Dim blnPrimeiro As Boolean

        strQuery.AppendLine("SELECT ")
        strQuery.AppendLine("       SubGrupoContaDRE.Cd_GrupoContaDRE,")
        strQuery.AppendLine("       SubGrupoContaDRE.Cd_PessoaUsuaria,")
        strQuery.AppendLine("       SubGrupoContaDRE.Cd_SubGrupoContaDRE,")
        strQuery.AppendLine("       SubGrupoContaDRE.Ic_Sincronizado,")
        strQuery.AppendLine("       SubGrupoContaDRE.Nm_SubGrupoContaDRE,")
        strQuery.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strQuery.AppendLine("FROM   SubGrupoContaDRE")

        If CdPessoaUsuaria <> 0 Then
            If blnPrimeiro = False Then
                strQuery.AppendLine("WHERE    ")
                blnPrimeiro = True
            Else
                strQuery.AppendLine("         And ")
            End If
            strQuery.AppendLine("SubGrupoContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdSubGrupoContaDRE <> 0 Then
            If blnPrimeiro = False Then
                strQuery.AppendLine("WHERE    ")
                blnPrimeiro = True
            Else
                strQuery.AppendLine("         And ")
            End If
            strQuery.AppendLine("SubGrupoContaDRE.Cd_SubGrupoContaDRE=@CdSubGrupoContaDRE")
        End If

        Return strQuery.ToString
    End Function

    ''' <summary>
    ''' Uses the same filters as _obterSQLSelect, but has no checksum column and lists the person
    ''' before the group code.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, _
             ByRef CdSubGrupoContaDRE As Int32) As String

        Dim strQuery As New StringBuilder
        Dim blnPrimeiro As Boolean

        strQuery.AppendLine("SELECT ")
        strQuery.AppendLine("       SubGrupoContaDRE.Cd_PessoaUsuaria,")
        strQuery.AppendLine("       SubGrupoContaDRE.Cd_GrupoContaDRE,")
        strQuery.AppendLine("       SubGrupoContaDRE.Cd_SubGrupoContaDRE,")
        strQuery.AppendLine("       SubGrupoContaDRE.Ic_Sincronizado,")
        strQuery.AppendLine("       SubGrupoContaDRE.Nm_SubGrupoContaDRE")
        strQuery.AppendLine("FROM   SubGrupoContaDRE")

        If CdPessoaUsuaria <> 0 Then
            If blnPrimeiro = False Then
                strQuery.AppendLine("WHERE    ")
                blnPrimeiro = True
            Else
                strQuery.AppendLine("         And ")
            End If
            strQuery.AppendLine("SubGrupoContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdSubGrupoContaDRE <> 0 Then
            If blnPrimeiro = False Then
                strQuery.AppendLine("WHERE    ")
                blnPrimeiro = True
            Else
                strQuery.AppendLine("         And ")
            End If
            strQuery.AppendLine("SubGrupoContaDRE.Cd_SubGrupoContaDRE=@CdSubGrupoContaDRE")
        End If

        Return strQuery.ToString
    End Function

    ''' <summary>
    ''' Returns only the row checksum, using the same zero-means-no-filter rule. It is computed the
    ''' same way as the No_CheckSum column of the fuller selects.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, _
         ByRef CdSubGrupoContaDRE As Int32) As String
        Dim strQuery As New StringBuilder
        Dim blnPrimeiro As Boolean


        strQuery.AppendLine("SELECT ")
        strQuery.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strQuery.AppendLine("FROM   SubGrupoContaDRE")


        If CdPessoaUsuaria <> 0 Then
            If blnPrimeiro = False Then
                strQuery.AppendLine("WHERE    ")
                blnPrimeiro = True
            Else
                strQuery.AppendLine("         And ")
            End If
            strQuery.AppendLine("SubGrupoContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdSubGrupoContaDRE <> 0 Then
            If blnPrimeiro = False Then
                strQuery.AppendLine("WHERE    ")
                blnPrimeiro = True
            Else
                strQuery.AppendLine("         And ")
            End If
            strQuery.AppendLine("SubGrupoContaDRE.Cd_SubGrupoContaDRE=@CdSubGrupoContaDRE")
        End If

        Return strQuery.ToString
    End Function

#End Region

#Region "Insert"

    ''' <summary>
    ''' Writes all five columns. The sub-group code comes from the caller's parameter, not from the
    ''' database.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim strQuery As New StringBuilder

        strQuery.AppendLine("INSERT INTO SubGrupoContaDRE")
        strQuery.AppendLine("           (Cd_GrupoContaDRE")
        strQuery.AppendLine("           ,Cd_PessoaUsuaria")
        strQuery.AppendLine("           ,Cd_SubGrupoContaDRE")
        strQuery.AppendLine("           ,Ic_Sincronizado")
        strQuery.AppendLine("           ,Nm_SubGrupoContaDRE)")
        strQuery.AppendLine("VALUES")
        strQuery.AppendLine("           (@Cd_GrupoContaDRE")
        strQuery.AppendLine("           ,@Cd_PessoaUsuaria")
        strQuery.AppendLine("           ,@Cd_SubGrupoContaDRE")
        strQuery.AppendLine("           ,@Ic_Sincronizado")
        strQuery.AppendLine("           ,@Nm_SubGrupoContaDRE)")

        Return strQuery.ToString
    End Function

#End Region

#Region "Update/Delete"

    ''' <summary>
    ''' Person and sub-group code select the row and are not changed; only the group, sync flag and
    ''' name are rewritten.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim strQuery As New StringBuilder

        strQuery.AppendLine("Update SubGrupoContaDRE")
        strQuery.AppendLine("SET    Cd_GrupoContaDRE = @Cd_GrupoContaDRE")
        strQuery.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        strQuery.AppendLine("      ,Nm_SubGrupoContaDRE = @Nm_SubGrupoContaDRE")
        strQuery.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strQuery.AppendLine("       And Cd_SubGrupoContaDRE = @Cd_SubGrupoContaDRE")

        Return strQuery.ToString
    End Function

    ''' <summary>
    ''' Removes only the rows matching both key parameters.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim strQuery As New StringBuilder

        strQuery.AppendLine("DELETE ")
        strQuery.AppendLine("FROM   SubGrupoContaDRE")
        strQuery.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strQuery.AppendLine("       And Cd_SubGrupoContaDRE = @Cd_SubGrupoContaDRE")

        Return strQuery.ToString
    End Function

#End Region

#Region "Update/Select CheckSum de Registro/Tabela PAF"

    ''' <summary>
    ''' Targets the rows matching the same two key parameters as the update and delete.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim strQuery As New StringBuilder

        strQuery.AppendLine("Update SubGrupoContaDRE")
        strQuery.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_GrupoContaDRE")
        strQuery.AppendLine("      ,Ic_Sincronizado")
        strQuery.AppendLine("      ,Nm_SubGrupoContaDRE")
        strQuery.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strQuery.AppendLine("       And Cd_SubGrupoContaDRE = @Cd_SubGrupoContaDRE")

        Return strQuery.ToString
    End Function

    ''' <summary>
    ''' Stores the table's current row count in CheckSumTabela under the name SubGrupoContaDRE.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim strQuery As New StringBuilder

        strQuery.AppendLine("UPDATE CheckSumTabela")
        strQuery.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM SubGrupoContaDRE)")
        strQuery.AppendLine("WHERE  Nm_Tabela = 'SubGrupoContaDRE'")

        Return strQuery.ToString
    End Function

    ''' <summary>
    ''' Returns the live row count minus the stored count, which is 0 when they agree; for example,
    ''' 12 rows against a stored 10 gives 2. With no CheckSumTabela row for the name, the subquery
    ''' is NULL and so is the result. With more than one such row, the subquery raises an error.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim strQuery As New StringBuilder

        strQuery.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strQuery.AppendLine("                             FROM   CheckSumTabela")
        strQuery.AppendLine("                            WHERE  Nm_Tabela = 'SubGrupoContaDRE') As Qt_DiferencaCheckSum")
        strQuery.AppendLine("FROM   SubGrupoContaDRE")

        Return strQuery.ToString
    End Function

    ''' <summary>
    ''' IsNull counts a missing stored checksum as 0 before the subtraction.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim strQuery As New StringBuilder

        strQuery.AppendLine("SELECT IsNULL(No_ChecksumPAF,0) - BINARY_CHECKSUM('na67ca'Cd_GrupoContaDRE")
        strQuery.AppendLine("      ,Ic_Sincronizado")
        strQuery.AppendLine("      ,Nm_SubGrupoContaDRE")
        strQuery.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strQuery.AppendLine("       And Cd_SubGrupoContaDRE = @Cd_SubGrupoContaDRE")

        Return strQuery.ToString
    End Function

#End Region


End Class
