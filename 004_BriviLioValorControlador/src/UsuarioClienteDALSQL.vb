' Builds parameterized SQL Server text for the UsuarioCliente table, keyed by IdUsuarioCliente. A
' locking Max+1 query yields the next key, which the INSERT expects as @IdUsuarioCliente because
' the statement writes that column explicitly. The reads add an optional IdUsuarioCliente filter
' that is left out when the id is zero, and most of them join Cliente to bring in NmCliente. The
' UPDATE and DELETE address a single key, and this class runs none of the statements itself.
Imports BriviLio.Valor.Comum.ControladorComum
Imports System.Text

'''--------------------------------------------------------
''' <classe>
'''   <nome>UsuarioClienteDALSQL</nome>
'''   <números NS="158"></números>
'''   <objetivo>DML's de interação com o banco de dados</objetivo>
'''   <história data="11/11/2016 00:00:00">
'''     Criação
'''   </história>
''' </classe>
''' <remarks>
''' </remarks>
'''-------------------------------------------------------- 
Friend Class UsuarioClienteDALSQL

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

      ' IsNull turns the Max of an empty table into 0, so the first key is 1. If the highest key
      ' is 41, the result is 42.
      SQL.AppendLine("Select  IsNull(Max(IdUsuarioCliente),0) + 1")
      ' UpdLock with HoldLock keeps the lock until the surrounding transaction ends, so a second
      ' transaction running this query waits instead of reading the same maximum. Outside a
      ' transaction, the lock ends with the statement.
      SQL.AppendLine("FROM    UsuarioCliente With (UpdLock, HoldLock)")

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de consultar
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _consultarSQLSelect(Optional IdUsuarioCliente As Integer = 0) As String
    Dim SQL As StringBuilder
    Dim bWhere As Boolean

    SQL = New StringBuilder()

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       UsuarioCliente.DsEmail,")
      SQL.AppendLine("       UsuarioCliente.DsTelefone,")
      SQL.AppendLine("       UsuarioCliente.IdCliente,")
      SQL.AppendLine("       UsuarioCliente.IdUsuarioCliente,")
      SQL.AppendLine("       UsuarioCliente.NmUsuarioCliente,")
      SQL.AppendLine("       Cliente.NmCliente,")
      ' Because of the join, BINARY_CHECKSUM(*) also covers the Cliente columns, so a change to
      ' the client row changes this value too.
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   UsuarioCliente With (NoLock)")
      ' The inner join drops any user whose IdCliente has no row in Cliente. Here NoLock applies
      ' only to UsuarioCliente, and Cliente is read with default locking, unlike in
      ' _obterSQLSelect.
      SQL.AppendLine("       INNER JOIN Cliente On Cliente.IdCliente = UsuarioCliente.IdCliente")

      ' Zero returns every user, and any other id adds one equality filter. With only one filter,
      ' this method never reaches the And branch.
      If IdUsuarioCliente <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("UsuarioCliente.IdUsuarioCliente=@IdUsuarioCliente")
      End If
     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de obter
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _obterSQLSelect(ByRef IdUsuarioCliente As Integer) As String
    Dim SQL As StringBuilder
    Dim bWhere As Boolean

    SQL = New StringBuilder()

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       UsuarioCliente.DsEmail,")
      SQL.AppendLine("       UsuarioCliente.DsTelefone,")
      SQL.AppendLine("       UsuarioCliente.IdCliente,")
      SQL.AppendLine("       UsuarioCliente.IdUsuarioCliente,")
      SQL.AppendLine("       UsuarioCliente.NmUsuarioCliente,")
      SQL.AppendLine("       Cliente.NmCliente,")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   UsuarioCliente With (NoLock)")
      ' Gives the same output as _consultarSQLSelect, except that Cliente is also read with NoLock
      ' and the id argument is required.
      SQL.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = UsuarioCliente.IdCliente")

      If IdUsuarioCliente <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("UsuarioCliente.IdUsuarioCliente=@IdUsuarioCliente")
      End If

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de existir
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _existeSQLSelect(ByRef IdUsuarioCliente As Integer) As String
    Dim SQL As StringBuilder
    Dim bWhere As Boolean

    SQL = New StringBuilder()

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       UsuarioCliente.DsEmail,")
      SQL.AppendLine("       UsuarioCliente.DsTelefone,")
      SQL.AppendLine("       UsuarioCliente.IdCliente,")
      SQL.AppendLine("       UsuarioCliente.IdUsuarioCliente,")
      ' There is no join here, so a user whose IdCliente has no Cliente row is still returned,
      ' unlike in the reads above.
      SQL.AppendLine("       UsuarioCliente.NmUsuarioCliente")
      SQL.AppendLine("FROM   UsuarioCliente With (NoLock)")

      If IdUsuarioCliente <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("UsuarioCliente.IdUsuarioCliente=@IdUsuarioCliente")
      End If
     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de obter o nocheksum
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdUsuarioCliente As Integer) As String
    Dim SQL As StringBuilder
    Dim bWhere As Boolean

    SQL = New StringBuilder()

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      ' Keeps the same join as _obterSQLSelect, so the checksum spans the same columns and matches
      ' the No_CheckSum read there for an unchanged row.
      SQL.AppendLine("FROM   UsuarioCliente With (NoLock)")
      SQL.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = UsuarioCliente.IdCliente")

      If IdUsuarioCliente <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("UsuarioCliente.IdUsuarioCliente=@IdUsuarioCliente")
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

      SQL.AppendLine("INSERT INTO UsuarioCliente")
      SQL.AppendLine("           (DsEmail")
      SQL.AppendLine("           ,DsTelefone")
      SQL.AppendLine("           ,IdCliente")
      ' The key comes in as a parameter rather than being generated by the table, so the caller
      ' must bind it, for instance with the value from _consultarSQLSelectIdentificador.
      SQL.AppendLine("           ,IdUsuarioCliente")
      SQL.AppendLine("           ,NmUsuarioCliente)")
      SQL.AppendLine("VALUES")
      SQL.AppendLine("           (@DsEmail")
      SQL.AppendLine("           ,@DsTelefone")
      SQL.AppendLine("           ,@IdCliente")
      SQL.AppendLine("           ,@IdUsuarioCliente")
      SQL.AppendLine("           ,@NmUsuarioCliente)")
     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de alterar
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim SQL As StringBuilder

    SQL = New StringBuilder()

      SQL.AppendLine("Update UsuarioCliente")
      SQL.AppendLine("SET    DsEmail = @DsEmail")
      SQL.AppendLine("      ,DsTelefone = @DsTelefone")
      SQL.AppendLine("      ,IdCliente = @IdCliente")
      SQL.AppendLine("      ,NmUsuarioCliente = @NmUsuarioCliente")
      ' The key appears only in WHERE, so it is never changed, and an id that matches no row
      ' updates nothing.
      SQL.AppendLine("WHERE  IdUsuarioCliente = @IdUsuarioCliente")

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
      SQL.AppendLine("FROM   UsuarioCliente")
      SQL.AppendLine("WHERE  IdUsuarioCliente = @IdUsuarioCliente")

     Return SQL.ToString
  End Function

End Class
