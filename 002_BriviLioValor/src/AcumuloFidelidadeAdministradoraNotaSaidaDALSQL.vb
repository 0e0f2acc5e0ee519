' Builds SQL Server command text for the AcumuloFidelidadeAdministradoraNotaSaida table, which
' links a key pair (Cd_AcumuloFidelidadeAdministradora, Cd_PessoaUsuaria) to a note identified by
' Cd_TipoNF and No_Nota. The select, existence and checksum builders share one pattern: a fixed
' column list, an INNER JOIN to AcumuloFidelidadeAdministradora on both key columns, then an
' optional WHERE where each non-zero argument adds one equality filter. The insert, update and
' delete builders return fixed text with four underscore-named parameters. No value is ever
' written into the SQL; the caller must bind each parameter named in the returned text before
' running it. The class keeps no state, so the functions can be called in any order.
Imports System.Text

''' <summary>
''' Has no fields, and every function builds its text in a new local StringBuilder, so calls never
''' see each other's output.
''' </summary>
Friend Class AcumuloFidelidadeAdministradoraNotaSaidaDALSQL

#Region "Serviços"

#Region "Base"

#Region "SQL"

#Region "Select "

#Region "Identificador"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New StringBuilder

        Return sql.ToString()

    End Function

#End Region

#Region "Select"

    ''' <summary>
    ''' Returns rows from the link table joined to their parent rows. Each argument left at its
    ''' default of 0 adds no filter, so a real key value of 0 can never be searched for.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoNota As Integer = 0) As String

        Dim sql As New StringBuilder

        ' AppendLine ends every fragment with a line break, so keywords, columns and filters stay
        ' separated without extra spaces.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.Cd_TipoNF,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.No_Nota,")
        sql.AppendLine("       AcumuloFidelidadeAdministradora.Ds_IdentificacaoVenda,")
        sql.AppendLine("       AcumuloFidelidadeAdministradora.No_Andamento,")
        sql.AppendLine("       AcumuloFidelidadeAdministradora.Dt_AcumuloFidelidadeAdministradora,")
        sql.AppendLine("       AcumuloFidelidadeAdministradora.Vl_Compra,")
        sql.AppendLine("       AcumuloFidelidadeAdministradora.Ds_CPFCliente,")
        ' BINARY_CHECKSUM(*) is computed over the columns of the joined row.
        ' _obterNoCheckSumSQLSelect uses the same expression with the same join and filters, so
        ' both give the same value for a row whose data has not changed.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AcumuloFidelidadeAdministradoraNotaSaida")
        ' Because this is an inner join on both columns, a link row without a parent row of the
        ' same Cd_PessoaUsuaria and Cd_AcumuloFidelidadeAdministradora is never returned.
        sql.AppendLine("       INNER JOIN AcumuloFidelidadeAdministradora ON AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("                                                 And AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora = AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora")

        ' Starts as False, so the first active filter writes WHERE and each later one writes And.
        ' The four blocks below use this same pattern.
        Dim clausulaWhereAdicionada As Boolean
        ' Worked example: with CdPessoaUsuaria = 5, NoNota = 120 and the other two at 0, the text
        ' ends with "WHERE", then the Cd_PessoaUsuaria filter, then "And", then the No_Nota
        ' filter. The caller must then bind @CdPessoaUsuaria and @NoNota.
        If CdAcumuloFidelidadeAdministradora <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The filter parameters have no underscore (@CdAcumuloFidelidadeAdministradora). The
            ' insert, update and delete texts below use underscore names such as
            ' @Cd_AcumuloFidelidadeAdministradora, so each group needs its own parameter names
            ' when binding.
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")

        End If
        If CdPessoaUsuaria <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        ' CdTipoNF is a Byte, so only values 1 to 255 can be filtered on; 0 means no filter.
        If CdTipoNF <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_TipoNF=@CdTipoNF")

        End If
        If NoNota <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.No_Nota=@NoNota")

        End If


        ' When every argument is 0, no WHERE is written and the query returns every joined row.
        Return sql.ToString()

    End Function

#End Region

#Region "Select"

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all four arguments are required. They are
    ''' declared ByRef but are only read, never assigned, so the caller's variables are left
    ''' unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.Cd_TipoNF,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.No_Nota,")
        sql.AppendLine("       AcumuloFidelidadeAdministradora.Ds_IdentificacaoVenda,")
        sql.AppendLine("       AcumuloFidelidadeAdministradora.No_Andamento,")
        sql.AppendLine("       AcumuloFidelidadeAdministradora.Dt_AcumuloFidelidadeAdministradora,")
        sql.AppendLine("       AcumuloFidelidadeAdministradora.Vl_Compra,")
        sql.AppendLine("       AcumuloFidelidadeAdministradora.Ds_CPFCliente,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AcumuloFidelidadeAdministradoraNotaSaida")
        sql.AppendLine("       INNER JOIN AcumuloFidelidadeAdministradora ON AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("                                                 And AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora = AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora")

        Dim clausulaWhereAdicionada As Boolean
        If CdAcumuloFidelidadeAdministradora <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")

        End If
        If CdPessoaUsuaria <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        If CdTipoNF <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_TipoNF=@CdTipoNF")

        End If
        If NoNota <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.No_Nota=@NoNota")

        End If


        Return sql.ToString()

    End Function

#End Region

#End Region

#Region "Existe"

    ''' <summary>
    ''' Selects only the four link-table key columns under the same join and filters. The caller can
    ''' tell whether a match exists from whether any row comes back, without reading the parent's
    ''' columns or the checksum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.Cd_TipoNF,")
        ' This is the last column in the list, so it takes no trailing comma before FROM.
        sql.AppendLine("       AcumuloFidelidadeAdministradoraNotaSaida.No_Nota")
        sql.AppendLine("FROM   AcumuloFidelidadeAdministradoraNotaSaida")
        sql.AppendLine("       INNER JOIN AcumuloFidelidadeAdministradora ON AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("                                                 And AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora = AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora")

        Dim clausulaWhereAdicionada As Boolean
        If CdAcumuloFidelidadeAdministradora <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")

        End If
        If CdPessoaUsuaria <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        If CdTipoNF <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_TipoNF=@CdTipoNF")

        End If
        If NoNota <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.No_Nota=@NoNota")

        End If


        Return sql.ToString()

    End Function

#End Region

#Region "NoCheckSum"

    ''' <summary>
    ''' Returns only the checksum column for the rows the other selects would match, so a caller can
    ''' compare it with the No_CheckSum read earlier without fetching the full row again.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        ' Must stay identical to the expression in the full select. Otherwise the two queries
        ' would compute different checksums for the same unchanged row.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AcumuloFidelidadeAdministradoraNotaSaida")
        sql.AppendLine("       INNER JOIN AcumuloFidelidadeAdministradora ON AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria = AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("                                                 And AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora = AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora")

        Dim clausulaWhereAdicionada As Boolean
        If CdAcumuloFidelidadeAdministradora <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")

        End If
        If CdPessoaUsuaria <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If
        If CdTipoNF <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.Cd_TipoNF=@CdTipoNF")

        End If
        If NoNota <> 0 Then

            If Not clausulaWhereAdicionada Then
                sql.AppendLine("WHERE    ")
                clausulaWhereAdicionada = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("AcumuloFidelidadeAdministradoraNotaSaida.No_Nota=@NoNota")

        End If


        Return sql.ToString()

    End Function

#End Region

#End Region

#Region "Persistência"

#Region "Insert"

    ''' <summary>
    ''' Inserts one link row from four parameters. Every parameter must be bound, because no column
    ''' here is optional or left to a default.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO AcumuloFidelidadeAdministradoraNotaSaida")
        sql.AppendLine("           (Cd_AcumuloFidelidadeAdministradora")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_TipoNF")
        sql.AppendLine("           ,No_Nota)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_AcumuloFidelidadeAdministradora")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_TipoNF")
        sql.AppendLine("           ,@No_Nota)")

        Return sql.ToString

    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Needs the same four underscore-named parameters as the insert and delete texts. It returns a
    ''' fixed text with no optional filters.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update AcumuloFidelidadeAdministradoraNotaSaida")
        sql.AppendLine("SET    No_Nota = @No_Nota")
        sql.AppendLine("WHERE  Cd_AcumuloFidelidadeAdministradora = @Cd_AcumuloFidelidadeAdministradora")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("       And No_Nota = @No_Nota")

        Return sql.ToString

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Unlike the select builders, this has no optional filters: all four key parameters are always
    ''' in the WHERE. This keeps a delete from widening to many rows when an argument is missing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   AcumuloFidelidadeAdministradoraNotaSaida")
        ' If no row matches all four values, the statement removes nothing and reports zero rows
        ' affected rather than raising an error.
        sql.AppendLine("WHERE  Cd_AcumuloFidelidadeAdministradora = @Cd_AcumuloFidelidadeAdministradora")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoNF = @Cd_TipoNF")
        sql.AppendLine("       And No_Nota = @No_Nota")

        Return sql.ToString

    End Function

#End Region


#End Region

#End Region


#End Region

End Class
