' Produces the SQL text for ParametroEmpresaUsuaria, whose rows hold a value per person and
' parameter type over a validity period from Dt_InicioVigencia to an optional Dt_FinalVigencia.
' The main select stacks optional filters, each switched on by a non-default argument. The other
' selects filter on the key alone and differ in whether they return the row checksum. Fixed
' insert, update and delete texts work on the key, and the last builder finds the value in force
' on a reference date. The caller binds all values as named parameters, except the code list,
' which is written into the text.
Imports System.Text

Friend Class ParametroEmpresaUsuariaDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim Texto As New StringBuilder

        Return Texto.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdParametroEmpresaUsuaria As Int32 = 0,
                                               Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                               Optional ByVal CdTipoParametroEmpresaUsuaria As Int32 = 0,
                                               Optional ByVal DsValorParametroEmpresaUsuaria As String = "",
                                               Optional ByVal DtFinalVigencia As Date = Nothing,
                                               Optional ByVal DtInicioVigencia As Date = Nothing,
                                               Optional ByVal DsParametroEmpresaUsuaria As String = "",
                                               Optional ByVal IcAtivo As Int32 = -1) As String
        Dim Texto As New StringBuilder
        ' IcPrimeiraCondicao starts False and flips at the first condition written, so the first
        ' gets WHERE and each later one And. For example, CdPessoaUsuaria 5 with
        ' CdTipoParametroEmpresaUsuaria 3 gives WHERE, then Cd_PessoaUsuaria=@CdPessoaUsuaria,
        ' then And, then Cd_TipoParametroEmpresaUsuaria=@CdTipoParametroEmpresaUsuaria. Conditions
        ' appear in the order of the If blocks below.
        Dim IcPrimeiraCondicao As Boolean

        Texto.AppendLine("SELECT ")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Cd_ParametroEmpresaUsuaria,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Cd_PessoaUsuaria,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Cd_TipoParametroEmpresaUsuaria,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Ds_ValorParametroEmpresaUsuaria,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Dt_FinalVigencia,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Dt_InicioVigencia,")
        Texto.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Texto.AppendLine("FROM   ParametroEmpresaUsuaria")

        ' Integer filters treat 0 as absent, so a code of 0 can never be filtered for.
        If CdParametroEmpresaUsuaria <> 0 Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("ParametroEmpresaUsuaria.Cd_ParametroEmpresaUsuaria=@CdParametroEmpresaUsuaria")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("ParametroEmpresaUsuaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoParametroEmpresaUsuaria <> 0 Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("ParametroEmpresaUsuaria.Cd_TipoParametroEmpresaUsuaria=@CdTipoParametroEmpresaUsuaria")
        End If

        ' Trim makes blank or whitespace-only text count as absent; a Nothing value would throw on
        ' Trim. The text applies Upper only to the column and adds no wildcards, so a partial,
        ' case-blind match needs the bound value upper-cased and wrapped in %, as in '%ABC%'.
        If DsValorParametroEmpresaUsuaria.Trim <> "" Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("Upper(ParametroEmpresaUsuaria.Ds_ValorParametroEmpresaUsuaria) Like @DsValorParametroEmpresaUsuaria")
        End If

        ' Nothing for a Date means its default value, so the filter is skipped exactly when that
        ' default is passed; it tests equality, not a range.
        If DtFinalVigencia <> Nothing Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("ParametroEmpresaUsuaria.Dt_FinalVigencia=@DtFinalVigencia")
        End If

        If DtInicioVigencia <> Nothing Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("ParametroEmpresaUsuaria.Dt_InicioVigencia=@DtInicioVigencia")
        End If

        ' VB compares Nothing as equal to String.Empty here, so a null list is skipped like an
        ' empty one.
        If DsParametroEmpresaUsuaria <> String.Empty Then
            For Each Caractere As Char In DsParametroEmpresaUsuaria
                ' The list is concatenated into the SQL rather than bound, so each character is
                ' checked first. Only ASCII digits, parentheses, comma, minus and whitespace pass,
                ' so '(4, 7)' is accepted while '(4;7)' throws ArgumentException before any text
                ' is returned.
                If Not ((Caractere >= "0"c AndAlso Caractere <= "9"c) OrElse "(),-".IndexOf(Caractere) >= 0 OrElse Char.IsWhiteSpace(Caractere)) Then
                    Throw New ArgumentException("Lista de códigos inválida.", "DsParametroEmpresaUsuaria")
                End If
            Next

            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If

            ' The caller must supply the parentheses: '(4, 7)' becomes In, a line break, then (4,
            ' 7). No line break follows, so a later And lands on the same line, which SQL accepts.
            ' Only characters are checked, not shape, so an ill-formed list fails only when the
            ' server parses it.
            Texto.AppendLine("ParametroEmpresaUsuaria.Cd_ParametroEmpresaUsuaria In").Append(DsParametroEmpresaUsuaria)

        End If

        ' The value of IcAtivo is never bound. 0 keeps only rows with an end date; any other value
        ' than -1 keeps only rows without an end date.
        If IcAtivo <> -1 Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine(If(IcAtivo = 0, "ParametroEmpresaUsuaria.Dt_FinalVigencia IS NOT NULL", "ParametroEmpresaUsuaria.Dt_FinalVigencia IS NULL"))
        End If

        Return Texto.ToString()
    End Function
    
    ''' <summary>
    ''' Key-only form of the select above; a code of 0 omits the WHERE and returns every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdParametroEmpresaUsuaria As Int32) As String
        Dim Texto As New StringBuilder
        Dim IcPrimeiraCondicao As Boolean

        Texto.AppendLine("SELECT ")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Cd_ParametroEmpresaUsuaria,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Cd_PessoaUsuaria,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Cd_TipoParametroEmpresaUsuaria,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Ds_ValorParametroEmpresaUsuaria,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Dt_FinalVigencia,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Dt_InicioVigencia,")
        Texto.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Texto.AppendLine("FROM   ParametroEmpresaUsuaria")

        If CdParametroEmpresaUsuaria <> 0 Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("ParametroEmpresaUsuaria.Cd_ParametroEmpresaUsuaria=@CdParametroEmpresaUsuaria")
        End If

        Return Texto.ToString
    End Function

    ''' <summary>
    ''' Same key filter, without the checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdParametroEmpresaUsuaria As Int32) As String
        Dim Texto As New StringBuilder
        Dim IcPrimeiraCondicao As Boolean

        Texto.AppendLine("SELECT ")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Cd_ParametroEmpresaUsuaria,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Cd_PessoaUsuaria,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Cd_TipoParametroEmpresaUsuaria,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Ds_ValorParametroEmpresaUsuaria,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Dt_FinalVigencia,")
        Texto.AppendLine("       ParametroEmpresaUsuaria.Dt_InicioVigencia")
        Texto.AppendLine("FROM   ParametroEmpresaUsuaria")

        If CdParametroEmpresaUsuaria <> 0 Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("ParametroEmpresaUsuaria.Cd_ParametroEmpresaUsuaria=@CdParametroEmpresaUsuaria")
        End If

        Return Texto.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum for the key, or one per row for 0.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdParametroEmpresaUsuaria As Int32) As String
        Dim Texto As New StringBuilder
        Dim IcPrimeiraCondicao As Boolean

        Texto.AppendLine("SELECT ")
        Texto.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Texto.AppendLine("FROM   ParametroEmpresaUsuaria")

        If CdParametroEmpresaUsuaria <> 0 Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("ParametroEmpresaUsuaria.Cd_ParametroEmpresaUsuaria=@CdParametroEmpresaUsuaria")
        End If

        Return Texto.ToString()
    End Function

    ''' <summary>
    ''' The key is listed and bound like any other column, so the caller provides it. Parameters
    ''' here and in the update and delete carry underscores, unlike the names the selects use.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim Texto As New StringBuilder

        Texto.AppendLine("INSERT INTO ParametroEmpresaUsuaria")
        Texto.AppendLine("           (Cd_ParametroEmpresaUsuaria")
        Texto.AppendLine("           ,Cd_PessoaUsuaria")
        Texto.AppendLine("           ,Cd_TipoParametroEmpresaUsuaria")
        Texto.AppendLine("           ,Ds_ValorParametroEmpresaUsuaria")
        Texto.AppendLine("           ,Dt_FinalVigencia")
        Texto.AppendLine("           ,Dt_InicioVigencia)")
        Texto.AppendLine("VALUES")
        Texto.AppendLine("           (@Cd_ParametroEmpresaUsuaria")
        Texto.AppendLine("           ,@Cd_PessoaUsuaria")
        Texto.AppendLine("           ,@Cd_TipoParametroEmpresaUsuaria")
        Texto.AppendLine("           ,@Ds_ValorParametroEmpresaUsuaria")
        Texto.AppendLine("           ,@Dt_FinalVigencia")
        Texto.AppendLine("           ,@Dt_InicioVigencia)")


        Return Texto.ToString()
    End Function

    Friend Shared Function _consultarSQLUpdate() As String
        Dim Texto As New StringBuilder

        Texto.AppendLine("Update ParametroEmpresaUsuaria")
        Texto.AppendLine("SET    Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Texto.AppendLine("      ,Cd_TipoParametroEmpresaUsuaria = @Cd_TipoParametroEmpresaUsuaria")
        Texto.AppendLine("      ,Ds_ValorParametroEmpresaUsuaria = @Ds_ValorParametroEmpresaUsuaria")
        Texto.AppendLine("      ,Dt_FinalVigencia = @Dt_FinalVigencia")
        Texto.AppendLine("      ,Dt_InicioVigencia = @Dt_InicioVigencia")
        Texto.AppendLine("WHERE  Cd_ParametroEmpresaUsuaria = @Cd_ParametroEmpresaUsuaria")

        Return Texto.ToString
    End Function

    ''' <summary>
    ''' Deletes by key only; an absent key affects no rows.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim Texto As New StringBuilder

        Texto.AppendLine("DELETE ")
        Texto.AppendLine("FROM   ParametroEmpresaUsuaria")
        Texto.AppendLine("WHERE  Cd_ParametroEmpresaUsuaria = @Cd_ParametroEmpresaUsuaria")


        Return Texto.ToString()
    End Function

    Friend Shared Function _obterValorEmParametroEmpresaUsuariaSQL() As String
        Dim Texto As New StringBuilder

        ' Finds the value in force for the bound person and type on @DtReferencia. Between
        ' includes both ends, and a NULL end date stands for the server's current date, so a
        ' period starting on day D with no end matches references from D through today but not
        ' later ones. A NULL Dt_InicioVigencia never matches. TOP 1 has no ORDER BY, so when
        ' periods overlap, which matching row comes back is not fixed. With no match the result is
        ' empty.
        Texto.AppendLine("Select TOP 1")
        Texto.AppendLine("       Ds_ValorParametroEmpresaUsuaria")
        Texto.AppendLine("FROM   ParametroEmpresaUsuaria")
        Texto.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Texto.AppendLine("       And Cd_TipoParametroEmpresaUsuaria = @CdTipoParametroEmpresaUsuaria")
        Texto.AppendLine("       And @DtReferencia Between Dt_InicioVigencia And IsNull(Dt_FinalVigencia,Convert(Date,GetDate()))")

        
        Return Texto.ToString
    End Function

End Class
