' Builds, as plain strings, the SQL text that reads, inserts, updates and deletes rows of the
' RecebimentoFiscalNotaSaida table; none of these methods opens a connection or runs a command.
' The four select builders share one pattern: a fixed column list, then an optional WHERE clause
' built from whichever key arguments are non-zero. They differ only in the columns they return.
' The insert, update and delete builders return fixed text whose parameters are the four key
' columns plus, where needed, the two data columns. Callers must bind parameters whose names match
' the text exactly: the select filters use names without underscores (@CdTipoNF), while the write
' statements use underscored names (@Cd_TipoNF).
Imports System.Text
''' <summary>
''' Every member is Shared and the class keeps no fields, so the methods are called without an
''' instance and each call builds its string from scratch in a local StringBuilder.
''' </summary>
Friend Class RecebimentoFiscalNotaSaidaDALSQL
#Region "Métodos privados"
#Region "SQLSelect"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim StringSQL As New StringBuilder

        Return StringSQL.ToString
    End Function

    ''' <summary>
    ''' Comparing an argument with Nothing tests it against its type's default, which is zero, so
    ''' passing 0 or omitting the argument drops that filter, and a key whose value is zero is never
    ''' filtered on. With no non-zero arguments the text has no WHERE clause and selects every row
    ''' of the table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                                Optional ByVal CdTipoNF As Byte = Nothing,
                                                Optional ByVal NoNota As Integer = Nothing,
                                                Optional ByVal NoRecebimentoFiscal As Integer = Nothing) As String
        Dim StringSQL As New StringBuilder

        StringSQL.AppendLine("SELECT ")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.Cd_PessoaUsuaria,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.Cd_TipoNF,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.Ic_Sincronizado,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.No_BDFezAtualizacao,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.No_Nota,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.No_RecebimentoFiscal,")
        ' SQL Server computes BINARY_CHECKSUM(*) over all columns of each row, so a caller can
        ' compare it with a value read earlier to see whether the row changed; equal checksums do
        ' not strictly prove the rows are equal.
        StringSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StringSQL.AppendLine("FROM   RecebimentoFiscalNotaSaida")

        ' Starts False, so the first active filter writes WHERE and sets the flag, and each later
        ' one writes And instead. Example: NoNota = 5 and NoRecebimentoFiscal = 7 with the other
        ' two at 0 gives WHERE, the No_Nota condition, And, then the No_RecebimentoFiscal
        ' condition.
        Dim wherePrimeiro As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            ' The value itself is never embedded in the text; the caller must add @CdPessoaUsuaria
            ' to the command, and only for filters that were actually appended.
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' CdTipoNF is a Byte (0 to 255), so here too 0 is both its default and the value that
        ' means no filter.
        If CdTipoNF <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If
        If NoNota <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.No_Nota=@NoNota")
        End If
        If NoRecebimentoFiscal <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.No_RecebimentoFiscal=@NoRecebimentoFiscal")
        End If

        Return StringSQL.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all four arguments are required; zero
    ''' still means no filter. The arguments are ByRef but only read, so the caller's variables come
    ''' back unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdTipoNF As Byte,
                                            ByRef NoNota As Integer,
                                            ByRef NoRecebimentoFiscal As Integer) As String

        Dim StringSQL As New StringBuilder

        StringSQL.AppendLine("SELECT ")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.Cd_PessoaUsuaria,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.Cd_TipoNF,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.Ic_Sincronizado,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.No_BDFezAtualizacao,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.No_Nota,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.No_RecebimentoFiscal,")
        StringSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StringSQL.AppendLine("FROM   RecebimentoFiscalNotaSaida")

        Dim wherePrimeiro As Boolean

        ' The filters are appended in the same fixed order as in the other select builders, so
        ' identical arguments produce identical WHERE text in each of them.
        If CdPessoaUsuaria <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoNF <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If
        If NoNota <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.No_Nota=@NoNota")
        End If
        If NoRecebimentoFiscal <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.No_RecebimentoFiscal=@NoRecebimentoFiscal")
        End If

        Return StringSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same filters as the other selects but leaves out the checksum and returns only the
    ''' six stored columns. The result set is empty when no row matches the non-zero keys.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                             ByRef CdTipoNF As Byte,
                                             ByRef NoNota As Integer,
                                             ByRef NoRecebimentoFiscal As Integer) As String

        Dim StringSQL As New StringBuilder

        StringSQL.AppendLine("SELECT ")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.Cd_PessoaUsuaria,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.Cd_TipoNF,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.Ic_Sincronizado,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.No_BDFezAtualizacao,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.No_Nota,")
        StringSQL.AppendLine("       RecebimentoFiscalNotaSaida.No_RecebimentoFiscal")
        StringSQL.AppendLine("FROM   RecebimentoFiscalNotaSaida")

        Dim wherePrimeiro As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoNF <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If
        If NoNota <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.No_Nota=@NoNota")
        End If
        If NoRecebimentoFiscal <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.No_RecebimentoFiscal=@NoRecebimentoFiscal")
        End If

        Return StringSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum column, one value per row that matches the non-zero keys. The
    ''' WHERE clause is built exactly as in the other select builders.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                      ByRef CdTipoNF As Byte,
                                                      ByRef NoNota As Integer,
                                                      ByRef NoRecebimentoFiscal As Integer) As String

        Dim StringSQL As New StringBuilder

        StringSQL.AppendLine("SELECT ")
        StringSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StringSQL.AppendLine("FROM   RecebimentoFiscalNotaSaida")

        Dim wherePrimeiro As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoNF <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.Cd_TipoNF=@CdTipoNF")
        End If
        If NoNota <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.No_Nota=@NoNota")
        End If
        If NoRecebimentoFiscal <> Nothing Then
            If Not wherePrimeiro Then
                StringSQL.AppendLine("WHERE    ")
                wherePrimeiro = True
            Else
                StringSQL.AppendLine("         And ")
            End If
            StringSQL.AppendLine("RecebimentoFiscalNotaSaida.No_RecebimentoFiscal=@NoRecebimentoFiscal")
        End If

        Return StringSQL.ToString
    End Function
#End Region '"SQLSelect"
#Region "SQLInsert"
    ''' <summary>
    ''' Método privado que retorna o comando SQL insert
    ''' </summary>
    ''' <returns>SQL Insert como String</returns>
    ''' 
    Friend Shared Function _consultarSQLInsert() As String
        ' The column list and the VALUES list run in the same order, so each @ parameter goes into
        ' the column of the same name. All six parameters must be bound, because the statement
        ' supplies no default for any of them.
        Dim StringSQL As New StringBuilder

        StringSQL.AppendLine("INSERT INTO RecebimentoFiscalNotaSaida")
        StringSQL.AppendLine("           (Cd_PessoaUsuaria")
        StringSQL.AppendLine("           ,Cd_TipoNF")
        StringSQL.AppendLine("           ,Ic_Sincronizado")
        StringSQL.AppendLine("           ,No_BDFezAtualizacao")
        StringSQL.AppendLine("           ,No_Nota")
        StringSQL.AppendLine("           ,No_RecebimentoFiscal)")
        StringSQL.AppendLine("VALUES")
        StringSQL.AppendLine("           (@Cd_PessoaUsuaria")
        StringSQL.AppendLine("           ,@Cd_TipoNF")
        StringSQL.AppendLine("           ,@Ic_Sincronizado")
        StringSQL.AppendLine("           ,@No_BDFezAtualizacao")
        StringSQL.AppendLine("           ,@No_Nota")
        StringSQL.AppendLine("           ,@No_RecebimentoFiscal)")

        Return StringSQL.ToString
    End Function
#End Region '"SQLInsert"
#Region "SQLUpdate"
    ''' <summary>
    ''' Método privado que retorna o comando SQL update
    ''' </summary>
    ''' <returns>SQL Update como String</returns>
    ''' 
    Friend Shared Function _consultarSQLUpdate() As String
        Dim StringSQL As New StringBuilder

        ' Only the two data columns are assigned. The four key columns are matched but never set,
        ' so this statement cannot change a row's key.
        StringSQL.AppendLine("Update RecebimentoFiscalNotaSaida")
        StringSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        StringSQL.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        ' All four key conditions are always present. If any bound key value matches no row, the
        ' statement updates zero rows and raises no error by itself.
        StringSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        StringSQL.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        StringSQL.AppendLine("       And No_Nota = @No_Nota")
        StringSQL.AppendLine("       And No_RecebimentoFiscal = @No_RecebimentoFiscal")

        Return StringSQL.ToString
    End Function
#End Region '"SQLUpdate"
#Region "SQLDelete"
    ''' <summary>
    ''' Método privado que retorna o comando SQL delete
    ''' </summary>
    ''' <returns>SQL Delete como String</returns>
    ''' 
    Friend Shared Function _consultarSQLDelete() As String
        Dim StringSQL As New StringBuilder

        ' Uses the same four-column condition and underscored parameter names as the update, so
        ' the caller binds the same four parameters. Rows that differ in any one key column are
        ' left in place.
        StringSQL.AppendLine("DELETE ")
        StringSQL.AppendLine("FROM   RecebimentoFiscalNotaSaida")
        StringSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        StringSQL.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        StringSQL.AppendLine("       And No_Nota = @No_Nota")
        StringSQL.AppendLine("       And No_RecebimentoFiscal = @No_RecebimentoFiscal")

        Return StringSQL.ToString
    End Function

#End Region '"SQLDelete"
#End Region '"Métodos privados"
End Class
