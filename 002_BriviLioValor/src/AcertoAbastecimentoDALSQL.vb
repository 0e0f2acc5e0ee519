' Builds the SQL text for reading, numbering, inserting, updating and deleting rows of
' AcertoAbastecimento, plus statements that store and check PAF checksums. Every function is
' Shared and keeps no state, so each call simply returns a new string. The caller must bind the
' named parameters in that string. Select parameters have no underscores (@CdPessoaUsuaria), while
' insert, update, delete and checksum parameters do (@Cd_PessoaUsuaria). Where rows are addressed,
' the update, delete and PAF row statements identify a single row by Cd_PessoaUsuaria together
' with No_AcertoAbastecimento.
Imports System.Text

Friend Class AcertoAbastecimentoDALSQL

#Region "Métodos Construtores de SQL"

#Region "Detalhar"

#Region "Consultar"

    ''' <summary>
    ''' Returns a two-statement batch: the SELECT first reads the current counter for
    ''' 'No_AcertoAbastecimento' and then the UPDATE adds one to it. Because of that order, the
    ''' returned number is the value before the increment. The number is the counter's digits
    ''' followed by Parametro.No_BD's digits, converted back to an integer. For example, counter 15
    ''' and No_BD 3 give '15' + '3' = '153', which returns 153.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'No_AcertoAbastecimento'")


        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'No_AcertoAbastecimento'")


        Return SQL.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal HrAcertoAbastecimentoInicial As DateTime = Nothing, Optional ByVal HrAcertoAbastecimentoFinal As DateTime = Nothing, Optional ByVal NoAcertoAbastecimento As Integer = 0) As String

        Dim SQL As New StringBuilder


        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       AcertoAbastecimento.Cd_Funcionario,")
        SQL.AppendLine("       AcertoAbastecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("       AcertoAbastecimento.Hr_AcertoAbastecimento,")
        SQL.AppendLine("       AcertoAbastecimento.Ic_Sincronizado,")
        SQL.AppendLine("       AcertoAbastecimento.No_AcertoAbastecimento,")
        SQL.AppendLine("       AcertoAbastecimento.Vl_AcertoAbastecimento,")
        ' BINARY_CHECKSUM(*) hashes all columns of the row, so a caller can compare it with the
        ' value from _obterNoCheckSumSQLSelect to see whether the row changed.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   AcertoAbastecimento")

        ' Starts as False, so the first active filter writes WHERE and each later one is joined
        ' with And.
        Dim FlagSqlJaContemWhere As Boolean

        If CdFuncionario <> 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcertoAbastecimento.Cd_Funcionario=@CdFuncionario")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcertoAbastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The date range is applied only when both bounds are set. If only one bound is given, the
        ' dates are ignored and no date filter is added.
        If Not HrAcertoAbastecimentoInicial = Nothing And Not HrAcertoAbastecimentoFinal = Nothing Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcertoAbastecimento.Hr_AcertoAbastecimento Between @HrAcertoAbastecimentoInicial AND @HrAcertoAbastecimentoFinal")
        End If

        If Not NoAcertoAbastecimento = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcertoAbastecimento.No_AcertoAbastecimento=@NoAcertoAbastecimento")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' The arguments are ByRef but are only read. If both are zero, there is no WHERE and every row
    ''' comes back; if both are set, the filter narrows the result to at most the rows matching that
    ''' key pair.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       AcertoAbastecimento.Cd_Funcionario,")
        SQL.AppendLine("       AcertoAbastecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("       AcertoAbastecimento.Hr_AcertoAbastecimento,")
        SQL.AppendLine("       AcertoAbastecimento.Ic_Sincronizado,")
        SQL.AppendLine("       AcertoAbastecimento.No_AcertoAbastecimento,")
        SQL.AppendLine("       AcertoAbastecimento.Vl_AcertoAbastecimento,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   AcertoAbastecimento")

        Dim FlagSqlJaContemWhere As Boolean

        If Not CdPessoaUsuaria = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcertoAbastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If Not NoAcertoAbastecimento = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcertoAbastecimento.No_AcertoAbastecimento=@NoAcertoAbastecimento")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Uses the same key filter as _obterSQLSelect, but there is no checksum column and
    ''' Cd_PessoaUsuaria comes first. Callers reading by ordinal must follow this order.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       AcertoAbastecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("       AcertoAbastecimento.Cd_Funcionario,")
        SQL.AppendLine("       AcertoAbastecimento.Hr_AcertoAbastecimento,")
        SQL.AppendLine("       AcertoAbastecimento.Ic_Sincronizado,")
        SQL.AppendLine("       AcertoAbastecimento.No_AcertoAbastecimento,")
        SQL.AppendLine("       AcertoAbastecimento.Vl_AcertoAbastecimento")
        SQL.AppendLine("FROM   AcertoAbastecimento")

        Dim FlagSqlJaContemWhere As Boolean

        If Not CdPessoaUsuaria = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcertoAbastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If Not NoAcertoAbastecimento = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcertoAbastecimento.No_AcertoAbastecimento=@NoAcertoAbastecimento")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum column, under the same key filter, so a stored checksum can be
    ''' compared without reading the whole row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoAcertoAbastecimento As Integer) As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   AcertoAbastecimento")

        Dim FlagSqlJaContemWhere As Boolean

        If Not CdPessoaUsuaria = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcertoAbastecimento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not NoAcertoAbastecimento = 0 Then
            If Not FlagSqlJaContemWhere Then
                SQL.AppendLine("WHERE    ")
                FlagSqlJaContemWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("AcertoAbastecimento.No_AcertoAbastecimento=@NoAcertoAbastecimento")
        End If

        Return SQL.ToString

    End Function

#End Region

#Region "Inserir"

    ''' <summary>
    ''' All six columns are supplied by the caller, including No_AcertoAbastecimento; this statement
    ''' does not generate the number itself.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO AcertoAbastecimento")
        SQL.AppendLine("           (Cd_Funcionario")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Hr_AcertoAbastecimento")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_AcertoAbastecimento")
        SQL.AppendLine("           ,Vl_AcertoAbastecimento)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Funcionario")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Hr_AcertoAbastecimento")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_AcertoAbastecimento")
        SQL.AppendLine("           ,@Vl_AcertoAbastecimento)")

        Return SQL.ToString

    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' The two key columns appear only in WHERE, not in SET, so this statement can never change a
    ''' row's key. Changing the key requires a delete followed by an insert.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update AcertoAbastecimento")
        SQL.AppendLine("SET    Cd_Funcionario = @Cd_Funcionario")
        SQL.AppendLine("      ,Hr_AcertoAbastecimento = @Hr_AcertoAbastecimento")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Vl_AcertoAbastecimento = @Vl_AcertoAbastecimento")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_AcertoAbastecimento = @No_AcertoAbastecimento")

        Return SQL.ToString

    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Removes only the row matching both key values. If no row matches, nothing is deleted and no
    ''' error is raised by the statement itself.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   AcertoAbastecimento")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_AcertoAbastecimento = @No_AcertoAbastecimento")

        Return SQL.ToString

    End Function

#End Region

#End Region

#Region "Tratamento de CheckSum"

#Region "PAF"

    ''' <summary>
    ''' Writes a per-row checksum into No_CheckSumPAF for the row with the given key, so that
    ''' _selectValidarCheckSumDeRegistroPAFSQL can later compare it against a fresh computation.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder

        SQL.AppendLine("Update AcertoAbastecimento")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_AcertoAbastecimento = @No_AcertoAbastecimento")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' The value stored in CheckSumTabela for this table is the current row count, not a hash. Rows
    ''' added or removed afterwards make the count differ from the stored value.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM AcertoAbastecimento)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'AcertoAbastecimento'")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the live row count minus the count stored by _selectUpDateCheckSumDeTabelaPAFSQL, so
    ''' 0 means the count is unchanged. For example, stored 40 and 42 rows now give 2; stored 40 and
    ''' 38 rows give -2. If CheckSumTabela has no 'AcertoAbastecimento' row, the subquery yields
    ''' NULL and so does the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'AcertoAbastecimento') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   AcertoAbastecimento")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Meant to return the stored row checksum minus a newly computed one for the given key. A NULL
    ''' No_ChecksumPAF is treated as 0, and ABS makes a stored negative value count as positive.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT  ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("WHERE   Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("        And No_AcertoAbastecimento = @No_AcertoAbastecimento")

        Return SQL.ToString

    End Function

#End Region

#End Region


#End Region

End Class
