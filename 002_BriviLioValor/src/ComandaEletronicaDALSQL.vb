' Builds SQL Server command text for the ComandaEletronica table and returns it as strings.
' Nothing here opens a connection or binds values, so the caller must supply every named
' parameter. The identifier query produces a new number for No_ComandaEletronica by reading
' SequenciadorGeral and advancing it inside one transaction. The select builders add a WHERE
' condition only for non-zero arguments. Insert, update and delete always key on the pair
' Cd_PessoaUsuaria and No_ComandaEletronica.
Imports System.Text

Friend Class ComandaEletronicaDALSQL

#Region "Consultar"
    ''' <summary>
    ''' Reads the current sequence and appends the database number padded to two digits, then
    ''' advances the sequence, so the value returned is the one from before the increment. Example:
    ''' No_Sequencial 15 with No_BD 3 gives '15' + '0' + '3' = 1503, and the sequence becomes 16.
    ''' UPDLOCK and HOLDLOCK hold the row from the read until the commit, so two callers cannot read
    ''' the same value. No_BD must stay within two digits, because with three Replicate receives a
    ''' negative count and yields NULL.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("BEGIN TRANSACTION")
        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) +  Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'No_ComandaEletronica'")
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'No_ComandaEletronica'")
        SQL.AppendLine("COMMIT TRANSACTION")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Optional Integer arguments default to Nothing, which is 0, so passing 0 adds no filter. With
    ''' both arguments at 0 the query has no WHERE and returns every row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                                              , Optional ByVal NoComandaEletronica As Integer = Nothing) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ComandaEletronica.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ComandaEletronica.Ic_Sincronizado,")
        SQL.AppendLine("       ComandaEletronica.No_ComandaEletronica,")
        ' BINARY_CHECKSUM(*) is computed over every column of the row, not only the three listed
        ' above.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ComandaEletronica")
        ' Records whether WHERE has already been written, so the first condition opens the clause
        ' and any later condition is joined with And.
        Dim Where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' The select parameters carry no underscore, unlike the insert, update and delete
            ' commands, so the caller must bind @CdPessoaUsuaria and @NoComandaEletronica here.
            SQL.AppendLine("ComandaEletronica.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoComandaEletronica <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComandaEletronica.No_ComandaEletronica=@NoComandaEletronica")
        End If
        Return SQL.ToString
    End Function

#End Region

#Region "Obter"
    ''' <summary>
    ''' Produces the same text as the filtered select. The ByRef arguments are only read, never
    ''' assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                          , ByRef NoComandaEletronica As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ComandaEletronica.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ComandaEletronica.Ic_Sincronizado,")
        SQL.AppendLine("       ComandaEletronica.No_ComandaEletronica,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ComandaEletronica")
        Dim Where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComandaEletronica.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoComandaEletronica <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComandaEletronica.No_ComandaEletronica=@NoComandaEletronica")
        End If
        Return SQL.ToString
    End Function
#End Region

#Region "Existe"
    ''' <summary>
    ''' Returns the same row columns without the checksum, filtered the same way.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                           , ByRef NoComandaEletronica As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ComandaEletronica.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ComandaEletronica.Ic_Sincronizado,")
        SQL.AppendLine("       ComandaEletronica.No_ComandaEletronica")
        SQL.AppendLine("FROM   ComandaEletronica")
        Dim Where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComandaEletronica.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoComandaEletronica <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComandaEletronica.No_ComandaEletronica=@NoComandaEletronica")
        End If
        Return SQL.ToString
    End Function
#End Region

#Region "ObterNoCheckSum"
    ''' <summary>
    ''' Returns only the checksum column under the same optional filters.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                                    , ByRef NoComandaEletronica As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ComandaEletronica")
        Dim Where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComandaEletronica.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoComandaEletronica <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComandaEletronica.No_ComandaEletronica=@NoComandaEletronica")
        End If
        Return SQL.ToString
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' All three columns are written, No_ComandaEletronica included, so the number is supplied by
    ''' the caller rather than generated here.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("INSERT INTO ComandaEletronica")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_ComandaEletronica)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_ComandaEletronica)")
        Return SQL.ToString
    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Only Ic_Sincronizado changes, and the two key columns only locate the row.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Update ComandaEletronica")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_ComandaEletronica = @No_ComandaEletronica")
        Return SQL.ToString
    End Function

#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes by the full key pair. Unlike in the selects, neither condition is optional.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ComandaEletronica")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_ComandaEletronica = @No_ComandaEletronica")
        Return SQL.ToString
    End Function

#End Region

End Class
