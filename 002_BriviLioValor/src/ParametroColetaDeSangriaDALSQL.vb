' Builds SQL Server command text for the ParametroColetaDeSangria table, which holds an agency,
' bank and account per user code plus an Ic_Sincronizado column. The strings are only returned;
' the caller executes them and must bind parameters whose names match the placeholders. The select
' builders add a condition for each non-zero argument, joined with And, and most of them also
' return BINARY_CHECKSUM(*), so a stored value can be compared later to spot a changed row. Select
' filters are named like @CdPessoaUsuaria, while insert, update and delete use the underscored
' form such as @Cd_PessoaUsuaria. Neither the insert nor the update here sets Ic_Sincronizado.
Imports System.Text
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Friend Class ParametroColetaDeSangriaDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim cmdTextoSql As New StringBuilder

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Each argument is a filter that is skipped when it is 0. Conditions appear in argument order
    ''' (agency, bank, account, user), and only the parameters for non-zero arguments occur in the
    ''' text.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(
                                Optional ByVal CdAgencia As Integer = 0,
                                Optional ByVal CdBanco As Integer = 0,
                                Optional ByVal CdConta As Integer = 0,
                                Optional ByVal CdPessoaUsuaria As Integer = 0
                                ) As String

        Dim cmdTextoSql As New StringBuilder
        cmdTextoSql.AppendLine("SELECT ")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Cd_PessoaUsuaria,")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Cd_Agencia,")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Cd_Banco,")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Cd_Conta,")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Ic_Sincronizado,")
        cmdTextoSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cmdTextoSql.AppendLine("FROM   ParametroColetaDeSangria")

        ' blnWhere starts False, so the first condition written gets WHERE and each later one gets
        ' And. Example: CdBanco = 1, CdConta = 2 and the others 0 give WHERE Cd_Banco=@CdBanco And
        ' Cd_Conta=@CdConta, so the caller binds only @CdBanco and @CdConta. With all four at 0,
        ' every row is read.
        Dim blnWhere As Boolean
        If CdAgencia <> 0 Then
            If blnWhere = False Then
                cmdTextoSql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                cmdTextoSql.AppendLine("         And ")
            End If
            cmdTextoSql.AppendLine("ParametroColetaDeSangria.Cd_Agencia=@CdAgencia")
        End If
        If CdBanco <> 0 Then
            If blnWhere = False Then
                cmdTextoSql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                cmdTextoSql.AppendLine("         And ")
            End If
            cmdTextoSql.AppendLine("ParametroColetaDeSangria.Cd_Banco=@CdBanco")
        End If
        If CdConta <> 0 Then
            If blnWhere = False Then
                cmdTextoSql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                cmdTextoSql.AppendLine("         And ")
            End If
            cmdTextoSql.AppendLine("ParametroColetaDeSangria.Cd_Conta=@CdConta")
        End If
        If CdPessoaUsuaria <> 0 Then
            If blnWhere = False Then
                cmdTextoSql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                cmdTextoSql.AppendLine("         And ")
            End If
            cmdTextoSql.AppendLine("ParametroColetaDeSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Returns the same columns as _consultarSQLSelect, but Cd_PessoaUsuaria is fourth here instead
    ''' of first. Code that reads results by position must therefore treat the two queries
    ''' differently; reading by column name is unaffected. A zero user code leaves out the WHERE.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim cmdTextoSql As New StringBuilder
        cmdTextoSql.AppendLine("SELECT ")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Cd_Agencia,")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Cd_Banco,")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Cd_Conta,")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Cd_PessoaUsuaria,")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Ic_Sincronizado,")
        cmdTextoSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cmdTextoSql.AppendLine("FROM   ParametroColetaDeSangria")
        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If blnWhere = False Then
                cmdTextoSql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                cmdTextoSql.AppendLine("         And ")
            End If
            cmdTextoSql.AppendLine("ParametroColetaDeSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Returns the five stored columns without the checksum, for one user code or for all rows when
    ''' the code is 0.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim cmdTextoSql As New StringBuilder
        cmdTextoSql.AppendLine("SELECT ")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Cd_PessoaUsuaria,")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Cd_Agencia,")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Cd_Banco,")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Cd_Conta,")
        cmdTextoSql.AppendLine("       ParametroColetaDeSangria.Ic_Sincronizado")
        cmdTextoSql.AppendLine("FROM   ParametroColetaDeSangria")
        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If blnWhere = False Then
                cmdTextoSql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                cmdTextoSql.AppendLine("         And ")
            End If
            cmdTextoSql.AppendLine("ParametroColetaDeSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Selects only the checksum, so a caller can check whether a row changed against a saved
    ''' No_CheckSum without reading its columns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim cmdTextoSql As New StringBuilder
        cmdTextoSql.AppendLine("SELECT ")
        cmdTextoSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cmdTextoSql.AppendLine("FROM   ParametroColetaDeSangria")
        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If blnWhere = False Then
                cmdTextoSql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                cmdTextoSql.AppendLine("         And ")
            End If
            cmdTextoSql.AppendLine("ParametroColetaDeSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Ic_Sincronizado is not in the column list, so the new row gets whatever the table itself
    ''' supplies for that column.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim cmdTextoSql As New StringBuilder

        cmdTextoSql.AppendLine("INSERT INTO ParametroColetaDeSangria")
        cmdTextoSql.AppendLine("           (Cd_Agencia")
        cmdTextoSql.AppendLine("           ,Cd_Banco")
        cmdTextoSql.AppendLine("           ,Cd_Conta")
        cmdTextoSql.AppendLine("           ,Cd_PessoaUsuaria)")
        cmdTextoSql.AppendLine("VALUES")
        cmdTextoSql.AppendLine("           (@Cd_Agencia")
        cmdTextoSql.AppendLine("           ,@Cd_Banco")
        cmdTextoSql.AppendLine("           ,@Cd_Conta")
        cmdTextoSql.AppendLine("           ,@Cd_PessoaUsuaria)")

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Rewrites agency, bank and account for every row with the given user code. Cd_PessoaUsuaria
    ''' and Ic_Sincronizado are left as they are.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim cmdTextoSql As New StringBuilder

        cmdTextoSql.AppendLine("Update ParametroColetaDeSangria")
        cmdTextoSql.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        cmdTextoSql.AppendLine("      ,Cd_Banco = @Cd_Banco")
        cmdTextoSql.AppendLine("      ,Cd_Conta = @Cd_Conta")
        cmdTextoSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Removes every row for the given user code; no other column narrows the delete.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim cmdTextoSql As New StringBuilder

        cmdTextoSql.AppendLine("DELETE ")
        cmdTextoSql.AppendLine("FROM   ParametroColetaDeSangria")
        cmdTextoSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return cmdTextoSql.ToString
    End Function

End Class
