Friend Class TipoCtrcDALSQL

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
  ''' <param name="CdTipoCtrc"></param>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdTipoCtrc As Int32 = Nothing) As String
    ' Filters are added only for non-zero arguments, as Int32 Nothing is 0. With both left out,
    ' every row of TipoCtrc is returned.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("SELECT ")
    strRetorno.AppendLine("       TipoCtrc.Cd_Modelo,")
    strRetorno.AppendLine("       TipoCtrc.Cd_PessoaUsuaria,")
    strRetorno.AppendLine("       TipoCtrc.Cd_SubSerie,")
    strRetorno.AppendLine("       TipoCtrc.Cd_TipoCtrc,")
    strRetorno.AppendLine("       TipoCtrc.Ds_Serie,")
    strRetorno.AppendLine("       TipoCtrc.Ds_TipoCtrc,")
    strRetorno.AppendLine("       TipoCtrc.Ic_Sincronizado,")
    ' BINARY_CHECKSUM(*) also covers the No_CheckSumPAF column that the PAF update writes.
    ' Recomputing the PAF checksum therefore changes this No_CheckSum as well.
    strRetorno.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strRetorno.AppendLine("FROM   TipoCtrc")
    Dim FlTemWHERE As Boolean
    If Not CdPessoaUsuaria = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCtrc.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If Not CdTipoCtrc = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCtrc.Cd_TipoCtrc=@CdTipoCtrc")
    End If

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que verifica se o registro existe
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32) As String
    ' Same text as _consultarSQLSelect, with both key arguments taken as given. If both are 0, no
    ' WHERE is written.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("SELECT ")
    strRetorno.AppendLine("       TipoCtrc.Cd_Modelo,")
    strRetorno.AppendLine("       TipoCtrc.Cd_PessoaUsuaria,")
    strRetorno.AppendLine("       TipoCtrc.Cd_SubSerie,")
    strRetorno.AppendLine("       TipoCtrc.Cd_TipoCtrc,")
    strRetorno.AppendLine("       TipoCtrc.Ds_Serie,")
    strRetorno.AppendLine("       TipoCtrc.Ds_TipoCtrc,")
    strRetorno.AppendLine("       TipoCtrc.Ic_Sincronizado,")
    strRetorno.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strRetorno.AppendLine("FROM   TipoCtrc")
    Dim FlTemWHERE As Boolean
    If Not CdPessoaUsuaria = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCtrc.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If Not CdTipoCtrc = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCtrc.Cd_TipoCtrc=@CdTipoCtrc")
    End If

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que verifica se o registro existe
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32) As String
    ' The column order differs from the other selects, with Cd_PessoaUsuaria first, so read the
    ' result by column name. There is no checksum; any returned row means the key exists.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("SELECT ")
    strRetorno.AppendLine("       TipoCtrc.Cd_PessoaUsuaria,")
    strRetorno.AppendLine("       TipoCtrc.Cd_Modelo,")
    strRetorno.AppendLine("       TipoCtrc.Cd_SubSerie,")
    strRetorno.AppendLine("       TipoCtrc.Cd_TipoCtrc,")
    strRetorno.AppendLine("       TipoCtrc.Ds_Serie,")
    strRetorno.AppendLine("       TipoCtrc.Ds_TipoCtrc,")
    strRetorno.AppendLine("       TipoCtrc.Ic_Sincronizado")
    strRetorno.AppendLine("FROM   TipoCtrc")
    Dim FlTemWHERE As Boolean
    If Not CdPessoaUsuaria = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCtrc.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If Not CdTipoCtrc = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCtrc.Cd_TipoCtrc=@CdTipoCtrc")
    End If

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que Obtem o No_CheckSum do registro
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32) As String
    ' Yields the value the selects return as No_CheckSum for the same key. Equal values can still
    ' hide a change, since checksums can collide.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("SELECT ")
    strRetorno.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strRetorno.AppendLine("FROM   TipoCtrc")

    Dim FlTemWHERE As Boolean
    If Not CdPessoaUsuaria = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCtrc.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If Not CdTipoCtrc = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoCtrc.Cd_TipoCtrc=@CdTipoCtrc")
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
    ' Column and value lists must stay in the same order, as they pair by position.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("INSERT INTO TipoCtrc")
    strRetorno.AppendLine("           (Cd_Modelo")
    strRetorno.AppendLine("           ,Cd_PessoaUsuaria")
    strRetorno.AppendLine("           ,Cd_SubSerie")
    strRetorno.AppendLine("           ,Cd_TipoCtrc")
    strRetorno.AppendLine("           ,Ds_Serie")
    strRetorno.AppendLine("           ,Ds_TipoCtrc")
    strRetorno.AppendLine("           ,Ic_Sincronizado)")
    strRetorno.AppendLine("VALUES")
    strRetorno.AppendLine("           (@Cd_Modelo")
    strRetorno.AppendLine("           ,@Cd_PessoaUsuaria")
    strRetorno.AppendLine("           ,@Cd_SubSerie")
    strRetorno.AppendLine("           ,@Cd_TipoCtrc")
    strRetorno.AppendLine("           ,@Ds_Serie")
    strRetorno.AppendLine("           ,@Ds_TipoCtrc")
    strRetorno.AppendLine("           ,@Ic_Sincronizado)")

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que faz o Update do registro
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim strRetorno As New System.Text.StringBuilder
    ' The SET list holds the same columns as the PAF row checksum. Any change made through this
    ' text leaves the stored No_CheckSumPAF out of date until it is recomputed.
    strRetorno.AppendLine("Update TipoCtrc")
    strRetorno.AppendLine("SET    Cd_Modelo = @Cd_Modelo")
    strRetorno.AppendLine("      ,Cd_SubSerie = @Cd_SubSerie")
    strRetorno.AppendLine("      ,Ds_Serie = @Ds_Serie")
    strRetorno.AppendLine("      ,Ds_TipoCtrc = @Ds_TipoCtrc")
    strRetorno.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    strRetorno.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strRetorno.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que faz o Delete do registro
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _consultarSQLDelete() As String
    Dim strRetorno As New System.Text.StringBuilder

    ' Both key columns are required. With one left out, every row sharing the other would be
    ' deleted.
    strRetorno.AppendLine("DELETE ")
    strRetorno.AppendLine("FROM   TipoCtrc")
    strRetorno.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strRetorno.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")

    Return strRetorno.ToString
  End Function
#End Region

#Region "PAF"
  'PAF início
  ''' <summary>
  ''' Faz o Update do CheckSum de PAF do registro
  ''' </summary>
  ''' <returns>Texto do Update</returns>
  ''' <remarks></remarks>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    ' Stores a checksum over the updatable columns of one row. BINARY_CHECKSUM depends on column
    ' order, so the validation text below must list the same columns in the same order. Otherwise
    ' an untouched row shows a difference.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("Update TipoCtrc")
    strRetorno.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Modelo")
    strRetorno.AppendLine("      ,Cd_SubSerie")
    strRetorno.AppendLine("      ,Ds_Serie")
    strRetorno.AppendLine("      ,Ds_TipoCtrc")
    strRetorno.AppendLine("      ,Ic_Sincronizado)")
    strRetorno.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strRetorno.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")

    Return strRetorno.ToString
  End Function


  ''' <summary>
  ''' Faz o Update do CheckSum de PAF da tabela
  ''' </summary>
  ''' <returns>Texto do Update</returns>
  ''' <remarks></remarks>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    Dim strRetorno As New System.Text.StringBuilder

    ' The table checksum is just the row count. For example, with 40 rows it stores 40. If
    ' CheckSumTabela has no row named 'TipoCtrc', nothing is updated.
    strRetorno.AppendLine("UPDATE CheckSumTabela")
    strRetorno.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoCtrc)")
    strRetorno.AppendLine("WHERE  Nm_Tabela = 'TipoCtrc'")

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que retorna o update que valida o nocheck do PAF
  ''' </summary>
  ''' <returns>Texto do SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    Dim strRetorno As New System.Text.StringBuilder

    ' Returns the current count minus the stored one. With 40 stored, an insert made without
    ' rerunning the update above gives 41 - 40 = 1, and a delete gives -1. It is NULL when
    ' CheckSumTabela has no 'TipoCtrc' row, as the subquery then yields no value.
    strRetorno.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    strRetorno.AppendLine("                             FROM   CheckSumTabela")
    strRetorno.AppendLine("                            WHERE  Nm_Tabela = 'TipoCtrc') As Qt_DiferencaCheckSum")
    strRetorno.AppendLine("FROM   TipoCtrc")

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que retorna o update que valida o nocheck do PAF
  ''' </summary>
  ''' <returns>Texto do SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    ' Zero when the stored No_CheckSumPAF still matches the current column values of the keyed
    ' row.
    Dim strRetorno As New System.Text.StringBuilder
    strRetorno.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Modelo")
    strRetorno.AppendLine("      ,Cd_SubSerie")
    strRetorno.AppendLine("      ,Ds_Serie")
    strRetorno.AppendLine("      ,Ds_TipoCtrc")
    strRetorno.AppendLine("      ,Ic_Sincronizado)")
    strRetorno.AppendLine("FROM   TipoCtrc")
    strRetorno.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strRetorno.AppendLine("       And Cd_TipoCtrc = @Cd_TipoCtrc")

    Return strRetorno.ToString
  End Function
  'PAF fim
#End Region



End Class
