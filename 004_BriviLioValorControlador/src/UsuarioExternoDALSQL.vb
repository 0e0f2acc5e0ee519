' Builds SQL text for the UsuarioExterno table as shared string functions and does no database
' access itself. It covers filtered selects with a per-row BINARY_CHECKSUM, the next free id,
' insert, update and delete keyed by IdUsuarioExterno, and a batch that creates an external user
' with a linked Conexao row. Values travel as @-parameters that the calling code must bind under
' the same names. The only exception is the phone in one branch of _criarUsuarioExternoSql, which
' is written into the text. Filter clauses are joined through a local flag that writes WHERE once
' and And afterwards.
Imports System.Text

Friend Class UsuarioExternoDALSQL
  ''' <summary>
  ''' The next id is the current maximum plus one, with IsNull turning the empty-table NULL into 0:
  ''' no rows gives 1, and a highest id of 41 gives 42.
  ''' </summary>
  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim sql As New StringBuilder
    sql.AppendLine("Select  IsNull(Max(IdUsuarioExterno),0) + 1")
    ' With (NoLock) reads without taking shared locks, so rows from uncommitted transactions are
    ' included in the maximum.
    sql.AppendLine("FROM     UsuarioExterno With (NoLock)")
    Return sql.ToString
  End Function

  Friend Shared Function _consultarSQLSelect(Optional ByVal DsCPF As String = "", _
                                             Optional ByVal DsTelefone As String = "", _
                                             Optional ByVal IdUsuarioExterno As Integer = 0) As String
    Dim sql As New StringBuilder

    sql.AppendLine("SELECT ")
    sql.AppendLine("       UsuarioExterno.DsCPF,")
    sql.AppendLine("       UsuarioExterno.IdUsuarioExterno,")
    sql.AppendLine("       UsuarioExterno.DsTelefone,")
    ' BINARY_CHECKSUM(*) hashes all columns of the row into No_CheckSum, including columns not
    ' selected here, so an edit to any of them normally changes the value.
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   UsuarioExterno With (NoLock)")
    ' Starts False; the first condition added writes WHERE and sets it, and each later one writes
    ' And.
    Dim where As Boolean
    If DsCPF.Trim <> "" Then
      If Not where Then
        sql.AppendLine("WHERE    ")
        where = True
      Else
        sql.AppendLine("         And ")
      End If
      ' Like lets the caller put % or _ wildcards in the value. Only the column is wrapped in
      ' Upper; the parameter is compared as bound.
      sql.AppendLine("Upper(UsuarioExterno.DsCPF) Like @DsCPF")
    End If
    If DsTelefone.Trim <> "" Then
      If Not where Then
        sql.AppendLine("WHERE    ")
        where = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("Upper(UsuarioExterno.DsTelefone) Like @DsTelefone")
    End If
    If IdUsuarioExterno <> 0 Then
      If Not where Then
        sql.AppendLine("WHERE    ")
        where = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("UsuarioExterno.IdUsuarioExterno=@IdUsuarioExterno")
    End If
    Return sql.ToString
  End Function

  ''' <summary>
  ''' With id 0 no WHERE is written and the text selects every row. The ByRef id is only read, never
  ''' changed.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef IdUsuarioExterno As Integer) As String
    Dim sql As New StringBuilder

    sql.AppendLine("SELECT ")
    sql.AppendLine("       UsuarioExterno.DsCPF,")
    sql.AppendLine("       UsuarioExterno.IdUsuarioExterno,")
    sql.AppendLine("       UsuarioExterno.DsTelefone,")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   UsuarioExterno With (NoLock)")
    Dim where As Boolean
    If IdUsuarioExterno <> 0 Then
      If Not where Then
        sql.AppendLine("WHERE    ")
        where = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("UsuarioExterno.IdUsuarioExterno=@IdUsuarioExterno")
    End If

    Return sql.ToString
  End Function


  ''' <summary>
  ''' Returns the same columns and id filter as _obterSQLSelect, without the checksum column.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef IdUsuarioExterno As Integer) As String
    Dim sql As New StringBuilder

    sql.AppendLine("SELECT ")
    sql.AppendLine("       UsuarioExterno.DsCPF,")
    sql.AppendLine("       UsuarioExterno.IdUsuarioExterno,")
    sql.AppendLine("       UsuarioExterno.DsTelefone")
    sql.AppendLine("FROM   UsuarioExterno With (NoLock)")
    Dim where As Boolean
    If IdUsuarioExterno <> 0 Then
      If Not where Then
        sql.AppendLine("WHERE    ")
        where = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("UsuarioExterno.IdUsuarioExterno=@IdUsuarioExterno")
    End If

    Return sql.ToString
  End Function


  ''' <summary>
  ''' Selects only the checksum. For id 0 it yields one value per row, and a scalar read of it takes
  ''' the first.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdUsuarioExterno As Integer) As String
    Dim sql As New StringBuilder
    sql.AppendLine("SELECT ")
    sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    sql.AppendLine("FROM   UsuarioExterno With (NoLock)")
    Dim where As Boolean
    If IdUsuarioExterno <> 0 Then
      If Not where Then
        sql.AppendLine("WHERE    ")
        where = True
      Else
        sql.AppendLine("         And ")
      End If
      sql.AppendLine("UsuarioExterno.IdUsuarioExterno=@IdUsuarioExterno")
    End If
    Return sql.ToString
  End Function

  ''' <summary>
  ''' IdUsuarioExterno comes from the caller, for instance from _consultarSQLSelectIdentificador,
  ''' because the insert does not compute it.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String
    Dim sql As New StringBuilder

    sql.AppendLine("INSERT INTO UsuarioExterno")
    sql.AppendLine("           (DsCPF")
    sql.AppendLine("           ,IdUsuarioExterno")
    sql.AppendLine("           ,DsTelefone)")
    sql.AppendLine("VALUES")
    sql.AppendLine("           (@DsCPF")
    sql.AppendLine("           ,@IdUsuarioExterno")
    sql.AppendLine("           ,@DsTelefone)")

    Return sql.ToString
  End Function

  ''' <summary>
  ''' Only DsCPF and DsTelefone change; the id selects the row and is never itself updated.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim sql As New StringBuilder

    sql.AppendLine("Update UsuarioExterno")
    sql.AppendLine("SET    DsCPF = @DsCPF")
    sql.AppendLine("      ,DsTelefone = @DsTelefone")
    sql.AppendLine("WHERE  IdUsuarioExterno = @IdUsuarioExterno")

    Return sql.ToString
  End Function

  Friend Shared Function _consultarSQLDelete() As String
    Dim sql As New StringBuilder

    sql.AppendLine("DELETE ")
    sql.AppendLine("FROM   UsuarioExterno")
    sql.AppendLine("WHERE  IdUsuarioExterno = @IdUsuarioExterno")

    Return sql.ToString
  End Function

  Friend Shared Function _criarUsuarioExternoSql(Optional ByVal DsCPF As String = "", _
                                           Optional ByVal DsTelefone As String = "")
    Dim sql As New StringBuilder

    If DsCPF <> String.Empty AndAlso DsTelefone <> String.Empty Then
      ' The user row is added only when no row has this CPF, and it takes Max(IdUsuarioExterno)+1
      ' as its id (1 on an empty table). The phone is stored only when the row is new.
      sql.AppendLine("IF NOT EXISTS(SELECT * FROM UsuarioExterno WHERE DsCPF = @DsCPF)")
      sql.AppendLine("INSERT INTO UsuarioExterno (IdUsuarioExterno,DsCPF,DsTelefone)")
      ' The phone is written into the text as a literal with each single quote doubled, so 9'9
      ' becomes '9''9'; the CPF stays a parameter.
      sql.Append("SELECT (SELECT IsNull(Max(IdUsuarioExterno),0) + 1 FROM   UsuarioExterno), @DsCPF").Append(",'" & DsTelefone.Replace("'", "''")).Append("'")
      sql.AppendLine("")
      ' A Conexao row for module 12 is added only if the user, looked up again by CPF with Top 1,
      ' has none yet. A user who already existed before the first statement is linked the same
      ' way.
      sql.AppendLine("IF NOT EXISTS(SELECT * ")
      sql.AppendLine("              FROM  Conexao")
      sql.Append("              WHERE IdModuloSistema = ").Append(12)
      sql.AppendLine("")
      sql.AppendLine("                    And IdUsuarioExterno = ((SELECT Top 1 IdUsuarioExterno FROM UsuarioExterno WHERE DsCPF = @DsCPF)))")
      sql.AppendLine("INSERT INTO Conexao")
      sql.AppendLine("       (IdConexao,")
      sql.AppendLine("        CdPessoaUsuaria,")
      sql.AppendLine("        IdModuloSistema,")
      sql.AppendLine("        NmUsuario,")
      sql.AppendLine("        DsCriptoSenha,")
      sql.AppendLine("        IdCliente,")
      sql.AppendLine("        NoTipoConexao,")
      sql.AppendLine("        IdBD,")
      sql.AppendLine("        IdUsuarioExterno)")
      ' The new Conexao row copies its user, password, client, type and database fields from the
      ' reference row and takes Max(IdConexao)+1 as its id. If @IdConexaoReferencia matches no
      ' row, nothing is inserted.
      sql.AppendLine("SELECT  (SELECT Max(IdConexao) + 1 FROM Conexao) As IdConexao,")
      sql.AppendLine("         CdPessoaUsuaria,")
      sql.Append("        ").Append(12).Append(" As IdModuloSistema,")
      sql.AppendLine("")
      sql.AppendLine("         NmUsuario,")
      sql.AppendLine("         DsCriptoSenha,")
      sql.AppendLine("         IdCliente,")
      sql.AppendLine("         NoTipoConexao,")
      sql.AppendLine("         IdBD,")
      sql.AppendLine("         (SELECT Top 1 IdUsuarioExterno FROM UsuarioExterno WHERE DsCPF = @DsCPF) As IdUsuarioExterno")
      sql.AppendLine("FROM     Conexao")
      sql.AppendLine("WHERE   IdConexao = @IdConexaoReferencia")
    ElseIf DsCPF <> String.Empty Then
      ' CPF-only case: the same two steps as above, but the new user row gets no phone value.
      sql.AppendLine("IF NOT EXISTS(SELECT * FROM UsuarioExterno WHERE DsCPF = @DsCPF)")
      sql.AppendLine("INSERT INTO UsuarioExterno (IdUsuarioExterno,DsCPF)")
      sql.Append("SELECT (SELECT IsNull(Max(IdUsuarioExterno),0) + 1 FROM   UsuarioExterno), @DsCPF")
      sql.AppendLine("")
      sql.AppendLine("IF NOT EXISTS(SELECT * ")
      sql.AppendLine("FROM Conexao")
      sql.Append("WHERE IdModuloSistema = ").Append(12)
      sql.AppendLine("")
      sql.AppendLine("      And IdUsuarioExterno = ((SELECT Top 1 IdUsuarioExterno FROM UsuarioExterno WHERE DsCPF = @DsCPF)))")
      sql.AppendLine("INSERT INTO Conexao")
      sql.AppendLine("       (IdConexao,")
      sql.AppendLine("        CdPessoaUsuaria,")
      sql.AppendLine("        IdModuloSistema,")
      sql.AppendLine("        NmUsuario,")
      sql.AppendLine("        DsCriptoSenha,")
      sql.AppendLine("        IdCliente,")
      sql.AppendLine("        NoTipoConexao,")
      sql.AppendLine("        IdBD,")
      sql.AppendLine("        IdUsuarioExterno)")
      sql.AppendLine("SELECT  (SELECT Max(IdConexao) + 1 FROM Conexao) As IdConexao,")
      sql.AppendLine("         CdPessoaUsuaria,")
      sql.Append("        ").Append(12).Append(" As IdModuloSistema,")
      ' No line break follows the module column here, so NmUsuario continues on the same line,
      ' which SQL reads as ordinary whitespace.
      sql.AppendLine("         NmUsuario,")
      sql.AppendLine("         DsCriptoSenha,")
      sql.AppendLine("         IdCliente,")
      sql.AppendLine("         NoTipoConexao,")
      sql.AppendLine("         IdBD,")
      sql.AppendLine("         (SELECT Top 1 IdUsuarioExterno FROM UsuarioExterno WHERE DsCPF = @DsCPF) As IdUsuarioExterno")
      sql.AppendLine("FROM     Conexao")
      sql.AppendLine("WHERE   IdConexao = @IdConexaoReferencia")
    ElseIf DsTelefone <> String.Empty Then
      ' Phone-only case: the phone is bound as @DsTelefone and serves as the key for both the
      ' duplicate check and the user lookup.
      sql.AppendLine("IF NOT EXISTS(SELECT * FROM UsuarioExterno WHERE DsTelefone = @DsTelefone)")
      sql.AppendLine("INSERT INTO UsuarioExterno (IdUsuarioExterno,DsTelefone)")
      sql.Append("SELECT (SELECT IsNull(Max(IdUsuarioExterno),0) + 1 FROM   UsuarioExterno), @DsTelefone")
      sql.AppendLine("")
      sql.AppendLine("IF NOT EXISTS(SELECT * ")
      sql.AppendLine("FROM Conexao")
      sql.Append("WHERE IdModuloSistema = ").Append(12)
      sql.AppendLine("")
      sql.AppendLine("      And IdUsuarioExterno = ((SELECT Top 1 IdUsuarioExterno FROM UsuarioExterno WHERE DsTelefone = @DsTelefone)))")
      sql.AppendLine("INSERT INTO Conexao")
      sql.AppendLine("       (IdConexao,")
      sql.AppendLine("        CdPessoaUsuaria,")
      sql.AppendLine("        IdModuloSistema,")
      sql.AppendLine("        NmUsuario,")
      sql.AppendLine("        DsCriptoSenha,")
      sql.AppendLine("        IdCliente,")
      sql.AppendLine("        NoTipoConexao,")
      sql.AppendLine("        IdBD,")
      sql.AppendLine("        IdUsuarioExterno)")
      sql.AppendLine("SELECT  (SELECT Max(IdConexao) + 1 FROM Conexao) As IdConexao,")
      sql.AppendLine("         CdPessoaUsuaria,")
      sql.Append("        ").Append(12).Append(" As IdModuloSistema,")
      sql.AppendLine("         NmUsuario,")
      sql.AppendLine("         DsCriptoSenha,")
      sql.AppendLine("         IdCliente,")
      sql.AppendLine("         NoTipoConexao,")
      sql.AppendLine("         IdBD,")
      sql.AppendLine("         (SELECT Top 1 IdUsuarioExterno FROM UsuarioExterno WHERE DsTelefone = @DsTelefone) As IdUsuarioExterno")
      sql.AppendLine("FROM     Conexao")
      sql.AppendLine("WHERE   IdConexao = @IdConexaoReferencia")
    End If

    ' Assigning to the function name sets the return value; with no return type declared, the
    ' string comes back typed as Object.
    _criarUsuarioExternoSql = sql.ToString
  End Function
End Class
