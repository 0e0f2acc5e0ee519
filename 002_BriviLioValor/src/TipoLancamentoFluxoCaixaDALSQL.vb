''' <summary>
''' Builds SQL text for TipoLancamentoFluxoCaixa, whose update and delete identify a row by the pair
''' Cd_PessoaUsuaria and Cd_TipoLancamentoFluxoCaixa. The general select takes four optional
''' filters, while the other selects take the two key parts. Each filter is added only when its
''' argument is nonzero or non-blank, and later filters are joined with And behind a single WHERE.
''' The selects bind names without underscores, while insert, update and delete use underscored
''' ones. Every method returns a fresh string and keeps no state.
''' </summary>
Friend Class TipoLancamentoFluxoCaixaDALSQL
   Friend Shared Function _consultarSQLSelectIdentificador() As String

      Dim query As New System.Text.StringBuilder

      Return query.ToString()
   End Function
   ''' <summary>
   ''' Filters are tested in parameter order, and the where flag gives the first one present WHERE
   ''' and each later one And. Example: CdPessoaUsuaria 4 and description 'ALUG%' with the rest left
   ''' at default give WHERE, the Cd_PessoaUsuaria test, And, then the LIKE test. With every
   ''' argument at its default, all rows come back. DsTipoLancamentoFluxoCaixa must not be Nothing,
   ''' because .Trim is called on it.
   ''' </summary>
   Friend Shared Function _consultarSQLSelect(Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoLancamentoFluxoCaixa As Integer = 0, Optional ByVal DsTipoLancamentoFluxoCaixa As String = "") As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria,")
      query.AppendLine("       TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa,")
      query.AppendLine("       TipoLancamentoFluxoCaixa.Ds_TipoLancamentoFluxoCaixa,")
      query.AppendLine("       TipoLancamentoFluxoCaixa.Ic_Sincronizado,")
      query.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      query.AppendLine("FROM   TipoLancamentoFluxoCaixa")

      ' Cd_ContaGerencial is filtered on but not selected, so matching rows come back without that
      ' column.
      If CdContaGerencial <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoLancamentoFluxoCaixa.Cd_ContaGerencial=@CdContaGerencial")
      End If
      If CdPessoaUsuaria <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      If CdTipoLancamentoFluxoCaixa <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa=@CdTipoLancamentoFluxoCaixa")
      End If
      ' Whitespace-only text counts as no filter. The column is upper-cased, and the LIKE pattern,
      ' wildcards included, comes wholly from @DsTipoLancamentoFluxoCaixa.
      If DsTipoLancamentoFluxoCaixa.Trim <> "" Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("Upper(TipoLancamentoFluxoCaixa.Ds_TipoLancamentoFluxoCaixa) Like @DsTipoLancamentoFluxoCaixa")
      End If


      Return query.ToString()
   End Function
   ''' <summary>
   ''' Each key part is filtered only when nonzero, so the full key is matched only when both are
   ''' given. Example: CdPessoaUsuaria 0 and CdTipoLancamentoFluxoCaixa 7 produce just the type
   ''' filter, matching type 7 for every user. With both at 0 the whole table is returned. The ByRef
   ''' arguments are only read.
   ''' </summary>
   Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria,")
      query.AppendLine("       TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa,")
      query.AppendLine("       TipoLancamentoFluxoCaixa.Ds_TipoLancamentoFluxoCaixa,")
      query.AppendLine("       TipoLancamentoFluxoCaixa.Ic_Sincronizado,")
      query.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      query.AppendLine("FROM   TipoLancamentoFluxoCaixa")
      If CdPessoaUsuaria <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      If CdTipoLancamentoFluxoCaixa <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa=@CdTipoLancamentoFluxoCaixa")
      End If

      Return query.ToString()
   End Function
   ''' <summary>
   ''' Uses the same filters as _obterSQLSelect but without No_CheckSum. If one key part is 0, a
   ''' returned row shows only that the other part matches somewhere.
   ''' </summary>
   Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria,")
      query.AppendLine("       TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa,")
      query.AppendLine("       TipoLancamentoFluxoCaixa.Ds_TipoLancamentoFluxoCaixa,")
      query.AppendLine("       TipoLancamentoFluxoCaixa.Ic_Sincronizado")
      query.AppendLine("FROM   TipoLancamentoFluxoCaixa")
      If CdPessoaUsuaria <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      If CdTipoLancamentoFluxoCaixa <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa=@CdTipoLancamentoFluxoCaixa")
      End If


      Return query.ToString()
   End Function
   ''' <summary>
   ''' Returns BINARY_CHECKSUM(*) for each matching row. With both key parts given, the caller can
   ''' compare it with the checksum read earlier to see whether that row changed.
   ''' </summary>
   Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      query.AppendLine("FROM   TipoLancamentoFluxoCaixa")
      If CdPessoaUsuaria <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
      End If
      If CdTipoLancamentoFluxoCaixa <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa=@CdTipoLancamentoFluxoCaixa")
      End If


      Return query.ToString()
   End Function
   ''' <summary>
   ''' The caller writes both key parts, together with the description and flag.
   ''' </summary>
   Friend Shared Function _consultarSQLInsert() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("INSERT INTO TipoLancamentoFluxoCaixa")
      query.AppendLine("           (Cd_PessoaUsuaria")
      query.AppendLine("           ,Cd_TipoLancamentoFluxoCaixa")
      query.AppendLine("           ,Ds_TipoLancamentoFluxoCaixa")
      query.AppendLine("           ,Ic_Sincronizado)")
      query.AppendLine("VALUES")
      query.AppendLine("           (@Cd_PessoaUsuaria")
      query.AppendLine("           ,@Cd_TipoLancamentoFluxoCaixa")
      query.AppendLine("           ,@Ds_TipoLancamentoFluxoCaixa")
      query.AppendLine("           ,@Ic_Sincronizado)")
      Return query.ToString()
   End Function
   ''' <summary>
   ''' Both key parts must match, joined by And. Only the description and Ic_Sincronizado change,
   ''' and a pair with no row affects nothing.
   ''' </summary>
   Friend Shared Function _consultarSQLUpdate() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("Update TipoLancamentoFluxoCaixa")
      query.AppendLine("SET    Ds_TipoLancamentoFluxoCaixa = @Ds_TipoLancamentoFluxoCaixa")
      query.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
      query.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      query.AppendLine("       And Cd_TipoLancamentoFluxoCaixa = @Cd_TipoLancamentoFluxoCaixa")
      Return query.ToString()
   End Function
   ''' <summary>
   ''' Both key parts must match for a row to be removed, so an entry under one Cd_PessoaUsuaria is
   ''' not deleted through another's code.
   ''' </summary>
   Friend Shared Function _consultarSQLDelete() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("DELETE ")
      query.AppendLine("FROM   TipoLancamentoFluxoCaixa")
      query.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      query.AppendLine("       And Cd_TipoLancamentoFluxoCaixa = @Cd_TipoLancamentoFluxoCaixa")

      Return query.ToString()
   End Function

End Class
