Friend Class TipoDespesaDALSQL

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
  ''' <param name="CdDespesa"></param>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdDespesa As Int32 = Nothing) As String
    ' The filter is added only when CdDespesa is not 0, since Int32 Nothing is 0. So the call with
    ' no argument, or with 0, returns every row of TipoDespesa.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("SELECT ")
    strRetorno.AppendLine("       TipoDespesa.Cd_Despesa,")
    strRetorno.AppendLine("       TipoDespesa.Fl_DigFornecedor,")
    strRetorno.AppendLine("       TipoDespesa.Fl_DigNotaFiscal,")
    strRetorno.AppendLine("       TipoDespesa.Fl_HabContaPagar,")
    strRetorno.AppendLine("       TipoDespesa.Fl_HabLanBan,")
    strRetorno.AppendLine("       TipoDespesa.Fl_HabLanCCFuncionario,")
    strRetorno.AppendLine("       TipoDespesa.Ic_Sincronizado,")
    strRetorno.AppendLine("       TipoDespesa.Nm_Despesa,")
    strRetorno.AppendLine("       TipoDespesa.Te_HistoricoComplementar,")
    strRetorno.AppendLine("       TipoDespesa.Tx_Provisao13,")
    strRetorno.AppendLine("       TipoDespesa.Tx_ProvisaoFerias,")
    ' BINARY_CHECKSUM(*) covers every comparable column of the table, including No_CheckSumPAF,
    ' which is not listed. A PAF checksum update therefore also changes this value.
    strRetorno.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strRetorno.AppendLine("FROM   TipoDespesa")
    Dim FlTemWHERE As Boolean
    If Not CdDespesa = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoDespesa.Cd_Despesa=@CdDespesa")
    End If

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que verifica se o registro existe
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _obterSQLSelect(ByRef CdDespesa As Int32) As String
    ' Same text as _consultarSQLSelect. The ByRef argument is only read. A value of 0 writes no
    ' WHERE and returns the whole table.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("SELECT ")
    strRetorno.AppendLine("       TipoDespesa.Cd_Despesa,")
    strRetorno.AppendLine("       TipoDespesa.Fl_DigFornecedor,")
    strRetorno.AppendLine("       TipoDespesa.Fl_DigNotaFiscal,")
    strRetorno.AppendLine("       TipoDespesa.Fl_HabContaPagar,")
    strRetorno.AppendLine("       TipoDespesa.Fl_HabLanBan,")
    strRetorno.AppendLine("       TipoDespesa.Fl_HabLanCCFuncionario,")
    strRetorno.AppendLine("       TipoDespesa.Ic_Sincronizado,")
    strRetorno.AppendLine("       TipoDespesa.Nm_Despesa,")
    strRetorno.AppendLine("       TipoDespesa.Te_HistoricoComplementar,")
    strRetorno.AppendLine("       TipoDespesa.Tx_Provisao13,")
    strRetorno.AppendLine("       TipoDespesa.Tx_ProvisaoFerias,")
    strRetorno.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strRetorno.AppendLine("FROM   TipoDespesa")
    Dim FlTemWHERE As Boolean
    If Not CdDespesa = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoDespesa.Cd_Despesa=@CdDespesa")
    End If

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que verifica se o registro existe
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _existeSQLSelect(ByRef CdDespesa As Int32) As String
    ' Same columns as the other selects, minus the checksum. Any returned row means Cd_Despesa
    ' exists.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("SELECT ")
    strRetorno.AppendLine("       TipoDespesa.Cd_Despesa,")
    strRetorno.AppendLine("       TipoDespesa.Fl_DigFornecedor,")
    strRetorno.AppendLine("       TipoDespesa.Fl_DigNotaFiscal,")
    strRetorno.AppendLine("       TipoDespesa.Fl_HabContaPagar,")
    strRetorno.AppendLine("       TipoDespesa.Fl_HabLanBan,")
    strRetorno.AppendLine("       TipoDespesa.Fl_HabLanCCFuncionario,")
    strRetorno.AppendLine("       TipoDespesa.Ic_Sincronizado,")
    strRetorno.AppendLine("       TipoDespesa.Nm_Despesa,")
    strRetorno.AppendLine("       TipoDespesa.Te_HistoricoComplementar,")
    strRetorno.AppendLine("       TipoDespesa.Tx_Provisao13,")
    strRetorno.AppendLine("       TipoDespesa.Tx_ProvisaoFerias")
    strRetorno.AppendLine("FROM   TipoDespesa")
    Dim FlTemWHERE As Boolean
    If Not CdDespesa = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoDespesa.Cd_Despesa=@CdDespesa")
    End If

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que Obtem o No_CheckSum do registro
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdDespesa As Int32) As String
    ' Yields the value the selects return as No_CheckSum for that Cd_Despesa. A different value
    ' shows the row changed, but an equal one does not prove it is unchanged.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("SELECT ")
    strRetorno.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strRetorno.AppendLine("FROM   TipoDespesa")

    Dim FlTemWHERE As Boolean
    If Not CdDespesa = Nothing Then
      If Not FlTemWHERE Then
        strRetorno.AppendLine("WHERE    ")
        FlTemWHERE = True
      Else
        strRetorno.AppendLine("         And ")
      End If

      strRetorno.AppendLine("TipoDespesa.Cd_Despesa=@CdDespesa")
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
    ' Cd_Despesa is supplied by the caller and is not generated here. Column and value lists pair
    ' by position and must stay in the same order.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("INSERT INTO TipoDespesa")
    strRetorno.AppendLine("           (Cd_Despesa")
    strRetorno.AppendLine("           ,Fl_DigFornecedor")
    strRetorno.AppendLine("           ,Fl_DigNotaFiscal")
    strRetorno.AppendLine("           ,Fl_HabContaPagar")
    strRetorno.AppendLine("           ,Fl_HabLanBan")
    strRetorno.AppendLine("           ,Fl_HabLanCCFuncionario")
    strRetorno.AppendLine("           ,Ic_Sincronizado")
    strRetorno.AppendLine("           ,Nm_Despesa")
    strRetorno.AppendLine("           ,Te_HistoricoComplementar")
    strRetorno.AppendLine("           ,Tx_Provisao13")
    strRetorno.AppendLine("           ,Tx_ProvisaoFerias)")
    strRetorno.AppendLine("VALUES")
    strRetorno.AppendLine("           (@Cd_Despesa")
    strRetorno.AppendLine("           ,@Fl_DigFornecedor")
    strRetorno.AppendLine("           ,@Fl_DigNotaFiscal")
    strRetorno.AppendLine("           ,@Fl_HabContaPagar")
    strRetorno.AppendLine("           ,@Fl_HabLanBan")
    strRetorno.AppendLine("           ,@Fl_HabLanCCFuncionario")
    strRetorno.AppendLine("           ,@Ic_Sincronizado")
    strRetorno.AppendLine("           ,@Nm_Despesa")
    strRetorno.AppendLine("           ,@Te_HistoricoComplementar")
    strRetorno.AppendLine("           ,@Tx_Provisao13")
    strRetorno.AppendLine("           ,@Tx_ProvisaoFerias)")

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que faz o Update do registro
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim strRetorno As New System.Text.StringBuilder
    ' Cd_Despesa is not in SET, so a code can only be changed by a delete and an insert. The SET
    ' columns are the same ones the PAF row checksum covers.
    strRetorno.AppendLine("Update TipoDespesa")
    strRetorno.AppendLine("SET    Fl_DigFornecedor = @Fl_DigFornecedor")
    strRetorno.AppendLine("      ,Fl_DigNotaFiscal = @Fl_DigNotaFiscal")
    strRetorno.AppendLine("      ,Fl_HabContaPagar = @Fl_HabContaPagar")
    strRetorno.AppendLine("      ,Fl_HabLanBan = @Fl_HabLanBan")
    strRetorno.AppendLine("      ,Fl_HabLanCCFuncionario = @Fl_HabLanCCFuncionario")
    strRetorno.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    strRetorno.AppendLine("      ,Nm_Despesa = @Nm_Despesa")
    strRetorno.AppendLine("      ,Te_HistoricoComplementar = @Te_HistoricoComplementar")
    strRetorno.AppendLine("      ,Tx_Provisao13 = @Tx_Provisao13")
    strRetorno.AppendLine("      ,Tx_ProvisaoFerias = @Tx_ProvisaoFerias")
    strRetorno.AppendLine("WHERE  Cd_Despesa = @Cd_Despesa")

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que contem o comando SQL que faz o Delete do registro
  ''' </summary>
  ''' <returns>Texto do comando SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _consultarSQLDelete() As String
    Dim strRetorno As New System.Text.StringBuilder

    ' Deletes by Cd_Despesa alone; there is no per-user column in this table.
    strRetorno.AppendLine("DELETE ")
    strRetorno.AppendLine("FROM   TipoDespesa")
    strRetorno.AppendLine("WHERE  Cd_Despesa = @Cd_Despesa")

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
    ' The checksum covers every column except Cd_Despesa. BINARY_CHECKSUM depends on column order,
    ' so the validation text below must list them in exactly this order. Any edit made without
    ' rerunning this leaves a non-zero difference.
    Dim strRetorno As New System.Text.StringBuilder

    strRetorno.AppendLine("Update TipoDespesa")
    strRetorno.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Fl_DigFornecedor")
    strRetorno.AppendLine("      ,Fl_DigNotaFiscal")
    strRetorno.AppendLine("      ,Fl_HabContaPagar")
    strRetorno.AppendLine("      ,Fl_HabLanBan")
    strRetorno.AppendLine("      ,Fl_HabLanCCFuncionario")
    strRetorno.AppendLine("      ,Ic_Sincronizado")
    strRetorno.AppendLine("      ,Nm_Despesa")
    strRetorno.AppendLine("      ,Te_HistoricoComplementar")
    strRetorno.AppendLine("      ,Tx_Provisao13")
    strRetorno.AppendLine("      ,Tx_ProvisaoFerias)")
    strRetorno.AppendLine("WHERE  Cd_Despesa = @Cd_Despesa")

    Return strRetorno.ToString
  End Function


  ''' <summary>
  ''' Faz o Update do CheckSum de PAF da tabela
  ''' </summary>
  ''' <returns>Texto do Update</returns>
  ''' <remarks></remarks>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    Dim strRetorno As New System.Text.StringBuilder

    ' The table checksum is the row count. For example, with 25 rows it stores 25. If
    ' CheckSumTabela has no row named 'TipoDespesa', nothing is updated.
    strRetorno.AppendLine("UPDATE CheckSumTabela")
    strRetorno.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoDespesa)")
    strRetorno.AppendLine("WHERE  Nm_Tabela = 'TipoDespesa'")

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que retorna o update que valida o nocheck do PAF
  ''' </summary>
  ''' <returns>Texto do SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    Dim strRetorno As New System.Text.StringBuilder

    ' Current count minus the stored one. With 25 stored, one unrecorded insert gives 1 and one
    ' unrecorded delete gives -1. It is NULL if CheckSumTabela has no 'TipoDespesa' row.
    strRetorno.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    strRetorno.AppendLine("                             FROM   CheckSumTabela")
    strRetorno.AppendLine("                            WHERE  Nm_Tabela = 'TipoDespesa') As Qt_DiferencaCheckSum")
    strRetorno.AppendLine("FROM   TipoDespesa")

    Return strRetorno.ToString
  End Function

  ''' <summary>
  ''' Rotina que retorna o update que valida o nocheck do PAF
  ''' </summary>
  ''' <returns>Texto do SQL</returns>
  ''' <remarks></remarks>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    ' Zero when the stored No_CheckSumPAF still matches the current values of the row with this
    ' Cd_Despesa.
    Dim strRetorno As New System.Text.StringBuilder
    strRetorno.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Fl_DigFornecedor")
    strRetorno.AppendLine("      ,Fl_DigNotaFiscal")
    strRetorno.AppendLine("      ,Fl_HabContaPagar")
    strRetorno.AppendLine("      ,Fl_HabLanBan")
    strRetorno.AppendLine("      ,Fl_HabLanCCFuncionario")
    strRetorno.AppendLine("      ,Ic_Sincronizado")
    strRetorno.AppendLine("      ,Nm_Despesa")
    strRetorno.AppendLine("      ,Te_HistoricoComplementar")
    strRetorno.AppendLine("      ,Tx_Provisao13")
    strRetorno.AppendLine("      ,Tx_ProvisaoFerias)")
    strRetorno.AppendLine("FROM   TipoDespesa")
    strRetorno.AppendLine("WHERE  Cd_Despesa = @Cd_Despesa")

    Return strRetorno.ToString
  End Function
  'PAF fim
#End Region



End Class
