' Builds the SQL text for the TermoLMC table as strings from shared functions: reads filtered by
' Ds_Termo, insert, update and delete keyed by Ds_Termo, and two integrity checks. The reads
' return BINARY_CHECKSUM(*) so a caller can detect a change to a row between reading and writing.
' The PAF functions keep a per-row hash in No_CheckSumPAF and a row count in CheckSumTabela, and
' each has a validating query that subtracts the stored value from a freshly computed one. After
' an insert, update or delete, the matching PAF update must run, or the next validation returns a
' nonzero difference.
Imports System.Text

Friend Class TermoLMCDALSQL
#Region "  SELECT   "
#Region "   Identificador   "
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder
        Return sql.ToString
    End Function
#End Region

    ''' <summary>
    ''' The value of DsTermo is never put into the SQL; it only decides whether the filter is added.
    ''' For DsTermo "  ", Trim gives "", so there is no WHERE and every row is returned. A Nothing
    ''' argument makes Trim throw a NullReferenceException.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal DsTermo As String = "") As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       TermoLMC.Cd_CgcCpf,")
        sql.AppendLine("       TermoLMC.Cd_IEstRg,")
        sql.AppendLine("       TermoLMC.Ds_DataExtenso,")
        sql.AppendLine("       TermoLMC.Ds_Endereco,")
        sql.AppendLine("       TermoLMC.Ds_Termo,")
        sql.AppendLine("       TermoLMC.Ic_Sincronizado,")
        sql.AppendLine("       TermoLMC.Nm_Cidade,")
        sql.AppendLine("       TermoLMC.Nm_Combustivel,")
        sql.AppendLine("       TermoLMC.Nm_Distribuidora,")
        sql.AppendLine("       TermoLMC.Nm_Pessoa,")
        sql.AppendLine("       TermoLMC.Nm_UF,")
        sql.AppendLine("       TermoLMC.No_Livro,")
        sql.AppendLine("       TermoLMC.No_PaginaFinal,")
        sql.AppendLine("       TermoLMC.No_PaginaInicial,")
        sql.AppendLine("       TermoLMC.Qt_CapacidadeTanque,")
        sql.AppendLine("       TermoLMC.Qt_Paginas,")
        ' BINARY_CHECKSUM(*) hashes every column of the row, including any not listed above, so a
        ' change to any stored value changes No_CheckSum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TermoLMC")
        ' Any further filter must go through this flag so that only the first condition gets WHERE
        ' and the later ones get And.
        Dim Where As Boolean
        If DsTermo.Trim <> "" Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The column is upper-cased but the parameter is not, so the caller must bind @DsTermo
            ' already upper-cased, with any % wildcards, to match regardless of case. When the
            ' filter is added, @DsTermo must be bound or the command fails.
            sql.AppendLine("Upper(TermoLMC.Ds_Termo) Like @DsTermo")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' This builds the same text as _consultarSQLSelect. DsTermo is required here and passed ByRef,
    ''' but it is only read, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef DsTermo As String) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       TermoLMC.Cd_CgcCpf,")
        sql.AppendLine("       TermoLMC.Cd_IEstRg,")
        sql.AppendLine("       TermoLMC.Ds_DataExtenso,")
        sql.AppendLine("       TermoLMC.Ds_Endereco,")
        sql.AppendLine("       TermoLMC.Ds_Termo,")
        sql.AppendLine("       TermoLMC.Ic_Sincronizado,")
        sql.AppendLine("       TermoLMC.Nm_Cidade,")
        sql.AppendLine("       TermoLMC.Nm_Combustivel,")
        sql.AppendLine("       TermoLMC.Nm_Distribuidora,")
        sql.AppendLine("       TermoLMC.Nm_Pessoa,")
        sql.AppendLine("       TermoLMC.Nm_UF,")
        sql.AppendLine("       TermoLMC.No_Livro,")
        sql.AppendLine("       TermoLMC.No_PaginaFinal,")
        sql.AppendLine("       TermoLMC.No_PaginaInicial,")
        sql.AppendLine("       TermoLMC.Qt_CapacidadeTanque,")
        sql.AppendLine("       TermoLMC.Qt_Paginas,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TermoLMC")
        Dim Where As Boolean
        If DsTermo.Trim <> "" Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(TermoLMC.Ds_Termo) Like @DsTermo")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Unlike the other reads, this one returns no No_CheckSum column, so a row read through it
    ''' carries no hash to compare later.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef DsTermo As String) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       TermoLMC.Ds_Termo,")
        sql.AppendLine("       TermoLMC.Cd_CgcCpf,")
        sql.AppendLine("       TermoLMC.Cd_IEstRg,")
        sql.AppendLine("       TermoLMC.Ds_DataExtenso,")
        sql.AppendLine("       TermoLMC.Ds_Endereco,")
        sql.AppendLine("       TermoLMC.Ic_Sincronizado,")
        sql.AppendLine("       TermoLMC.Nm_Cidade,")
        sql.AppendLine("       TermoLMC.Nm_Combustivel,")
        sql.AppendLine("       TermoLMC.Nm_Distribuidora,")
        sql.AppendLine("       TermoLMC.Nm_Pessoa,")
        sql.AppendLine("       TermoLMC.Nm_UF,")
        sql.AppendLine("       TermoLMC.No_Livro,")
        sql.AppendLine("       TermoLMC.No_PaginaFinal,")
        sql.AppendLine("       TermoLMC.No_PaginaInicial,")
        sql.AppendLine("       TermoLMC.Qt_CapacidadeTanque,")
        sql.AppendLine("       TermoLMC.Qt_Paginas")
        sql.AppendLine("FROM   TermoLMC")
        Dim Where As Boolean
        If DsTermo.Trim <> "" Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(TermoLMC.Ds_Termo) Like @DsTermo")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the row hash. Comparing it with a No_CheckSum read earlier shows whether the
    ''' row changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef DsTermo As String) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TermoLMC")
        Dim Where As Boolean
        If DsTermo.Trim <> "" Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(TermoLMC.Ds_Termo) Like @DsTermo")
        End If
        Return sql.ToString
    End Function

#End Region

    ''' <summary>
    ''' No_CheckSumPAF is not in the column list, so a new row takes that column's default. The row
    ''' fails _selectValidarCheckSumDeRegistroPAFSQL until _selectUpDateCheckSumDeRegistroPAFSQL
    ''' runs for its Ds_Termo. The table count in CheckSumTabela also stays one short until
    ''' _selectUpDateCheckSumDeTabelaPAFSQL runs.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder
        sql.AppendLine("INSERT INTO TermoLMC")
        sql.AppendLine("           (Cd_CgcCpf")
        sql.AppendLine("           ,Cd_IEstRg")
        sql.AppendLine("           ,Ds_DataExtenso")
        sql.AppendLine("           ,Ds_Endereco")
        sql.AppendLine("           ,Ds_Termo")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_Cidade")
        sql.AppendLine("           ,Nm_Combustivel")
        sql.AppendLine("           ,Nm_Distribuidora")
        sql.AppendLine("           ,Nm_Pessoa")
        sql.AppendLine("           ,Nm_UF")
        sql.AppendLine("           ,No_Livro")
        sql.AppendLine("           ,No_PaginaFinal")
        sql.AppendLine("           ,No_PaginaInicial")
        sql.AppendLine("           ,Qt_CapacidadeTanque")
        sql.AppendLine("           ,Qt_Paginas)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_CgcCpf")
        sql.AppendLine("           ,@Cd_IEstRg")
        sql.AppendLine("           ,@Ds_DataExtenso")
        sql.AppendLine("           ,@Ds_Endereco")
        sql.AppendLine("           ,@Ds_Termo")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_Cidade")
        sql.AppendLine("           ,@Nm_Combustivel")
        sql.AppendLine("           ,@Nm_Distribuidora")
        sql.AppendLine("           ,@Nm_Pessoa")
        sql.AppendLine("           ,@Nm_UF")
        sql.AppendLine("           ,@No_Livro")
        sql.AppendLine("           ,@No_PaginaFinal")
        sql.AppendLine("           ,@No_PaginaInicial")
        sql.AppendLine("           ,@Qt_CapacidadeTanque")
        sql.AppendLine("           ,@Qt_Paginas)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Ds_Termo is the key and is not in the SET list, so this cannot rename a termo. It matches
    ''' exactly, without Upper or Like, so the case must match the stored value. Most of the columns
    ''' set here feed the PAF row hash, so the hash update must follow.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update TermoLMC")
        sql.AppendLine("SET    Cd_CgcCpf = @Cd_CgcCpf")
        sql.AppendLine("      ,Cd_IEstRg = @Cd_IEstRg")
        sql.AppendLine("      ,Ds_DataExtenso = @Ds_DataExtenso")
        sql.AppendLine("      ,Ds_Endereco = @Ds_Endereco")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Cidade = @Nm_Cidade")
        sql.AppendLine("      ,Nm_Combustivel = @Nm_Combustivel")
        sql.AppendLine("      ,Nm_Distribuidora = @Nm_Distribuidora")
        sql.AppendLine("      ,Nm_Pessoa = @Nm_Pessoa")
        sql.AppendLine("      ,Nm_UF = @Nm_UF")
        sql.AppendLine("      ,No_Livro = @No_Livro")
        sql.AppendLine("      ,No_PaginaFinal = @No_PaginaFinal")
        sql.AppendLine("      ,No_PaginaInicial = @No_PaginaInicial")
        sql.AppendLine("      ,Qt_CapacidadeTanque = @Qt_CapacidadeTanque")
        sql.AppendLine("      ,Qt_Paginas = @Qt_Paginas")
        ' If no row has this Ds_Termo, nothing is updated and no error is raised.
        sql.AppendLine("WHERE  Ds_Termo = @Ds_Termo")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' This removes only rows whose Ds_Termo equals the parameter exactly. Afterwards
    ''' _selectUpDateCheckSumDeTabelaPAFSQL must run, or the table validation returns -1 per deleted
    ''' row.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   TermoLMC")
        sql.AppendLine("WHERE  Ds_Termo = @Ds_Termo")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' This recomputes and stores the PAF hash of one row. It hashes a fixed string literal plus 14
    ''' columns, and leaves out Ds_Termo and Ic_Sincronizado, so changing only Ic_Sincronizado keeps
    ''' the stored hash valid.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update TermoLMC")
        ' The literal, the columns and their order must stay identical to
        ' _selectValidarCheckSumDeRegistroPAFSQL. BINARY_CHECKSUM depends on argument order, so
        ' swapping two columns in only one of them makes every row fail validation.
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_CgcCpf")
        sql.AppendLine("      ,Cd_IEstRg")
        sql.AppendLine("      ,Ds_DataExtenso")
        sql.AppendLine("      ,Ds_Endereco")
        sql.AppendLine("      ,Nm_Cidade")
        sql.AppendLine("      ,Nm_Combustivel")
        sql.AppendLine("      ,Nm_Distribuidora")
        sql.AppendLine("      ,Nm_Pessoa")
        sql.AppendLine("      ,Nm_UF")
        sql.AppendLine("      ,No_Livro")
        sql.AppendLine("      ,No_PaginaFinal")
        sql.AppendLine("      ,No_PaginaInicial")
        sql.AppendLine("      ,Qt_CapacidadeTanque")
        sql.AppendLine("      ,Qt_Paginas)")
        sql.AppendLine("WHERE  Ds_Termo = @Ds_Termo")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores a row count, not a hash: with 12 rows in TermoLMC, No_CheckSum becomes 12. If
    ''' CheckSumTabela has no 'TermoLMC' row, this updates nothing and raises no error.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        ' This counts all rows in the table, with no filter. Run it after every insert or delete,
        ' in the same unit of work, so the stored count matches the table.
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TermoLMC)")
        sql.AppendLine("WHERE  Nm_Tabela = 'TermoLMC'")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the current count minus the stored count. It is 0 when they agree, 1 after an insert
    ''' not followed by the table count update, and -1 after such a delete. It returns NULL if
    ''' CheckSumTabela has no 'TermoLMC' row and raises an error if it has more than one.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' The outer Count(*) is computed over TermoLMC without GROUP BY, so exactly one row is
        ' returned even when the table is empty. For example, with 0 rows and a stored 0 the
        ' result is 0.
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'TermoLMC') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   TermoLMC")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' The result is 0 when the stored No_ChecksumPAF equals the hash of the current values. It is
    ''' NULL when the stored hash is NULL, and no row is returned when no row has this Ds_Termo.
    ''' Ds_Termo is matched exactly, as in the update and delete.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        ' Any nonzero value means one of the 14 hashed columns changed since
        ' _selectUpDateCheckSumDeRegistroPAFSQL last ran for this row. The size of the value says
        ' nothing about which column changed.
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_CgcCpf")
        sql.AppendLine("      ,Cd_IEstRg")
        sql.AppendLine("      ,Ds_DataExtenso")
        sql.AppendLine("      ,Ds_Endereco")
        sql.AppendLine("      ,Nm_Cidade")
        sql.AppendLine("      ,Nm_Combustivel")
        sql.AppendLine("      ,Nm_Distribuidora")
        sql.AppendLine("      ,Nm_Pessoa")
        sql.AppendLine("      ,Nm_UF")
        sql.AppendLine("      ,No_Livro")
        sql.AppendLine("      ,No_PaginaFinal")
        sql.AppendLine("      ,No_PaginaInicial")
        sql.AppendLine("      ,Qt_CapacidadeTanque")
        sql.AppendLine("      ,Qt_Paginas)")
        sql.AppendLine("FROM   TermoLMC")
        sql.AppendLine("WHERE  Ds_Termo = @Ds_Termo")
        Return sql.ToString
    End Function

End Class
