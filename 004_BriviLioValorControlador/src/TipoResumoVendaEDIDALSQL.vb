' Builds parameterized SQL Server statements for the TipoResumoVendaEDI table and returns them as
' plain strings, so the caller must bind every @ parameter named in the text. The read builders
' share one pattern: a fixed SELECT over the table, then optional filters on
' DsTipoNaAdministradoraEDI and IdAdministradoraCartao, where a blank string or a zero leaves that
' filter out. A row is addressed by the pair of those two columns, which the UPDATE and the DELETE
' both use as their WHERE condition. Three of the reads return a BINARY_CHECKSUM column, either
' alongside the data or on its own.
Imports BriviLio.Valor.Comum.ControladorComum
Imports System.Text

'''--------------------------------------------------------
''' <classe>
'''   <nome>TipoResumoVendaEDIDALSQL</nome>
'''   <números NS=""></números>
'''   <objetivo>DML's de interação com o banco de dados</objetivo>
'''   <história data="28/11/2016 00:00:00">
'''     Criação
'''   </história>
''' </classe>
''' <remarks>
''' </remarks>
'''-------------------------------------------------------- 
Friend Class TipoResumoVendaEDIDALSQL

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
  Friend Shared Function _consultarSQLSelect(Optional DsTipoNaAdministradoraEDI As String = "", _
                                             Optional IdAdministradoraCartao As Integer = 0) As String
    Dim SQL As StringBuilder
    ' bWhere starts as False and becomes True once WHERE is written, so each later filter is
    ' joined with And instead of a second WHERE.
    Dim bWhere As Boolean

    SQL = New StringBuilder()
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       TipoResumoVendaEDI.DsTipoNaAdministradoraEDI,")
      SQL.AppendLine("       TipoResumoVendaEDI.DsTipoResumoVendaEDI,")
      SQL.AppendLine("       TipoResumoVendaEDI.IdAdministradoraCartao,")
      ' SQL Server computes BINARY_CHECKSUM(*) over every column of the row in the FROM clause.
      ' The result is one integer per row that differs when those values differ, though two
      ' different rows can share a value.
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      ' NoLock reads without taking shared locks, so the query does not wait on writers but can
      ' return rows that are not yet committed.
      SQL.AppendLine("FROM   TipoResumoVendaEDI With (NoLock)")

      ' Trim makes a string of only spaces count as no filter. A Nothing argument makes Trim throw
      ' a NullReferenceException.
      If DsTipoNaAdministradoraEDI.Trim() <> "" Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          ' Only the column is upper-cased, so a case-insensitive match needs the caller to pass
          ' an upper-case value. Any % or _ wildcards must also be in the parameter, since none
          ' are added here.
          SQL.AppendLine("Upper(TipoResumoVendaEDI.DsTipoNaAdministradoraEDI) Like @DsTipoNaAdministradoraEDI")
      End If

      ' Zero means no administrator filter. For example, ("AB%", 3) gives WHERE
      ' Upper(TipoResumoVendaEDI.DsTipoNaAdministradoraEDI) Like @DsTipoNaAdministradoraEDI And
      ' TipoResumoVendaEDI.IdAdministradoraCartao=@IdAdministradoraCartao, while ("", 0) gives no
      ' WHERE and returns every row.
      If IdAdministradoraCartao <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("TipoResumoVendaEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
      End If

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de obter
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _obterSQLSelect(ByRef DsTipoNaAdministradoraEDI As String, _
                                         ByRef IdAdministradoraCartao As Integer) As String
    Dim SQL As StringBuilder
    Dim bWhere As Boolean

    SQL = New StringBuilder()

      ' Produces the same text and filters as _consultarSQLSelect, but both arguments are
      ' required, so a caller must pass "" or 0 explicitly to skip a filter. The arguments are
      ' only read.
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       TipoResumoVendaEDI.DsTipoNaAdministradoraEDI,")
      SQL.AppendLine("       TipoResumoVendaEDI.DsTipoResumoVendaEDI,")
      SQL.AppendLine("       TipoResumoVendaEDI.IdAdministradoraCartao,")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   TipoResumoVendaEDI With (NoLock)")

      If DsTipoNaAdministradoraEDI.Trim() <> "" Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("Upper(TipoResumoVendaEDI.DsTipoNaAdministradoraEDI) Like @DsTipoNaAdministradoraEDI")
      End If

      If IdAdministradoraCartao <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("TipoResumoVendaEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
      End If

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de existir
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _existeSQLSelect(ByRef DsTipoNaAdministradoraEDI As String, _
                                          ByRef IdAdministradoraCartao As Integer) As String
    Dim SQL As StringBuilder
    Dim bWhere As Boolean

    SQL = New StringBuilder()

      ' Uses the same filters as the other reads but has no checksum column, so the result holds
      ' only the three data columns.
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       TipoResumoVendaEDI.DsTipoNaAdministradoraEDI,")
      SQL.AppendLine("       TipoResumoVendaEDI.DsTipoResumoVendaEDI,")
      SQL.AppendLine("       TipoResumoVendaEDI.IdAdministradoraCartao")
      SQL.AppendLine("FROM   TipoResumoVendaEDI With (NoLock)")

      If DsTipoNaAdministradoraEDI.Trim() <> "" Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("Upper(TipoResumoVendaEDI.DsTipoNaAdministradoraEDI) Like @DsTipoNaAdministradoraEDI")
      End If

      If IdAdministradoraCartao <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("TipoResumoVendaEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
      End If

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de obter o nocheksum
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef DsTipoNaAdministradoraEDI As String, _
                                                   ByRef IdAdministradoraCartao As Integer) As String
    Dim SQL As StringBuilder
    Dim bWhere As Boolean

    SQL = New StringBuilder()

      ' Returns only the checksum of each matching row, under the same filters as _obterSQLSelect.
      ' Its value can therefore be set against the No_CheckSum column read there for the same row.
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   TipoResumoVendaEDI With (NoLock)")

      If DsTipoNaAdministradoraEDI.Trim() <> "" Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("Upper(TipoResumoVendaEDI.DsTipoNaAdministradoraEDI) Like @DsTipoNaAdministradoraEDI")
      End If

      If IdAdministradoraCartao <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("TipoResumoVendaEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
      End If

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de inserir
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _consultarSQLInsert() As String
    Dim SQL As StringBuilder

    SQL = New StringBuilder()

      ' The two key columns and the description are inserted together, and the caller binds all
      ' three.
      SQL.AppendLine("INSERT INTO TipoResumoVendaEDI")
      SQL.AppendLine("           (DsTipoNaAdministradoraEDI")
      SQL.AppendLine("           ,DsTipoResumoVendaEDI")
      SQL.AppendLine("           ,IdAdministradoraCartao)")
      SQL.AppendLine("VALUES")
      SQL.AppendLine("           (@DsTipoNaAdministradoraEDI")
      SQL.AppendLine("           ,@DsTipoResumoVendaEDI")
      SQL.AppendLine("           ,@IdAdministradoraCartao)")

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de alterar
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim SQL As StringBuilder

    SQL = New StringBuilder()

      SQL.AppendLine("Update TipoResumoVendaEDI")
      ' Only the description changes. The two key columns appear only in WHERE, so this statement
      ' cannot re-key a row, and a pair that matches no row updates nothing.
      SQL.AppendLine("SET    DsTipoResumoVendaEDI = @DsTipoResumoVendaEDI")
      SQL.AppendLine("WHERE  DsTipoNaAdministradoraEDI = @DsTipoNaAdministradoraEDI")
      SQL.AppendLine("       And IdAdministradoraCartao = @IdAdministradoraCartao")

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de excluir
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _consultarSQLDelete() As String
    Dim SQL As StringBuilder

    SQL = New StringBuilder()

      ' Uses the same two-column key as the UPDATE. It removes every row matching that exact pair,
      ' and none if no row matches.
      SQL.AppendLine("DELETE ")
      SQL.AppendLine("FROM   TipoResumoVendaEDI")
      SQL.AppendLine("WHERE  DsTipoNaAdministradoraEDI = @DsTipoNaAdministradoraEDI")
      SQL.AppendLine("       And IdAdministradoraCartao = @IdAdministradoraCartao")

     Return SQL.ToString
  End Function

End Class
