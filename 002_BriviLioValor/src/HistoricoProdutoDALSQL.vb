' Builds the SQL command texts for the HistoricoProduto table as strings through a StringBuilder,
' one shared function per statement, with no state kept between calls. The select texts differ
' only in which columns they return and whether a filter by Cd_PessoaUsuaria is added. The insert,
' update and delete texts carry no WHERE of their own and use named parameters that the caller
' binds. Two pairs of texts handle integrity stamps. One pair writes and checks a per-row
' BINARY_CHECKSUM in No_CheckSumPAF. The other stores the row count in CheckSumTabela and compares
' it with the current count, which gives 0 only while the stored count is refreshed after rows are
' added or removed.
Imports System.Text
Imports System.Data.SqlClient

''' <summary>
''' SQL texts for HistoricoProduto. These follow the same CRUD and PAF checksum scheme as
''' HistoricoPessoaDALSQL, without joins.
''' </summary>
Friend Class HistoricoProdutoDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim strSQL As New StringBuilder


        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' CdPessoaUsuaria = 0 means no filter. Any other value adds a WHERE that needs the parameter
    ''' bound.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0) As String

        Dim strSQL As New StringBuilder
        ' Records whether WHERE has been written yet. With the single filter below, the first
        ' branch is the one that writes it.
        Dim flWhere As Boolean

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       HistoricoProduto.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       HistoricoProduto.Cd_Produto,")
        strSQL.AppendLine("       HistoricoProduto.Dt_FimAlteracao,")
        strSQL.AppendLine("       HistoricoProduto.Dt_InicioAlteracao,")
        strSQL.AppendLine("       HistoricoProduto.Nm_Produto,")
        strSQL.AppendLine("       HistoricoProduto.Ic_Sincronizado,")
        ' With no joins, BINARY_CHECKSUM(*) covers only HistoricoProduto's own columns,
        ' No_CheckSumPAF among them. Rewriting the PAF stamp therefore also changes this
        ' No_CheckSum.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   HistoricoProduto")
        ' For example, CdPessoaUsuaria = 5 adds the WHERE line and the condition, so only rows for
        ' that user are returned. The default 0 leaves the text with no WHERE and all rows.
        If CdPessoaUsuaria <> 0 Then
            If Not flWhere Then
                strSQL.AppendLine("WHERE    ")
                flWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            ' The parameter is named @CdPessoaUsuaria, not @Cd_PessoaUsuaria as in the insert and
            ' update texts. The caller must bind it under this name.
            strSQL.AppendLine("HistoricoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the same columns and checksum as an unfiltered _consultarSQLSelect, and has no WHERE
    ''' of its own.
    ''' </summary>
    Friend Shared Function _obterSQLSelect() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       HistoricoProduto.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       HistoricoProduto.Cd_Produto,")
        strSQL.AppendLine("       HistoricoProduto.Dt_FimAlteracao,")
        strSQL.AppendLine("       HistoricoProduto.Dt_InicioAlteracao,")
        strSQL.AppendLine("       HistoricoProduto.Nm_Produto,")
        strSQL.AppendLine("       HistoricoProduto.Ic_Sincronizado,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   HistoricoProduto")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Omits Ic_Sincronizado and the checksum, returning only the five columns that the insert and
    ''' update texts write.
    ''' </summary>
    Friend Shared Function _existeSQLSelect() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       HistoricoProduto.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       HistoricoProduto.Cd_Produto,")
        strSQL.AppendLine("       HistoricoProduto.Dt_FimAlteracao,")
        strSQL.AppendLine("       HistoricoProduto.Dt_InicioAlteracao,")
        strSQL.AppendLine("       HistoricoProduto.Nm_Produto")
        strSQL.AppendLine("FROM   HistoricoProduto")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the per-row No_CheckSum, computed the same way as in the select texts, so it
    ''' can be compared with a value read earlier through them.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   HistoricoProduto")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Ic_Sincronizado and No_CheckSumPAF are not in the column list, so the table supplies their
    ''' values. All five parameters must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("INSERT INTO HistoricoProduto")
        strSQL.AppendLine("           (Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,Cd_Produto")
        strSQL.AppendLine("           ,Dt_FimAlteracao")
        strSQL.AppendLine("           ,Dt_InicioAlteracao")
        strSQL.AppendLine("           ,Nm_Produto)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,@Cd_Produto")
        strSQL.AppendLine("           ,@Dt_FimAlteracao")
        strSQL.AppendLine("           ,@Dt_InicioAlteracao")
        strSQL.AppendLine("           ,@Nm_Produto)")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' No_CheckSumPAF is not recalculated here, so row validation fails until the stamp is
    ''' rewritten.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        ' The text has no WHERE. As returned, it applies to every row, so any row restriction has
        ' to be appended before execution. Ic_Sincronizado is not set here.
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update HistoricoProduto")
        strSQL.AppendLine("SET    Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("      ,Cd_Produto = @Cd_Produto")
        strSQL.AppendLine("      ,Dt_FimAlteracao = @Dt_FimAlteracao")
        strSQL.AppendLine("      ,Dt_InicioAlteracao = @Dt_InicioAlteracao")
        strSQL.AppendLine("      ,Nm_Produto = @Nm_Produto")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' As with the update, no WHERE is included. Without one appended, the statement removes all
    ''' rows.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   HistoricoProduto")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' The argument list and its order must match _selectValidarCheckSumDeRegistroPAFSQL, because
    ''' BINARY_CHECKSUM is order sensitive.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        ' The checksum covers a literal followed by five columns. Ic_Sincronizado is not among
        ' them, so changing it leaves the PAF stamp valid. The text ends after Nm_Produto with the
        ' argument list still open, so it forms a full statement only once more text is appended.
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update HistoricoProduto")
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_PessoaUsuaria")
        strSQL.AppendLine("      ,Cd_Produto")
        strSQL.AppendLine("      ,Dt_FimAlteracao")
        strSQL.AppendLine("      ,Dt_InicioAlteracao")
        strSQL.AppendLine("      ,Nm_Produto")

        Return strSQL.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim strSQL As New StringBuilder

        ' Stores the current row count under the table's name. For example, 40 rows stores 40. If
        ' CheckSumTabela has no 'HistoricoProduto' row, the UPDATE changes nothing.
        strSQL.AppendLine("UPDATE CheckSumTabela")
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM HistoricoProduto)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'HistoricoProduto'")
        Return strSQL.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim strSQL As New StringBuilder

        ' Current count minus stored count. For example, 40 rows against a stored 40 gives 0, and
        ' a missing CheckSumTabela row gives NULL.
        strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                             FROM   CheckSumTabela")
        strSQL.AppendLine("                            WHERE  Nm_Tabela = 'HistoricoProduto') As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM   HistoricoProduto")

        Return strSQL.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim strSQL As New StringBuilder

        ' Subtracts the recomputed checksum from the stored stamp. A row untouched since its stamp
        ' was written gives 0. Any change to the five columns gives a nonzero value in most cases,
        ' and a NULL stamp gives NULL. The text ends open in the same way as the matching update.
        strSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_PessoaUsuaria")
        strSQL.AppendLine("      ,Cd_Produto")
        strSQL.AppendLine("      ,Dt_FimAlteracao")
        strSQL.AppendLine("      ,Dt_InicioAlteracao")
        strSQL.AppendLine("      ,Nm_Produto")

        Return strSQL.ToString

    End Function

End Class
