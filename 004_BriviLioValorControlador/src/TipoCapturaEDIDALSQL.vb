Imports BriviLio.Valor.Comum.ControladorComum
Imports System.Text

'''--------------------------------------------------------
''' <classe>
'''   <nome>TipoCapturaEDIDALSQL</nome>
'''   <números NS=""></números>
'''   <objetivo>DML's de interação com o banco de dados</objetivo>
'''   <história data="29/11/2016 00:00:00">
'''     Criação
'''   </história>
''' </classe>
''' <remarks>
''' </remarks>
'''-------------------------------------------------------- 
Friend Class TipoCapturaEDIDALSQL

  ''' <summary>
  ''' DML de consulta SELECT com identificador.
  ''' </summary>
  ''' <returns>DML SELECT com identificador</returns>
  '''
  ''' <history>
  '''   Criação
  ''' </history>
  Friend Shared Function _consultarSQLSelectIdentificador() As String

    Dim SQL As StringBuilder

    SQL = New StringBuilder()

    Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de consultar
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _consultarSQLSelect(Optional DsTipoCaptura As String = "", _
                                             Optional IdTipoCaptura As Integer = 0) As String
    Dim SQL As StringBuilder
    ' Set when the first active filter is written, so that filter gets WHERE and each later one
    ' gets And.
    Dim bWhere As Boolean

    SQL = New StringBuilder()
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       TipoCapturaEDI.DsTipoCaptura,")
      SQL.AppendLine("       TipoCapturaEDI.IdTipoCaptura,")
      ' BINARY_CHECKSUM(*) covers every column of the tables in FROM; _obterNoCheckSumSQLSelect
      ' reads the same table, so the two values can be compared for one row.
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      ' NoLock reads without waiting on row locks and can return rows that are not yet
      ' committed.
      SQL.AppendLine("FROM   TipoCapturaEDI With (NoLock)")

      ' A blank or whitespace-only description adds no filter. A Nothing argument throws on
      ' Trim, so callers pass an empty string instead.
      If DsTipoCaptura.Trim() <> "" Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          ' Only the column is upper-cased, so the parameter must already be upper case and
          ' carry any % wildcards.
          SQL.AppendLine("Upper(TipoCapturaEDI.DsTipoCaptura) Like @DsTipoCaptura")
      End If

      ' Zero means no filter. With both filters set the text reads WHERE
      ' Upper(TipoCapturaEDI.DsTipoCaptura) Like @DsTipoCaptura And
      ' TipoCapturaEDI.IdTipoCaptura=@IdTipoCaptura.
      If IdTipoCaptura <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("TipoCapturaEDI.IdTipoCaptura=@IdTipoCaptura")
      End If

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de obter
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _obterSQLSelect() As String
    Dim SQL As StringBuilder

    SQL = New StringBuilder()

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       TipoCapturaEDI.DsTipoCaptura,")
      SQL.AppendLine("       TipoCapturaEDI.IdTipoCaptura,")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   TipoCapturaEDI With (NoLock)")

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de existir
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _existeSQLSelect() As String
    Dim SQL As StringBuilder

    SQL = New StringBuilder()

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       TipoCapturaEDI.DsTipoCaptura,")
      SQL.AppendLine("       TipoCapturaEDI.IdTipoCaptura")
      SQL.AppendLine("FROM   TipoCapturaEDI With (NoLock)")

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de obter o nocheksum
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _obterNoCheckSumSQLSelect() As String
    Dim SQL As StringBuilder

    SQL = New StringBuilder()

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   TipoCapturaEDI With (NoLock)")

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de inserir
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _consultarSQLInsert() As String
    Dim SQL As StringBuilder

    SQL = New StringBuilder()

      ' Parameter names match the column names. IdTipoCaptura is written explicitly, so the
      ' caller supplies both values.
      SQL.AppendLine("INSERT INTO TipoCapturaEDI")
      SQL.AppendLine("           (DsTipoCaptura")
      SQL.AppendLine("           ,IdTipoCaptura)")
      SQL.AppendLine("VALUES")
      SQL.AppendLine("           (@DsTipoCaptura")
      SQL.AppendLine("           ,@IdTipoCaptura)")

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de alterar
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim SQL As StringBuilder

    SQL = New StringBuilder()

      SQL.AppendLine("Update TipoCapturaEDI")
      SQL.AppendLine("SET    DsTipoCaptura = @DsTipoCaptura")
      SQL.AppendLine("      ,IdTipoCaptura = @IdTipoCaptura")
      SQL.AppendLine("WHERE  IdTipoCaptura = @IdTipoCaptura")

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de excluir
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _consultarSQLDelete() As String
    Dim SQL As StringBuilder

    SQL = New StringBuilder()

      SQL.AppendLine("DELETE ")
      SQL.AppendLine("FROM   TipoCapturaEDI")
      SQL.AppendLine("WHERE  IdTipoCaptura = @IdTipoCaptura")

     Return SQL.ToString
  End Function

End Class
