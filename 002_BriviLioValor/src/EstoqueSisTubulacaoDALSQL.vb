' Builds the SQL text that the data layer runs against the EstoqueSisTubulacao table: row reads,
' existence and checksum probes, insert, update, delete, a six-section stock report and a bulk
' flag update. Each method is Shared and only returns a string; none opens a connection or binds a
' value, so the caller creates parameters whose names match the placeholders in the returned text.
' The select builders share one pattern: a fixed column list, then WHERE filters appended only for
' arguments that differ from their type's default. The checksum statements come in pairs: one
' stores a value and a matching one recomputes it and returns the difference, so the expressions
' in each pair must stay identical.
Imports System.Text

''' <summary>
''' Holds no state; each function builds its text in a local StringBuilder, so the functions can be
''' called in any order without setup.
''' </summary>
Friend Class EstoqueSisTubulacaoDALSQL

#Region "Métodos de inserção, exclusão, atualização e todos os dados"

  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim sql As New StringBuilder

    Return sql.ToString()
  End Function

  Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                                Optional ByVal CdSisTubulacao As Byte = 0, _
                                Optional ByVal DtEstoque As DateTime = Nothing, _
                                Optional ByVal FlCalcFecDiario As Boolean = True) As String

    Dim sql As New StringBuilder

    sql.AppendLine("SELECT ")
    sql.AppendLine("       EstoqueSisTubulacao.Cd_PessoaUsuaria,")
    sql.AppendLine("       EstoqueSisTubulacao.Cd_Produto,")
    sql.AppendLine("       EstoqueSisTubulacao.Cd_SisTubulacao,")
    sql.AppendLine("       EstoqueSisTubulacao.Dt_Estoque,")
    sql.AppendLine("       EstoqueSisTubulacao.Fl_CalcFecDiario,")
    sql.AppendLine("       EstoqueSisTubulacao.Ic_Sincronizado,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Entradas,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Estoque,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_EstoqueAnt,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Perdas,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Saidas,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Sobras,")
    sql.AppendLine("       Produto.Nm_Produto,")
    ' BINARY_CHECKSUM(*) is computed by SQL Server over the columns in the FROM clause, so it
    ' covers the joined Produto row as well as the stock row.
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   EstoqueSisTubulacao")
    ' The inner join leaves out any stock row whose product has no Produto row for the same user,
    ' although _existeSQLSelect, which has no join, would still find it.
    sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
    sql.AppendLine("       And  Produto.Cd_Produto = EstoqueSisTubulacao.Cd_Produto")

    ' FlWhere starts False, so the first filter that applies writes WHERE and each later one
    ' writes And, keeping the clause valid for any subset of filters. Example: CdPessoaUsuaria =
    ' 5, CdSisTubulacao = 0 and a set DtEstoque give WHERE ...Cd_PessoaUsuaria=@CdPessoaUsuaria
    ' And ...Dt_Estoque=@DtEstoque.
    Dim FlWhere As Boolean

    ' For an Int32, comparing with Nothing is comparing with 0, so a user code of 0 cannot be
    ' filtered on; it drops the filter instead.
    If CdPessoaUsuaria <> Nothing Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    ' The Byte default is 0, so system code 0 means no filter; codes 1 to 255 add the condition.
    If CdSisTubulacao <> Nothing Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Cd_SisTubulacao=@CdSisTubulacao")
    End If

    ' Nothing for a DateTime is DateTime.MinValue; any other date adds an exact equality test on
    ' Dt_Estoque.
    If DtEstoque <> Nothing Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Dt_Estoque=@DtEstoque")
    End If

    ' The default is inverted here: the flag filter is added only when False is passed, and then
    ' @FlCalcFecDiario must be bound; passing True, the default, leaves the flag unfiltered.
    If FlCalcFecDiario <> True Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Fl_CalcFecDiario=@FlCalcFecDiario")
    End If

    Return sql.ToString()
  End Function

  ''' <summary>
  ''' Same statement and filter rules as _consultarSQLSelect without the flag filter; the ByRef
  ''' arguments are only read, so the caller's variables come back unchanged.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                        ByRef CdSisTubulacao As Byte, _
                                        ByRef DtEstoque As DateTime) As String
    Dim sql As New StringBuilder

    sql.AppendLine("SELECT ")
    sql.AppendLine("       EstoqueSisTubulacao.Cd_PessoaUsuaria,")
    sql.AppendLine("       EstoqueSisTubulacao.Cd_Produto,")
    sql.AppendLine("       EstoqueSisTubulacao.Cd_SisTubulacao,")
    sql.AppendLine("       EstoqueSisTubulacao.Dt_Estoque,")
    sql.AppendLine("       EstoqueSisTubulacao.Fl_CalcFecDiario,")
    sql.AppendLine("       EstoqueSisTubulacao.Ic_Sincronizado,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Entradas,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Estoque,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_EstoqueAnt,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Perdas,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Saidas,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Sobras,")
    sql.AppendLine("       Produto.Nm_Produto,")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   EstoqueSisTubulacao")
    sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
    sql.AppendLine("       And  Produto.Cd_Produto = EstoqueSisTubulacao.Cd_Produto")

    Dim FlWhere As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdSisTubulacao <> Nothing Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Cd_SisTubulacao=@CdSisTubulacao")
    End If

    If DtEstoque <> Nothing Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Dt_Estoque=@DtEstoque")
    End If

    Return sql.ToString()
  End Function

  ''' <summary>
  ''' Reads the stock columns without the Produto join and without a checksum, so a row is found
  ''' even when its product row is missing. Filters follow the same default-skipping rules as the
  ''' other selects.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                        ByRef CdSisTubulacao As Byte, _
                                        ByRef DtEstoque As DateTime) As String
    Dim sql As New StringBuilder

    sql.AppendLine("SELECT ")
    sql.AppendLine("       EstoqueSisTubulacao.Cd_PessoaUsuaria,")
    sql.AppendLine("       EstoqueSisTubulacao.Cd_Produto,")
    sql.AppendLine("       EstoqueSisTubulacao.Cd_SisTubulacao,")
    sql.AppendLine("       EstoqueSisTubulacao.Dt_Estoque,")
    sql.AppendLine("       EstoqueSisTubulacao.Fl_CalcFecDiario,")
    sql.AppendLine("       EstoqueSisTubulacao.Ic_Sincronizado,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Entradas,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Estoque,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_EstoqueAnt,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Perdas,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Saidas,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Sobras")
    sql.AppendLine("FROM   EstoqueSisTubulacao")

    Dim FlWhere As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdSisTubulacao <> Nothing Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Cd_SisTubulacao=@CdSisTubulacao")
    End If

    If DtEstoque <> Nothing Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Dt_Estoque=@DtEstoque")
    End If

    Return sql.ToString()
  End Function

  ''' <summary>
  ''' Returns only No_CheckSum, built with the same join and filters as _obterSQLSelect, so it can
  ''' be compared with a No_CheckSum read earlier for the same row; a different value shows that
  ''' some column of the stock or product row changed in between.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                        ByRef CdSisTubulacao As Byte, _
                                        ByRef DtEstoque As DateTime) As String
    Dim sql As New StringBuilder

    sql.AppendLine("SELECT ")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   EstoqueSisTubulacao")
    sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
    sql.AppendLine("       And  Produto.Cd_Produto = EstoqueSisTubulacao.Cd_Produto")

    Dim FlWhere As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdSisTubulacao <> Nothing Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Cd_SisTubulacao=@CdSisTubulacao")
    End If

    If DtEstoque <> Nothing Then
      If FlWhere = False Then
        sql.AppendLine("WHERE    ")
        FlWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("EstoqueSisTubulacao.Dt_Estoque=@DtEstoque")
    End If

    Return sql.ToString()
  End Function

  Friend Shared Function _consultarSQLInsert() As String
    Dim sql As New StringBuilder

    sql.AppendLine("INSERT INTO EstoqueSisTubulacao")
    sql.AppendLine("           (Cd_PessoaUsuaria")
    sql.AppendLine("           ,Cd_Produto")
    sql.AppendLine("           ,Cd_SisTubulacao")
    sql.AppendLine("           ,Dt_Estoque")
    sql.AppendLine("           ,Fl_CalcFecDiario")
    sql.AppendLine("           ,Ic_Sincronizado")
    sql.AppendLine("           ,Qt_Entradas")
    sql.AppendLine("           ,Qt_Estoque")
    sql.AppendLine("           ,Qt_EstoqueAnt")
    sql.AppendLine("           ,Qt_Perdas")
    sql.AppendLine("           ,Qt_Saidas")
    sql.AppendLine("           ,Qt_Sobras)")
    sql.AppendLine("VALUES")
    sql.AppendLine("           (@Cd_PessoaUsuaria")
    sql.AppendLine("           ,@Cd_Produto")
    sql.AppendLine("           ,@Cd_SisTubulacao")
    sql.AppendLine("           ,@Dt_Estoque")
    sql.AppendLine("           ,@Fl_CalcFecDiario")
    sql.AppendLine("           ,@Ic_Sincronizado")
    sql.AppendLine("           ,@Qt_Entradas")
    sql.AppendLine("           ,@Qt_Estoque")
    sql.AppendLine("           ,@Qt_EstoqueAnt")
    sql.AppendLine("           ,@Qt_Perdas")
    sql.AppendLine("           ,@Qt_Saidas")
    sql.AppendLine("           ,@Qt_Sobras)")

    Return sql.ToString()
  End Function

  ''' <summary>
  ''' Rewrites every non-key column of the row picked by user, pipe system and date; those three key
  ''' columns are never changed. If no row matches, zero rows are affected and no error is raised.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim sql As New StringBuilder

    sql.AppendLine("Update EstoqueSisTubulacao")
    ' Cd_Produto is not part of the key, so this can move a row to another product; the Produto
    ' join in the selects then returns the new product's name.
    sql.AppendLine("SET    Cd_Produto = @Cd_Produto")
    sql.AppendLine("      ,Fl_CalcFecDiario = @Fl_CalcFecDiario")
    sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    sql.AppendLine("      ,Qt_Entradas = @Qt_Entradas")
    sql.AppendLine("      ,Qt_Estoque = @Qt_Estoque")
    sql.AppendLine("      ,Qt_EstoqueAnt = @Qt_EstoqueAnt")
    sql.AppendLine("      ,Qt_Perdas = @Qt_Perdas")
    sql.AppendLine("      ,Qt_Saidas = @Qt_Saidas")
    sql.AppendLine("      ,Qt_Sobras = @Qt_Sobras")
    sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    sql.AppendLine("       And Cd_SisTubulacao = @Cd_SisTubulacao")
    sql.AppendLine("       And Dt_Estoque = @Dt_Estoque")

    Return sql.ToString()
  End Function

  ''' <summary>
  ''' Removes the rows matching the full three-part key. CheckSumTabela is not touched, so until
  ''' _selectUpDateCheckSumDeTabelaPAFSQL runs, the table validation returns -1 for each deleted
  ''' row.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String
    Dim sql As New StringBuilder

    sql.AppendLine("DELETE ")
    sql.AppendLine("FROM   EstoqueSisTubulacao")
    sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    sql.AppendLine("       And Cd_SisTubulacao = @Cd_SisTubulacao")
    sql.AppendLine("       And Dt_Estoque = @Dt_Estoque")

    Return sql.ToString()
  End Function

  ''' <summary>
  ''' Stores in No_CheckSumPAF a checksum of the fixed literal followed by the nine non-key columns
  ''' of the row picked by the three key parameters. The key columns are not in the checksum; they
  ''' only select the row.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    Dim sql As New StringBuilder

    sql.AppendLine("Update EstoqueSisTubulacao")
    ' The literal and the column list, in this order, must match
    ' _selectValidarCheckSumDeRegistroPAFSQL exactly, because BINARY_CHECKSUM depends on every
    ' argument and its position; any difference makes validation nonzero for every row.
    sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', Cd_Produto")
    sql.AppendLine("      ,Fl_CalcFecDiario")
    sql.AppendLine("      ,Ic_Sincronizado")
    sql.AppendLine("      ,Qt_Entradas")
    sql.AppendLine("      ,Qt_Estoque")
    sql.AppendLine("      ,Qt_EstoqueAnt")
    sql.AppendLine("      ,Qt_Perdas")
    sql.AppendLine("      ,Qt_Saidas")
    sql.AppendLine("      ,Qt_Sobras)")
    sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    sql.AppendLine("       And Cd_SisTubulacao = @Cd_SisTubulacao")
    sql.AppendLine("       And Dt_Estoque = @Dt_Estoque")

    Return sql.ToString()
  End Function

  ''' <summary>
  ''' The table-level value is a row count, not a hash: if EstoqueSisTubulacao holds 120 rows when
  ''' this runs, the table's No_CheckSum becomes 120. Only an existing CheckSumTabela row is
  ''' updated; if the Nm_Tabela entry is missing, nothing is written.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    Dim sql As New StringBuilder

    sql.AppendLine("UPDATE CheckSumTabela")
    sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM EstoqueSisTubulacao)")
    sql.AppendLine("WHERE  Nm_Tabela = 'EstoqueSisTubulacao'")

    Return sql.ToString()
  End Function

  ''' <summary>
  ''' Returns the current row count minus the stored count, so 0 means the count matches the last
  ''' refresh. Example: stored 120 and one row inserted since gives 121 - 120 = 1; one row deleted
  ''' gives -1.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    Dim sql As New StringBuilder

    ' If CheckSumTabela has no entry for this table, the scalar subquery is NULL and so is
    ' Qt_DiferencaCheckSum; with more than one entry SQL Server raises a subquery error.
    sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    sql.AppendLine("                             FROM   CheckSumTabela")
    sql.AppendLine("                            WHERE  Nm_Tabela = 'EstoqueSisTubulacao') As Qt_DiferencaCheckSum")
    sql.AppendLine("FROM   EstoqueSisTubulacao")

    Return sql.ToString()
  End Function

  ''' <summary>
  ''' Returns stored minus recomputed checksum for one row; 0 means the nine non-key columns match
  ''' what was stored, and any other value shows a change made without refreshing the stored
  ''' checksum. No row comes back when the key does not exist, and the result column has no alias.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    Dim sql As New StringBuilder

    sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca', Cd_Produto")
    sql.AppendLine("      ,Fl_CalcFecDiario")
    sql.AppendLine("      ,Ic_Sincronizado")
    sql.AppendLine("      ,Qt_Entradas")
    sql.AppendLine("      ,Qt_Estoque")
    sql.AppendLine("      ,Qt_EstoqueAnt")
    sql.AppendLine("      ,Qt_Perdas")
    sql.AppendLine("      ,Qt_Saidas")
    sql.AppendLine("      ,Qt_Sobras)")
    sql.AppendLine("FROM   EstoqueSisTubulacao")
    sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    sql.AppendLine("       And Cd_SisTubulacao = @Cd_SisTubulacao")
    sql.AppendLine("       And Dt_Estoque = @Dt_Estoque")

    Return sql.ToString()
  End Function

#End Region

#Region "Métodos proprios"

#Region "Função principal"

  Friend Shared Function _selectEstoqueSistubulacaoSQL(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As String
    Dim sql As New StringBuilder

    ' Sums Qt_Entradas per product across all pipe systems and days in the range; grouping by both
    ' copies of Cd_Produto still gives one row per product, because the join makes them equal.
    sql.AppendLine("SELECT 'COMPRAS' As Ds_Titulo,")
    sql.AppendLine("        Produto.Cd_Produto,")
    sql.AppendLine("        Produto.Nm_Produto,")
    sql.AppendLine("        SUM(EstoqueSisTubulacao.Qt_Entradas) As Qt_Estoque")
    sql.AppendLine("FROM    EstoqueSisTubulacao")
    sql.AppendLine("        INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
    sql.AppendLine("                                And Produto.Cd_Produto = EstoqueSisTubulacao.Cd_Produto")
    sql.AppendLine("WHERE EstoqueSisTubulacao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    sql.AppendLine("      And EstoqueSisTubulacao.Dt_Estoque Between @DtInicial and @DtFinal")
    sql.AppendLine("GROUP BY EstoqueSisTubulacao.Cd_PessoaUsuaria,")
    sql.AppendLine("         EstoqueSisTubulacao.Cd_Produto,")
    sql.AppendLine("         Produto.Cd_Produto,")
    sql.AppendLine("         Produto.Nm_Produto")
    sql.AppendLine("")
    sql.AppendLine("UNION ALL")
    sql.AppendLine("")
    ' Same grouping as the COMPRAS section, summing Qt_Saidas instead.
    sql.AppendLine("SELECT  'VENDAS' As Ds_Titulo,")
    sql.AppendLine("         Produto.Cd_Produto,")
    sql.AppendLine("         Produto.Nm_Produto,")
    sql.AppendLine("         SUM(EstoqueSisTubulacao.Qt_Saidas) As Qt_Estoque")
    sql.AppendLine("FROM     EstoqueSisTubulacao")
    sql.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
    sql.AppendLine("                                 And Produto.Cd_Produto = EstoqueSisTubulacao.Cd_Produto")
    sql.AppendLine("WHERE    EstoqueSisTubulacao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    sql.AppendLine("         And EstoqueSisTubulacao.Dt_Estoque Between @DtInicial and @DtFinal")
    sql.AppendLine("GROUP BY EstoqueSisTubulacao.Cd_PessoaUsuaria,")
    sql.AppendLine("          EstoqueSisTubulacao.Cd_Produto,")
    sql.AppendLine("          Produto.Cd_Produto,")
    sql.AppendLine("          Produto.Nm_Produto")
    sql.AppendLine("")
    sql.AppendLine("UNION ALL")
    sql.AppendLine("")
    sql.AppendLine("SELECT   '+SOBRAS/-PERDAS' As Ds_Titulo,")
    sql.AppendLine("          Produto.Cd_Produto,")
    sql.AppendLine("          Produto.Nm_Produto,")
    ' Surplus minus losses per product: Qt_Sobras totalling 3 and Qt_Perdas totalling 5 give -2.
    sql.AppendLine("          SUM(EstoqueSisTubulacao.Qt_Sobras) - SUM(EstoqueSisTubulacao.Qt_Perdas) As Qt_Estoque")
    sql.AppendLine("FROM      EstoqueSisTubulacao")
    sql.AppendLine("          INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
    sql.AppendLine("                                  And Produto.Cd_Produto = EstoqueSisTubulacao.Cd_Produto")
    sql.AppendLine("WHERE     EstoqueSisTubulacao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    sql.AppendLine("          And EstoqueSisTubulacao.Dt_Estoque Between @DtInicial and @DtFinal")
    sql.AppendLine("GROUP BY  EstoqueSisTubulacao.Cd_PessoaUsuaria,")
    sql.AppendLine("          EstoqueSisTubulacao.Cd_Produto,")
    sql.AppendLine("          Produto.Cd_Produto,")
    sql.AppendLine("          Produto.Nm_Produto")
    sql.AppendLine("")
    sql.AppendLine("UNION ALL")
    sql.AppendLine("")
    ' This section reads Abastecimento, not the stock table: only rows with Ic_Afericao other than
    ' 0 count, and IsNull turns a NULL Qt_Litros sum into 0.
    sql.AppendLine("SELECT   'AFERICOES' As Ds_Titulo,")
    sql.AppendLine("          Produto.Cd_Produto,")
    sql.AppendLine("          Produto.Nm_Produto,")
    sql.AppendLine("          IsNull(Sum(Qt_Litros), 0) As Qt_Estoque")
    sql.AppendLine("FROM      Abastecimento")
    sql.AppendLine("          INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
    sql.AppendLine("                                  And Produto.Cd_Produto = Abastecimento.Cd_Produto")
    sql.AppendLine("WHERE     Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' Dt_Termino is cut to its date before the range test, so a record ending at any hour of the
    ' @DtFinal day still counts.
    sql.AppendLine("          And Convert(Date,Abastecimento.Dt_Termino) Between @DtInicial and @DtFinal")
    sql.AppendLine("          And Abastecimento.Ic_Afericao <> 0")
    sql.AppendLine("GROUP BY  Produto.Cd_Produto,")
    sql.AppendLine("          Produto.Nm_Produto")
    sql.AppendLine("")
    sql.AppendLine("UNION ALL")
    sql.AppendLine("")
    ' One row per product and pipe system: the name gets ' - ' plus the trimmed system name, and
    ' the value is the latest Qt_Estoque for that product and system, found by TOP 1 with
    ' Dt_Estoque descending.
    sql.AppendLine("SELECT  'ESTOQUE ATUAL' As Ds_Titulo,")
    sql.AppendLine("         Produto.Cd_Produto,")
    sql.AppendLine("         Produto.Nm_Produto + ' - ' + RTrim(SisTubulacao.Nm_SisTubulacao) As Nm_Produto,")
    sql.AppendLine("         (SELECT TOP 1")
    sql.AppendLine("                 Fechamento.Qt_Estoque")
    sql.AppendLine("          FROM   EstoqueSisTubulacao As Fechamento")
    sql.AppendLine("          WHERE  Fechamento.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
    sql.AppendLine("                 And Fechamento.Cd_Produto = EstoqueSisTubulacao.Cd_Produto")
    sql.AppendLine("                 And Fechamento.Cd_SisTubulacao = EstoqueSisTubulacao.Cd_SisTubulacao")
    ' The cutoff is the server's current date, not @DtFinal, so this value ignores the report
    ' range; the range only decides which product and system pairs appear.
    sql.AppendLine("                 And Fechamento.Dt_Estoque <= Convert(Date,GetDate())")
    sql.AppendLine("          ORDER BY Fechamento.Dt_Estoque DESC) As Qt_Estoque")
    sql.AppendLine("FROM     EstoqueSisTubulacao")
    sql.AppendLine("         INNER  JOIN SisTubulacao ON SisTubulacao.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
    sql.AppendLine("                                 And SisTubulacao.Cd_SisTubulacao = EstoqueSisTubulacao.Cd_SisTubulacao")
    sql.AppendLine("         INNER  JOIN Produto ON Produto.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
    sql.AppendLine("                            And Produto.Cd_Produto = EstoqueSisTubulacao.Cd_Produto")
    sql.AppendLine("         WHERE  EstoqueSisTubulacao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    sql.AppendLine("                 And EstoqueSisTubulacao.Dt_Estoque Between @DtInicial and @DtFinal")
    sql.AppendLine("GROUP BY EstoqueSisTubulacao.Cd_PessoaUsuaria,")
    sql.AppendLine("         EstoqueSisTubulacao.Cd_Produto,")
    sql.AppendLine("         EstoqueSisTubulacao.Cd_SisTubulacao,")
    sql.AppendLine("         SisTubulacao.Nm_SisTubulacao,")
    sql.AppendLine("         Produto.Cd_Produto,")
    sql.AppendLine("         Produto.Nm_Produto")
    sql.AppendLine("")
    sql.AppendLine("UNION ALL")
    sql.AppendLine("")
    ' Latest stock divided by Produto.Qt_Venda: with stock 3000 and Qt_Venda 500 the value is 6.
    ' Qt_Venda 0 returns the stock itself instead of dividing by zero, and a negative Qt_Venda
    ' matches neither branch, so the CASE yields NULL.
    sql.AppendLine("SELECT 'ESTOQUE X DIAS' As Ds_Titulo,")
    sql.AppendLine("        Produto.Cd_Produto,")
    sql.AppendLine("        Produto.Nm_Produto,")
    sql.AppendLine("        Case When Produto.Qt_Venda = 0 then (SELECT TOP 1")
    sql.AppendLine("                                                    Fechamento.Qt_Estoque")
    sql.AppendLine("                                             FROM   EstoqueSisTubulacao As Fechamento")
    ' Unlike the ESTOQUE ATUAL subquery, this one filters by user and product only, so the latest
    ' row it takes may come from any pipe system of the product.
    sql.AppendLine("                                             WHERE  Fechamento.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
    sql.AppendLine("                                                    And Fechamento.Cd_Produto = EstoqueSisTubulacao.Cd_Produto")
    sql.AppendLine("                                                    And Fechamento.Dt_Estoque <= Convert(Date,GetDate())")
    sql.AppendLine("                                            ORDER BY Fechamento.Dt_Estoque DESC)")
    sql.AppendLine("             When Produto.Qt_Venda > 0 Then (SELECT TOP 1")
    sql.AppendLine("                                                    Fechamento.Qt_Estoque")
    sql.AppendLine("                                             FROM   EstoqueSisTubulacao As Fechamento")
    sql.AppendLine("                                             WHERE  Fechamento.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
    sql.AppendLine("                                                    And Fechamento.Cd_Produto = EstoqueSisTubulacao.Cd_Produto")
    sql.AppendLine("                                                    And Fechamento.Dt_Estoque <= Convert(Date,GetDate())")
    sql.AppendLine("                                             ORDER BY Fechamento.Dt_Estoque DESC) / Produto.Qt_Venda")
    sql.AppendLine("      End As Qt_Estoque")
    sql.AppendLine("FROM    EstoqueSisTubulacao")
    sql.AppendLine("        INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria")
    sql.AppendLine("                                And Produto.Cd_Produto = EstoqueSisTubulacao.Cd_Produto")
    sql.AppendLine("WHERE   EstoqueSisTubulacao.Cd_PessoaUsuaria =@CdPessoaUsuaria")
    sql.AppendLine("        And EstoqueSisTubulacao.Dt_Estoque Between @DtInicial and @DtFinal")
    sql.AppendLine("GROUP BY EstoqueSisTubulacao.Cd_PessoaUsuaria,")
    sql.AppendLine("        EstoqueSisTubulacao.Cd_Produto,")
    sql.AppendLine("        Produto.Cd_Produto,")
    sql.AppendLine("        Produto.Nm_Produto,")
    sql.AppendLine("        Produto.Qt_Venda")

    Return sql.ToString()
  End Function

#End Region

#Region "Dados utilizados em outras transações"

  'Obter o estoque atual e o estoque acumulado
  Friend Shared Function _estoqueParaSistemaDeTubulacaoSQL() As String
    ' Selects one user's rows for one pipe system on one day; the caller binds @CdPessoaUsuaria,
    ' @CdSisTubulacao and @DtLmc.
    Dim sql As New StringBuilder

    sql.AppendLine("SELECT ")
    sql.AppendLine("       EstoqueSisTubulacao.Cd_PessoaUsuaria,")
    sql.AppendLine("       EstoqueSisTubulacao.Cd_Produto,")
    sql.AppendLine("       EstoqueSisTubulacao.Cd_SisTubulacao,")
    sql.AppendLine("       EstoqueSisTubulacao.Dt_Estoque,")
    sql.AppendLine("       EstoqueSisTubulacao.Fl_CalcFecDiario,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Entradas,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Estoque,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_EstoqueAnt,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Perdas,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Saidas,")
    sql.AppendLine("       EstoqueSisTubulacao.Qt_Sobras")
    sql.AppendLine("FROM   EstoqueSisTubulacao")
    sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' Converting Dt_Estoque to Date makes any time of day on @DtLmc match, unlike the exact
    ' Dt_Estoque equality in the key-based statements.
    sql.AppendLine("       And Convert(Date,Dt_Estoque) = @DtLmc")
    sql.AppendLine("       And Cd_SisTubulacao = @CdSisTubulacao")
    sql.AppendLine("")

    Return sql.ToString()
  End Function

#End Region

#End Region

  Friend Shared Function _atualizarCalculoFechamentoDiarioNoEstoqueSisTubulacaoSQL() As String
    Dim sql As New StringBuilder

    sql.AppendLine("Update EstoqueSisTubulacao")
    sql.AppendLine("Set    Fl_CalcFecDiario = @FlCalcFecDiario")
    sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' If FechamentoDiario has no row for the user, the subquery is NULL, the comparison is unknown
    ' and no row is updated; more than one row for the user makes SQL Server raise a subquery
    ' error.
    sql.AppendLine("       And Dt_Estoque > (SELECT Dt_FechamentoFiscal")
    sql.AppendLine("                         From   FechamentoDiario")
    sql.AppendLine("                         WHERE  FechamentoDiario.Cd_PessoaUsuaria = EstoqueSisTubulacao.Cd_PessoaUsuaria)")
    sql.AppendLine("")

    Return sql.ToString()
  End Function

End Class
