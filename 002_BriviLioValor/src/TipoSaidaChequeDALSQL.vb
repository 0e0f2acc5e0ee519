' Builds the SQL text that the data layer runs against the TipoSaidaCheque table: selects with an
' optional key filter, row checksums, insert, update, delete and the PAF integrity statements.
' Every method is Shared and returns a new string built with StringBuilder; the caller binds the @
' parameters and executes the text. The selects filter on @CdSaidaCheque, while the write and PAF
' statements key on @Cd_SaidaCheque. The PAF record checksum is written into No_CheckSumPAF and
' can be re-checked by recomputing it. A row count kept in CheckSumTabela is checked against the
' live count the same way, and each check returns 0 while the data is unchanged.
Imports System.Text
Imports System.Data.SqlClient

Friend Class TipoSaidaChequeDALSQL

#Region "Consultar o Identificador"

  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim sql As New StringBuilder
    Return sql.ToString
  End Function

#End Region

#Region "Consultar"

  Friend Shared Function _consultarSQLSelect(Optional ByVal CdSaidaCheque As Int32 = 0) As String

    Dim sql As New StringBuilder
    Dim AdicionouWhere As Boolean

    sql.AppendLine("SELECT ")
    sql.AppendLine("       TipoSaidaCheque.Cd_Banco,")
    sql.AppendLine("       TipoSaidaCheque.Cd_SaidaCheque,")
    sql.AppendLine("       TipoSaidaCheque.Fl_AceitarChDataFutura,")
    sql.AppendLine("       TipoSaidaCheque.Fl_DigAgencia,")
    sql.AppendLine("       TipoSaidaCheque.Fl_DigConta,")
    sql.AppendLine("       TipoSaidaCheque.Fl_DigFornecedor,")
    sql.AppendLine("       TipoSaidaCheque.Fl_PedirConfirmacaoChDataFutura,")
    sql.AppendLine("       TipoSaidaCheque.Fl_SaidaParaBanco,")
    sql.AppendLine("       TipoSaidaCheque.Ic_Sincronizado,")
    sql.AppendLine("       TipoSaidaCheque.Nm_SaidaCheque,")
    sql.AppendLine("       TipoSaidaCheque.No_LayOutExportacao,")
    sql.AppendLine("       TipoSaidaCheque.No_Relatorio,")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   TipoSaidaCheque")

    ' Zero is the "no filter" value, so a row keyed 0 cannot be fetched alone through this text.
    If CdSaidaCheque <> 0 Then
      ' AdicionouWhere lets the first condition open the WHERE clause and would make any later one
      ' start with And.
      If AdicionouWhere = False Then
        sql.AppendLine("WHERE    ")
        AdicionouWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("TipoSaidaCheque.Cd_SaidaCheque=@CdSaidaCheque")
    End If

    Return sql.ToString
  End Function

#End Region

#Region "Obter"
  ''' <summary>
  ''' Produces the same text as _consultarSQLSelect with a required key; 0 still gives the
  ''' unfiltered table.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdSaidaCheque As Int32) As String

    Dim sql As New StringBuilder
    Dim AdicionouWhere As Boolean

    sql.AppendLine("SELECT ")
    sql.AppendLine("       TipoSaidaCheque.Cd_Banco,")
    sql.AppendLine("       TipoSaidaCheque.Cd_SaidaCheque,")
    sql.AppendLine("       TipoSaidaCheque.Fl_AceitarChDataFutura,")
    sql.AppendLine("       TipoSaidaCheque.Fl_DigAgencia,")
    sql.AppendLine("       TipoSaidaCheque.Fl_DigConta,")
    sql.AppendLine("       TipoSaidaCheque.Fl_DigFornecedor,")
    sql.AppendLine("       TipoSaidaCheque.Fl_PedirConfirmacaoChDataFutura,")
    sql.AppendLine("       TipoSaidaCheque.Fl_SaidaParaBanco,")
    sql.AppendLine("       TipoSaidaCheque.Ic_Sincronizado,")
    sql.AppendLine("       TipoSaidaCheque.Nm_SaidaCheque,")
    sql.AppendLine("       TipoSaidaCheque.No_LayOutExportacao,")
    sql.AppendLine("       TipoSaidaCheque.No_Relatorio,")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   TipoSaidaCheque")

    If CdSaidaCheque <> 0 Then
      If AdicionouWhere = False Then
        sql.AppendLine("WHERE    ")
        AdicionouWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("TipoSaidaCheque.Cd_SaidaCheque=@CdSaidaCheque")
    End If

    Return sql.ToString
  End Function

#End Region

#Region "Existe"

  ''' <summary>
  ''' Lists the same columns in a different order and without the checksum, so the caller only needs
  ''' to know whether a row exists for the key.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdSaidaCheque As Int32) As String

    Dim sql As New StringBuilder
    Dim AdicionouWhere As Boolean

    sql.AppendLine("SELECT ")
    sql.AppendLine("       TipoSaidaCheque.Cd_SaidaCheque,")
    sql.AppendLine("       TipoSaidaCheque.Cd_Banco,")
    sql.AppendLine("       TipoSaidaCheque.Fl_AceitarChDataFutura,")
    sql.AppendLine("       TipoSaidaCheque.Fl_DigAgencia,")
    sql.AppendLine("       TipoSaidaCheque.Fl_DigConta,")
    sql.AppendLine("       TipoSaidaCheque.Fl_DigFornecedor,")
    sql.AppendLine("       TipoSaidaCheque.Fl_PedirConfirmacaoChDataFutura,")
    sql.AppendLine("       TipoSaidaCheque.Fl_SaidaParaBanco,")
    sql.AppendLine("       TipoSaidaCheque.Ic_Sincronizado,")
    sql.AppendLine("       TipoSaidaCheque.Nm_SaidaCheque,")
    sql.AppendLine("       TipoSaidaCheque.No_LayOutExportacao,")
    sql.AppendLine("       TipoSaidaCheque.No_Relatorio")
    sql.AppendLine("FROM   TipoSaidaCheque")

    If CdSaidaCheque <> 0 Then
      If AdicionouWhere = False Then
        sql.AppendLine("WHERE    ")
        AdicionouWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("TipoSaidaCheque.Cd_SaidaCheque=@CdSaidaCheque")
    End If

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Returns only the BINARY_CHECKSUM(*) for each matching row. Comparing it with the No_CheckSum
  ''' read earlier shows whether someone else changed the row since.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdSaidaCheque As Int32) As String

    Dim sql As New StringBuilder
    Dim AdicionouWhere As Boolean

    sql.AppendLine("SELECT ")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   TipoSaidaCheque")

    If CdSaidaCheque <> 0 Then
      If AdicionouWhere = False Then
        sql.AppendLine("WHERE    ")
        AdicionouWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("TipoSaidaCheque.Cd_SaidaCheque=@CdSaidaCheque")
    End If

    Return sql.ToString
  End Function

#End Region

#Region "Inserir"

  ''' <summary>
  ''' Twelve columns are inserted, each paired with a parameter of the same name plus @. Adding a
  ''' column means editing both lists in the same position, and also the update and PAF checksum
  ''' lists below.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String

    Dim sql As New StringBuilder

    sql.AppendLine("INSERT INTO TipoSaidaCheque")
    sql.AppendLine("           (Cd_Banco")
    sql.AppendLine("           ,Cd_SaidaCheque")
    sql.AppendLine("           ,Fl_AceitarChDataFutura")
    sql.AppendLine("           ,Fl_DigAgencia")
    sql.AppendLine("           ,Fl_DigConta")
    sql.AppendLine("           ,Fl_DigFornecedor")
    sql.AppendLine("           ,Fl_PedirConfirmacaoChDataFutura")
    sql.AppendLine("           ,Fl_SaidaParaBanco")
    sql.AppendLine("           ,Ic_Sincronizado")
    sql.AppendLine("           ,Nm_SaidaCheque")
    sql.AppendLine("           ,No_LayOutExportacao")
    sql.AppendLine("           ,No_Relatorio)")
    sql.AppendLine("VALUES")
    sql.AppendLine("           (@Cd_Banco")
    sql.AppendLine("           ,@Cd_SaidaCheque")
    sql.AppendLine("           ,@Fl_AceitarChDataFutura")
    sql.AppendLine("           ,@Fl_DigAgencia")
    sql.AppendLine("           ,@Fl_DigConta")
    sql.AppendLine("           ,@Fl_DigFornecedor")
    sql.AppendLine("           ,@Fl_PedirConfirmacaoChDataFutura")
    sql.AppendLine("           ,@Fl_SaidaParaBanco")
    sql.AppendLine("           ,@Ic_Sincronizado")
    sql.AppendLine("           ,@Nm_SaidaCheque")
    sql.AppendLine("           ,@No_LayOutExportacao")
    sql.AppendLine("           ,@No_Relatorio)")

    Return sql.ToString
  End Function

#End Region

#Region "Atualizar"

  ''' <summary>
  ''' Every non-key column is overwritten, so the caller must bind all eleven values, even unchanged
  ''' ones. Cd_SaidaCheque appears only in the WHERE clause and cannot be changed here.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String

    Dim sql As New StringBuilder

    sql.AppendLine("Update TipoSaidaCheque")
    sql.AppendLine("SET    Cd_Banco = @Cd_Banco")
    sql.AppendLine("      ,Fl_AceitarChDataFutura = @Fl_AceitarChDataFutura")
    sql.AppendLine("      ,Fl_DigAgencia = @Fl_DigAgencia")
    sql.AppendLine("      ,Fl_DigConta = @Fl_DigConta")
    sql.AppendLine("      ,Fl_DigFornecedor = @Fl_DigFornecedor")
    sql.AppendLine("      ,Fl_PedirConfirmacaoChDataFutura = @Fl_PedirConfirmacaoChDataFutura")
    sql.AppendLine("      ,Fl_SaidaParaBanco = @Fl_SaidaParaBanco")
    sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    sql.AppendLine("      ,Nm_SaidaCheque = @Nm_SaidaCheque")
    sql.AppendLine("      ,No_LayOutExportacao = @No_LayOutExportacao")
    sql.AppendLine("      ,No_Relatorio = @No_Relatorio")
    sql.AppendLine("WHERE  Cd_SaidaCheque = @Cd_SaidaCheque")

    Return sql.ToString
  End Function

#End Region

#Region "Excluir"

  ''' <summary>
  ''' Removes the single row with the bound key, or nothing if no row matches. The table count in
  ''' CheckSumTabela will then differ by one until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String
    Dim sql As New StringBuilder

    sql.AppendLine("DELETE ")
    sql.AppendLine("FROM   TipoSaidaCheque")
    sql.AppendLine("WHERE  Cd_SaidaCheque = @Cd_SaidaCheque")

    Return sql.ToString
  End Function

#End Region

#Region "Select Banco Dados Paf"

  ''' <summary>
  ''' The record checksum covers the seed literal and every column written by insert except the key.
  ''' Ic_Sincronizado is included, so even changing that flag alone requires this statement to run
  ''' again, or the record validation will no longer return 0.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    Dim retorno As New StringBuilder

    retorno.AppendLine("Update TipoSaidaCheque")
    retorno.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Banco")
    retorno.AppendLine("      ,Fl_AceitarChDataFutura")
    retorno.AppendLine("      ,Fl_DigAgencia")
    retorno.AppendLine("      ,Fl_DigConta")
    retorno.AppendLine("      ,Fl_DigFornecedor")
    retorno.AppendLine("      ,Fl_PedirConfirmacaoChDataFutura")
    retorno.AppendLine("      ,Fl_SaidaParaBanco")
    retorno.AppendLine("      ,Ic_Sincronizado")
    retorno.AppendLine("      ,Nm_SaidaCheque")
    retorno.AppendLine("      ,No_LayOutExportacao")
    retorno.AppendLine("      ,No_Relatorio)")
    retorno.AppendLine("WHERE  Cd_SaidaCheque = @Cd_SaidaCheque")

    Return retorno.ToString()
  End Function

  ''' <summary>
  ''' The stored table value is the live row count. If CheckSumTabela has no row named
  ''' 'TipoSaidaCheque', no row is updated and the table validation keeps returning NULL.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    Dim retorno As New StringBuilder

    retorno.AppendLine("UPDATE CheckSumTabela")
    retorno.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoSaidaCheque)")
    retorno.AppendLine("WHERE  Nm_Tabela = 'TipoSaidaCheque'")

    Return retorno.ToString()
  End Function

  ''' <summary>
  ''' Returns the live count minus the stored count. With 4 rows and 4 stored the result is 0, and
  ''' after an unrecorded insert it is 5 - 4 = 1. The subquery has no IsNull here, so a missing
  ''' CheckSumTabela row makes the whole result NULL.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    Dim retorno As New StringBuilder

    retorno.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    retorno.AppendLine("                             FROM   CheckSumTabela")
    retorno.AppendLine("                            WHERE  Nm_Tabela = 'TipoSaidaCheque') As Qt_DiferencaCheckSum")
    retorno.AppendLine("FROM TipoSaidaCheque")

    Return retorno.ToString()
  End Function

  ''' <summary>
  ''' Recomputes the checksum with exactly the seed and column list of
  ''' _selectUpDateCheckSumDeRegistroPAFSQL, so the two lists must be kept in the same order. A
  ''' match gives 0. A NULL No_ChecksumPAF, as in a row inserted without a computed value, gives
  ''' NULL.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    Dim retorno As New StringBuilder

    retorno.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Banco")
    retorno.AppendLine("      ,Fl_AceitarChDataFutura")
    retorno.AppendLine("      ,Fl_DigAgencia")
    retorno.AppendLine("      ,Fl_DigConta")
    retorno.AppendLine("      ,Fl_DigFornecedor")
    retorno.AppendLine("      ,Fl_PedirConfirmacaoChDataFutura")
    retorno.AppendLine("      ,Fl_SaidaParaBanco")
    retorno.AppendLine("      ,Ic_Sincronizado")
    retorno.AppendLine("      ,Nm_SaidaCheque")
    retorno.AppendLine("      ,No_LayOutExportacao")
    retorno.AppendLine("      ,No_Relatorio)")
    retorno.AppendLine("FROM TipoSaidaCheque")
    retorno.AppendLine("WHERE  Cd_SaidaCheque = @Cd_SaidaCheque")

    Return retorno.ToString()
  End Function

#End Region

End Class
