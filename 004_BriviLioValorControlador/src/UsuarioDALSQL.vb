' Builds parameterized SQL Server text for the Usuario table, whose rows carry NmUsuario,
' IdGrupoUsuario and DsHashSenha under the key IdUsuario. A locking Max+1 query supplies the next
' key for the INSERT, which writes IdUsuario explicitly. The reads join GrupoUsuario to get the
' group name and add filters only for arguments that carry a value, writing WHERE before the first
' filter and And before each later one. The UPDATE and DELETE address one user by IdUsuario.
Imports BriviLio.Valor.Comum.ControladorComum
Imports System.Text

'''--------------------------------------------------------
''' <classe>
'''   <nome>UsuarioDALSQL</nome>
'''   <números NS="158"></números>
'''   <objetivo>DML's de interação com o banco de dados</objetivo>
'''   <história data="11/11/2016 00:00:00">
'''     Criação
'''   </história>
''' </classe>
''' <remarks>
''' </remarks>
'''-------------------------------------------------------- 
Friend Class UsuarioDALSQL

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

      ' An empty table gives IsNull(NULL,0)+1 = 1, and a highest IdUsuario of 7 gives 8.
      SQL.AppendLine("Select  IsNull(Max(IdUsuario),0) + 1")
      ' UpdLock with HoldLock holds the lock until the transaction ends, so callers inside
      ' transactions take the next key one at a time instead of reading the same maximum.
      SQL.AppendLine("FROM    Usuario With (UpdLock, HoldLock)")

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de consultar
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _consultarSQLSelect(Optional IdUsuario As Integer = 0, _
                                             Optional IdGrupoUsuario As Integer = 0, _
                                             Optional NmUsuario As String = "") As String
    Dim SQL As StringBuilder
    Dim bWhere As Boolean

    SQL = New StringBuilder()
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       Usuario.IdUsuario,")
      SQL.AppendLine("       Usuario.DsHashSenha,")
      SQL.AppendLine("       Usuario.IdGrupoUsuario,")
      SQL.AppendLine("       Usuario.NmUsuario,")
      SQL.AppendLine("       GrupoUsuario.NmGrupoUsuario,")
      ' The checksum also spans the joined GrupoUsuario columns, so a change to the group row
      ' changes it too.
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   Usuario With (NoLock)")
      ' This is an inner join, so a user whose IdGrupoUsuario has no GrupoUsuario row is not
      ' returned.
      SQL.AppendLine("       INNER JOIN GrupoUsuario With (NoLock) On GrupoUsuario.IdGrupoUsuario = Usuario.IdGrupoUsuario")

      ' The three filters are independent. For example, IdUsuario 0, IdGrupoUsuario 2 and
      ' NmUsuario "AN%" give WHERE Usuario.IdGrupoUsuario=@IdGrupoUsuario And
      ' Upper(Usuario.NmUsuario) Like @NmUsuario.
      If IdUsuario <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("Usuario.IdUsuario=@IdUsuario")
      End If
      If IdGrupoUsuario <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("Usuario.IdGrupoUsuario=@IdGrupoUsuario")
      End If
      ' A Nothing name makes Trim throw, while a blank or spaces-only name skips the filter.
      If NmUsuario.Trim() <> "" Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          ' Upper applies only to the column, so the parameter must already be upper case for a
          ' case-insensitive match, and any wildcards must be in its value.
          SQL.AppendLine("Upper(Usuario.NmUsuario) Like @NmUsuario")
      End If

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de obter
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _obterSQLSelect(ByRef IdUsuario As Integer, _
                                         ByRef NmUsuario As String) As String
    Dim SQL As StringBuilder
    Dim bWhere As Boolean

    SQL = New StringBuilder()

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       Usuario.IdUsuario,")
      SQL.AppendLine("       Usuario.DsHashSenha,")
      SQL.AppendLine("       Usuario.IdGrupoUsuario,")
      SQL.AppendLine("       Usuario.NmUsuario,")
      SQL.AppendLine("       GrupoUsuario.NmGrupoUsuario,")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   Usuario With (NoLock)")
      SQL.AppendLine("       INNER JOIN GrupoUsuario With (NoLock) On GrupoUsuario.IdGrupoUsuario = Usuario.IdGrupoUsuario")

      If IdUsuario <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("Usuario.IdUsuario=@IdUsuario")
      End If

      ' Unlike in _consultarSQLSelect, Nothing and "" both skip this filter, because VB's string
      ' <> treats Nothing as equal to "". A spaces-only name is not trimmed, so it does add the
      ' filter.
      If NmUsuario <> String.Empty Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          ' This uses exact equality rather than Like, so % and _ in the value are compared as
          ' ordinary characters. When the id and the name are both set, both conditions must hold.
          SQL.AppendLine("Usuario.NmUsuario =@NmUsuario")
      End If

     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de existir
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _existeSQLSelect(ByRef IdUsuario As Integer) As String
    Dim SQL As StringBuilder
    Dim bWhere As Boolean

    SQL = New StringBuilder()

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       Usuario.IdUsuario,")
      SQL.AppendLine("       Usuario.DsHashSenha,")
      SQL.AppendLine("       Usuario.IdGrupoUsuario,")
      ' There is no join and no checksum here, so a user is found even when their group row is
      ' missing.
      SQL.AppendLine("       Usuario.NmUsuario")
      SQL.AppendLine("FROM   Usuario With (NoLock)")

      If IdUsuario <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("Usuario.IdUsuario=@IdUsuario")
      End If
     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de obter o nocheksum
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdUsuario As Integer) As String
    Dim SQL As StringBuilder
    Dim bWhere As Boolean

    SQL = New StringBuilder()

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   Usuario With (NoLock)")
      ' Keeps the join from _obterSQLSelect, so the checksum spans the same columns as the
      ' No_CheckSum read there.
      SQL.AppendLine("       INNER JOIN GrupoUsuario With (NoLock) On GrupoUsuario.IdGrupoUsuario = Usuario.IdGrupoUsuario")

      If IdUsuario <> 0 Then
          If Not bWhere Then
              SQL.AppendLine("WHERE    ")
              bWhere = True
          Else
              SQL.AppendLine("         And ")
          End If
          SQL.AppendLine("Usuario.IdUsuario=@IdUsuario")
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

      SQL.AppendLine("INSERT INTO Usuario")
      ' IdUsuario is written from a parameter, so the caller must bind a key, such as the one
      ' returned by _consultarSQLSelectIdentificador.
      SQL.AppendLine("           (IdUsuario")
      SQL.AppendLine("           ,DsHashSenha")
      SQL.AppendLine("           ,IdGrupoUsuario")
      SQL.AppendLine("           ,NmUsuario)")
      SQL.AppendLine("VALUES")
      SQL.AppendLine("           (@IdUsuario")
      SQL.AppendLine("           ,@DsHashSenha")
      SQL.AppendLine("           ,@IdGrupoUsuario")
      SQL.AppendLine("           ,@NmUsuario)")
     Return SQL.ToString
  End Function

  ''' <summary>
  ''' Criação do SQL de alterar
  ''' </summary>
  ''' <returns></returns>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim SQL As StringBuilder

    SQL = New StringBuilder()

      SQL.AppendLine("Update Usuario")
      SQL.AppendLine("SET    DsHashSenha = @DsHashSenha")
      SQL.AppendLine("      ,IdGrupoUsuario = @IdGrupoUsuario")
      SQL.AppendLine("      ,NmUsuario = @NmUsuario")
      ' Every non-key column is overwritten, so the caller must bind the current values of any it
      ' does not mean to change. An IdUsuario that matches no row updates nothing.
      SQL.AppendLine("WHERE  IdUsuario = @IdUsuario")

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
      SQL.AppendLine("FROM   Usuario")
      ' Deletes by key only, and no row is affected if the id does not exist.
      SQL.AppendLine("WHERE  IdUsuario = @IdUsuario")

     Return SQL.ToString
  End Function

End Class
