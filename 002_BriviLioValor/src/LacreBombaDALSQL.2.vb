' Builds the T-SQL text for the PAF_LacreBomba table as plain strings; LacreBombaDALSqlServer
' wraps each string in a SqlCommand and binds its parameters. Key values never enter the SQL text:
' builders that take them only decide which WHERE predicates to append. Two parameter spellings
' coexist. The filtered SELECTs use @CdBomba, @CdLacreBomba, @CdPessoaUsuaria and @DsLacreBomba,
' while insert, update, delete and the checksum scripts use @Cd_Bomba, @Cd_LacreBomba and
' @Cd_PessoaUsuaria, so the caller must bind the spelling its builder emits. The checksum scripts
' store a CHECKSUM of six columns per row and later compare it with a fresh computation.
Imports System.Data.SqlClient

''' <summary>
''' Holds only Shared functions that return strings and keeps no state, so they can be called in any
''' order.
''' </summary>
Friend Class LacreBombaDALSQL

#Region "SELECT's"

    ''' <summary>
    ''' Per-row script: it copies the row matching the three keys into a table variable, hashes
    ''' Cd_Bomba, Cd_LacreBomba, Cd_PessoaUsuaria, Ds_LacreBomba, Dt_AplicacaoLacreBomba and
    ''' Ic_Sincronizado, and writes the result to that row's CheckSum. CheckSum and
    ''' Dt_CadastroLacreBomba are not hashed, so storing the result does not change what is hashed.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        ' INSERT ... SELECT maps columns by position, so this table variable must keep the same
        ' column order and compatible types as the SELECT list below.
        sql.Append(" DECLARE @PAF_LacreBomba TABLE ")
        sql.Append(" ( ")
        sql.Append("        [Cd_Bomba] [int] NOT NULL, ")
        sql.Append("        [Cd_LacreBomba] [int] NOT NULL, ")
        sql.Append("        [Cd_PessoaUsuaria] [int] NOT NULL, ")
        sql.Append("        [Ds_LacreBomba] [varchar] (20), ")
        sql.Append("        [Dt_AplicacaoLacreBomba] [datetime] , ")
        sql.Append("        [Ic_Sincronizado] [bit] NOT NULL, ")
        sql.Append("        [CheckSum] [int] NOT NULL ")
        sql.Append(" )        ")

        sql.Append(" INSERT INTO @PAF_LacreBomba ")
        sql.Append(" SELECT ")
        sql.Append("        Cd_Bomba, ")
        sql.Append("        Cd_LacreBomba, ")
        sql.Append("        Cd_PessoaUsuaria, ")
        sql.Append("        Ds_LacreBomba, ")
        sql.Append("        Dt_AplicacaoLacreBomba, ")
        sql.Append("        Ic_Sincronizado, ")
        sql.Append("        CheckSum ")
        sql.Append(" FROM PAF_LacreBomba    ")
        sql.Append(" WHERE Cd_Bomba = @Cd_Bomba  AND Cd_LacreBomba = @Cd_LacreBomba AND Cd_PessoaUsuaria = @Cd_PessoaUsuaria   ")
        ' @TableChecksum starts at 0 and receives one addition. Example: for keys (3, 7, 2) it
        ' becomes 0 + CHECKSUM of that row. If no row matches, @ItemChecksum stays NULL, the sum
        ' is NULL and the UPDATE finds no row.
        sql.Append(" DECLARE @TableChecksum int ")
        sql.Append(" DECLARE @ItemChecksum int ")
        sql.Append(" SET @TableChecksum = 0    ")
        sql.Append(" SELECT @ItemChecksum = CHECKSUM(                  ")
        sql.Append("        Cd_Bomba, ")
        sql.Append("        Cd_LacreBomba, ")
        sql.Append("        Cd_PessoaUsuaria, ")
        sql.Append("        Ds_LacreBomba, ")
        sql.Append("        Dt_AplicacaoLacreBomba, ")
        sql.Append("        Ic_Sincronizado ")
        sql.Append("        ) ")
        sql.Append(" FROM @PAF_LacreBomba    ")
        sql.Append(" SET @TableChecksum = @TableChecksum + @ItemChecksum        ")
        sql.Append(" UPDATE PAF_LacreBomba SET CheckSum = @TableChecksum WHERE Cd_Bomba=@Cd_Bomba  AND Cd_LacreBomba=@Cd_LacreBomba  AND Cd_PessoaUsuaria=@Cd_PessoaUsuaria    ")


        Return sql.ToString
    End Function

    ''' <summary>
    ''' Declares the same table variable and copies every PAF_LacreBomba row into it, with no WHERE
    ''' clause, so the command built from it binds no parameters.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        sql.Append(" DECLARE @PAF_LacreBomba TABLE ")
        sql.Append(" ( ")
        sql.Append("        [Cd_Bomba] [int] NOT NULL, ")
        sql.Append("        [Cd_LacreBomba] [int] NOT NULL, ")
        sql.Append("        [Cd_PessoaUsuaria] [int] NOT NULL, ")
        sql.Append("        [Ds_LacreBomba] [varchar] (20), ")
        sql.Append("        [Dt_AplicacaoLacreBomba] [datetime] , ")
        sql.Append("        [Ic_Sincronizado] [bit] NOT NULL, ")
        sql.Append("        [CheckSum] [int] NOT NULL ")
        sql.Append(" )        ")

        sql.Append(" INSERT INTO @PAF_LacreBomba ")
        sql.Append(" SELECT ")
        sql.Append("        Cd_Bomba, ")
        sql.Append("        Cd_LacreBomba, ")
        sql.Append("        Cd_PessoaUsuaria, ")
        sql.Append("        Ds_LacreBomba, ")
        sql.Append("        Dt_AplicacaoLacreBomba, ")
        sql.Append("        Ic_Sincronizado, ")
        sql.Append("        CheckSum ")
        sql.Append(" FROM PAF_LacreBomba    ")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns CHECKSUM_AGG of the stored CheckSum values minus CHECKSUM_AGG of a fresh CHECKSUM
    ''' over the six hashed columns. The result is 0 when both aggregates are equal, which the
    ''' caller reads as valid. The column list must match the per-row scripts exactly, in the same
    ''' order, because CHECKSUM depends on argument order.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New System.Text.StringBuilder

        sql.Append(" SELECT  CHECKSUM_AGG(CheckSum) - CHECKSUM_AGG(CHECKSUM(Cd_Bomba, ")
        sql.Append("        Cd_LacreBomba,  ")
        sql.Append("        Cd_PessoaUsuaria, ")
        sql.Append("        Ds_LacreBomba, ")
        sql.Append("        Dt_AplicacaoLacreBomba, ")
        sql.Append("        Ic_Sincronizado  ")
        sql.Append("        )) FROM PAF_LacreBomba ")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Recomputes the row checksum exactly as the per-row update script does, then returns
    ''' ABS(stored CheckSum - recomputed). Example: stored 1500 and recomputed 1500 give 0, meaning
    ''' the hashed columns are unchanged since the checksum was written.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        sql.Append(" DECLARE @PAF_LacreBomba TABLE ")
        sql.Append(" ( ")
        sql.Append("        [Cd_Bomba] [int] NOT NULL, ")
        sql.Append("        [Cd_LacreBomba] [int] NOT NULL, ")
        sql.Append("        [Cd_PessoaUsuaria] [int] NOT NULL, ")
        sql.Append("        [Ds_LacreBomba] [varchar] (20), ")
        sql.Append("        [Dt_AplicacaoLacreBomba] [datetime] , ")
        sql.Append("        [Ic_Sincronizado] [bit] NOT NULL, ")
        sql.Append("        [CheckSum] [int] NOT NULL ")
        sql.Append(" )        ")

        sql.Append(" INSERT INTO @PAF_LacreBomba ")
        sql.Append(" SELECT ")
        sql.Append("        Cd_Bomba, ")
        sql.Append("        Cd_LacreBomba, ")
        sql.Append("        Cd_PessoaUsuaria, ")
        sql.Append("        Ds_LacreBomba, ")
        sql.Append("        Dt_AplicacaoLacreBomba, ")
        sql.Append("        Ic_Sincronizado, ")
        sql.Append("        CheckSum ")
        sql.Append(" FROM PAF_LacreBomba    ")
        sql.Append(" WHERE Cd_Bomba = @Cd_Bomba  AND Cd_LacreBomba = @Cd_LacreBomba AND Cd_PessoaUsuaria = @Cd_PessoaUsuaria   ")
        sql.Append(" DECLARE @TableChecksum int ")
        sql.Append(" DECLARE @ItemChecksum int ")
        sql.Append(" SET @TableChecksum = 0    ")
        sql.Append(" SELECT @ItemChecksum = CHECKSUM(                  ")
        sql.Append("        Cd_Bomba, ")
        sql.Append("        Cd_LacreBomba, ")
        sql.Append("        Cd_PessoaUsuaria, ")
        sql.Append("        Ds_LacreBomba, ")
        sql.Append("        Dt_AplicacaoLacreBomba, ")
        sql.Append("        Ic_Sincronizado ")
        sql.Append("        ) ")
        sql.Append(" FROM @PAF_LacreBomba    ")
        sql.Append(" SET @TableChecksum = @TableChecksum + @ItemChecksum        ")
        sql.Append(" SELECT ABS(CheckSum - @TableChecksum) FROM PAF_LacreBomba WHERE Cd_Bomba=@Cd_Bomba  AND Cd_LacreBomba=@Cd_LacreBomba  AND Cd_PessoaUsuaria=@Cd_PessoaUsuaria    ")

        Return sql.ToString
    End Function

#End Region

    Friend Shared Function _consultarSQLSelect(ByVal CdBomba As Integer,
                      ByVal CdLacreBomba As Integer,
                      ByVal CdPessoaUsuaria As Integer,
                      ByVal DsLacreBomba As String) As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine(" SELECT pl.Cd_LacreBomba,")
        sql.AppendLine(" pl.Cd_PessoaUsuaria,")
        sql.AppendLine(" pl.Cd_Bomba,")
        sql.AppendLine(" pi.Ds_Identificador,")
        sql.AppendLine(" pl.Ds_LacreBomba,")
        sql.AppendLine(" pl.Dt_AplicacaoLacreBomba,")
        sql.AppendLine(" pl.Dt_CadastroLacreBomba,")
        sql.AppendLine(" pl.Ic_Sincronizado")
        sql.AppendLine(" FROM PAF_LacreBomba As pl")
        sql.AppendLine(" INNER JOIN PAF_Bomba As pb")
        ' The INNER JOIN drops PAF_LacreBomba rows without a PAF_Bomba match. The IS NULL branch
        ' lets a NULL Cd_Bomba pair with PAF_Bomba rows whose Cd_Bomba is also NULL, which plain
        ' equality never matches.
        sql.AppendLine(" ON (pl.Cd_Bomba = pb.Cd_Bomba OR (pl.Cd_Bomba is null AND pb.Cd_Bomba is null))")
        ' The LEFT JOIN keeps rows whose PAF_Bomba has no PAF_Identificador; Ds_Identificador is
        ' NULL for them.
        sql.AppendLine(" LEFT JOIN PAF_Identificador As pi")
        sql.AppendLine(" ON (pi.Cd_Identificador = pb.Cd_Identificador)")
        ' 0=0 is always true, so each optional filter can start with AND whichever ones are
        ' present.
        sql.AppendLine(" WHERE 0=0 ")

        If CdBomba <> 0 Then
            sql.AppendLine(" AND pl.Cd_Bomba = @CdBomba ")
        End If

        If CdLacreBomba <> 0 Then
            sql.AppendLine(" AND pl.Cd_LacreBomba = @CdLacreBomba ")
        End If

        If CdPessoaUsuaria <> 0 Then
            sql.AppendLine(" AND pl.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        End If

        ' VB string comparison treats Nothing as equal to String.Empty, so both Nothing and ""
        ' skip this filter.
        If DsLacreBomba <> String.Empty Then
            sql.AppendLine(" AND pl.Ds_LacreBomba = @DsLacreBomba ")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same zero-means-omit filters as _consultarSQLSelect but reads PAF_LacreBomba alone,
    ''' so rows without a PAF_Bomba match are returned too.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As String


        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT p.Cd_Bomba,")
        sql.AppendLine(" p.Cd_LacreBomba,")
        sql.AppendLine(" p.Cd_PessoaUsuaria,")
        sql.AppendLine("p.Ds_LacreBomba,")
        sql.AppendLine("p.Dt_AplicacaoLacreBomba,")
        sql.AppendLine("p.Dt_CadastroLacreBomba,")
        sql.AppendLine("p.Ic_Sincronizado")
        sql.AppendLine(" FROM PAF_LacreBomba As p")
        sql.AppendLine(" WHERE 0=0")

        If CdBomba <> 0 Then
            sql.AppendLine(" AND p.Cd_Bomba = @CdBomba ")
        End If

        If CdLacreBomba <> 0 Then
            sql.AppendLine(" AND p.Cd_LacreBomba = @CdLacreBomba ")
        End If

        If CdPessoaUsuaria <> 0 Then
            sql.AppendLine(" AND p.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        End If

        Return sql.ToString
    End Function

#Region "Functions de Incluir, Excluir e Atualizar"

    ''' <summary>
    ''' Dt_CadastroLacreBomba takes the database server's GETDATE(), so callers cannot set it.
    ''' CheckSum is not written here.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("INSERT INTO PAF_LacreBomba (")
        sql.AppendLine("Cd_Bomba,")
        sql.AppendLine("Cd_LacreBomba,")
        sql.AppendLine("Cd_PessoaUsuaria,")
        sql.AppendLine("Ds_LacreBomba,")
        sql.AppendLine("Dt_AplicacaoLacreBomba,")
        sql.AppendLine("Dt_CadastroLacreBomba,")
        sql.AppendLine("Ic_Sincronizado")
        sql.AppendLine(") VALUES (")
        sql.AppendLine("@Cd_Bomba,")
        sql.AppendLine("@Cd_LacreBomba,")
        sql.AppendLine("@Cd_PessoaUsuaria,")
        sql.AppendLine("@Ds_LacreBomba,")
        sql.AppendLine("@Dt_AplicacaoLacreBomba,")
        sql.AppendLine("GETDATE(),")
        sql.AppendLine("@Ic_Sincronizado")
        sql.AppendLine(")")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Key columns appear in both SET and WHERE with the same parameters, so they keep their values
    ''' and only Ds_LacreBomba, Dt_AplicacaoLacreBomba and Ic_Sincronizado can change. After such a
    ''' change, the stored CheckSum no longer matches until the per-row checksum script runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("UPDATE PAF_LacreBomba SET ")
        sql.AppendLine("Cd_Bomba=@Cd_Bomba,")
        sql.AppendLine("Cd_LacreBomba=@Cd_LacreBomba,")
        sql.AppendLine("Cd_PessoaUsuaria=@Cd_PessoaUsuaria,")
        sql.AppendLine("Ds_LacreBomba=@Ds_LacreBomba,")
        sql.AppendLine("Dt_AplicacaoLacreBomba=@Dt_AplicacaoLacreBomba,")
        sql.AppendLine("Ic_Sincronizado=@Ic_Sincronizado")
        sql.AppendLine(" WHERE 0=0 ")
        sql.AppendLine(" AND Cd_Bomba = @Cd_Bomba ")
        sql.AppendLine(" AND Cd_LacreBomba = @Cd_LacreBomba ")
        sql.AppendLine(" AND Cd_PessoaUsuaria = @Cd_PessoaUsuaria ")

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("DELETE FROM PAF_LacreBomba")
        sql.AppendLine(" WHERE 0=0 ")
        sql.AppendLine(" AND Cd_Bomba = @Cd_Bomba ")
        sql.AppendLine(" AND Cd_LacreBomba = @Cd_LacreBomba ")
        sql.AppendLine(" AND Cd_PessoaUsuaria = @Cd_PessoaUsuaria ")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' All three predicates are always present, unlike in the other SELECTs, and the ByRef
    ''' arguments are not read. Only Cd_Bomba is selected because the caller only checks whether a
    ''' value comes back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine(" SELECT Cd_Bomba")
        sql.AppendLine(" FROM PAF_LacreBomba")
        sql.AppendLine(" WHERE 0=0")
        sql.AppendLine(" AND Cd_Bomba = @CdBomba ")
        sql.AppendLine(" AND Cd_LacreBomba = @CdLacreBomba ")
        sql.AppendLine(" AND Cd_PessoaUsuaria = @CdPessoaUsuaria ")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the largest Cd_LacreBomba in the whole table, regardless of the other keys; MAX
    ''' yields NULL on an empty table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine(" SELECT MAX(Cd_LacreBomba)")
        sql.AppendLine(" FROM PAF_LacreBomba")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Hashes seven columns, including Dt_CadastroLacreBomba, which the stored CheckSum leaves out,
    ''' so this value is a different hash from the CheckSum column. The filters follow the
    ''' zero-means-omit rule.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim sql As New System.Text.StringBuilder
        sql.Append("  SELECT CHECKSUM(p.Cd_Bomba,    ")
        sql.Append("        p.Cd_LacreBomba,		 ")
        sql.Append("        p.Cd_PessoaUsuaria,		 ")
        sql.Append("        p.Ds_LacreBomba,		 ")
        sql.Append("        p.Dt_AplicacaoLacreBomba, 		 ")
        sql.Append("        p.Dt_CadastroLacreBomba, 		 ")
        sql.Append("        p.Ic_Sincronizado     ")
        sql.Append(") FROM dbo.PAF_LacreBomba as p")
        sql.Append(" WHERE 0=0 ")
        If CdBomba <> 0 Then
            sql.Append(" AND p.Cd_Bomba = @CdBomba ")
        End If
        If CdLacreBomba <> 0 Then
            sql.Append(" AND p.Cd_LacreBomba = @CdLacreBomba ")
        End If
        If CdPessoaUsuaria <> 0 Then
            sql.Append(" AND p.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        End If
        Return sql.ToString
    End Function


#End Region


End Class
