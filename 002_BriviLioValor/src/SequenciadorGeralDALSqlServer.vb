' Runs the data access for SequenciadorGeral records against SQL Server, always on the connection
' held in a BancoDeDados. SQL text comes from SequenciadorGeralDALSQL. The interface methods wrap
' it in a SqlCommand, bind values taken from a SequenciadorGeralBO or a plain name, and execute
' it. The private builders in the second region prepare typed parameter sets for the insert,
' update, delete and checksum-update commands. No connection is opened or closed here and no
' command is disposed, so connection lifetime belongs to the caller.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class SequenciadorGeralDALSqlServer

  Implements ISequenciadorGeralDAL

#Region " Operações do Banco de Dados "

  Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal NmAtributo As String = "") As Common.DbDataReader Implements ISequenciadorGeralDAL._consultar
    Dim SQL As String
    SQL = SequenciadorGeralDALSQL._consultarSQLSelect(NmAtributo)

    Dim Cmd As SqlCommand = New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

    If NmAtributo.Trim <> "" Then
      With Cmd
        .Parameters.Add("@NmAtributo", SqlDbType.VarChar)
        .Parameters("@NmAtributo").Value = NmAtributo
      End With
    End If

    Try
      Return Cmd.ExecuteReader()
    Catch ex As SqlException
      ' The command and the original SqlException are passed in to build the message, and ex is
      ' kept as the inner exception so the server error stays available to callers.
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
    Catch ex As System.Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Follows the same binding and reader-ownership rules as _consultar. A blank name still binds no
  ''' parameter.
  ''' </summary>
  Private Function _obter(ByRef BDados As BancoDeDados, ByRef NmAtributo As String) As Common.DbDataReader Implements ISequenciadorGeralDAL._obter
    Dim SQL As String
    SQL = SequenciadorGeralDALSQL._obterSQLSelect(NmAtributo)

    Dim Cmd As SqlCommand = New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

    If NmAtributo.Trim <> "" Then
      With Cmd
        .Parameters.Add("@NmAtributo", SqlDbType.VarChar)
        .Parameters("@NmAtributo").Value = NmAtributo
      End With
    End If

    Try
      Return Cmd.ExecuteReader()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
    Catch ex As System.Exception
      Throw ex
    End Try
  End Function

  Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef SequenciadorGeralBO As SequenciadorGeralBO) Implements ISequenciadorGeralDAL._incluir
    ' The builder returns a command with all three parameters already declared, so the lines below
    ' only set values. Their keys must match the names declared in _consultarComandoIncluir, or
    ' the lookup fails.
    Dim Cmd As Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)

    With SequenciadorGeralBO
      ' IsDBNull tests the BO's own property, so a field is sent as NULL only when it holds
      ' DBNull; any other value passes through unchanged.
      If Not IsDBNull(.IcSincronizado) Then Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
      ' In VB, Nothing compares equal to String.Empty, so both an empty name and a Nothing name
      ' are stored as NULL.
      If .NmAtributo <> String.Empty Then Cmd.Parameters("@Nm_Atributo").Value = .NmAtributo Else Cmd.Parameters("@Nm_Atributo").Value = DBNull.Value
      If Not IsDBNull(.NoSequencial) Then Cmd.Parameters("@No_Sequencial").Value = .NoSequencial Else Cmd.Parameters("@No_Sequencial").Value = DBNull.Value
    End With

    Try
      Cmd.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
    Catch ex As System.Exception
      Throw ex
    End Try
  End Sub

  Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef SequenciadorGeralBO As SequenciadorGeralBO) Implements ISequenciadorGeralDAL._alterar
    ' Binding is identical to _incluir and only the SQL text differs, so the parameter names here
    ' and in _consultarComandoAtualizar must stay in step.
    Dim Cmd As Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

    With SequenciadorGeralBO
      If Not IsDBNull(.IcSincronizado) Then Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
      If .NmAtributo <> String.Empty Then Cmd.Parameters("@Nm_Atributo").Value = .NmAtributo Else Cmd.Parameters("@Nm_Atributo").Value = DBNull.Value
      If Not IsDBNull(.NoSequencial) Then Cmd.Parameters("@No_Sequencial").Value = .NoSequencial Else Cmd.Parameters("@No_Sequencial").Value = DBNull.Value
    End With

    Try
      Cmd.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
    Catch ex As System.Exception
      Throw ex
    End Try
  End Sub

  Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef NmAtributo As String) Implements ISequenciadorGeralDAL._excluir
    Dim Cmd As Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao, NmAtributo)

    With Cmd
      ' The name is bound exactly as given, with no empty-to-NULL mapping, so an empty string is
      ' sent as ''.
      .Parameters("@Nm_Atributo").Value = NmAtributo
    End With

    Try
      Cmd.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
    Catch ex As System.Exception
      Throw ex
    End Try
  End Sub

  Private Function _existe(ByRef BDados As BancoDeDados, ByRef NmAtributo As String) As Boolean Implements ISequenciadorGeralDAL._existe
    Dim SQL As String
    SQL = SequenciadorGeralDALSQL._existeSQLSelect(NmAtributo)

    Dim Cmd As SqlCommand = New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
    Dim x As String

    If NmAtributo.Trim <> "" Then
      With Cmd
        .Parameters.Add("@NmAtributo", SqlDbType.VarChar)
        .Parameters("@NmAtributo").Value = NmAtributo
      End With
    End If

    Try
      ' CStr of a missing row gives Nothing, which VB compares equal to String.Empty, so no row
      ' yields False; any non-empty first column yields True.
      x = CStr(Cmd.ExecuteScalar)
      If x <> String.Empty Then Return True
      Return False
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
    Catch ex As System.Exception
      Throw ex
    End Try
  End Function

  Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ISequenciadorGeralDAL._consultarIdentificador

    Dim SQL As String
    SQL = SequenciadorGeralDALSQL._consultarSQLSelectIdentificador()

    Dim Cmd As SqlCommand = New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

    Try
      ' No parameters are bound. The first column of the first row is converted with CInt.
      Return CInt(Cmd.ExecuteScalar)
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
    Catch ex As System.Exception
      Throw ex
    End Try

  End Function

  Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef NmAtributo As String) As Integer Implements ISequenciadorGeralDAL._obterNoCheckSum

    Dim SQL As String
    SQL = SequenciadorGeralDALSQL._obterNoCheckSumSQLSelect(NmAtributo)

    Dim Cmd As SqlCommand = New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

    If NmAtributo.Trim <> "" Then
      With Cmd
        .Parameters.Add("@NmAtributo", SqlDbType.VarChar)
        .Parameters("@NmAtributo").Value = NmAtributo
      End With
    End If
    Try
      ' A NULL result maps to 0, while for example 1234 returns 1234. The command executes once
      ' for this check and again to read the value.
      If IsDBNull(Cmd.ExecuteScalar) Then Return 0
      Return CInt(Cmd.ExecuteScalar)
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
    Catch ex As System.Exception
      Throw ex
    End Try

  End Function

  Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SequenciadorGeralBO As SequenciadorGeralBO) Implements ISequenciadorGeralDAL._atualizarCheckSumDeRegistroPAF
    Dim Cmd As Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

    With SequenciadorGeralBO
      ' Only Nothing becomes NULL here, so an empty string is sent as ''. _incluir and _alterar
      ' send NULL for an empty name.
      If Not .NmAtributo Is Nothing Then Cmd.Parameters("@Nm_Atributo").Value = .NmAtributo Else Cmd.Parameters("@Nm_Atributo").Value = DBNull.Value
    End With

    Try
      Cmd.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
    Catch ex As System.Exception
      Throw ex
    End Try
  End Sub

  Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ISequenciadorGeralDAL._atualizarCheckSumDeTabelaPAF
    ' The command comes from its builder with no parameters, so it runs exactly as returned.
    Dim Cmd As Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
    Try
      Cmd.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
    Catch ex As System.Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Returns True only when the validation query's scalar equals 0.
  ''' </summary>
  Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ISequenciadorGeralDAL._validarCheckSumDeTabelaPAF

    Dim SQL As String
    SQL = SequenciadorGeralDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

    Dim Cmd As SqlCommand = New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))

    Dim validar As Boolean = False

    Try
      ' ExecuteScalar returns Object, so this comparison with 0 is late-bound. A result of 0 gives
      ' True, and any other number, such as 3, leaves validar False.
      If Cmd.ExecuteScalar = 0 Then
        validar = True
      End If
      Return validar
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
    Catch ex As System.Exception
      Throw ex
    End Try

  End Function

  Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SequenciadorGeralBO As SequenciadorGeralBO) As Boolean Implements ISequenciadorGeralDAL._validarCheckSumDeRegistroPAF
    Dim SQL As String
    SQL = SequenciadorGeralDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
    Dim Cmd As SqlCommand = New SqlCommand(SQL, CType(BDados.Conexao, SqlConnection))
    Dim validar As Boolean
    ' Built inline rather than by a builder, but it uses the same 50-character VarChar declaration
    ' as the other @Nm_Atributo parameters.
    Cmd.Parameters.Add("@Nm_Atributo", SqlDbType.VarChar, 50, "Nm_Atributo")
    With SequenciadorGeralBO
      If Not .NmAtributo Is Nothing Then Cmd.Parameters("@Nm_Atributo").Value = .NmAtributo Else Cmd.Parameters("@Nm_Atributo").Value = DBNull.Value
    End With
    Try
      ' Uses the same late-bound zero test as the table check, scoped to the one name bound above.
      If Cmd.ExecuteScalar = 0 Then
        validar = True
      End If
      Return validar
    Catch ex As SqlException
      Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
    Catch ex As System.Exception
      Throw ex
    End Try
  End Function


#End Region

#Region " Operações de Comandos "

  ''' <summary>
  ''' Declares the parameters without values; the callers assign them before execution. The fourth
  ''' argument names the source column for DataRow-based use. For VarChar, the size 50 makes
  ''' SqlClient truncate longer values when sending them.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

    Dim SQL As String
    SQL = SequenciadorGeralDALSQL._consultarSQLInsert()

    Dim Cmd As SqlCommand = New SqlCommand(SQL, CType(conexao, SqlConnection))

    With Cmd
      .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
      .Parameters.Add("@Nm_Atributo", SqlDbType.VarChar, 50, "Nm_Atributo")
      .Parameters.Add("@No_Sequencial", SqlDbType.Int, 10, "No_Sequencial")
    End With

    Return Cmd
  End Function

  ''' <summary>
  ''' Declares the same three parameters as the insert builder, so _alterar can share its binding
  ''' code.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

    Dim SQL As String
    SQL = SequenciadorGeralDALSQL._consultarSQLUpdate()

    Dim Cmd As SqlCommand = New SqlCommand(SQL, CType(conexao, SqlConnection))

    With Cmd
      .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
      .Parameters.Add("@Nm_Atributo", SqlDbType.VarChar, 50, "Nm_Atributo")
      .Parameters.Add("@No_Sequencial", SqlDbType.Int, 10, "No_Sequencial")
    End With

    Return Cmd
  End Function

  Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef NmAtributo As String) As Common.DbCommand

    Dim SQL As String
    SQL = SequenciadorGeralDALSQL._consultarSQLDelete()

    Dim Cmd As SqlCommand = New SqlCommand(SQL, CType(conexao, SqlConnection))

    With Cmd
      .Parameters.Add("@Nm_Atributo", SqlDbType.VarChar, 50, "Nm_Atributo")
    End With

    Return Cmd
  End Function

  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
    Dim SQL As String
    SQL = SequenciadorGeralDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
    Dim Cmd As SqlCommand = New SqlCommand(SQL, CType(conexao, SqlConnection))
    With Cmd
      .Parameters.Add("@Nm_Atributo", SqlDbType.VarChar, 50, "Nm_Atributo")
    End With
    Return Cmd
  End Function

  ''' <summary>
  ''' No parameters are declared, so the table-wide checksum update runs with only its SQL text.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
    Dim SQL As String
    SQL = SequenciadorGeralDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
    Return New SqlCommand(SQL, CType(conexao, SqlConnection))
  End Function

#End Region

End Class
