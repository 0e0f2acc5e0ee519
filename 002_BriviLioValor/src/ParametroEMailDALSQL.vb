' Produces the SQL text for reading and maintaining ParametroEMail, one row per Cd_PessoaUsuaria
' holding Ds_EmailEnvioNfe. The select builders differ only in what they return: both columns with
' a row checksum, both columns alone, or the checksum alone. Each select adds the key filter only
' for a non-zero code. The insert, update and delete texts are fixed. Every value travels as a
' named parameter that the caller binds when it runs the text.
Imports System.Text

Friend Class ParametroEMailDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim Texto As New StringBuilder

        Return Texto.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0) As String
        Dim Texto As New StringBuilder
        Dim IcPrimeiraCondicao As Boolean

        Texto.AppendLine("SELECT ")
        Texto.AppendLine("       ParametroEMail.Cd_PessoaUsuaria,")
        Texto.AppendLine("       ParametroEMail.Ds_EmailEnvioNfe,")
        ' SQL Server computes BINARY_CHECKSUM(*) over every column of the row, so it changes with
        ' most edits to the row, though two different rows can share a value.
        Texto.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Texto.AppendLine("FROM   ParametroEMail")

        If CdPessoaUsuaria <> 0 Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("ParametroEMail.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return Texto.ToString()
    End Function
    
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32) As String
        Dim Texto As New StringBuilder
        Dim IcPrimeiraCondicao As Boolean

        Texto.AppendLine("SELECT ")
        Texto.AppendLine("       ParametroEMail.Cd_PessoaUsuaria,")
        Texto.AppendLine("       ParametroEMail.Ds_EmailEnvioNfe,")
        Texto.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Texto.AppendLine("FROM   ParametroEMail")

        If CdPessoaUsuaria <> 0 Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("ParametroEMail.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return Texto.ToString
    End Function

    ''' <summary>
    ''' Same filter as the other selects, without the checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32) As String
        Dim Texto As New StringBuilder
        Dim IcPrimeiraCondicao As Boolean

        Texto.AppendLine("SELECT ")
        Texto.AppendLine("       ParametroEMail.Cd_PessoaUsuaria,")
        Texto.AppendLine("       ParametroEMail.Ds_EmailEnvioNfe")
        Texto.AppendLine("FROM   ParametroEMail")

        If CdPessoaUsuaria <> 0 Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("ParametroEMail.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return Texto.ToString
    End Function

    ''' <summary>
    ''' Fetches only the checksum: at most one value for a non-zero code, or one value per row for
    ''' 0.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32) As String
        Dim Texto As New StringBuilder
        Dim IcPrimeiraCondicao As Boolean

        Texto.AppendLine("SELECT ")
        Texto.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Texto.AppendLine("FROM   ParametroEMail")

        If CdPessoaUsuaria <> 0 Then
            If Not IcPrimeiraCondicao Then
                Texto.AppendLine("WHERE    ")
                IcPrimeiraCondicao = True
            Else
                Texto.AppendLine("         And ")
            End If
            Texto.AppendLine("ParametroEMail.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return Texto.ToString()
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim Texto As New StringBuilder

        Texto.AppendLine("INSERT INTO ParametroEMail")
        Texto.AppendLine("           (Cd_PessoaUsuaria")
        Texto.AppendLine("           ,Ds_EmailEnvioNfe)")
        Texto.AppendLine("VALUES")
        Texto.AppendLine("           (@Cd_PessoaUsuaria")
        Texto.AppendLine("           ,@Ds_EmailEnvioNfe)")


        Return Texto.ToString()
    End Function

    ''' <summary>
    ''' Changes only Ds_EmailEnvioNfe; when no row has the code, nothing is updated and no error is
    ''' raised.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim Texto As New StringBuilder

        Texto.AppendLine("Update ParametroEMail")
        Texto.AppendLine("SET    Ds_EmailEnvioNfe = @Ds_EmailEnvioNfe")
        Texto.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return Texto.ToString
    End Function

    ''' <summary>
    ''' Removes the row for the bound code, or nothing when that code is absent.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim Texto As New StringBuilder

        Texto.AppendLine("DELETE ")
        Texto.AppendLine("FROM   ParametroEMail")
        Texto.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")


        Return Texto.ToString()
    End Function

End Class
