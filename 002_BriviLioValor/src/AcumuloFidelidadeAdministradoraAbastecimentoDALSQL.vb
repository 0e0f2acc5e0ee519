' Produces SQL text, as strings, for reading, adding and removing rows of the table that links a
' fueling, a loyalty accrual and a user. Nothing here opens a connection or runs a command, so the
' caller binds every value through the named parameters in the text. Four of the select builders
' share one filter pattern: each key that is not zero appends its condition, the first one
' preceded by WHERE and later ones by And. Two of those queries carry BINARY_CHECKSUM(*), so a row
' read together with its checksum can later be rechecked by a query that returns the checksum
' alone. The custom builder joins the link table to the accrual table to test one user and fueling
' against a fixed No_Andamento value.
Imports System.Text

''' <summary>
''' Shared builders returning SQL text for the table that links a fueling to a loyalty accrual. A
''' row holds only three columns: Cd_Abastecimento, Cd_AcumuloFidelidadeAdministradora and
''' Cd_PessoaUsuaria.
''' </summary>
Friend Class AcumuloFidelidadeAdministradoraAbastecimentoDALSQL

#Region "Métodos Construtores de SQL"

#Region "Detalhar"

#Region "Consultar"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder


        Return SQL.ToString

    End Function

    ''' <summary>
    ''' An argument left at zero adds no condition. With all three at zero the query returns every
    ''' link row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As String

        Dim SQL As New StringBuilder

        ' Each AppendLine ends its text with a line break, so the clauses are separated by
        ' newlines, which SQL Server treats as ordinary whitespace.
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       AcumuloFidelidadeAdministradoraAbastecimento.Cd_Abastecimento,")
        SQL.AppendLine("       AcumuloFidelidadeAdministradoraAbastecimento.Cd_AcumuloFidelidadeAdministradora,")
        SQL.AppendLine("       AcumuloFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria,")
        ' Covers every column, the same expression as in _obterNoCheckSumSQLSelect, so an
        ' unchanged row yields the same value from both.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   AcumuloFidelidadeAdministradoraAbastecimento")

        ' Starts False. Only the first active filter writes WHERE, and later ones write And.
        Dim FlagSqlJaContemWhere As Boolean

        ' The test is Not = 0, so negative keys also add a condition. Example: with
        ' CdAbastecimento 0, CdAcumuloFidelidadeAdministradora 7 and CdPessoaUsuaria 3, this block
        ' is skipped, the next block writes WHERE and the accrual condition, and the last block
        ' writes And and then the user condition.
        If Not CdAbastecimento = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Parameter names in the select text have no underscore (@CdAbastecimento), unlike the
            ' @Cd_Abastecimento names in the insert and delete text, so the caller must name its
            ' parameters to match the builder it used.
            SQL.AppendLine("AcumuloFidelidadeAdministradoraAbastecimento.Cd_Abastecimento=@CdAbastecimento")
        End If

        If Not CdAcumuloFidelidadeAdministradora = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcumuloFidelidadeAdministradoraAbastecimento.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcumuloFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' With every argument at zero the text ends at the FROM line and contains no placeholder,
        ' so no parameter needs binding.
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' The ByRef arguments are only read. Any zero key drops its condition and can match several
    ''' rows, so a lookup meant for one row needs all three set.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAbastecimento As Integer, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       AcumuloFidelidadeAdministradoraAbastecimento.Cd_Abastecimento,")
        SQL.AppendLine("       AcumuloFidelidadeAdministradoraAbastecimento.Cd_AcumuloFidelidadeAdministradora,")
        SQL.AppendLine("       AcumuloFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   AcumuloFidelidadeAdministradoraAbastecimento")

        Dim FlagSqlJaContemWhere As Boolean

        ' Keys are checked in a fixed order: fueling, then accrual, then user. The order only
        ' decides which condition follows WHERE, not which rows match.
        If Not CdAbastecimento = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcumuloFidelidadeAdministradoraAbastecimento.Cd_Abastecimento=@CdAbastecimento")
        End If

        If Not CdAcumuloFidelidadeAdministradora = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcumuloFidelidadeAdministradoraAbastecimento.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcumuloFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' When all three arguments are zero this returns every row, each with its checksum, rather
        ' than no rows.
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Same filtering as _obterSQLSelect, but without the checksum column, so a caller can test for
    ''' rows without reading a checksum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAbastecimento As Integer, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       AcumuloFidelidadeAdministradoraAbastecimento.Cd_Abastecimento,")
        SQL.AppendLine("       AcumuloFidelidadeAdministradoraAbastecimento.Cd_AcumuloFidelidadeAdministradora,")
        SQL.AppendLine("       AcumuloFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria")
        SQL.AppendLine("FROM   AcumuloFidelidadeAdministradoraAbastecimento")

        Dim FlagSqlJaContemWhere As Boolean

        If Not CdAbastecimento = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcumuloFidelidadeAdministradoraAbastecimento.Cd_Abastecimento=@CdAbastecimento")
        End If

        If Not CdAcumuloFidelidadeAdministradora = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcumuloFidelidadeAdministradoraAbastecimento.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcumuloFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Zero keys widen the match exactly as in _obterSQLSelect, so with all three at zero the
        ' query finds rows whenever the table has any.
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Same key handling as _obterSQLSelect. Only the checksum is returned, for comparison with the
    ''' value read earlier.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAbastecimento As Integer, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        ' Only the checksum column is selected, so each matching row yields one value. A zero key
        ' can match several rows, and the reader then gets more than one checksum.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   AcumuloFidelidadeAdministradoraAbastecimento")

        Dim FlagSqlJaContemWhere As Boolean

        If Not CdAbastecimento = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcumuloFidelidadeAdministradoraAbastecimento.Cd_Abastecimento=@CdAbastecimento")
        End If

        If Not CdAcumuloFidelidadeAdministradora = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcumuloFidelidadeAdministradoraAbastecimento.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcumuloFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString

    End Function

#End Region

#Region "Inserir"

    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New StringBuilder

        ' All three key columns are supplied by parameters. No other column is written, and
        ' nothing reads back a generated value.
        SQL.AppendLine("INSERT INTO AcumuloFidelidadeAdministradoraAbastecimento")
        SQL.AppendLine("           (Cd_Abastecimento")
        SQL.AppendLine("           ,Cd_AcumuloFidelidadeAdministradora")
        SQL.AppendLine("           ,Cd_PessoaUsuaria)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Abastecimento")
        SQL.AppendLine("           ,@Cd_AcumuloFidelidadeAdministradora")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria)")

        Return SQL.ToString

    End Function

#End Region

#Region "Alterar"

    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update AcumuloFidelidadeAdministradoraAbastecimento")
        SQL.AppendLine("WHERE  Cd_Abastecimento = @Cd_Abastecimento")
        SQL.AppendLine("       And Cd_AcumuloFidelidadeAdministradora = @Cd_AcumuloFidelidadeAdministradora")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString

    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' All three key parameters are always in the WHERE, so only rows matching all three values are
    ''' removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder

        ' Unlike the select builders, this text has no optional filters: a zero key is compared as
        ' the value zero rather than dropped.
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   AcumuloFidelidadeAdministradoraAbastecimento")
        SQL.AppendLine("WHERE  Cd_Abastecimento = @Cd_Abastecimento")
        SQL.AppendLine("       And Cd_AcumuloFidelidadeAdministradora = @Cd_AcumuloFidelidadeAdministradora")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return SQL.ToString

    End Function

#End Region

#End Region

#Region "Personalizado"

    Friend Shared Function _verificarSeHouveAcumuloSQL() As String
        Dim SQL As New StringBuilder

        ' Only Cd_Abastecimento is returned. An empty result means no link for this user and
        ' fueling joins an accrual whose No_Andamento is 2.
        SQL.AppendLine("Select")
        SQL.AppendLine("       AcumuloFidelidadeAdministradoraAbastecimento.Cd_Abastecimento")
        SQL.AppendLine("From   AcumuloFidelidadeAdministradora")
        ' The join matches both Cd_PessoaUsuaria and Cd_AcumuloFidelidadeAdministradora, so a link
        ' pairs only with the accrual that shares both values.
        SQL.AppendLine("       INNER JOIN AcumuloFidelidadeAdministradoraAbastecimento On AcumuloFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria = AcumuloFidelidadeAdministradora.Cd_PessoaUsuaria")
        SQL.AppendLine(vbTab & "                                                          And AcumuloFidelidadeAdministradoraAbastecimento.Cd_AcumuloFidelidadeAdministradora = AcumuloFidelidadeAdministradora.Cd_AcumuloFidelidadeAdministradora")
        ' Both placeholders are always present here, unlike the optional filters above, so the
        ' caller must bind @CdPessoaUsuaria and @CdAbastecimento on every call.
        SQL.AppendLine("Where  AcumuloFidelidadeAdministradoraAbastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And AcumuloFidelidadeAdministradoraAbastecimento.Cd_Abastecimento = @CdAbastecimento")
        ' The number 2 is written into the text rather than passed as a parameter, so testing a
        ' different state means changing this line.
        SQL.AppendLine("       And AcumuloFidelidadeAdministradora.No_Andamento = 2")
        ' The empty AppendLine only adds a trailing newline and does not change the query.
        SQL.AppendLine("")

        Return SQL.ToString
    End Function


#End Region

#End Region

End Class
