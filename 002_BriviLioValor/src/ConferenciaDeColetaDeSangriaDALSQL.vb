' Builds, as plain strings, the SQL Server statements for ConferenciaDeColetaDeSangria, whose rows
' are identified by Cd_PessoaUsuaria and No_ColetaDeSangria. The list, single-row and checksum
' selects inner-join ColetaDeSangria on both keys, both to add its Dt_ColetaSangria column and to
' keep only rows with a matching collection. The existence select reads the table alone. Insert,
' update and delete work on one row by the full key pair. A second group of statements maintains
' control values. One stores a per-row checksum in No_CheckSumPAF and reads it back for
' comparison. Another stores the table's row count in CheckSumTabela and returns the difference
' from the current count. Each check therefore relies on its update having run after the last
' change.
Imports System.Text
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.ConferenciaDeColetaDeSangriaDAL

''' <summary>
''' Holds no state; each function returns newly assembled text, and the caller binds the parameters
''' and runs it.
''' </summary>
Friend Class ConferenciaDeColetaDeSangriaDALSQL

#Region "MSSql Sintaxe SQL"

#Region "Consultar*"
    ''' <summary>
    ''' No text is appended to the builder before it is returned, so this yields no statement.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _consultaSQL As New StringBuilder()

        Return _consultaSQL.ToString

    End Function

    ''' <summary>
    ''' With (5, 0) the output filters only on Cd_PessoaUsuaria and returns every conference of that
    ''' user that has a matching collection row. With (5, 2) the text adds And for
    ''' No_ColetaDeSangria and narrows the result to one pair. With (0, 0) all joined rows are
    ''' returned.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0, Optional NoColetaDeSangria As Integer = 0) As String

        Dim _consultaSQL As New StringBuilder()

        '#Objetivo: Sintaxe SQL para preencher todos os campos.

        _consultaSQL.AppendLine("SELECT ")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.Cd_PessoaUsuaria,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.Ds_Observacao,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.Dt_ConferenciaDeColetaDeSangria,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.Ic_Sincronizado,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.No_ColetaDeSangria,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.No_LanCcBancaria,")
        ' This column comes from the joined ColetaDeSangria row, not from the conference table
        ' itself.
        _consultaSQL.AppendLine("       ColetaDeSangria.Dt_ColetaSangria,")
        ' Because this query joins two tables, the BINARY_CHECKSUM(*) column here is computed over
        ' the joined row.
        _consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _consultaSQL.AppendLine("FROM   ConferenciaDeColetaDeSangria")
        ' The join uses both key columns, so a conference is paired only with the collection of
        ' the same user and number. Conference rows without such a collection are left out of the
        ' result.
        _consultaSQL.AppendLine("       INNER JOIN ColetaDeSangria On ColetaDeSangria.Cd_PessoaUsuaria = ConferenciaDeColetaDeSangria.Cd_PessoaUsuaria")
        _consultaSQL.AppendLine("                       And ColetaDeSangria.No_ColetaDeSangria = ConferenciaDeColetaDeSangria.No_ColetaDeSangria")
        ' prefixoWhere starts False, so whichever nonzero key is met first gets WHERE and the
        ' second gets And.
        Dim prefixoWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            ' The select placeholders are @CdPessoaUsuaria and @NoColetaDeSangria, without
            ' underscores. The write and control statements use @Cd_PessoaUsuaria and
            ' @No_ColetaDeSangria, so parameters must be named for the statement in use.
            _consultaSQL.AppendLine("ConferenciaDeColetaDeSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoColetaDeSangria <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("ConferenciaDeColetaDeSangria.No_ColetaDeSangria=@NoColetaDeSangria")
        End If

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "Obter*"
    ''' <summary>
    ''' Produces the same text as the list select. The ByRef keys are only read, and a zero in
    ''' either key widens the result beyond one row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoColetaDeSangria As Integer) As String

        Dim _consultaSQL As New StringBuilder()

        '#Objetivo: Sintaxe SQL para preencher um objeto.
        _consultaSQL.AppendLine("SELECT ")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.Cd_PessoaUsuaria,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.Ds_Observacao,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.Dt_ConferenciaDeColetaDeSangria,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.Ic_Sincronizado,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.No_ColetaDeSangria,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.No_LanCcBancaria,")
        _consultaSQL.AppendLine("       ColetaDeSangria.Dt_ColetaSangria,")
        _consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _consultaSQL.AppendLine("FROM   ConferenciaDeColetaDeSangria")
        _consultaSQL.AppendLine("       INNER JOIN ColetaDeSangria On ColetaDeSangria.Cd_PessoaUsuaria = ConferenciaDeColetaDeSangria.Cd_PessoaUsuaria")
        _consultaSQL.AppendLine("                       And ColetaDeSangria.No_ColetaDeSangria = ConferenciaDeColetaDeSangria.No_ColetaDeSangria")
        Dim prefixoWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("ConferenciaDeColetaDeSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoColetaDeSangria <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("ConferenciaDeColetaDeSangria.No_ColetaDeSangria=@NoColetaDeSangria")
        End If

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "Existe*"
    ''' <summary>
    ''' Has no join and no checksum, so a conference row is found here even when no ColetaDeSangria
    ''' row matches it, although the joined selects would not return that row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoColetaDeSangria As Integer) As String

        Dim _consultaSQL As New StringBuilder()

        '#Objetivo: Consulta que verifica se o objeto existe.
        _consultaSQL.AppendLine("SELECT ")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.Cd_PessoaUsuaria,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.Ds_Observacao,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.Dt_ConferenciaDeColetaDeSangria,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.Ic_Sincronizado,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.No_ColetaDeSangria,")
        _consultaSQL.AppendLine("       ConferenciaDeColetaDeSangria.No_LanCcBancaria")
        _consultaSQL.AppendLine("FROM   ConferenciaDeColetaDeSangria")
        Dim prefixoWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("ConferenciaDeColetaDeSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoColetaDeSangria <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("ConferenciaDeColetaDeSangria.No_ColetaDeSangria=@NoColetaDeSangria")
        End If

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "ObterNoCheckSum*"
    ''' <summary>
    ''' Keeps the same join as the list select, so the checksum covers the same set of rows the list
    ''' returns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoColetaDeSangria As Integer) As String

        Dim _consultaSQL As New StringBuilder()

        '#Objetivo: Consulta que obtêm o número de checksum gerado no SqlServer.
        _consultaSQL.AppendLine("SELECT ")
        _consultaSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _consultaSQL.AppendLine("FROM   ConferenciaDeColetaDeSangria")
        _consultaSQL.AppendLine("       INNER JOIN ColetaDeSangria On ColetaDeSangria.Cd_PessoaUsuaria = ConferenciaDeColetaDeSangria.Cd_PessoaUsuaria")
        _consultaSQL.AppendLine("                       And ColetaDeSangria.No_ColetaDeSangria = ConferenciaDeColetaDeSangria.No_ColetaDeSangria")
        Dim prefixoWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("ConferenciaDeColetaDeSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoColetaDeSangria <> 0 Then
            If Not (prefixoWhere) Then
                _consultaSQL.AppendLine("WHERE    ")
                prefixoWhere = True
            Else
                _consultaSQL.AppendLine("         And ")
            End If
            _consultaSQL.AppendLine("ConferenciaDeColetaDeSangria.No_ColetaDeSangria=@NoColetaDeSangria")
        End If

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "Inserir*"
    ''' <summary>
    ''' Inserts all six columns. Both keys come from the caller's parameters, and the statement does
    ''' not check that a matching ColetaDeSangria row exists.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("INSERT INTO ConferenciaDeColetaDeSangria")
        _consultaSQL.AppendLine("           (Cd_PessoaUsuaria")
        _consultaSQL.AppendLine("           ,Ds_Observacao")
        _consultaSQL.AppendLine("           ,Dt_ConferenciaDeColetaDeSangria")
        _consultaSQL.AppendLine("           ,Ic_Sincronizado")
        _consultaSQL.AppendLine("           ,No_ColetaDeSangria")
        _consultaSQL.AppendLine("           ,No_LanCcBancaria)")
        _consultaSQL.AppendLine("VALUES")
        _consultaSQL.AppendLine("           (@Cd_PessoaUsuaria")
        _consultaSQL.AppendLine("           ,@Ds_Observacao")
        _consultaSQL.AppendLine("           ,@Dt_ConferenciaDeColetaDeSangria")
        _consultaSQL.AppendLine("           ,@Ic_Sincronizado")
        _consultaSQL.AppendLine("           ,@No_ColetaDeSangria")
        _consultaSQL.AppendLine("           ,@No_LanCcBancaria)")

        Return _consultaSQL.ToString

    End Function

#End Region

#Region "Atualizar*"
    ''' <summary>
    ''' Rewrites the four non-key columns of the row chosen by both keys. A key pair with no row
    ''' leaves the table unchanged.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("Update ConferenciaDeColetaDeSangria")
        _consultaSQL.AppendLine("SET    Ds_Observacao = @Ds_Observacao")
        _consultaSQL.AppendLine("      ,Dt_ConferenciaDeColetaDeSangria = @Dt_ConferenciaDeColetaDeSangria")
        _consultaSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _consultaSQL.AppendLine("      ,No_LanCcBancaria = @No_LanCcBancaria")
        _consultaSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _consultaSQL.AppendLine("       And No_ColetaDeSangria = @No_ColetaDeSangria")

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "Excluir*"
    ''' <summary>
    ''' Removes by the full key pair only. The ColetaDeSangria row used in the joins is not touched
    ''' by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("DELETE ")
        _consultaSQL.AppendLine("FROM   ConferenciaDeColetaDeSangria")
        _consultaSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _consultaSQL.AppendLine("       And No_ColetaDeSangria = @No_ColetaDeSangria")

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "MSSql Fiscal"

#Region "Atualizar CheckSumRegistroPAF* "
    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM taken over a fixed literal followed by the four
    ''' non-key columns, for the row matched by both keys. It must run after each insert or update
    ''' of that row so the registro validation below finds agreeing values.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("Update ConferenciaDeColetaDeSangria")
        _consultaSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_Observacao")
        _consultaSQL.AppendLine("      ,Dt_ConferenciaDeColetaDeSangria")
        _consultaSQL.AppendLine("      ,Ic_Sincronizado")
        _consultaSQL.AppendLine("      ,No_LanCcBancaria")
        _consultaSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _consultaSQL.AppendLine("       And No_ColetaDeSangria = @No_ColetaDeSangria")

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "Atualizar CheckSumTabela* "
    ''' <summary>
    ''' Writes the current row count into CheckSumTabela for the entry named
    ''' ConferenciaDeColetaDeSangria. For example, 12 rows make No_CheckSum 12. If no entry has that
    ''' name, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("UPDATE CheckSumTabela")
        ' The count covers the whole table, not just the rows of one user, so any insert or delete
        ' anywhere in the table changes the expected value.
        _consultaSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ConferenciaDeColetaDeSangria)")
        _consultaSQL.AppendLine("WHERE  Nm_Tabela = 'ConferenciaDeColetaDeSangria'")

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "Validar CheckSumTabela* "
    ''' <summary>
    ''' Subtracts the stored count from the current one. With 12 rows and 10 stored,
    ''' Qt_DiferencaCheckSum is 2, and 0 means the count matches the last table update. If
    ''' CheckSumTabela has no row with that name, the subquery yields NULL and so does the
    ''' difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _consultaSQL.AppendLine("                             FROM   CheckSumTabela")
        _consultaSQL.AppendLine("                            WHERE  Nm_Tabela = 'ConferenciaDeColetaDeSangria') As Qt_DiferencaCheckSum")
        _consultaSQL.AppendLine("FROM   ConferenciaDeColetaDeSangria")

        Return _consultaSQL.ToString

    End Function
#End Region

#Region "Validar CheckSumRegistroPAF* "
    ''' <summary>
    ''' Subtracts a freshly computed checksum, over the same literal and columns used by the
    ''' registro update, from the stored No_ChecksumPAF. A result of 0 means the row's non-key
    ''' columns are unchanged since that update ran.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim _consultaSQL As New StringBuilder()

        _consultaSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ds_Observacao")
        _consultaSQL.AppendLine("      ,Dt_ConferenciaDeColetaDeSangria")
        _consultaSQL.AppendLine("      ,Ic_Sincronizado")
        _consultaSQL.AppendLine("      ,No_LanCcBancaria")
        _consultaSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _consultaSQL.AppendLine("       And No_ColetaDeSangria = @No_ColetaDeSangria")

        Return _consultaSQL.ToString

    End Function
#End Region

#End Region


#End Region

End Class
