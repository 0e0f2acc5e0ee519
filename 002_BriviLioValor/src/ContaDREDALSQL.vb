Friend Class ContaDREDALSQL
    ''' <summary>
    ''' The SELECT runs before the UPDATE, so the caller receives the counter value as it was, and
    ''' the stored counter is left one higher. UPDLOCK with HOLDLOCK keeps the counter row locked
    ''' from the read until COMMIT, so two concurrent callers cannot both read the same value.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("BEGIN TRAN")
        ' The key is the counter's digits followed by the digits of Parametro.No_BD: counter 57
        ' and No_BD 3 give '573', which converts to 573. Parametro is cross joined, so each
        ' Parametro row yields one result row, and a concatenation beyond the integer range makes
        ' the conversion raise an error.
        str.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        str.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        str.AppendLine("WHERE  Nm_Atributo = 'Cd_ContaDRE'")
        str.AppendLine("UPDATE SequenciadorGeral ")
        str.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        str.AppendLine("WHERE  Nm_Atributo = 'Cd_ContaDRE'")
        str.AppendLine("COMMIT TRAN")
        Return str.ToString()
    End Function
    ''' <summary>
    ''' Optional Integer parameters default to Nothing, which is 0, so passing 0 for either one
    ''' leaves that filter out; with both at 0 the query returns every ContaDRE row. Each filter
    ''' that is present references a parameter the caller must bind.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdContaDRE As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing) As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("SELECT ")
        str.AppendLine("       ContaDRE.Cd_ContaDRE,")
        str.AppendLine("       ContaDRE.Cd_PessoaUsuaria,")
        str.AppendLine("       ContaDRE.Cd_SubGrupoContaDRE,")
        str.AppendLine("       ContaDRE.Ds_ContaDRE,")
        str.AppendLine("       ContaDRE.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) covers every column of the row, so a later value from
        ' _obterNoCheckSumSQLSelect that differs from this one shows the row changed in between.
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   ContaDRE")

        ' Stays False until the first filter is written, so the first condition emits WHERE and
        ' any later one emits And. For example, with both keys nonzero the text ends WHERE
        ' ContaDRE.Cd_ContaDRE=@CdContaDRE And ContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria.
        Dim sqlAdicionarAND As Boolean

        If CdContaDRE <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaDRE.Cd_ContaDRE=@CdContaDRE")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Builds the same text as _consultarSQLSelect. The ByRef arguments are only read and never
    ''' assigned, and a zero argument drops its filter just as it does there.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("SELECT ")
        str.AppendLine("       ContaDRE.Cd_ContaDRE,")
        str.AppendLine("       ContaDRE.Cd_PessoaUsuaria,")
        str.AppendLine("       ContaDRE.Cd_SubGrupoContaDRE,")
        str.AppendLine("       ContaDRE.Ds_ContaDRE,")
        str.AppendLine("       ContaDRE.Ic_Sincronizado,")
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   ContaDRE")

        Dim sqlAdicionarAND As Boolean

        If CdContaDRE <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaDRE.Cd_ContaDRE=@CdContaDRE")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return str.ToString()

    End Function

    ''' <summary>
    ''' Returns the same columns without the checksum, and with Cd_PessoaUsuaria listed first, so
    ''' code that reads columns by position cannot treat this result like the other selects.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("SELECT ")
        str.AppendLine("       ContaDRE.Cd_PessoaUsuaria,")
        str.AppendLine("       ContaDRE.Cd_ContaDRE,")
        str.AppendLine("       ContaDRE.Cd_SubGrupoContaDRE,")
        str.AppendLine("       ContaDRE.Ds_ContaDRE,")
        str.AppendLine("       ContaDRE.Ic_Sincronizado")
        str.AppendLine("FROM   ContaDRE")

        Dim sqlAdicionarAND As Boolean

        If CdContaDRE <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaDRE.Cd_ContaDRE=@CdContaDRE")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return str.ToString()

    End Function

    ''' <summary>
    ''' Returns only the checksum column, filtered the same way, so comparing it with the value read
    ''' earlier needs no other columns. With both keys at 0 it yields one checksum per table row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("SELECT ")
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   ContaDRE")

        Dim sqlAdicionarAND As Boolean

        If CdContaDRE <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaDRE.Cd_ContaDRE=@CdContaDRE")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaDRE.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return str.ToString()

    End Function

    ''' <summary>
    ''' The caller binds Cd_ContaDRE explicitly, for example with the value returned by
    ''' _consultarSQLSelectIdentificador.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("INSERT INTO ContaDRE")
        str.AppendLine("           (Cd_ContaDRE")
        str.AppendLine("           ,Cd_PessoaUsuaria")
        str.AppendLine("           ,Cd_SubGrupoContaDRE")
        str.AppendLine("           ,Ds_ContaDRE")
        str.AppendLine("           ,Ic_Sincronizado)")
        str.AppendLine("VALUES")
        str.AppendLine("           (@Cd_ContaDRE")
        str.AppendLine("           ,@Cd_PessoaUsuaria")
        str.AppendLine("           ,@Cd_SubGrupoContaDRE")
        str.AppendLine("           ,@Ds_ContaDRE")
        str.AppendLine("           ,@Ic_Sincronizado)")

        Return str.ToString()

    End Function

    ''' <summary>
    ''' Both key columns appear only in WHERE, so this statement can change the subgroup, the
    ''' description and Ic_Sincronizado but never moves a row to another key. If no row matches,
    ''' zero rows are affected.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("Update ContaDRE")
        str.AppendLine("SET    Cd_SubGrupoContaDRE = @Cd_SubGrupoContaDRE")
        str.AppendLine("      ,Ds_ContaDRE = @Ds_ContaDRE")
        str.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        str.AppendLine("WHERE  Cd_ContaDRE = @Cd_ContaDRE")
        str.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return str.ToString()

    End Function

    ''' <summary>
    ''' Both keys must be bound; a row with the same Cd_ContaDRE but another Cd_PessoaUsuaria is
    ''' left alone.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("DELETE ")
        str.AppendLine("FROM   ContaDRE")
        str.AppendLine("WHERE  Cd_ContaDRE = @Cd_ContaDRE")
        str.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return str.ToString()

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("Update ContaDRE")
        str.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_ContaDRE")
        str.AppendLine("      ,Ic_Sincronizado")
        str.AppendLine("WHERE  Cd_ContaDRE = @Cd_ContaDRE")
        str.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return str.ToString()
    End Function

    ''' <summary>
    ''' The stored table checksum is the row count of ContaDRE. If CheckSumTabela has no row named
    ''' ContaDRE, the update changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("UPDATE CheckSumTabela")
        str.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ContaDRE)")
        str.AppendLine("WHERE  Nm_Tabela = 'ContaDRE'")
        Return str.ToString()
    End Function

    ''' <summary>
    ''' Gives the current row count minus the stored count. For example, 10 rows against a stored 10
    ''' gives 0, and one insert made after the last update gives 1. If CheckSumTabela has no
    ''' ContaDRE row, the result is NULL because the subquery returns no value.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        str.AppendLine("                             FROM   CheckSumTabela")
        str.AppendLine("                            WHERE  Nm_Tabela = 'ContaDRE') As Qt_DiferencaCheckSum")
        str.AppendLine("FROM   ContaDRE")
        Return str.ToString()
    End Function

    ''' <summary>
    ''' Uses the same key pair as _selectUpDateCheckSumDeRegistroPAFSQL, and reads the
    ''' No_ChecksumPAF column that text writes.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ds_ContaDRE")
        str.AppendLine("      ,Ic_Sincronizado")
        str.AppendLine("WHERE  Cd_ContaDRE = @Cd_ContaDRE")
        str.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return str.ToString()
    End Function
End Class
