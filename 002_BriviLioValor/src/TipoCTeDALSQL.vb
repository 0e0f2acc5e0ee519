Friend Class TipoCTeDALSQL

#Region "Consultas"
  ''' <summary>
  ''' Rotina que contem o comando SQL com os campos da chave de um flxegistro
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim strRetorno As New System.Text.StringBuilder

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL para retornar os dados de uma tabela.
  ''' </summary>
  ''' <param name="CdPessoaUsuaria"></param>
  ''' <param name="CdTipoCTe"></param>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdTipoCTe As Int32 = Nothing, Optional ByVal DsTipoCte As String = "", Optional ByVal NoModelo As Int32 = Nothing, Optional ByVal NoSerie As Int32 = Nothing) As String
    ' Each filter counts as absent when it equals Nothing, which for Int32 is 0, so a real code of
    ' 0 can never be filtered on. DsTipoCte must not be Nothing, because Trim is called on it.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("SELECT ")
    strRetorno.AppendLine("       TipoCTe.Cd_PessoaUsuaria,")
    strRetorno.AppendLine("       TipoCTe.Cd_TipoCTe,")
    strRetorno.AppendLine("       TipoCTe.Ds_TipoCte,")
    strRetorno.AppendLine("       TipoCTe.Ic_Sincronizado,")
    strRetorno.AppendLine("       TipoCTe.No_Modelo,")
    strRetorno.AppendLine("       TipoCTe.No_Serie,")
    ' BINARY_CHECKSUM(*) folds every column of the row into one integer, exposed as No_CheckSum;
    ' when column values change, the value usually changes too.
    strRetorno.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strRetorno.AppendLine("FROM   TipoCTe")
    ' FlTemWHERE makes the first active filter open the clause with WHERE and every later one join
    ' with And. For example, CdPessoaUsuaria=5, CdTipoCTe=0 and NoModelo=57 yield "WHERE
    ' Cd_PessoaUsuaria=@CdPessoaUsuaria And No_Modelo=@NoModelo", and the code filter is skipped.
    Dim FlTemWHERE As Boolean
    ' Only whether the argument is nonzero matters; its value is never written into the text, and
    ' the caller binds it through @CdPessoaUsuaria.
    If Not CdPessoaUsuaria = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If Not CdTipoCTe = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCTe.Cd_TipoCTe=@CdTipoCTe")
    End If
    ' A blank or all-space description adds no filter.
    If Not DsTipoCte.Trim = "" Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      ' The bound value is used as the LIKE pattern exactly as given, so any wildcards must come
      ' from the caller, and the pattern is matched against the upper-cased column.
      strRetorno.AppendLine("Upper(TipoCTe.Ds_TipoCte) Like @DsTipoCte")
    End If
    If Not NoModelo = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCTe.No_Modelo=@NoModelo")
    End If
    If Not NoSerie = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCTe.No_Serie=@NoSerie")
    End If

    ' With every filter absent, the text has no WHERE and returns all rows of the table.
    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que verifica se o registro existe
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCTe As Int32) As String
    ' The ByRef arguments decide only which key conditions appear and are never changed. When both
    ' keys are set, the query targets the single row with that composite key. When both are 0, it
    ' returns every row.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("SELECT ")
    strRetorno.AppendLine("       TipoCTe.Cd_PessoaUsuaria,")
    strRetorno.AppendLine("       TipoCTe.Cd_TipoCTe,")
    strRetorno.AppendLine("       TipoCTe.Ds_TipoCte,")
    strRetorno.AppendLine("       TipoCTe.Ic_Sincronizado,")
    strRetorno.AppendLine("       TipoCTe.No_Modelo,")
    strRetorno.AppendLine("       TipoCTe.No_Serie,")
    strRetorno.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strRetorno.AppendLine("FROM   TipoCTe")
    ' This uses the same WHERE building as _consultarSQLSelect, limited to the two key columns.
    Dim FlTemWHERE As Boolean
    If Not CdPessoaUsuaria = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If Not CdTipoCTe = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCTe.Cd_TipoCTe=@CdTipoCTe")
    End If

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que verifica se o registro existe
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCTe As Int32) As String
    ' This returns the same columns as _obterSQLSelect without No_CheckSum. Whether a row exists
    ' is read from whether the result has any rows.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("SELECT ")
    strRetorno.AppendLine("       TipoCTe.Cd_PessoaUsuaria,")
    strRetorno.AppendLine("       TipoCTe.Cd_TipoCTe,")
    strRetorno.AppendLine("       TipoCTe.Ds_TipoCte,")
    strRetorno.AppendLine("       TipoCTe.Ic_Sincronizado,")
    strRetorno.AppendLine("       TipoCTe.No_Modelo,")
    ' This column carries no trailing comma because it is the last column in this list.
    strRetorno.AppendLine("       TipoCTe.No_Serie")
    strRetorno.AppendLine("FROM   TipoCTe")

    Dim FlTemWHERE As Boolean
    If Not CdPessoaUsuaria = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If Not CdTipoCTe = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCTe.Cd_TipoCTe=@CdTipoCTe")
    End If

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que Obtem o No_CheckSum do registro
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCTe As Int32) As String
    ' This returns only the row checksum, so the caller can compare it with a No_CheckSum read
    ' earlier by _consultarSQLSelect or _obterSQLSelect for the same keys. A key passed as 0 drops
    ' its condition, and the query then returns one checksum per matching row.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("SELECT ")
    strRetorno.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strRetorno.AppendLine("FROM   TipoCTe")

    Dim FlTemWHERE As Boolean
    If Not CdPessoaUsuaria = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If Not CdTipoCTe = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCTe.Cd_TipoCTe=@CdTipoCTe")
    End If
    Return strRetorno.ToString
  End Function

#End Region

#Region "Manipulação dos dados"
  ''' <summary>
  ''' Rotina que contem o comando SQL que faz o INSERT do registro com base no PAF extraido da internet
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _consultarSQLInsert() As String
    ' The insert writes all six columns, including both key columns, so the caller must supply the
    ' keys itself.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("INSERT INTO TipoCTe")
    strRetorno.AppendLine("           (Cd_PessoaUsuaria")
    strRetorno.AppendLine("           ,Cd_TipoCTe")
    strRetorno.AppendLine("           ,Ds_TipoCte")
    strRetorno.AppendLine("           ,Ic_Sincronizado")
    strRetorno.AppendLine("           ,No_Modelo")
    strRetorno.AppendLine("           ,No_Serie)")
    strRetorno.AppendLine("VALUES")
    ' The placeholders follow the column order above, and each one must be bound by its exact
    ' name.
    strRetorno.AppendLine("           (@Cd_PessoaUsuaria")
    strRetorno.AppendLine("           ,@Cd_TipoCTe")
    strRetorno.AppendLine("           ,@Ds_TipoCte")
    strRetorno.AppendLine("           ,@Ic_Sincronizado")
    strRetorno.AppendLine("           ,@No_Modelo")
    strRetorno.AppendLine("           ,@No_Serie)")

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que faz o Update do registro
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _consultarSQLUpdate() As String
    ' The key columns sit only in the WHERE clause, so an update can never change a row's keys;
    ' the other four columns are always overwritten.
    Dim strRetorno As New System.Text.StringBuilder
    strRetorno.AppendLine("Update TipoCTe")
    strRetorno.AppendLine("SET    Ds_TipoCte = @Ds_TipoCte")
    strRetorno.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    strRetorno.AppendLine("      ,No_Modelo = @No_Modelo")
    strRetorno.AppendLine("      ,No_Serie = @No_Serie")
    ' Both keys are required. A row that doesn't match leaves the table unchanged and doesn't
    ' raise an error.
    strRetorno.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strRetorno.AppendLine("       And Cd_TipoCTe = @Cd_TipoCTe")

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que faz o Delete do registro
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _consultarSQLDelete() As String
    ' The delete removes at most the one row matching both key parameters.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("DELETE ")
    strRetorno.AppendLine("FROM   TipoCTe")
    strRetorno.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strRetorno.AppendLine("       And Cd_TipoCTe = @Cd_TipoCTe")

    Return strRetorno.ToString
  End Function

#End Region

End Class
