' Builds SQL Server command texts for the ECFRegistro60Analitico table and returns them as
' strings; no method runs them or binds their parameters. The four read builders share one filter
' scheme: each argument left at its default adds no condition, and each other argument adds one
' equality or LIKE condition. Only the first added condition gets WHERE and each later one gets
' And. Insert, update, delete and the per-row checks identify a row by Cd_PessoaUsuaria,
' Ds_TipoRegistro, Dt_Movimento and No_Impressora, bound through underscored names such as
' @Cd_PessoaUsuaria, while the filters bind @CdPessoaUsuaria-style names, so callers must bind
' different names per text. Each integrity check is a pair: an update that stores a value and a
' select that returns stored minus recomputed, which is zero only if the store ran after the last
' write.
Imports System.Text

Friend Class ECFRegistro60AnaliticoDALSQL
   Friend Shared Function _consultarSQLSelectIdentificador() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Returns all data columns plus a per-row checksum, narrowed by whichever optional arguments
   ''' differ from their defaults; with no arguments it reads the whole table. Example:
   ''' CdPessoaUsuaria = 5, DsTipoRegistro = "", DtMovimento omitted, NoImpressora = 2 gives, after
   ''' the FROM line, WHERE, the Cd_PessoaUsuaria condition, And, then the No_Impressora condition,
   ''' each on its own line. Only the parameters whose conditions were added should be bound.
   ''' </summary>
   Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                              Optional ByVal DsTipoRegistro As String = "",
                                              Optional ByVal DtMovimento As Date = Nothing,
                                              Optional ByVal NoImpressora As Byte = 0) As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("SELECT ")
      cSQL.AppendLine("       ECFRegistro60Analitico.Cd_PessoaUsuaria,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Ds_TipoRegistro,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Ds_Transferiu,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Dt_Movimento,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Ic_Sincronizado,")
      cSQL.AppendLine("       ECFRegistro60Analitico.No_Impressora,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Vl_Cancelamentos,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Vl_Descontos,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Vl_PorAliquota,")
      ' BINARY_CHECKSUM(*) is taken over every column of the row, including columns not listed
      ' here such as No_CheckSumPAF, so it changes when any column changes.
      cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      cSQL.AppendLine("FROM   ECFRegistro60Analitico")

      ' lWhere starts False and records whether WHERE has been written, so the second and later
      ' conditions get And instead.
      Dim lWhere As Boolean
   ' A user code of 0 means no filter on that column, so rows with code 0 can't be selected by
   ' this argument.
   If CdPessoaUsuaria <> 0 Then
      If lWhere = False Then
         cSQL.AppendLine("WHERE    ")
         lWhere = True
      Else
         cSQL.AppendLine("         And ")
      End If
      cSQL.AppendLine("ECFRegistro60Analitico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
   End If
   ' DsTipoRegistro must not be Nothing, because Trim is called on it; an empty or all-space value
   ' skips the filter.
   If DsTipoRegistro.Trim <> "" Then
      If lWhere = False Then
         cSQL.AppendLine("WHERE    ")
         lWhere = True
      Else
         cSQL.AppendLine("         And ")
      End If
      ' The column is upper-cased before the LIKE, and no wildcard characters are added here, so
      ' any pattern characters must come from the bound value.
      cSQL.AppendLine("Upper(ECFRegistro60Analitico.Ds_TipoRegistro) Like @DsTipoRegistro")
   End If
   ' Nothing for a Date is the minimum Date value, which therefore means no filter; the match is
   ' by equality, so a stored time of day must match the bound value as well.
   If DtMovimento <> Nothing Then
      If lWhere = False Then
         cSQL.AppendLine("WHERE    ")
         lWhere = True
      Else
         cSQL.AppendLine("         And ")
      End If
      cSQL.AppendLine("ECFRegistro60Analitico.Dt_Movimento=@DtMovimento")
   End If
   ' Nothing for a Byte is 0, so printer number 0 means no filter, like the user code.
   If NoImpressora <> Nothing Then
      If lWhere = False Then
         cSQL.AppendLine("WHERE    ")
         lWhere = True
      Else
         cSQL.AppendLine("         And ")
      End If
      cSQL.AppendLine("ECFRegistro60Analitico.No_Impressora=@NoImpressora")
   End If

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Produces the same text as _consultarSQLSelect, but all four arguments are required. They are
   ''' declared ByRef yet only read, so the caller's variables are left unchanged.
   ''' </summary>
   Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                          ByRef DsTipoRegistro As String,
                                          ByRef DtMovimento As Date,
                                          ByRef NoImpressora As Byte) As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("SELECT ")
      cSQL.AppendLine("       ECFRegistro60Analitico.Cd_PessoaUsuaria,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Ds_TipoRegistro,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Ds_Transferiu,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Dt_Movimento,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Ic_Sincronizado,")
      cSQL.AppendLine("       ECFRegistro60Analitico.No_Impressora,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Vl_Cancelamentos,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Vl_Descontos,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Vl_PorAliquota,")
      cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      cSQL.AppendLine("FROM   ECFRegistro60Analitico")

      Dim lWhere As Boolean
      If CdPessoaUsuaria <> 0 Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Analitico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      If DsTipoRegistro.Trim <> "" Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("Upper(ECFRegistro60Analitico.Ds_TipoRegistro) Like @DsTipoRegistro")
      End If
      If DtMovimento <> Nothing Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Analitico.Dt_Movimento=@DtMovimento")
      End If
      If NoImpressora <> Nothing Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Analitico.No_Impressora=@NoImpressora")
      End If

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Uses the same filters as _obterSQLSelect, but the column list ends at Vl_PorAliquota with no
   ''' No_CheckSum column, so readers of its result must not ask for that column.
   ''' </summary>
   Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef DsTipoRegistro As String,
                                           ByRef DtMovimento As Date,
                                           ByRef NoImpressora As Byte) As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("SELECT ")
      cSQL.AppendLine("       ECFRegistro60Analitico.Cd_PessoaUsuaria,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Ds_TipoRegistro,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Ds_Transferiu,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Dt_Movimento,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Ic_Sincronizado,")
      cSQL.AppendLine("       ECFRegistro60Analitico.No_Impressora,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Vl_Cancelamentos,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Vl_Descontos,")
      cSQL.AppendLine("       ECFRegistro60Analitico.Vl_PorAliquota")
      cSQL.AppendLine("FROM   ECFRegistro60Analitico")

      Dim lWhere As Boolean
      If CdPessoaUsuaria <> 0 Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Analitico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      If DsTipoRegistro.Trim <> "" Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("Upper(ECFRegistro60Analitico.Ds_TipoRegistro) Like @DsTipoRegistro")
      End If
      If DtMovimento <> Nothing Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Analitico.Dt_Movimento=@DtMovimento")
      End If
      If NoImpressora <> Nothing Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Analitico.No_Impressora=@NoImpressora")
      End If

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Returns only BINARY_CHECKSUM(*) for each matching row under the same filters. For a given row
   ''' it yields the same value as the No_CheckSum column of _consultarSQLSelect and
   ''' _obterSQLSelect, since all three compute it over the same full row.
   ''' </summary>
   Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                    ByRef DsTipoRegistro As String,
                                                    ByRef DtMovimento As Date,
                                                    ByRef NoImpressora As Byte) As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("SELECT ")
      cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      cSQL.AppendLine("FROM   ECFRegistro60Analitico")

      Dim lWhere As Boolean
      If CdPessoaUsuaria <> 0 Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Analitico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
   If DsTipoRegistro.Trim <> "" Then
      If lWhere = False Then
         cSQL.AppendLine("WHERE    ")
         lWhere = True
      Else
         cSQL.AppendLine("         And ")
      End If
      cSQL.AppendLine("Upper(ECFRegistro60Analitico.Ds_TipoRegistro) Like @DsTipoRegistro")
   End If
   If DtMovimento <> Nothing Then
      If lWhere = False Then
         cSQL.AppendLine("WHERE    ")
         lWhere = True
      Else
         cSQL.AppendLine("         And ")
      End If
      cSQL.AppendLine("ECFRegistro60Analitico.Dt_Movimento=@DtMovimento")
   End If
   If NoImpressora <> Nothing Then
      If lWhere = False Then
         cSQL.AppendLine("WHERE    ")
         lWhere = True
      Else
         cSQL.AppendLine("         And ")
      End If
      cSQL.AppendLine("ECFRegistro60Analitico.No_Impressora=@NoImpressora")
   End If

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' One placeholder per column, in the same order as the column list. No_CheckSumPAF is not
   ''' written here, so _selectUpDateCheckSumDeRegistroPAFSQL must run for the new key before
   ''' _selectValidarCheckSumDeRegistroPAFSQL can return zero. The stored count must also be
   ''' refreshed by _selectUpDateCheckSumDeTabelaPAFSQL.
   ''' </summary>
   Friend Shared Function _consultarSQLInsert() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("INSERT INTO ECFRegistro60Analitico")
      cSQL.AppendLine("           (Cd_PessoaUsuaria")
      cSQL.AppendLine("           ,Ds_TipoRegistro")
      cSQL.AppendLine("           ,Ds_Transferiu")
      cSQL.AppendLine("           ,Dt_Movimento")
      cSQL.AppendLine("           ,Ic_Sincronizado")
      cSQL.AppendLine("           ,No_Impressora")
      cSQL.AppendLine("           ,Vl_Cancelamentos")
      cSQL.AppendLine("           ,Vl_Descontos")
      cSQL.AppendLine("           ,Vl_PorAliquota)")
      cSQL.AppendLine("VALUES")
      cSQL.AppendLine("           (@Cd_PessoaUsuaria")
      cSQL.AppendLine("           ,@Ds_TipoRegistro")
      cSQL.AppendLine("           ,@Ds_Transferiu")
      cSQL.AppendLine("           ,@Dt_Movimento")
      cSQL.AppendLine("           ,@Ic_Sincronizado")
      cSQL.AppendLine("           ,@No_Impressora")
      cSQL.AppendLine("           ,@Vl_Cancelamentos")
      cSQL.AppendLine("           ,@Vl_Descontos")
      cSQL.AppendLine("           ,@Vl_PorAliquota)")

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Changes only the five non-key columns; the four key columns appear only in WHERE, so this
   ''' text can't change a row's identity, and a key matching no row updates nothing without raising
   ''' an error. No_CheckSumPAF is left as it was, so the stored row checksum no longer matches
   ''' until it is refreshed.
   ''' </summary>
   Friend Shared Function _consultarSQLUpdate() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("Update ECFRegistro60Analitico")
      cSQL.AppendLine("SET    Ds_Transferiu = @Ds_Transferiu")
      cSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
      cSQL.AppendLine("      ,Vl_Cancelamentos = @Vl_Cancelamentos")
      cSQL.AppendLine("      ,Vl_Descontos = @Vl_Descontos")
      cSQL.AppendLine("      ,Vl_PorAliquota = @Vl_PorAliquota")
      cSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      cSQL.AppendLine("       And Ds_TipoRegistro = @Ds_TipoRegistro")
      cSQL.AppendLine("       And Dt_Movimento = @Dt_Movimento")
      cSQL.AppendLine("       And No_Impressora = @No_Impressora")

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Removes every row whose four key columns all equal the bound values. Afterwards the count
   ''' stored in CheckSumTabela is one or more too high until _selectUpDateCheckSumDeTabelaPAFSQL
   ''' runs.
   ''' </summary>
   Friend Shared Function _consultarSQLDelete() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("DELETE ")
      cSQL.AppendLine("FROM   ECFRegistro60Analitico")
      cSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      cSQL.AppendLine("       And Ds_TipoRegistro = @Ds_TipoRegistro")
      cSQL.AppendLine("       And Dt_Movimento = @Dt_Movimento")
      cSQL.AppendLine("       And No_Impressora = @No_Impressora")

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed literal followed by the five non-key
   ''' columns, for the given key. The literal, the columns and their order must stay identical to
   ''' _selectValidarCheckSumDeRegistroPAFSQL, because the checksum depends on both values and
   ''' argument order. Changing one list without the other makes every check non-zero.
   ''' </summary>
   Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("Update ECFRegistro60Analitico")
      cSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_Transferiu")
      cSQL.AppendLine("      ,Ic_Sincronizado")
      cSQL.AppendLine("      ,Vl_Cancelamentos")
      cSQL.AppendLine("      ,Vl_Descontos")
      cSQL.AppendLine("      ,Vl_PorAliquota)")
      cSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      cSQL.AppendLine("       And Ds_TipoRegistro = @Ds_TipoRegistro")
      cSQL.AppendLine("       And Dt_Movimento = @Dt_Movimento")
      cSQL.AppendLine("       And No_Impressora = @No_Impressora")

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Stores the table's current row count, not a content hash, in the CheckSumTabela row named for
   ''' this table. If that row does not exist, nothing is updated. Count(*) already yields 0 for an
   ''' empty table.
   ''' </summary>
   Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("UPDATE CheckSumTabela")
      cSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ECFRegistro60Analitico)")
      cSQL.AppendLine("WHERE  Nm_Tabela = 'ECFRegistro60Analitico'")

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Returns the current row count minus the stored count as Qt_DiferencaCheckSum. Example: the
   ''' stored count is 10, then three inserts run without a refresh, so the result is 3; one
   ''' unrefreshed delete from 10 gives -1. If CheckSumTabela has no row for this table, the
   ''' subquery is NULL and so is the result.
   ''' </summary>
   Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
      cSQL.AppendLine("                             FROM   CheckSumTabela")
      cSQL.AppendLine("                            WHERE  Nm_Tabela = 'ECFRegistro60Analitico') As Qt_DiferencaCheckSum")
      cSQL.AppendLine("FROM   ECFRegistro60Analitico")

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Returns the stored No_CheckSumPAF minus the checksum recomputed the same way, for the row of
   ''' the given key. It is 0 when those five columns are unchanged since the last store, and
   ''' usually non-zero after a change, since different contents can share one checksum. It returns
   ''' no row for an absent key and NULL while No_CheckSumPAF is NULL.
   ''' </summary>
   Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_Transferiu")
      cSQL.AppendLine("      ,Ic_Sincronizado")
      cSQL.AppendLine("      ,Vl_Cancelamentos")
      cSQL.AppendLine("      ,Vl_Descontos")
      cSQL.AppendLine("      ,Vl_PorAliquota)")
      cSQL.AppendLine("FROM   ECFRegistro60Analitico")
      cSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      cSQL.AppendLine("       And Ds_TipoRegistro = @Ds_TipoRegistro")
      cSQL.AppendLine("       And Dt_Movimento = @Dt_Movimento")
      cSQL.AppendLine("       And No_Impressora = @No_Impressora")

      Return cSQL.ToString
#End Region
   End Function

End Class
