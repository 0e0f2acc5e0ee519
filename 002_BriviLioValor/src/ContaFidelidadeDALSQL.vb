''' <summary>
''' Produces the SQL Server statement texts that read, insert, update and delete ContaFidelidade
''' rows; each function only returns a string for a caller to execute with its own parameter
''' bindings. Rows are identified by Cd_ContaFidelidade alone, and new values for it come from the
''' counter text in _consultarSQLSelectIdentificador. The query builders add a condition only for
''' arguments that are nonzero or non-blank, and they use parameter names without underscores. The
''' insert, update and delete texts use underscored names that match the columns. Selects also
''' return BINARY_CHECKSUM(*), which can be compared with _obterNoCheckSumSQLSelect to notice a
''' changed row.
''' </summary>
Friend Class ContaFidelidadeDALSQL
    ''' <summary>
    ''' Reads the counter value and then advances it, so the caller gets the value from before the
    ''' increment. The text opens no transaction and uses no lock hints, so any atomicity between
    ''' the read and the increment comes from the caller's transaction.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim str As New System.Text.StringBuilder()
        ' The key is the counter's digits followed by the digits of Parametro.No_BD: counter 120
        ' and No_BD 7 give 1207. The cross join returns one row per Parametro row.
        str.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        str.AppendLine("FROM    SequenciadorGeral, Parametro")
        str.AppendLine("WHERE  Nm_Atributo = 'Cd_ContaFidelidade'")
        str.AppendLine("UPDATE SequenciadorGeral ")
        str.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        str.AppendLine("WHERE  Nm_Atributo = 'Cd_ContaFidelidade'")
        Return str.ToString()
    End Function
    ''' <summary>
    ''' Integer filters are skipped when 0, the value of Nothing, and CdVeiculo is skipped when it
    ''' is blank after trimming. CdVeiculo must not be Nothing, because Trim is called on it. With
    ''' every argument at its default, the query returns the whole table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdClienteFidelidade As Integer = Nothing, Optional CdContaFidelidade As Integer = Nothing, Optional CdVeiculo As String = "", Optional NoTipoContaFidelidade As Integer = Nothing) As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("SELECT ")
        str.AppendLine("       ContaFidelidade.Cd_ContaFidelidade,")
        str.AppendLine("       ContaFidelidade.Cd_ClienteFidelidade,")
        str.AppendLine("       ContaFidelidade.Cd_Veiculo,")
        str.AppendLine("       ContaFidelidade.No_TipoContaFidelidade,")
        str.AppendLine("       ContaFidelidade.Ic_Sincronizado,")
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   ContaFidelidade")

        ' Tracks whether WHERE has been written: the first active filter emits WHERE and later
        ' ones emit And, so filters combine in the order client, account, vehicle, type.
        Dim sqlAdicionarAND As Boolean

        If CdClienteFidelidade <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaFidelidade.Cd_ClienteFidelidade=@CdClienteFidelidade")
        End If

        If CdContaFidelidade <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaFidelidade.Cd_ContaFidelidade=@CdContaFidelidade")
        End If

        If CdVeiculo.Trim <> "" Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            ' The column is upper-cased and compared with LIKE, so the bound @CdVeiculo must
            ' itself be upper-case to match, and it may carry wildcards such as %. The text never
            ' upper-cases or wraps the parameter.
            str.AppendLine("Upper(ContaFidelidade.Cd_Veiculo) Like @CdVeiculo")
        End If

        If NoTipoContaFidelidade <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaFidelidade.No_TipoContaFidelidade=@NoTipoContaFidelidade")
        End If

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Single-key form of the select; a 0 argument drops the WHERE and returns every row. The ByRef
    ''' argument is only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdContaFidelidade As Integer) As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("SELECT ")
        str.AppendLine("       ContaFidelidade.Cd_ContaFidelidade,")
        str.AppendLine("       ContaFidelidade.Cd_ClienteFidelidade,")
        str.AppendLine("       ContaFidelidade.Cd_Veiculo,")
        str.AppendLine("       ContaFidelidade.No_TipoContaFidelidade,")
        str.AppendLine("       ContaFidelidade.Ic_Sincronizado,")
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   ContaFidelidade")

        Dim sqlAdicionarAND As Boolean

        If CdContaFidelidade <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaFidelidade.Cd_ContaFidelidade=@CdContaFidelidade")
        End If

        Return str.ToString()

    End Function

    ''' <summary>
    ''' Returns the same columns in the same order as the other selects, minus the checksum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdContaFidelidade As Integer) As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("SELECT ")
        str.AppendLine("       ContaFidelidade.Cd_ContaFidelidade,")
        str.AppendLine("       ContaFidelidade.Cd_ClienteFidelidade,")
        str.AppendLine("       ContaFidelidade.Cd_Veiculo,")
        str.AppendLine("       ContaFidelidade.No_TipoContaFidelidade,")
        str.AppendLine("       ContaFidelidade.Ic_Sincronizado")
        str.AppendLine("FROM   ContaFidelidade")

        Dim sqlAdicionarAND As Boolean

        If CdContaFidelidade <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaFidelidade.Cd_ContaFidelidade=@CdContaFidelidade")
        End If

        Return str.ToString()

    End Function

    ''' <summary>
    ''' Returns only the row checksum, for comparison with the No_CheckSum read earlier.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdContaFidelidade As Integer) As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("SELECT ")
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   ContaFidelidade")

        Dim sqlAdicionarAND As Boolean

        If CdContaFidelidade <> Nothing Then
            If sqlAdicionarAND = False Then
                str.AppendLine("WHERE    ")
                sqlAdicionarAND = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ContaFidelidade.Cd_ContaFidelidade=@CdContaFidelidade")
        End If

        Return str.ToString()

    End Function

    ''' <summary>
    ''' The caller binds Cd_ContaFidelidade explicitly, for example with a value from
    ''' _consultarSQLSelectIdentificador.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("INSERT INTO ContaFidelidade")
        str.AppendLine("           (Cd_ClienteFidelidade")
        str.AppendLine("           ,Cd_ContaFidelidade")
        str.AppendLine("           ,Cd_Veiculo")
        str.AppendLine("           ,No_TipoContaFidelidade")
        str.AppendLine("           ,Ic_Sincronizado)")
        str.AppendLine("VALUES")
        str.AppendLine("           (@Cd_ClienteFidelidade")
        str.AppendLine("           ,@Cd_ContaFidelidade")
        str.AppendLine("           ,@Cd_Veiculo")
        str.AppendLine("           ,@No_TipoContaFidelidade")
        str.AppendLine("           ,@Ic_Sincronizado)")

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Keyed by Cd_ContaFidelidade only, so this can reassign an account to another
    ''' Cd_ClienteFidelidade, while Cd_ContaFidelidade itself is never changed.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("Update ContaFidelidade")
        str.AppendLine("SET    Cd_ClienteFidelidade = @Cd_ClienteFidelidade")
        str.AppendLine("      ,Cd_Veiculo = @Cd_Veiculo")
        str.AppendLine("      ,No_TipoContaFidelidade = @No_TipoContaFidelidade")
        str.AppendLine("      ,Ic_Sincronizado= @Ic_Sincronizado")
        str.AppendLine("WHERE  Cd_ContaFidelidade = @Cd_ContaFidelidade")
        Return str.ToString()
    End Function

    ''' <summary>
    ''' Removes the row with the bound Cd_ContaFidelidade; an unknown key affects zero rows.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("DELETE ")
        str.AppendLine("FROM   ContaFidelidade")
        str.AppendLine("WHERE  Cd_ContaFidelidade = @Cd_ContaFidelidade")
        Return str.ToString()
    End Function
End Class
