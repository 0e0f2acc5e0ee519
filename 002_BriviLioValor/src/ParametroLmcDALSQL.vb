' Builds SQL Server statement text for the ParametroLmc table, whose rows are keyed by
' Cd_PessoaUsuaria and Cd_Produto. Each shared function only returns a string, and the caller
' binds the named parameters and runs the statement. The select builders add a WHERE clause only
' for nonzero keys. All of them except the existence query return a whole-row BINARY_CHECKSUM as
' No_CheckSum. Two pairs of statements keep integrity values: a per-row checksum in No_CheckSumPAF
' and a row count in CheckSumTabela, each written by an update statement and compared by a
' matching validation query.
Imports System.Text
Imports System.Data.Common

Friend Class ParametroLmcDALSQL

#Region "Select Identificador"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        Return sql.ToString

    End Function

#End Region

#Region "Select"

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As String
        Dim sql As New StringBuilder
        'verificaçao primeira condiçao

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroLmc.Cd_PessoaUsuaria,")
        sql.AppendLine("       ParametroLmc.Cd_Produto,")
        sql.AppendLine("       ParametroLmc.Ds_Observacao,")
        sql.AppendLine("       ParametroLmc.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) covers every column of the row, so No_CheckSum changes when any
        ' stored value changes and can be compared with a later read of the same row.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroLmc")

        Dim utilizouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' These placeholders have no underscore, unlike the ones in the insert, update and
            ' delete statements, so the bound parameter names must follow the statement being run.
            sql.AppendLine("ParametroLmc.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroLmc.Cd_Produto=@CdProduto")
        End If

        Return sql.ToString
    End Function

#End Region

#Region "Select Obter"

    ''' <summary>
    ''' Produces the same text and filtering as _consultarSQLSelect; the ByRef keys are only read,
    ''' and with both keys nonzero the query addresses a single key pair.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroLmc.Cd_PessoaUsuaria,")
        sql.AppendLine("       ParametroLmc.Cd_Produto,")
        sql.AppendLine("       ParametroLmc.Ds_Observacao,")
        sql.AppendLine("       ParametroLmc.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroLmc")

        Dim utilizouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroLmc.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroLmc.Cd_Produto=@CdProduto")
        End If

        Return sql.ToString
    End Function

#End Region

    ''' <summary>
    ''' Uses the same filter as the other selects but leaves out the checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ParametroLmc.Cd_PessoaUsuaria,")
        sql.AppendLine("       ParametroLmc.Cd_Produto,")
        sql.AppendLine("       ParametroLmc.Ds_Observacao,")
        sql.AppendLine("       ParametroLmc.Ic_Sincronizado")
        sql.AppendLine("FROM   ParametroLmc")

        Dim utilizouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroLmc.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroLmc.Cd_Produto=@CdProduto")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum for the filtered rows, so a caller can compare it with a
    ''' No_CheckSum read earlier without fetching the data columns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As String
        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ParametroLmc")

        Dim utilizouWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroLmc.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If utilizouWhere = False Then
                sql.AppendLine("WHERE    ")
                utilizouWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ParametroLmc.Cd_Produto=@CdProduto")
        End If

        Return sql.ToString
    End Function

#Region "Insert"

    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        ' All four columns come from parameters named with underscores; No_CheckSumPAF is not
        ' written here but by _selectUpDateCheckSumDeRegistroPAFSQL.
        sql.AppendLine("INSERT INTO ParametroLmc")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Produto")
        sql.AppendLine("           ,Ds_Observacao")
        sql.AppendLine("           ,Ic_Sincronizado)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_Produto")
        sql.AppendLine("           ,@Ds_Observacao")
        sql.AppendLine("           ,@Ic_Sincronizado)")

        Return sql.ToString

    End Function

#End Region

#Region "Update"

    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder

        ' Only Ds_Observacao and Ic_Sincronizado change; the key columns select the row and are
        ' never rewritten, and a key pair with no row updates nothing.
        sql.AppendLine("Update ParametroLmc")
        sql.AppendLine("SET    Ds_Observacao = @Ds_Observacao")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return sql.ToString
    End Function

#End Region

#Region "Delete"

    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder

        ' The CheckSumTabela count is not touched here, so after a delete the table validation
        ' shows -1 until the table checksum statement runs again.
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ParametroLmc")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")


        Return sql.ToString
    End Function

#End Region

    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum of a fixed literal followed by Ds_Observacao and
    ''' Ic_Sincronizado; the keys are not part of it. The validation query recomputes the same
    ''' expression, so the literal, the columns and their order must stay identical in both places,
    ''' or rows will stop validating to 0.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update ParametroLmc")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_Observacao")
        sql.AppendLine("      ,Ic_Sincronizado)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Writes the current row count of ParametroLmc into the CheckSumTabela row named
    ''' 'ParametroLmc'; if that row is missing, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ParametroLmc)")
        sql.AppendLine("WHERE  Nm_Tabela = 'ParametroLmc'")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the live row count minus the stored count as Qt_DiferencaCheckSum. For example, with
    ''' a stored count of 10, 12 rows give 2, 9 rows give -1, and 0 means they agree. With no
    ''' CheckSumTabela row for the table, the subquery and the result are NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'ParametroLmc') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   ParametroLmc")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the stored No_ChecksumPAF minus the recomputed checksum, which is 0 while
    ''' Ds_Observacao and Ic_Sincronizado still match what was stored; a key pair with no row
    ''' returns no row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_Observacao")
        sql.AppendLine("      ,Ic_Sincronizado)")
        sql.AppendLine("FROM   ParametroLmc")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")

        Return sql.ToString
    End Function

End Class
