' Builds the SQL text that the data layer runs against the TipoRecebimentoECF table: row and
' checksum selects, insert, update, delete, and the PAF integrity statements. Every method is
' Shared and returns a new string assembled with StringBuilder; binding parameters and executing
' the text are left to the caller. The caller must supply values under the exact @ names written
' here: the select filters use @CdTipoRecebimentoECF, while the write statements use
' @Cd_TipoRecebimentoECF. The PAF statements store a per-row checksum in No_ChecksumPAF and a row
' count in CheckSumTabela. The matching validation queries then return a difference, which is 0
' while the stored value still agrees.
Imports System.Text
Imports System.Data.SqlClient

Friend Class TipoRecebimentoECFDALSQL

#Region "Consultar o Identificador"

  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim sql As New StringBuilder
    Return sql.ToString
  End Function

#End Region

#Region "Consultar"

  Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoRecebimentoECF As Int32 = 0) As String

    Dim sql As New StringBuilder
    Dim AdicionouWhere As Boolean

    sql.AppendLine("SELECT ")
    sql.AppendLine("       TipoRecebimentoECF.Cd_TipoRecebimentoECF,")
    sql.AppendLine("       TipoRecebimentoECF.Ic_Sincronizado,")
    sql.AppendLine("       TipoRecebimentoECF.Nm_TipoRecebimentoECF,")
    sql.AppendLine("       TipoRecebimentoECF.No_ChecksumPAF,")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   TipoRecebimentoECF")

    ' Zero is the "no filter" value, so a row whose key is really 0 cannot be selected on its own
    ' through this method.
    If CdTipoRecebimentoECF <> 0 Then
      ' AdicionouWhere records whether WHERE has been written yet, so the first condition opens
      ' the clause and any later one is joined with And.
      If AdicionouWhere = False Then
        sql.AppendLine("WHERE    ")
        AdicionouWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("TipoRecebimentoECF.Cd_TipoRecebimentoECF=@CdTipoRecebimentoECF")
    End If

    Return sql.ToString
  End Function

#End Region

#Region "Obter"
  ''' <summary>
  ''' Builds the same text as _consultarSQLSelect, including the optional filter, but with a
  ''' required key argument; passing 0 still returns the whole table.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdTipoRecebimentoECF As Int32) As String

    Dim sql As New StringBuilder
    Dim AdicionouWhere As Boolean

    sql.AppendLine("SELECT ")
    sql.AppendLine("       TipoRecebimentoECF.Cd_TipoRecebimentoECF,")
    sql.AppendLine("       TipoRecebimentoECF.Ic_Sincronizado,")
    sql.AppendLine("       TipoRecebimentoECF.Nm_TipoRecebimentoECF,")
    sql.AppendLine("       TipoRecebimentoECF.No_ChecksumPAF,")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   TipoRecebimentoECF")

    If CdTipoRecebimentoECF <> 0 Then
      If AdicionouWhere = False Then
        sql.AppendLine("WHERE    ")
        AdicionouWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("TipoRecebimentoECF.Cd_TipoRecebimentoECF=@CdTipoRecebimentoECF")
    End If

    Return sql.ToString
  End Function

#End Region

#Region "Existe"

  ''' <summary>
  ''' Builds the same column list as the other selects without the BINARY_CHECKSUM column, so the
  ''' caller tests existence by whether any row comes back for the bound key.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdTipoRecebimentoECF As Int32) As String

    Dim sql As New StringBuilder
    Dim AdicionouWhere As Boolean

    sql.AppendLine("SELECT ")
    sql.AppendLine("       TipoRecebimentoECF.Cd_TipoRecebimentoECF,")
    sql.AppendLine("       TipoRecebimentoECF.Ic_Sincronizado,")
    sql.AppendLine("       TipoRecebimentoECF.Nm_TipoRecebimentoECF,")
    sql.AppendLine("       TipoRecebimentoECF.No_ChecksumPAF")
    sql.AppendLine("FROM   TipoRecebimentoECF")

    If CdTipoRecebimentoECF <> 0 Then
      If AdicionouWhere = False Then
        sql.AppendLine("WHERE    ")
        AdicionouWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("TipoRecebimentoECF.Cd_TipoRecebimentoECF=@CdTipoRecebimentoECF")
    End If

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Returns only BINARY_CHECKSUM(*), one value per matching row. The caller can compare it with
  ''' the No_CheckSum it read earlier to see whether the row changed in between.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoRecebimentoECF As Int32) As String

    Dim sql As New StringBuilder
    Dim AdicionouWhere As Boolean

    sql.AppendLine("SELECT ")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   TipoRecebimentoECF")

    If CdTipoRecebimentoECF <> 0 Then
      If AdicionouWhere = False Then
        sql.AppendLine("WHERE    ")
        AdicionouWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("TipoRecebimentoECF.Cd_TipoRecebimentoECF=@CdTipoRecebimentoECF")
    End If

    Return sql.ToString
  End Function

#End Region

#Region "Inserir"

  ''' <summary>
  ''' The key column is in the column list, so the caller provides Cd_TipoRecebimentoECF itself; a
  ''' duplicate key fails or succeeds according to the table's own constraints.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String

    Dim sql As New StringBuilder

    sql.AppendLine("INSERT INTO TipoRecebimentoECF")
    sql.AppendLine("           (Cd_TipoRecebimentoECF")
    sql.AppendLine("           ,Ic_Sincronizado")
    sql.AppendLine("           ,Nm_TipoRecebimentoECF")
    sql.AppendLine("           ,No_ChecksumPAF)")
    sql.AppendLine("VALUES")
    sql.AppendLine("           (@Cd_TipoRecebimentoECF")
    sql.AppendLine("           ,@Ic_Sincronizado")
    sql.AppendLine("           ,@Nm_TipoRecebimentoECF")
    sql.AppendLine("           ,@No_ChecksumPAF)")

    Return sql.ToString
  End Function

#End Region

#Region "Atualizar"

  Friend Shared Function _consultarSQLUpdate() As String

    Dim sql As New StringBuilder

    sql.AppendLine("Update TipoRecebimentoECF")
    sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
    sql.AppendLine("      ,Nm_TipoRecebimentoECF = @Nm_TipoRecebimentoECF")
    sql.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
    sql.AppendLine("WHERE  Cd_TipoRecebimentoECF = @Cd_TipoRecebimentoECF")

    Return sql.ToString
  End Function

#End Region

#Region "Excluir"

  Friend Shared Function _consultarSQLDelete() As String
    Dim sql As New StringBuilder

    sql.AppendLine("DELETE ")
    sql.AppendLine("FROM   TipoRecebimentoECF")
    sql.AppendLine("WHERE  Cd_TipoRecebimentoECF = @Cd_TipoRecebimentoECF")

    Return sql.ToString
  End Function

#End Region

#Region "Select Banco Dados Paf"

  ''' <summary>
  ''' Stores in No_CheckSumPAF a checksum over the literal seed, the key and the name only. Other
  ''' columns, such as Ic_Sincronizado, can change without breaking the record validation below.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    Dim retorno As New StringBuilder

    retorno.AppendLine("Update TipoRecebimentoECF")
    retorno.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_TipoRecebimentoECF, Nm_TipoRecebimentoECF)")
    retorno.AppendLine("WHERE  Cd_TipoRecebimentoECF = @Cd_TipoRecebimentoECF")

    Return retorno.ToString()
  End Function

  ''' <summary>
  ''' The table "checksum" is simply the current row count. If CheckSumTabela has no row named
  ''' 'TipoRecebimentoECF', this update affects nothing.
  ''' </summary>
  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    Dim retorno As New StringBuilder

    retorno.AppendLine("UPDATE CheckSumTabela")
    retorno.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoRecebimentoECF)")
    retorno.AppendLine("WHERE  Nm_Tabela = 'TipoRecebimentoECF'")

    Return retorno.ToString()
  End Function

  ''' <summary>
  ''' Returns the row count minus the stored count. With 7 rows and 7 stored the result is 0; after
  ''' one delete without refreshing, it is 6 - 7 = -1. A missing CheckSumTabela row becomes 0
  ''' through IsNull, so the result then equals the count.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    Dim retorno As New StringBuilder

    retorno.AppendLine("SELECT ABS(IsNull(Count(*),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
    retorno.AppendLine("                                             FROM CheckSumTabela")
    retorno.AppendLine("                                             WHERE  Nm_Tabela = 'TipoRecebimentoECF'),0)) As Qt_DiferencaCheckSum")
    retorno.AppendLine("FROM TipoRecebimentoECF")

    Return retorno.ToString()
  End Function

  ''' <summary>
  ''' Recomputes the record checksum with the same seed and columns as
  ''' _selectUpDateCheckSumDeRegistroPAFSQL. Both sides must stay identical, or every row will fail.
  ''' </summary>
  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    Dim retorno As New StringBuilder

    ' A NULL stored checksum counts as 0. Because both sides go through ABS, the result is 0
    ' whenever the stored and recomputed values have the same magnitude.
    retorno.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_TipoRecebimentoECF, Nm_TipoRecebimentoECF))")
    retorno.AppendLine("FROM TipoRecebimentoECF")
    retorno.AppendLine("WHERE  Cd_TipoRecebimentoECF = @Cd_TipoRecebimentoECF")

    Return retorno.ToString()
  End Function

#End Region

End Class
