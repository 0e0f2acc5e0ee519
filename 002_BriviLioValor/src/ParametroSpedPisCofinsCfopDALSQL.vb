' Builds the SQL text for ParametroSpedPisCofinsCfop, which ties a CFOP code and a person to an
' accounting-account identifier; the caller runs each string and binds its parameters. The full
' SELECT builders LEFT JOIN ContaContabil on both the person and the account identifier to add the
' account name. Their WHERE clause is built from whichever filters are set, with WHERE before the
' first and And before the rest. Update and delete identify a row by Cd_Cfop plus
' Cd_PessoaUsuaria. Filter placeholders drop the underscore (@CdCfop), while write placeholders
' keep it (@Cd_Cfop).
Imports System.Data.Common
Imports System.Text
Imports BriviLio.Valor.DB

Friend Class ParametroSpedPisCofinsCfopDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim __SQL As StringBuilder = New StringBuilder()

        Return __SQL.ToString()
    End Function

    ''' <summary>
    ''' Zero switches off either numeric filter, and the empty string switches off the account
    ''' filter. VB compares Nothing as equal to an empty string, so Nothing also leaves that filter
    ''' off, but a string of spaces is not trimmed and becomes a filter.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCfop As Int32 = 0, _
                                            Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                                            Optional ByVal DsIdentificacaoContaContabil As [String] = "") As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("SELECT ")
        __SQL.AppendLine("       ParametroSpedPisCofinsCfop.Cd_Cfop,")
        __SQL.AppendLine("       ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria,")
        __SQL.AppendLine("       ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,")
        __SQL.AppendLine("       ParametroSpedPisCofinsCfop.Ic_Sincronizado,")
        __SQL.AppendLine("       ContaContabil.Nm_ContaContabil,")
        ' Because of the join, BINARY_CHECKSUM(*) also covers the ContaContabil columns, so a
        ' changed account name alters the checksum even when the parameter row itself is
        ' unchanged.
        __SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        __SQL.AppendLine("FROM   ParametroSpedPisCofinsCfop")
        ' LEFT JOIN keeps parameter rows whose account has no match in ContaContabil, and for
        ' those rows Nm_ContaContabil comes back as null. Matching on the person as well stops one
        ' person's accounts from joining another person's rows.
        __SQL.AppendLine("       LEFT JOIN ContaContabil On ContaContabil.Cd_PessoaUsuaria = ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria")
        __SQL.AppendLine("                  And ContaContabil.Ds_IdentificacaoContaContabil = ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")


        ' For example, CdCfop 10 with CdPessoaUsuaria 0 gives only WHERE and the Cd_Cfop
        ' condition, while both non-zero give WHERE, the CFOP condition, And, then the person
        ' condition.
        Dim __ExisteWHERE As Boolean
        If CdCfop <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroSpedPisCofinsCfop.Cd_Cfop=@CdCfop")
        End If


        If CdPessoaUsuaria <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DsIdentificacaoContaContabil <> [String].Empty Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil=@DsIdentificacaoContaContabil")
        End If

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' Produces the same query as _consultarSQLSelect, minus the account filter. The ByRef
    ''' arguments are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCfop As Int32, _
                                            ByRef CdPessoaUsuaria As Int32) As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("SELECT ")
        __SQL.AppendLine("       ParametroSpedPisCofinsCfop.Cd_Cfop,")
        __SQL.AppendLine("       ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria,")
        __SQL.AppendLine("       ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,")
        __SQL.AppendLine("       ParametroSpedPisCofinsCfop.Ic_Sincronizado,")
        __SQL.AppendLine("       ContaContabil.Nm_ContaContabil,")
        __SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        __SQL.AppendLine("FROM   ParametroSpedPisCofinsCfop")
        __SQL.AppendLine("       LEFT JOIN ContaContabil On ContaContabil.Cd_PessoaUsuaria = ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria")
        __SQL.AppendLine("                  And ContaContabil.Ds_IdentificacaoContaContabil = ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")


        Dim __ExisteWHERE As Boolean
        If CdCfop <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroSpedPisCofinsCfop.Cd_Cfop=@CdCfop")
        End If


        If CdPessoaUsuaria <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' Unlike the other selects, this one has no join and no checksum, so its rows carry only the
    ''' four table columns and the result does not depend on ContaContabil.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCfop As Int32, _
                                            ByRef CdPessoaUsuaria As Int32) As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("SELECT ")
        __SQL.AppendLine("       ParametroSpedPisCofinsCfop.Cd_Cfop,")
        __SQL.AppendLine("       ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria,")
        __SQL.AppendLine("       ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,")
        __SQL.AppendLine("       ParametroSpedPisCofinsCfop.Ic_Sincronizado")
        __SQL.AppendLine("FROM   ParametroSpedPisCofinsCfop")


        Dim __ExisteWHERE As Boolean
        If CdCfop <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroSpedPisCofinsCfop.Cd_Cfop=@CdCfop")
        End If


        If CdPessoaUsuaria <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' Keeps the same LEFT JOIN as the full select, so the checksums it yields equal the
    ''' No_CheckSum values of _obterSQLSelect for the same filters; without the join the two would
    ''' differ.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCfop As Int32, _
                                                     ByRef CdPessoaUsuaria As Int32) As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("SELECT ")
        __SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        __SQL.AppendLine("FROM   ParametroSpedPisCofinsCfop")
        __SQL.AppendLine("       LEFT JOIN ContaContabil On ContaContabil.Cd_PessoaUsuaria = ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria")
        __SQL.AppendLine("                  And ContaContabil.Ds_IdentificacaoContaContabil = ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")

        Dim __ExisteWHERE As Boolean
        If CdCfop <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroSpedPisCofinsCfop.Cd_Cfop=@CdCfop")
        End If


        If CdPessoaUsuaria <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' All four columns are written, so the account identifier and the synchronisation flag must be
    ''' bound even though only Cd_Cfop and Cd_PessoaUsuaria identify the row.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("INSERT INTO ParametroSpedPisCofinsCfop")
        __SQL.AppendLine("           (Cd_Cfop")
        __SQL.AppendLine("           ,Cd_PessoaUsuaria")
        __SQL.AppendLine("           ,Ds_IdentificacaoContaContabil")
        __SQL.AppendLine("           ,Ic_Sincronizado)")
        __SQL.AppendLine("VALUES")
        __SQL.AppendLine("           (@Cd_Cfop")
        __SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        __SQL.AppendLine("           ,@Ds_IdentificacaoContaContabil")
        __SQL.AppendLine("           ,@Ic_Sincronizado)")

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' Only the account identifier and the flag change. The CFOP and person in the WHERE clause
    ''' select the row and cannot be altered with this text.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("Update ParametroSpedPisCofinsCfop")
        __SQL.AppendLine("SET    Ds_IdentificacaoContaContabil = @Ds_IdentificacaoContaContabil")
        __SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        __SQL.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        __SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' Removes the row for one CFOP and person. ContaContabil is untouched because the statement
    ''' names only this table.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("DELETE ")
        __SQL.AppendLine("FROM   ParametroSpedPisCofinsCfop")
        __SQL.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
        __SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return __SQL.ToString()

    End Function

End Class
