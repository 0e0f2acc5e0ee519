Friend Class GrupoContaDREDALSQL

    ''' <summary>
    ''' Reads the next key and advances the counter inside one transaction. UPDLOCK with HOLDLOCK
    ''' keeps the SequenciadorGeral row locked until COMMIT, so a second caller waits until this one
    ''' has incremented and committed.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("BEGIN TRANSACTION")
        ' The key is the text of the sequence followed by the text of Parametro.No_BD, converted
        ' back to an integer. For example, sequence 42 and No_BD 3 give "423", which becomes 423.
        ' A concatenation beyond the integer range makes the conversion fail.
        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' Parametro is joined without any condition, so each of its rows yields one key value.
        SQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_GrupoContaDRE'")

        ' The increment runs after the read, so the value returned is the one before the
        ' increment, and the next call gets the following number.
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_GrupoContaDRE'")
        SQL.AppendLine("COMMIT TRANSACTION")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Each nonzero or nonblank argument adds one condition. For example, CdGrupoContaDRE = 5,
    ''' CdPessoaUsuaria = 0 and NmGrupoContaDRE = "CUSTO%" give WHERE on the group key, then And on
    ''' the name, with no user filter. NmGrupoContaDRE must not be Nothing, since Trim is called on
    ''' it.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdGrupoContaDRE As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NmGrupoContaDRE As String = "") As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoContaDRE.Cd_GrupoContaDRE,")
        SQL.AppendLine("       GrupoContaDRE.Cd_PessoaUsuaria,")
        SQL.AppendLine("       GrupoContaDRE.Ic_Sincronizado,")
        SQL.AppendLine("       GrupoContaDRE.Nm_GrupoContaDRE,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoContaDRE")

        ' Existewhere records whether WHERE has already been written, so each later condition is
        ' joined with And instead of repeating WHERE.
        Dim Existewhere As Boolean

        If CdGrupoContaDRE <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoContaDRE.Cd_GrupoContaDRE=@CdGrupoContaDRE")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' A name that is empty or only spaces adds no name filter.
        If NmGrupoContaDRE.Trim <> "" Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Only the column is upper-cased and the bound value is compared as given. The value
            ' must already be upper case, and must carry any % wildcards, to match regardless of
            ' case or to match part of a name.
            SQL.AppendLine("Upper(GrupoContaDRE.Nm_GrupoContaDRE) Like @NmGrupoContaDRE")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Works like _consultarSQLSelect without the name filter. Passing 0 for one key lists every
    ''' row matching only the other key, and 0 for both lists the whole table. Both ByRef arguments
    ''' are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoContaDRE.Cd_GrupoContaDRE,")
        SQL.AppendLine("       GrupoContaDRE.Cd_PessoaUsuaria,")
        SQL.AppendLine("       GrupoContaDRE.Ic_Sincronizado,")
        SQL.AppendLine("       GrupoContaDRE.Nm_GrupoContaDRE,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoContaDRE")

        Dim Existewhere As Boolean

        If CdGrupoContaDRE <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoContaDRE.Cd_GrupoContaDRE=@CdGrupoContaDRE")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Returns the stored columns without the checksum, under the same two optional key filters, so
    ''' it serves only to see which rows exist.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoContaDRE.Cd_PessoaUsuaria,")
        SQL.AppendLine("       GrupoContaDRE.Cd_GrupoContaDRE,")
        SQL.AppendLine("       GrupoContaDRE.Ic_Sincronizado,")
        SQL.AppendLine("       GrupoContaDRE.Nm_GrupoContaDRE")
        SQL.AppendLine("FROM   GrupoContaDRE")

        Dim Existewhere As Boolean

        If CdGrupoContaDRE <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoContaDRE.Cd_GrupoContaDRE=@CdGrupoContaDRE")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Uses the same filter as _obterSQLSelect but returns only BINARY_CHECKSUM(*). Comparing it
    ''' with the No_CheckSum read earlier shows whether any column of the row has changed since.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoContaDRE")

        Dim Existewhere As Boolean

        If CdGrupoContaDRE <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoContaDRE.Cd_GrupoContaDRE=@CdGrupoContaDRE")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Both key columns are bound by the caller; this statement does not read or advance
    ''' SequenciadorGeral.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO GrupoContaDRE")
        SQL.AppendLine("           (Cd_GrupoContaDRE")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_GrupoContaDRE)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_GrupoContaDRE")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_GrupoContaDRE)")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Matches on both key columns, so a row with the same group code but a different
    ''' Cd_PessoaUsuaria is left alone. Neither key column is ever changed.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GrupoContaDRE")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrupoContaDRE = @Nm_GrupoContaDRE")
        SQL.AppendLine("WHERE  Cd_GrupoContaDRE = @Cd_GrupoContaDRE")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Needs both key parameters to delete a row. CheckSumTabela keeps the old count until the
    ''' table-level update is run again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   GrupoContaDRE")
        SQL.AppendLine("WHERE  Cd_GrupoContaDRE = @Cd_GrupoContaDRE")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString()
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GrupoContaDRE")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrupoContaDRE")
        SQL.AppendLine("WHERE  Cd_GrupoContaDRE = @Cd_GrupoContaDRE")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Stores the current row count of GrupoContaDRE as No_CheckSum in the CheckSumTabela row named
    ''' for this table. If that row is missing, nothing changes.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM GrupoContaDRE)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'GrupoContaDRE'")

        Return SQL.ToString()

    End Function
    ''' <summary>
    ''' Returns the current count minus the stored count. For example, 5 rows now and 7 stored gives
    ''' -2. The result is NULL when CheckSumTabela has no row named 'GrupoContaDRE'.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'GrupoContaDRE') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   GrupoContaDRE")

        Return SQL.ToString()

    End Function
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrupoContaDRE")
        SQL.AppendLine("WHERE  Cd_GrupoContaDRE = @Cd_GrupoContaDRE")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString
    End Function

End Class
