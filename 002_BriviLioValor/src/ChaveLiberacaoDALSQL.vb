' Builds SQL Server command text for the ChaveLiberacao table as plain strings, with values left
' as named parameters for the caller to bind. Rows are keyed by the serial in No_Serie. Each
' method starts a fresh StringBuilder and appends fixed clauses line by line. The query methods
' add a WHERE clause only for arguments that carry a value, using a local flag so the first
' condition opens WHERE and any later one is joined with And. No state is kept between calls, so
' the methods can be called in any order.
Imports System.Text

Friend Class ChaveLiberacaoDALSQL


#Region "Consultas"

    ''' <summary>Identificador da tabela de ChaveLiberacao</summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim Sql As New StringBuilder

        Return Sql.ToString()

    End Function

    ''' <summary>Consultar ChaveLiberacao</summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal DtLiberacao As Date = Nothing _
                                                 , Optional ByVal NoSerie As String = "") As String

        Dim Sql As New StringBuilder

        ' Select Columns
        Sql.AppendLine("SELECT ")
        ' The four stored columns come first and the row checksum last, so No_CheckSum is the
        ' fifth column (ordinal 4) of each result row.
        Sql.AppendLine("       ChaveLiberacao.Ds_ChaveLiberacao,")
        Sql.AppendLine("       ChaveLiberacao.Dt_Liberacao,")
        Sql.AppendLine("       ChaveLiberacao.Ic_Sincronizado,")
        Sql.AppendLine("       ChaveLiberacao.No_Serie,")
        ' BINARY_CHECKSUM(*) is computed by SQL Server over every column of the row, including
        ' ones not listed here, so a change in any column usually gives a different No_CheckSum.
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        Sql.AppendLine("FROM   ChaveLiberacao")

        ' Where stays False until the first filter is written. Giving both a date and a serial
        ' yields "WHERE" plus the date test, then "And" plus the serial test.
        Dim Where As Boolean

        ' _obterAPartirDaChavePrimaria
        If DtLiberacao <> Nothing Then

            ' A Date compared with Nothing is compared with its default value, midnight of 1
            ' January of year 1, so only a date other than that adds the exact-equality
            ' Dt_Liberacao filter.
            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("ChaveLiberacao.Dt_Liberacao=@DtLiberacao")

        End If


        ' NoSerie must not be Nothing, since Trim is called on it. Blank or whitespace-only text
        ' adds no filter, so the default "" returns every row.
        If NoSerie.Trim <> "" Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            ' Only the column is upper-cased, so under a case-sensitive collation @NoSerie must be
            ' upper case to match, and any % or _ in it act as LIKE wildcards.
            Sql.AppendLine("Upper(ChaveLiberacao.No_Serie) Like @NoSerie")

        End If

        Return Sql.ToString()

    End Function

    ''' <summary>Obter ChaveLiberacao</summary>
    Friend Shared Function _obterSQLSelect(ByRef NoSerie As String) As String

        ' Uses the same select list as _consultarSQLSelect but filters on the serial alone.
        ' NoSerie is only read, so ByRef leaves the caller's variable unchanged, and a blank
        ' serial yields no WHERE and therefore all rows.
        Dim Sql As New StringBuilder

        ' Select Columns
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       ChaveLiberacao.Ds_ChaveLiberacao,")
        Sql.AppendLine("       ChaveLiberacao.Dt_Liberacao,")
        Sql.AppendLine("       ChaveLiberacao.Ic_Sincronizado,")
        Sql.AppendLine("       ChaveLiberacao.No_Serie,")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        Sql.AppendLine("FROM   ChaveLiberacao")

        Dim Where As Boolean

        ' Obtém a partir da chave primária
        If NoSerie.Trim <> "" Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("Upper(ChaveLiberacao.No_Serie) Like @NoSerie")

        End If

        Return Sql.ToString()

    End Function

    ''' <summary>Existe ChaveLiberacao</summary>
    Friend Shared Function _existeSQLSelect(ByRef NoSerie As String) As String

        ' Returns no row checksum, and lists Dt_Liberacao before Ds_ChaveLiberacao, unlike the
        ' other selects, which matters to any reader going by column position.
        Dim Sql As New StringBuilder

        ' Select Columns
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       ChaveLiberacao.Dt_Liberacao,")
        Sql.AppendLine("       ChaveLiberacao.Ds_ChaveLiberacao,")
        Sql.AppendLine("       ChaveLiberacao.Ic_Sincronizado")

        Sql.AppendLine("FROM   ChaveLiberacao")

        Dim Where As Boolean

        ' Obtém a partir da chave primária
        If NoSerie.Trim <> "" Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("Upper(ChaveLiberacao.No_Serie) Like @NoSerie")

        End If

        Return Sql.ToString()

    End Function

    ''' <summary>Obter CheckSum de ChaveLiberacao</summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef NoSerie As String) As String

        ' Only the row checksum is selected, one value per matching row, so a blank serial returns
        ' one checksum for every row in the table.
        Dim Sql As New StringBuilder

        ' CheckSum
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        Sql.AppendLine("FROM   ChaveLiberacao")

        Dim Where As Boolean

        ' Obtém a partir da chave primária
        If NoSerie.Trim <> "" Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("Upper(ChaveLiberacao.No_Serie) Like @NoSerie")

        End If

        Return Sql.ToString()

    End Function

#End Region


#Region "Manutenção"

    ''' <summary>Inserir ChaveLiberacao</summary>
    Friend Shared Function _consultarSQLInsert() As String

        ' Declara
        Dim Sql As New StringBuilder

        ' Obter
        Sql.AppendLine("INSERT INTO ChaveLiberacao")
        ' The column list and the VALUES list must stay in the same order, since values bind by
        ' position. These parameters use underscore names such as @No_Serie, unlike the @NoSerie
        ' of the selects.
        Sql.AppendLine("           (Ds_ChaveLiberacao")
        Sql.AppendLine("           ,Dt_Liberacao")
        Sql.AppendLine("           ,Ic_Sincronizado")
        Sql.AppendLine("           ,No_Serie)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@Ds_ChaveLiberacao")
        Sql.AppendLine("           ,@Dt_Liberacao")
        Sql.AppendLine("           ,@Ic_Sincronizado")
        Sql.AppendLine("           ,@No_Serie)")

        Return Sql.ToString

    End Function

    ''' <summary>Atualizar ChaveLiberacao</summary>
    Friend Shared Function _consultarSQLUpdate() As String

        ' Declara
        Dim Sql As New StringBuilder

        ' Obter

        Sql.AppendLine("Update  ChaveLiberacao")
        ' No_Serie only locates the row and is not in the SET list, so this statement cannot
        ' change a serial. An unknown serial updates zero rows without error.
        Sql.AppendLine("SET     Ds_ChaveLiberacao = @Ds_ChaveLiberacao")
        Sql.AppendLine("       ,Ic_Sincronizado = @Ic_Sincronizado")
        Sql.AppendLine("       ,Dt_Liberacao = @Dt_Liberacao")
        Sql.AppendLine("WHERE   No_Serie = @No_Serie")

        Return Sql.ToString

    End Function

    ''' <summary>Excluir ChaveLiberacao</summary>
    Friend Shared Function _consultarSQLDelete() As String

        ' Declara
        Dim Sql As New StringBuilder

        ' Obter
        Sql.AppendLine("DELETE ")
        ' Unlike the selects, the delete compares No_Serie by equality rather than LIKE, so % or _
        ' in @No_Serie are matched literally.
        Sql.AppendLine("FROM   ChaveLiberacao")
        Sql.AppendLine("WHERE  No_Serie = @No_Serie")

        Return Sql.ToString

    End Function

#End Region


#Region "PAF/Criptografia"

    ' Update para gerar o checksum cripografado na tabela
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update ChaveLiberacao")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_ChaveLiberacao")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("WHERE  No_Serie = @No_Serie")

        Return SQL.ToString

    End Function

    ' Update para gerar o checksum cripografado na tabela CheckSumTabela
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ChaveLiberacao")
        SQL.AppendLine("WHERE  Nm_Tabela = 'ChaveLiberacao'")

        Return SQL.ToString

    End Function

    ' Select para validar se os registros na tabela esta correta
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'ChaveLiberacao') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROMChaveLiberacao")

        Return SQL.ToString

    End Function

    ' Select para validar se o registro na tabela esta correto
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ds_ChaveLiberacao")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("WHERE  No_Serie = @No_Serie")

        Return SQL.ToString

    End Function

#End Region

End Class
