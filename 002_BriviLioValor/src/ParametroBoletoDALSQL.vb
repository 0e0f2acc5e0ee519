' Builds SQL Server command text for the ParametroBoleto table and returns it as plain strings.
' Nothing here opens a connection or binds parameters, so the caller must attach values whose
' names match each text's placeholders. The select builders add a WHERE clause only for arguments
' that are non-zero, joining several with And. Most of them also return BINARY_CHECKSUM(*) over
' the row, so a caller can compare it with a later read to detect a change. The select filters use
' @CdPessoaUsuaria, while insert, update and delete use @Cd_PessoaUsuaria, so the same key needs a
' different parameter name depending on the statement.
Imports System.Text
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Friend Class ParametroBoletoDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim cmdTextoSql As New StringBuilder

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Zero in either argument means "no filter on that column", so a stored code of 0 cannot be
    ''' searched for, and with both at 0 the text has no WHERE and reads every row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(
                                Optional ByVal CdPessoaUsuaria As Integer = 0,
                                Optional ByVal CdTipoRecebimentoBaixaBoleto As Integer = 0
                                ) As String

        Dim cmdTextoSql As New StringBuilder
        cmdTextoSql.AppendLine("SELECT ")
        cmdTextoSql.AppendLine("       ParametroBoleto.Cd_PessoaUsuaria,")
        cmdTextoSql.AppendLine("       ParametroBoleto.Cd_TipoRecebimentoBaixaBoleto,")
        cmdTextoSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cmdTextoSql.AppendLine("FROM   ParametroBoleto")

        ' blnWhere starts False, so the first non-zero filter writes WHERE and any later one
        ' writes And instead. Example: CdPessoaUsuaria = 7 and CdTipoRecebimentoBaixaBoleto = 3
        ' give WHERE, the user condition, And, then the receipt-type condition. With only the
        ' second non-zero, WHERE is followed directly by the receipt-type condition.
        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If blnWhere = False Then
                cmdTextoSql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                cmdTextoSql.AppendLine("         And ")
            End If
            cmdTextoSql.AppendLine("ParametroBoleto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoRecebimentoBaixaBoleto <> 0 Then
            If blnWhere = False Then
                cmdTextoSql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                cmdTextoSql.AppendLine("         And ")
            End If
            cmdTextoSql.AppendLine("ParametroBoleto.Cd_TipoRecebimentoBaixaBoleto =@CdTipoRecebimentoBaixaBoleto")
        End If

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Returns the same columns and checksum as _consultarSQLSelect but filters on the user code
    ''' alone; a zero code yields text without WHERE that reads every row. The argument is ByRef but
    ''' only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim cmdTextoSql As New StringBuilder
        cmdTextoSql.AppendLine("SELECT ")
        cmdTextoSql.AppendLine("       ParametroBoleto.Cd_PessoaUsuaria,")
        cmdTextoSql.AppendLine("       ParametroBoleto.Cd_TipoRecebimentoBaixaBoleto,")
        cmdTextoSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cmdTextoSql.AppendLine("FROM   ParametroBoleto")
        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If blnWhere = False Then
                cmdTextoSql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                cmdTextoSql.AppendLine("         And ")
            End If
            cmdTextoSql.AppendLine("ParametroBoleto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Returns the two stored codes without the checksum column, for a given user code or for all
    ''' rows when the code is 0.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim cmdTextoSql As New StringBuilder
        cmdTextoSql.AppendLine("SELECT ")
        cmdTextoSql.AppendLine("       ParametroBoleto.Cd_PessoaUsuaria,")
        cmdTextoSql.AppendLine("       ParametroBoleto.Cd_TipoRecebimentoBaixaBoleto")
        cmdTextoSql.AppendLine("FROM   ParametroBoleto")
        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If blnWhere = False Then
                cmdTextoSql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                cmdTextoSql.AppendLine("         And ")
            End If
            cmdTextoSql.AppendLine("ParametroBoleto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Selects only the checksum, so a caller can compare a previously read No_CheckSum with the
    ''' current row without fetching its columns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim cmdTextoSql As New StringBuilder
        cmdTextoSql.AppendLine("SELECT ")
        cmdTextoSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cmdTextoSql.AppendLine("FROM   ParametroBoleto")
        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If blnWhere = False Then
                cmdTextoSql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                cmdTextoSql.AppendLine("         And ")
            End If
            cmdTextoSql.AppendLine("ParametroBoleto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cmdTextoSql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim cmdTextoSql As New StringBuilder

        cmdTextoSql.AppendLine("INSERT INTO ParametroBoleto")
        cmdTextoSql.AppendLine("           (Cd_PessoaUsuaria")
        cmdTextoSql.AppendLine("           ,Cd_TipoRecebimentoBaixaBoleto)")
        cmdTextoSql.AppendLine("VALUES")
        cmdTextoSql.AppendLine("           (@Cd_PessoaUsuaria")
        cmdTextoSql.AppendLine("           ,@Cd_TipoRecebimentoBaixaBoleto)")

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Changes only the receipt-type code; Cd_PessoaUsuaria selects which rows are updated and is
    ''' itself never modified.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim cmdTextoSql As New StringBuilder

        cmdTextoSql.AppendLine("Update ParametroBoleto")
        cmdTextoSql.AppendLine("SET    Cd_TipoRecebimentoBaixaBoleto = @Cd_TipoRecebimentoBaixaBoleto")
        cmdTextoSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return cmdTextoSql.ToString
    End Function

    ''' <summary>
    ''' Deletes by user code alone, so every row carrying that code is removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim cmdTextoSql As New StringBuilder

        cmdTextoSql.AppendLine("DELETE ")
        cmdTextoSql.AppendLine("FROM   ParametroBoleto")
        cmdTextoSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return cmdTextoSql.ToString
    End Function

End Class
