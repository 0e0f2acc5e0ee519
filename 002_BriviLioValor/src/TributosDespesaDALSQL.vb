''' <summary>
''' Builds the SQL Server statement texts for reading, writing and integrity-checking rows of the
''' TributosDespesa table. Each method only assembles and returns a string, and the caller binds
''' parameters and executes it. The four read builders share one pattern: a fixed column list, then
''' a WHERE clause that gains one predicate, joined with And, for each filter argument that is
''' non-zero or non-blank. A row is identified by five columns together (Cd_Cfop, Cd_PessoaUsuaria,
''' No_Despesa, No_SitTributaria, Tx_Icms), and the update, delete and record-checksum statements
''' match all five exactly. Per-row checksums are kept in No_CheckSumPAF and a row count in
''' CheckSumTabela, and the validate queries return the difference between stored and recomputed
''' values.
''' </summary>
Friend Class TributosDespesaDALSQL

#Region "Consultar"

  Friend Shared Function _consultarSQLSelectIdentificador() As String

    Dim colunas As New System.Text.StringBuilder
    Return colunas.ToString

  End Function

  Friend Shared Function _consultarSQLSelect(Optional ByVal CdCfop As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoDespesa As Integer = 0, Optional ByVal NoSitTributaria As String = "", Optional ByVal TxIcms As Decimal = 0) As String

    Dim colunas As New System.Text.StringBuilder
    ' possuiWhere starts False. The first active filter writes WHERE and sets it, and later
    ' filters write And, so the keyword appears once however many filters are set.
    Dim possuiWhere As Boolean

    colunas.AppendLine("SELECT ")
    colunas.AppendLine("       TributosDespesa.Cd_Cfop,")
    colunas.AppendLine("       TributosDespesa.Cd_PessoaUsuaria,")
    colunas.AppendLine("       TributosDespesa.Ic_Sincronizado,")
    colunas.AppendLine("       TributosDespesa.No_Despesa,")
    colunas.AppendLine("       TributosDespesa.No_SitTributaria,")
    colunas.AppendLine("       TributosDespesa.Tx_Icms,")
    colunas.AppendLine("       TributosDespesa.Vl_Icms,")
    colunas.AppendLine("       TributosDespesa.Vl_TotalItem,")
    ' SQL Server computes BINARY_CHECKSUM(*) over every column of the stored row, including
    ' columns not listed here such as No_CheckSumPAF. Its value can therefore change whenever any
    ' stored value changes.
    colunas.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    colunas.AppendLine("FROM   TributosDespesa")

    ' Worked example: CdCfop=7 with the other arguments at default gives "FROM TributosDespesa",
    ' "WHERE", "TributosDespesa.Cd_Cfop=@CdCfop". Adding NoDespesa=3 appends "And" and then the
    ' No_Despesa predicate. Each piece sits on its own line because AppendLine ends it with a
    ' newline.
    If CdCfop <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.Cd_Cfop=@CdCfop")
    End If

    If CdPessoaUsuaria <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If NoDespesa <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.No_Despesa=@NoDespesa")
    End If

    ' Trim is called on the argument, so it must not be Nothing or a NullReferenceException is
    ' raised. A value of only spaces counts as blank and adds no filter.
    If NoSitTributaria.Trim <> "" Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      ' Only the column is upper-cased. The value bound to @NoSitTributaria is compared as
      ' supplied, so the caller provides any upper-casing and LIKE wildcards.
      colunas.AppendLine("Upper(TributosDespesa.No_SitTributaria) Like @NoSitTributaria")
    End If

    ' TxIcms is a Decimal, so 0.00 also equals 0 and counts as no filter.
    If TxIcms <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.Tx_Icms=@TxIcms")
    End If

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Builds the same text as _consultarSQLSelect, but all five filters are required. They are
  ''' passed ByRef yet only read, so the caller's variables stay unchanged.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdCfop As Integer,
                                         ByRef CdPessoaUsuaria As Integer,
                                         ByRef NoDespesa As Integer,
                                         ByRef NoSitTributaria As String,
                                         ByRef TxIcms As Decimal) As String

    Dim colunas As New System.Text.StringBuilder
    Dim possuiWhere As Boolean

    colunas.AppendLine("SELECT ")
    colunas.AppendLine("       TributosDespesa.Cd_Cfop,")
    colunas.AppendLine("       TributosDespesa.Cd_PessoaUsuaria,")
    colunas.AppendLine("       TributosDespesa.Ic_Sincronizado,")
    colunas.AppendLine("       TributosDespesa.No_Despesa,")
    colunas.AppendLine("       TributosDespesa.No_SitTributaria,")
    colunas.AppendLine("       TributosDespesa.Tx_Icms,")
    colunas.AppendLine("       TributosDespesa.Vl_Icms,")
    colunas.AppendLine("       TributosDespesa.Vl_TotalItem,")
    colunas.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    colunas.AppendLine("FROM   TributosDespesa")

    If CdCfop <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.Cd_Cfop=@CdCfop")
    End If

    If CdPessoaUsuaria <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If NoDespesa <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.No_Despesa=@NoDespesa")
    End If

    If NoSitTributaria.Trim <> "" Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("Upper(TributosDespesa.No_SitTributaria) Like @NoSitTributaria")
    End If

    If TxIcms <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.Tx_Icms=@TxIcms")
    End If

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Uses the same filter logic but omits the checksum column. Cd_PessoaUsuaria comes before
  ''' Cd_Cfop here, so a reader that takes columns by position sees a different order than in the
  ''' other selects.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdCfop As Integer,
                                          ByRef CdPessoaUsuaria As Integer,
                                          ByRef NoDespesa As Integer,
                                          ByRef NoSitTributaria As String,
                                          ByRef TxIcms As Decimal) As String

    Dim colunas As New System.Text.StringBuilder
    Dim possuiWhere As Boolean

    colunas.AppendLine("SELECT ")
    colunas.AppendLine("       TributosDespesa.Cd_PessoaUsuaria,")
    colunas.AppendLine("       TributosDespesa.Cd_Cfop,")
    colunas.AppendLine("       TributosDespesa.Ic_Sincronizado,")
    colunas.AppendLine("       TributosDespesa.No_Despesa,")
    colunas.AppendLine("       TributosDespesa.No_SitTributaria,")
    colunas.AppendLine("       TributosDespesa.Tx_Icms,")
    colunas.AppendLine("       TributosDespesa.Vl_Icms,")
    colunas.AppendLine("       TributosDespesa.Vl_TotalItem")
    colunas.AppendLine("FROM   TributosDespesa")

    If CdCfop <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.Cd_Cfop=@CdCfop")
    End If

    If CdPessoaUsuaria <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If NoDespesa <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.No_Despesa=@NoDespesa")
    End If

    If NoSitTributaria.Trim <> "" Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("Upper(TributosDespesa.No_SitTributaria) Like @NoSitTributaria")
    End If

    If TxIcms <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.Tx_Icms=@TxIcms")
    End If

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Returns only the BINARY_CHECKSUM(*) column for the matching rows. A caller can compare it with
  ''' a No_CheckSum read earlier without fetching the data columns. With every filter at default, it
  ''' yields one value per table row.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCfop As Integer,
                                                   ByRef CdPessoaUsuaria As Integer,
                                                   ByRef NoDespesa As Integer,
                                                   ByRef NoSitTributaria As String,
                                                   ByRef TxIcms As Decimal) As String

    Dim colunas As New System.Text.StringBuilder
    Dim possuiWhere As Boolean

    colunas.AppendLine("SELECT ")
    colunas.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    colunas.AppendLine("FROM   TributosDespesa")

    If CdCfop <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.Cd_Cfop=@CdCfop")
    End If

    If CdPessoaUsuaria <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If NoDespesa <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.No_Despesa=@NoDespesa")
    End If

    If NoSitTributaria.Trim <> "" Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("Upper(TributosDespesa.No_SitTributaria) Like @NoSitTributaria")
    End If

    If TxIcms <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TributosDespesa.Tx_Icms=@TxIcms")
    End If

    Return colunas.ToString

  End Function

#End Region 'Consultar

#Region "Gravar"

  ''' <summary>
  ''' All eight columns are written, including the five key columns. The caller therefore supplies
  ''' the full identity of the row, using the underscored parameter names.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("INSERT INTO TributosDespesa")
    colunas.AppendLine("           (Cd_Cfop")
    colunas.AppendLine("           ,Cd_PessoaUsuaria")
    colunas.AppendLine("           ,Ic_Sincronizado")
    colunas.AppendLine("           ,No_Despesa")
    colunas.AppendLine("           ,No_SitTributaria")
    colunas.AppendLine("           ,Tx_Icms")
    colunas.AppendLine("           ,Vl_Icms")
    colunas.AppendLine("           ,Vl_TotalItem)")
    colunas.AppendLine("VALUES")
    colunas.AppendLine("           (@Cd_Cfop")
    colunas.AppendLine("           ,@Cd_PessoaUsuaria")
    colunas.AppendLine("           ,@Ic_Sincronizado")
    colunas.AppendLine("           ,@No_Despesa")
    colunas.AppendLine("           ,@No_SitTributaria")
    colunas.AppendLine("           ,@Tx_Icms")
    colunas.AppendLine("           ,@Vl_Icms")
    colunas.AppendLine("           ,@Vl_TotalItem)")

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Only Ic_Sincronizado, Vl_Icms and Vl_TotalItem change. The five key columns appear only in the
  ''' WHERE, so changing any of them takes a delete followed by an insert. If no row matches all
  ''' five, the statement affects zero rows and raises no error.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("Update TributosDespesa")
    colunas.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
    colunas.AppendLine("      ,Vl_Icms = @Vl_Icms")
    colunas.AppendLine("      ,Vl_TotalItem = @Vl_TotalItem")
    colunas.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
    colunas.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    colunas.AppendLine("       And No_Despesa = @No_Despesa")
    ' No_SitTributaria is compared with = here, not with the upper-cased LIKE used by the selects,
    ' so the bound value must equal the stored one.
    colunas.AppendLine("       And No_SitTributaria = @No_SitTributaria")
    colunas.AppendLine("       And Tx_Icms = @Tx_Icms")

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' All five key parameters are required and must be bound even when zero. Only rows matching
  ''' every one of them are removed.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("DELETE ")
    colunas.AppendLine("FROM   TributosDespesa")
    colunas.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
    colunas.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    colunas.AppendLine("       And No_Despesa = @No_Despesa")
    colunas.AppendLine("       And No_SitTributaria = @No_SitTributaria")
    colunas.AppendLine("       And Tx_Icms = @Tx_Icms")

    Return colunas.ToString

  End Function

#End Region 'Gravar

#Region "PAF"

  ''' <summary>
  ''' Stores in No_CheckSumPAF a checksum of a fixed string literal plus Ic_Sincronizado, Vl_Icms
  ''' and Vl_TotalItem. The key columns stay out of the checksum because they already select the
  ''' row. Running this after a write lets the record validation query return zero for that row.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("Update TributosDespesa")
    colunas.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'," & "Ic_Sincronizado")
    colunas.AppendLine("      ,Vl_Icms")
    colunas.AppendLine("      ,Vl_TotalItem)")
    colunas.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
    colunas.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    colunas.AppendLine("       And No_Despesa = @No_Despesa")
    colunas.AppendLine("       And No_SitTributaria = @No_SitTributaria")
    colunas.AppendLine("       And Tx_Icms = @Tx_Icms")

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' The stored value is the table's row count, not a hash: with 10 rows, No_CheckSum becomes 10.
  ''' Only an existing CheckSumTabela row named 'TributosDespesa' is updated, and nothing changes if
  ''' that row is absent.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("UPDATE CheckSumTabela")
    colunas.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) " & "FROM TributosDespesa)")
    colunas.AppendLine("WHERE  Nm_Tabela = 'TributosDespesa'")

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Subtracts the stored count from the current count: a stored 10 with 12 rows now gives
  ''' Qt_DiferencaCheckSum = 2, and 0 means the counts agree. If CheckSumTabela has no
  ''' 'TributosDespesa' row, the subquery yields NULL and so does the result.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    colunas.AppendLine("                             FROM   CheckSumTabela")
    colunas.AppendLine("                            WHERE  Nm_Tabela = " & "'TributosDespesa') As Qt_DiferencaCheckSum")
    colunas.AppendLine("FROM   " & "TributosDespesa")

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Subtracts a freshly recomputed checksum from the stored one. A result of 0 means the three
  ''' columns still checksum the same, and no row is returned when the key matches nothing. The
  ''' literal and the column list and order must stay identical to
  ''' _selectUpDateCheckSumDeRegistroPAFSQL, or unchanged rows can validate as different.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'," & "Ic_Sincronizado")
    colunas.AppendLine("      ,Vl_Icms")
    colunas.AppendLine("      ,Vl_TotalItem)")
    colunas.AppendLine("FROM   TributosDespesa")
    colunas.AppendLine("WHERE  Cd_Cfop = @Cd_Cfop")
    colunas.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    colunas.AppendLine("       And No_Despesa = @No_Despesa")
    colunas.AppendLine("       And No_SitTributaria = @No_SitTributaria")
    colunas.AppendLine("       And Tx_Icms = @Tx_Icms")

    Return colunas.ToString

  End Function

#End Region 'PAF

End Class
