' Builds SQL Server command texts for the ECFRegistro60Mestre table and returns them as strings
' for callers to run and bind. The four read builders add one equality condition per argument that
' differs from its default: WHERE before the first condition and And before each later one. There
' is no text-pattern filter, and no argument means the whole table. Insert, update, delete and the
' per-row checks identify a row by three columns, Cd_PessoaUsuaria, Dt_Movimento and
' No_Impressora, through underscored parameter names, while the filters use names without
' underscores. Two check pairs, one per row and one per table, each store a value and later return
' stored minus recomputed, so the store must follow every write for a zero result.
Imports System.Text

Friend Class ECFRegistro60MestreDALSQL
   Friend Shared Function _consultarSQLSelectIdentificador() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Returns every data column plus a per-row checksum, filtered by whichever optional arguments
   ''' are set. Example: only DtMovimento given yields the FROM line, WHERE, and the Dt_Movimento
   ''' condition; giving all three yields WHERE and three conditions joined by two And lines. Only
   ''' the parameters for added conditions should be bound.
   ''' </summary>
   Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                              Optional ByVal DtMovimento As Date = Nothing,
                                              Optional ByVal NoImpressora As Byte = 0) As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("SELECT ")
      cSQL.AppendLine("       ECFRegistro60Mestre.Cd_PessoaUsuaria,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Ds_ModeloECF,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Ds_Transferiu,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Dt_Movimento,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Ic_Sincronizado,")
      cSQL.AppendLine("       ECFRegistro60Mestre.No_CupomFiscalFinal,")
      cSQL.AppendLine("       ECFRegistro60Mestre.No_CupomFiscalInicial,")
      cSQL.AppendLine("       ECFRegistro60Mestre.No_Impressora,")
      cSQL.AppendLine("       ECFRegistro60Mestre.No_ReinicioDaOperacao,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Qt_ContReducoes,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Vl_GTotalFinal,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Vl_GTotalInicial,")
      ' BINARY_CHECKSUM(*) covers the entire row, including No_CheckSumPAF and any other column
      ' not in this list.
      cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      cSQL.AppendLine("FROM   ECFRegistro60Mestre")

      ' lWhere is False until the first condition is written; later conditions then get And.
      Dim lWhere As Boolean
   ' A user code of 0 is read as no filter, so code 0 can't be matched through this argument.
   If CdPessoaUsuaria <> 0 Then
      If lWhere = False Then
         cSQL.AppendLine("WHERE    ")
         lWhere = True
      Else
         cSQL.AppendLine("         And ")
      End If
      cSQL.AppendLine("ECFRegistro60Mestre.Cd_PessoaUsuaria=@CdPessoaUsuaria")
   End If
   ' Nothing is the minimum Date value here, so that date means no filter; otherwise the equality
   ' must also match any stored time of day.
   If DtMovimento <> Nothing Then
      If lWhere = False Then
         cSQL.AppendLine("WHERE    ")
         lWhere = True
      Else
         cSQL.AppendLine("         And ")
      End If
      cSQL.AppendLine("ECFRegistro60Mestre.Dt_Movimento=@DtMovimento")
   End If
   ' A Byte Nothing is 0, so printer 0 means no filter.
   If NoImpressora <> Nothing Then
      If lWhere = False Then
         cSQL.AppendLine("WHERE    ")
         lWhere = True
      Else
         cSQL.AppendLine("         And ")
      End If
      cSQL.AppendLine("ECFRegistro60Mestre.No_Impressora=@NoImpressora")
   End If

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Produces the same text as _consultarSQLSelect with all three arguments required. The ByRef
   ''' parameters are only read, never assigned.
   ''' </summary>
   Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                          ByRef DtMovimento As Date,
                                          ByRef NoImpressora As Byte) As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("SELECT ")
      cSQL.AppendLine("       ECFRegistro60Mestre.Cd_PessoaUsuaria,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Ds_ModeloECF,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Ds_Transferiu,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Dt_Movimento,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Ic_Sincronizado,")
      cSQL.AppendLine("       ECFRegistro60Mestre.No_CupomFiscalFinal,")
      cSQL.AppendLine("       ECFRegistro60Mestre.No_CupomFiscalInicial,")
      cSQL.AppendLine("       ECFRegistro60Mestre.No_Impressora,")
      cSQL.AppendLine("       ECFRegistro60Mestre.No_ReinicioDaOperacao,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Qt_ContReducoes,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Vl_GTotalFinal,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Vl_GTotalInicial,")
      cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      cSQL.AppendLine("FROM   ECFRegistro60Mestre")

      Dim lWhere As Boolean
      If CdPessoaUsuaria <> 0 Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Mestre.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      If DtMovimento <> Nothing Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Mestre.Dt_Movimento=@DtMovimento")
      End If
      If NoImpressora <> Nothing Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Mestre.No_Impressora=@NoImpressora")
      End If

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Uses the same filters as _obterSQLSelect, but the column list stops at Vl_GTotalInicial and
   ''' includes no No_CheckSum column.
   ''' </summary>
   Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef DtMovimento As Date,
                                           ByRef NoImpressora As Byte) As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("SELECT ")
      cSQL.AppendLine("       ECFRegistro60Mestre.Cd_PessoaUsuaria,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Ds_ModeloECF,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Ds_Transferiu,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Dt_Movimento,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Ic_Sincronizado,")
      cSQL.AppendLine("       ECFRegistro60Mestre.No_CupomFiscalFinal,")
      cSQL.AppendLine("       ECFRegistro60Mestre.No_CupomFiscalInicial,")
      cSQL.AppendLine("       ECFRegistro60Mestre.No_Impressora,")
      cSQL.AppendLine("       ECFRegistro60Mestre.No_ReinicioDaOperacao,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Qt_ContReducoes,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Vl_GTotalFinal,")
      cSQL.AppendLine("       ECFRegistro60Mestre.Vl_GTotalInicial")
      cSQL.AppendLine("FROM   ECFRegistro60Mestre")

      Dim lWhere As Boolean
      If CdPessoaUsuaria <> 0 Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Mestre.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      If DtMovimento <> Nothing Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Mestre.Dt_Movimento=@DtMovimento")
      End If
      If NoImpressora <> Nothing Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Mestre.No_Impressora=@NoImpressora")
      End If

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Returns only the full-row BINARY_CHECKSUM per matching row. For one row it equals the
   ''' No_CheckSum returned by _consultarSQLSelect and _obterSQLSelect.
   ''' </summary>
   Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                    ByRef DtMovimento As Date,
                                                    ByRef NoImpressora As Byte) As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("SELECT ")
      cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      cSQL.AppendLine("FROM   ECFRegistro60Mestre")

      Dim lWhere As Boolean
      If CdPessoaUsuaria <> 0 Then
         If lWhere = False Then
            cSQL.AppendLine("WHERE    ")
            lWhere = True
         Else
            cSQL.AppendLine("         And ")
         End If
         cSQL.AppendLine("ECFRegistro60Mestre.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
   If DtMovimento <> Nothing Then
      If lWhere = False Then
         cSQL.AppendLine("WHERE    ")
         lWhere = True
      Else
         cSQL.AppendLine("         And ")
      End If
      cSQL.AppendLine("ECFRegistro60Mestre.Dt_Movimento=@DtMovimento")
   End If
   If NoImpressora <> Nothing Then
      If lWhere = False Then
         cSQL.AppendLine("WHERE    ")
         lWhere = True
      Else
         cSQL.AppendLine("         And ")
      End If
      cSQL.AppendLine("ECFRegistro60Mestre.No_Impressora=@NoImpressora")
   End If

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Twelve placeholders, one per column and in column order. No_CheckSumPAF is not set here, so
   ''' the row checksum and the table count must be refreshed after an insert before their checks
   ''' read zero.
   ''' </summary>
   Friend Shared Function _consultarSQLInsert() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("INSERT INTO ECFRegistro60Mestre")
      cSQL.AppendLine("           (Cd_PessoaUsuaria")
      cSQL.AppendLine("           ,Ds_ModeloECF")
      cSQL.AppendLine("           ,Ds_Transferiu")
      cSQL.AppendLine("           ,Dt_Movimento")
      cSQL.AppendLine("           ,Ic_Sincronizado")
      cSQL.AppendLine("           ,No_CupomFiscalFinal")
      cSQL.AppendLine("           ,No_CupomFiscalInicial")
      cSQL.AppendLine("           ,No_Impressora")
      cSQL.AppendLine("           ,No_ReinicioDaOperacao")
      cSQL.AppendLine("           ,Qt_ContReducoes")
      cSQL.AppendLine("           ,Vl_GTotalFinal")
      cSQL.AppendLine("           ,Vl_GTotalInicial)")
      cSQL.AppendLine("VALUES")
      cSQL.AppendLine("           (@Cd_PessoaUsuaria")
      cSQL.AppendLine("           ,@Ds_ModeloECF")
      cSQL.AppendLine("           ,@Ds_Transferiu")
      cSQL.AppendLine("           ,@Dt_Movimento")
      cSQL.AppendLine("           ,@Ic_Sincronizado")
      cSQL.AppendLine("           ,@No_CupomFiscalFinal")
      cSQL.AppendLine("           ,@No_CupomFiscalInicial")
      cSQL.AppendLine("           ,@No_Impressora")
      cSQL.AppendLine("           ,@No_ReinicioDaOperacao")
      cSQL.AppendLine("           ,@Qt_ContReducoes")
      cSQL.AppendLine("           ,@Vl_GTotalFinal")
      cSQL.AppendLine("           ,@Vl_GTotalInicial)")

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Rewrites all nine non-key columns, including Ds_ModeloECF, for the row with the three key
   ''' values; the key itself is never changed here. A key matching no row changes nothing.
   ''' No_CheckSumPAF is not recomputed, so _selectUpDateCheckSumDeRegistroPAFSQL has to follow.
   ''' </summary>
   Friend Shared Function _consultarSQLUpdate() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("Update ECFRegistro60Mestre")
      cSQL.AppendLine("SET    Ds_ModeloECF = @Ds_ModeloECF")
      cSQL.AppendLine("      ,Ds_Transferiu = @Ds_Transferiu")
      cSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
      cSQL.AppendLine("      ,No_CupomFiscalFinal = @No_CupomFiscalFinal")
      cSQL.AppendLine("      ,No_CupomFiscalInicial = @No_CupomFiscalInicial")
      cSQL.AppendLine("      ,No_ReinicioDaOperacao = @No_ReinicioDaOperacao")
      cSQL.AppendLine("      ,Qt_ContReducoes = @Qt_ContReducoes")
      cSQL.AppendLine("      ,Vl_GTotalFinal = @Vl_GTotalFinal")
      cSQL.AppendLine("      ,Vl_GTotalInicial = @Vl_GTotalInicial")
      cSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      cSQL.AppendLine("       And Dt_Movimento = @Dt_Movimento")
      cSQL.AppendLine("       And No_Impressora = @No_Impressora")

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Removes the rows matching all three key values; the stored table count then stays too high
   ''' until _selectUpDateCheckSumDeTabelaPAFSQL runs.
   ''' </summary>
   Friend Shared Function _consultarSQLDelete() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("DELETE ")
      cSQL.AppendLine("FROM   ECFRegistro60Mestre")
      cSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      cSQL.AppendLine("       And Dt_Movimento = @Dt_Movimento")
      cSQL.AppendLine("       And No_Impressora = @No_Impressora")

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Stores in No_CheckSumPAF a checksum of a fixed literal followed by the nine non-key columns
   ''' in this order. _selectValidarCheckSumDeRegistroPAFSQL must use exactly the same literal and
   ''' columns in the same order, or its difference will not be zero even for an unchanged row.
   ''' </summary>
   Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("Update ECFRegistro60Mestre")
      cSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_ModeloECF")
      cSQL.AppendLine("      ,Ds_Transferiu")
      cSQL.AppendLine("      ,Ic_Sincronizado")
      cSQL.AppendLine("      ,No_CupomFiscalFinal")
      cSQL.AppendLine("      ,No_CupomFiscalInicial")
      cSQL.AppendLine("      ,No_ReinicioDaOperacao")
      cSQL.AppendLine("      ,Qt_ContReducoes")
      cSQL.AppendLine("      ,Vl_GTotalFinal")
      cSQL.AppendLine("      ,Vl_GTotalInicial)")
      cSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      cSQL.AppendLine("       And Dt_Movimento = @Dt_Movimento")
      cSQL.AppendLine("       And No_Impressora = @No_Impressora")

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Saves the current row count under the name ECFRegistro60Mestre in CheckSumTabela. If no row
   ''' has that name, nothing is saved.
   ''' </summary>
   Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("UPDATE CheckSumTabela")
      cSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ECFRegistro60Mestre)")
      cSQL.AppendLine("WHERE  Nm_Tabela = 'ECFRegistro60Mestre'")

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Yields the row count minus the saved count as Qt_DiferencaCheckSum. Example: 8 saved and 8
   ''' present gives 0, and 10 present gives 2. If no CheckSumTabela row exists for this table, the
   ''' result is NULL.
   ''' </summary>
   Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
      cSQL.AppendLine("                             FROM   CheckSumTabela")
      cSQL.AppendLine("                            WHERE  Nm_Tabela = 'ECFRegistro60Mestre') As Qt_DiferencaCheckSum")
      cSQL.AppendLine("FROM   ECFRegistro60Mestre")

      Return cSQL.ToString
#End Region
   End Function

   ''' <summary>
   ''' Subtracts a freshly computed checksum of the same literal and nine columns from the stored
   ''' No_CheckSumPAF for one key. The result is 0 when those columns are unchanged since the last
   ''' store, usually non-zero after an edit, NULL if nothing was stored, and no row if the key is
   ''' absent.
   ''' </summary>
   Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
#Region "Query"
      Dim cSQL As New StringBuilder

      cSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_ModeloECF")
      cSQL.AppendLine("      ,Ds_Transferiu")
      cSQL.AppendLine("      ,Ic_Sincronizado")
      cSQL.AppendLine("      ,No_CupomFiscalFinal")
      cSQL.AppendLine("      ,No_CupomFiscalInicial")
      cSQL.AppendLine("      ,No_ReinicioDaOperacao")
      cSQL.AppendLine("      ,Qt_ContReducoes")
      cSQL.AppendLine("      ,Vl_GTotalFinal")
      cSQL.AppendLine("      ,Vl_GTotalInicial)")
      cSQL.AppendLine("FROM   ECFRegistro60Mestre")
      cSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      cSQL.AppendLine("       And Dt_Movimento = @Dt_Movimento")
      cSQL.AppendLine("       And No_Impressora = @No_Impressora")

      Return cSQL.ToString
#End Region
   End Function

End Class
