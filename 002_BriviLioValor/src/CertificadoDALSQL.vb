' Builds the SQL text the data layer runs against the Certificado table, whose rows are keyed by
' Cd_PessoaUsuaria together with Ds_Certificado. The listing, lookup, existence and checksum
' queries share one filter scheme. A non-zero user code adds an equality test and a non-blank
' description adds an upper-cased Like test, with the first active test opening WHERE and the next
' joined with And. A separate query joins Computador to find the certificate tied to a computer
' name and series, returning that computer's No_VersaoTLS. Update and delete locate rows by the
' full key pair.
Imports System.Text
Friend Class CertificadoDALSQL

    ''' <summary>
    ''' Returns an empty string, since nothing is appended to the builder.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' With the defaults, 0 and empty, no WHERE is written and every certificate is listed. A
    ''' Nothing description fails at Trim.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = Nothing,
                                               Optional ByVal DsCertificado As String = "") As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Certificado.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Certificado.Ds_Certificado,")
        SQL.AppendLine("       Certificado.Ds_Token1,")
        SQL.AppendLine("       Certificado.Ds_Token2,")
        SQL.AppendLine("       Certificado.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Certificado")

        Dim PrimeiraCondicao As Boolean
        ' Comparing an Int32 with Nothing tests against 0, so user code 0 means no user filter.
        If CdPessoaUsuaria <> Nothing Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Certificado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsCertificado.Trim <> "" Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Wildcards and upper-casing must come from the caller's bound value. For example,
            ' binding '%A1%' matches descriptions containing A1 in any case.
            SQL.AppendLine("Upper(Certificado.Ds_Certificado) Like @DsCertificado")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, and both ByRef arguments are only read.
    ''' Because the description test uses Like, a pattern can return more than one row even when the
    ''' user code is set.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsCertificado As String) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Certificado.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Certificado.Ds_Certificado,")
        SQL.AppendLine("       Certificado.Ds_Token1,")
        SQL.AppendLine("       Certificado.Ds_Token2,")
        SQL.AppendLine("       Certificado.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Certificado")

        Dim PrimeiraCondicao As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Certificado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsCertificado.Trim <> "" Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Certificado.Ds_Certificado) Like @DsCertificado")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Each filter is optional: user code 0, or a blank name or series, drops that condition. With
    ''' all three absent, every certificate is returned once for each computer linked to it. Because
    ''' of the INNER JOIN, a certificate with no Computador row is never returned. One linked to two
    ''' computers appears twice unless the name or series narrows it.
    ''' </summary>
    Friend Shared Function _obterCertificadoComBaseNoCompatadorSQL(ByVal CdPessoaUsuaria As Int32,
                                                                   ByVal NmComputador As String,
                                                                   ByVal DsSerie As String) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Certificado.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Certificado.Ds_Certificado,")
        SQL.AppendLine("       Certificado.Ds_Token1,")
        SQL.AppendLine("       Certificado.Ds_Token2,")
        SQL.AppendLine("       Certificado.Ic_Sincronizado,")
        SQL.AppendLine("       Computador.No_VersaoTLS,")
        ' The checksum comes from a correlated subquery over Certificado alone, so Computador's
        ' columns do not enter it. It therefore equals the No_CheckSum the other select methods
        ' compute for the same certificate row.
        SQL.AppendLine("       (SELECT BINARY_CHECKSUM(*) FROM Certificado CertificadoCheckSum")
        SQL.AppendLine("        WHERE CertificadoCheckSum.Cd_PessoaUsuaria = Certificado.Cd_PessoaUsuaria")
        SQL.AppendLine("              And CertificadoCheckSum.Ds_Certificado = Certificado.Ds_Certificado) As No_CheckSum")
        SQL.AppendLine("FROM   Certificado")
        SQL.AppendLine("      INNER JOIN Computador On Computador.Cd_PessoaUsuaria = Certificado.Cd_PessoaUsuaria")
        SQL.AppendLine("                            And Computador.Ds_Certificado = Certificado.Ds_Certificado")

        Dim PrimeiraCondicao As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Certificado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NmComputador.Trim <> "" Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Uses = rather than Like, so the bound name must be the exact upper-cased value. The
            ' series test below works the same way.
            SQL.AppendLine("Upper(Computador.Nm_Computador) = @NmComputador")
        End If
        If DsSerie.Trim <> "" Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Computador.Ds_Serie) = @DsSerie")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Runs an existence check with the same filters as the listing but no checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsCertificado As String) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Certificado.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Certificado.Ds_Certificado,")
        SQL.AppendLine("       Certificado.Ds_Token1,")
        SQL.AppendLine("       Certificado.Ds_Token2,")
        SQL.AppendLine("       Certificado.Ic_Sincronizado")
        SQL.AppendLine("FROM   Certificado")

        Dim PrimeiraCondicao As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Certificado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsCertificado.Trim <> "" Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Certificado.Ds_Certificado) Like @DsCertificado")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the whole-row checksum under the same filters, comparable with the No_CheckSum
    ''' of the listing.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsCertificado As String) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Certificado")

        Dim PrimeiraCondicao As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Certificado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsCertificado.Trim <> "" Then
            If PrimeiraCondicao = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiraCondicao = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Certificado.Ds_Certificado) Like @DsCertificado")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' All five columns, including both key parts, come from parameters the caller must bind.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO Certificado")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ds_Certificado")
        SQL.AppendLine("           ,Ds_Token1")
        SQL.AppendLine("           ,Ds_Token2")
        SQL.AppendLine("           ,Ic_Sincronizado)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ds_Certificado")
        SQL.AppendLine("           ,@Ds_Token1")
        SQL.AppendLine("           ,@Ds_Token2")
        SQL.AppendLine("           ,@Ic_Sincronizado)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Changes only the two tokens and the sync flag, leaving both key columns fixed. The WHERE
    ''' needs user and description together to identify a certificate.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update Certificado")
        SQL.AppendLine("SET    Ds_Token1 = @Ds_Token1")
        SQL.AppendLine("      ,Ds_Token2 = @Ds_Token2")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Ds_Certificado = @Ds_Certificado")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Deletes by the full key pair with exact equality, unlike the Like used in the select
    ''' methods.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Certificado")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Ds_Certificado = @Ds_Certificado")

        Return SQL.ToString

    End Function

End Class
