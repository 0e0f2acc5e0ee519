' Builds the SQL text that the data layer runs against TipoRecebimentoIntegracao, which links
' Cd_TipoRecebimento to Cd_Operadora and Cd_TipoRecebimentoIntegracao. Every method is Shared and
' returns a new string built with StringBuilder; the caller binds the @ parameters and executes
' the text. The selects filter on @CdTipoRecebimento, with no underscore, while insert, update and
' delete key on @Cd_TipoRecebimento. These statements have no PAF checksum counterparts.
Imports System.Text
Imports System.Data.SqlClient

Friend Class TipoRecebimentoIntegracaoDALSQL

#Region "Consultar o Identificador"

  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim sql As New StringBuilder
    Return sql.ToString
  End Function

#End Region

#Region "Consultar"

  ''' <summary>
  ''' The key is a Byte, so a filter value can only range from 1 to 255; the default 0 writes no
  ''' WHERE and lists every row. Each row also carries BINARY_CHECKSUM(*) over all its columns as
  ''' No_CheckSum, which the caller can compare later.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoRecebimento As Byte = 0) As String

    Dim sql As New StringBuilder
    Dim AdicionouWhere As Boolean

    sql.AppendLine("SELECT ")
    sql.AppendLine("       TipoRecebimentoIntegracao.Cd_Operadora,")
    sql.AppendLine("       TipoRecebimentoIntegracao.Cd_TipoRecebimento,")
    sql.AppendLine("       TipoRecebimentoIntegracao.Cd_TipoRecebimentoIntegracao,")
    sql.AppendLine("       TipoRecebimentoIntegracao.Ic_Sincronizado,")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   TipoRecebimentoIntegracao")

    ' Zero means "no filter", so this method cannot single out a row whose Cd_TipoRecebimento is
    ' 0.
    If CdTipoRecebimento <> 0 Then
      ' AdicionouWhere makes the first condition open a WHERE clause, and any further condition
      ' would be joined with And.
      If AdicionouWhere = False Then
        sql.AppendLine("WHERE    ")
        AdicionouWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("TipoRecebimentoIntegracao.Cd_TipoRecebimento=@CdTipoRecebimento")
    End If

    Return sql.ToString
  End Function

#End Region

#Region "Obter"
  ''' <summary>
  ''' Builds the same text as _consultarSQLSelect, but with a required Byte key; a key of 0 still
  ''' returns all rows.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdTipoRecebimento As Byte) As String

    Dim sql As New StringBuilder
    Dim AdicionouWhere As Boolean

    sql.AppendLine("SELECT ")
    sql.AppendLine("       TipoRecebimentoIntegracao.Cd_Operadora,")
    sql.AppendLine("       TipoRecebimentoIntegracao.Cd_TipoRecebimento,")
    sql.AppendLine("       TipoRecebimentoIntegracao.Cd_TipoRecebimentoIntegracao,")
    sql.AppendLine("       TipoRecebimentoIntegracao.Ic_Sincronizado,")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   TipoRecebimentoIntegracao")

    If CdTipoRecebimento <> 0 Then
      If AdicionouWhere = False Then
        sql.AppendLine("WHERE    ")
        AdicionouWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("TipoRecebimentoIntegracao.Cd_TipoRecebimento=@CdTipoRecebimento")
    End If

    Return sql.ToString
  End Function

#End Region

#Region "Existe"

  Friend Shared Function _existeSQLSelect(ByRef CdTipoRecebimento As Byte) As String

    Dim sql As New StringBuilder
    Dim AdicionouWhere As Boolean

    sql.AppendLine("SELECT ")
    sql.AppendLine("       TipoRecebimentoIntegracao.Cd_Operadora,")
    sql.AppendLine("       TipoRecebimentoIntegracao.Cd_TipoRecebimento,")
    sql.AppendLine("       TipoRecebimentoIntegracao.Cd_TipoRecebimentoIntegracao,")
    sql.AppendLine("       TipoRecebimentoIntegracao.Ic_Sincronizado")
    sql.AppendLine("FROM   TipoRecebimentoIntegracao")

    If CdTipoRecebimento <> 0 Then
      If AdicionouWhere = False Then
        sql.AppendLine("WHERE    ")
        AdicionouWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("TipoRecebimentoIntegracao.Cd_TipoRecebimento=@CdTipoRecebimento")
    End If

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Returns just the BINARY_CHECKSUM(*) value for each matching row, so the caller can detect a
  ''' change since its last read.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoRecebimento As Byte) As String

    Dim sql As New StringBuilder
    Dim AdicionouWhere As Boolean

    sql.AppendLine("SELECT ")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   TipoRecebimentoIntegracao")

    If CdTipoRecebimento <> 0 Then
      If AdicionouWhere = False Then
        sql.AppendLine("WHERE    ")
        AdicionouWhere = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("TipoRecebimentoIntegracao.Cd_TipoRecebimento=@CdTipoRecebimento")
    End If

    Return sql.ToString
  End Function

#End Region

#Region "Inserir"

  ''' <summary>
  ''' Every column, including Cd_TipoRecebimento, is supplied by the caller; nothing is generated by
  ''' this statement.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String

    Dim sql As New StringBuilder

    sql.AppendLine("INSERT INTO TipoRecebimentoIntegracao")
    sql.AppendLine("           (Cd_Operadora")
    sql.AppendLine("           ,Cd_TipoRecebimento")
    sql.AppendLine("           ,Cd_TipoRecebimentoIntegracao")
    sql.AppendLine("           ,Ic_Sincronizado)")
    sql.AppendLine("VALUES")
    sql.AppendLine("           (@Cd_Operadora")
    sql.AppendLine("           ,@Cd_TipoRecebimento")
    sql.AppendLine("           ,@Cd_TipoRecebimentoIntegracao")
    sql.AppendLine("           ,@Ic_Sincronizado)")

    Return sql.ToString
  End Function

#End Region

#Region "Atualizar"

  ''' <summary>
  ''' The rows are matched on Cd_TipoRecebimento alone, so every row sharing that value receives the
  ''' new operator, integration code and flag, and the key itself cannot be changed here.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String

    Dim sql As New StringBuilder

    sql.AppendLine("Update TipoRecebimentoIntegracao")
    sql.AppendLine("SET    Cd_Operadora = @Cd_Operadora")
    sql.AppendLine("      ,Cd_TipoRecebimentoIntegracao = @Cd_TipoRecebimentoIntegracao")
    sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    sql.AppendLine("WHERE  Cd_TipoRecebimento = @Cd_TipoRecebimento")

    Return sql.ToString
  End Function

#End Region

#Region "Excluir"

  ''' <summary>
  ''' Deletes every row whose Cd_TipoRecebimento equals the bound value; an unmatched value deletes
  ''' nothing.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String
    Dim sql As New StringBuilder

    sql.AppendLine("DELETE ")
    sql.AppendLine("FROM   TipoRecebimentoIntegracao")
    sql.AppendLine("WHERE  Cd_TipoRecebimento = @Cd_TipoRecebimento")

    Return sql.ToString
  End Function

#End Region

End Class
