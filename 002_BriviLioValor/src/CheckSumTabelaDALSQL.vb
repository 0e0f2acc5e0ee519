' Builds SQL Server command text for CheckSumTabela, where each row pairs a table name in
' Nm_Tabela with a number in No_CheckSum. The query methods filter by name only when one is given,
' and the maintenance methods insert, update or delete a row by exact name. The PAF methods store
' the row count of CheckSumTabela under the name 'CheckSumTabela' and store a checksum of a row's
' No_CheckSum in No_CheckSumPAF. Two selects then return differences from those stored values,
' which are 0 while nothing has changed since the last update.
Imports System.Text

Friend Class CheckSumTabelaDALSQL


#Region "Consultas"

    ''' <summary>Identificador da tabela de CheckSumTabela</summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim Sql As New StringBuilder

        Return Sql.ToString()

    End Function

    ''' <summary>Consultar CheckSumTabela</summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal NmTabela As String = "") As String

        Dim Sql As New StringBuilder

        ' Select Columns
        Sql.AppendLine("SELECT ")
        ' The result carries two columns named No_CheckSum: the stored value at ordinal 1 and the
        ' row checksum at ordinal 2, so only their position tells them apart.
        Sql.AppendLine("       CheckSumTabela.Nm_Tabela,")
        Sql.AppendLine("       CheckSumTabela.No_CheckSum,")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")


        Sql.AppendLine("FROM   CheckSumTabela")

        Dim Where As Boolean

        ' _obterAPartirDaChavePrimaria
        If NmTabela.Trim <> "" Then

            ' NmTabela must not be Nothing, as Trim is called on it. A blank or whitespace name
            ' adds no WHERE, so the default lists every row.
            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            ' The column is upper-cased but @NmTabela is not, so under a case-sensitive collation
            ' the value must be upper case to match, and % or _ in it act as wildcards.
            Sql.AppendLine("Upper(CheckSumTabela.Nm_Tabela) Like @NmTabela")

        End If

        Return Sql.ToString()

    End Function

    ''' <summary>Obter CheckSumTabela</summary>
    Friend Shared Function _obterSQLSelect(ByRef NmTabela As String) As String

        ' NmTabela is only read, so ByRef leaves the caller's variable unchanged.
        Dim Sql As New StringBuilder

        ' Select Columns
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       CheckSumTabela.Nm_Tabela,")
        Sql.AppendLine("       CheckSumTabela.No_CheckSum,")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        Sql.AppendLine("FROM   CheckSumTabela")

        Dim Where As Boolean

        ' Obtém a partir da chave primária
        If NmTabela.Trim <> "" Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("Upper(CheckSumTabela.Nm_Tabela) Like @NmTabela")

        End If

        Return Sql.ToString()

    End Function

    ''' <summary>Existe CheckSumTabela</summary>
    Friend Shared Function _existeSQLSelect(ByRef NmTabela As String) As String

        Dim Sql As New StringBuilder

        ' Select Columns
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       CheckSumTabela.Nm_Tabela,")
        Sql.AppendLine("       CheckSumTabela.No_CheckSum")

        Sql.AppendLine("FROM   CheckSumTabela")

        Dim Where As Boolean

        ' Obtém a partir da chave primária
        If NmTabela.Trim <> "" Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("Upper(CheckSumTabela.Nm_Tabela) Like @NmTabela")

        End If

        Return Sql.ToString()

    End Function

    ''' <summary>Obter CheckSum de CheckSumTabela</summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef NmTabela As String) As String

        ' Returns one BINARY_CHECKSUM(*) per matching row. A change to any column of that row,
        ' No_CheckSumPAF included, usually changes it.
        Dim Sql As New StringBuilder

        ' CheckSum
        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        Sql.AppendLine("FROM   CheckSumTabela")

        Dim Where As Boolean

        ' Obtém a partir da chave primária
        If NmTabela.Trim <> "" Then

            If Not Where Then

                Sql.AppendLine("WHERE    ")
                Where = True

            Else

                Sql.AppendLine("         And ")

            End If

            Sql.AppendLine("Upper(CheckSumTabela.Nm_Tabela) Like @NmTabela")

        End If

        Return Sql.ToString()

    End Function

#End Region


#Region "Manutenção"

    ''' <summary>Inserir CheckSumTabela</summary>
    Friend Shared Function _consultarSQLInsert() As String

        ' Declara
        Dim Sql As New StringBuilder

        ' Obter

        Sql.AppendLine("INSERT INTO CheckSumTabela")
        ' No_CheckSumPAF is not in the column list, so a new row takes the table's default there
        ' until the record PAF update runs for it.
        Sql.AppendLine("           (Nm_Tabela")
        Sql.AppendLine("           ,No_CheckSum)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@Nm_Tabela")
        Sql.AppendLine("           ,@No_CheckSum)")

        Return Sql.ToString

    End Function

    ''' <summary>Atualizar CheckSumTabela</summary>
    Friend Shared Function _consultarSQLUpdate() As String

        ' Declara
        Dim Sql As New StringBuilder

        ' Obter

        Sql.AppendLine("Update CheckSumTabela")
        ' Only No_CheckSum is set, so if the value changes, the record validation returns non-zero
        ' until the record PAF update is run for the same Nm_Tabela.
        Sql.AppendLine("SET    No_CheckSum = @No_CheckSum")
        Sql.AppendLine("WHERE  Nm_Tabela = @Nm_Tabela")

        Return Sql.ToString

    End Function

    ''' <summary>Excluir CheckSumTabela</summary>
    Friend Shared Function _consultarSQLDelete() As String

        ' Declara
        Dim Sql As New StringBuilder

        ' Obter
        Sql.AppendLine("DELETE ")
        Sql.AppendLine("FROM   CheckSumTabela")
        Sql.AppendLine("WHERE  Nm_Tabela = @Nm_Tabela")

        Return Sql.ToString

    End Function

#End Region


#Region "PAF/Criptografia"

    ' Update para gerar o checksum cripografado na tabela
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update CheckSumTabela")
        ' The checksum combines a fixed text with No_CheckSum alone, so it must be recomputed
        ' after every change to that value.
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', No_CheckSum)")
        SQL.AppendLine("WHERE  Nm_Tabela = @Nm_Tabela")

        Return SQL.ToString

    End Function

    ' Update para gerar o checksum cripografado na tabela CheckSumTabela
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        ' Counts every row of CheckSumTabela, its own included: with rows for three other tables
        ' plus this one it stores 4. Because this rewrites that row's No_CheckSum, the record PAF
        ' update for 'CheckSumTabela' has to run afterwards.
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM CheckSumTabela)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'CheckSumTabela'")

        Return SQL.ToString

    End Function

    ' Select para validar se os registros na tabela esta correta
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' Stored 4 with one row inserted since gives 1, and one deleted gives -1. The result is
        ' NULL when no 'CheckSumTabela' row exists, and the subquery raises an error if more than
        ' one row has that name.
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'CheckSumTabela') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   CheckSumTabela")

        Return SQL.ToString

    End Function

    ' Select para validar se o registro na tabela esta correto
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' Recomputes the checksum the same way as the record update and subtracts it from the
        ' stored value. A NULL No_ChecksumPAF gives NULL, and an unknown name returns no row.
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca', No_CheckSum)")
        SQL.AppendLine("FROM   CheckSumTabela")
        SQL.AppendLine("WHERE  Nm_Tabela = @Nm_Tabela")

        Return SQL.ToString

    End Function

#End Region

End Class
