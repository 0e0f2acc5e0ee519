' Gives SQL Server data access to the terminal table behind ITerminalDescargaDAL, where a row is
' keyed by CdPessoaUsuaria and CdTerminalDescarga. Each operation takes its SQL text from
' TerminalDescargaDALSQL, binds values to a SqlCommand on BDados.Conexao and runs it. Lookups
' return an open DbDataReader or a scalar; insert, update, delete and the checksum updates run as
' non-queries. A key of zero counts as "not given": reads leave that parameter out, while writes
' send NULL. Nothing here opens or closes the connection, so callers must pass one that is already
' open.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor


''' <summary>
''' Every member is Private, so code outside the class reaches these operations only through the
''' ITerminalDescargaDAL interface.
''' </summary>
Public Class TerminalDescargaDALSqlServer
  Implements ITerminalDescargaDAL

  'A partir desse comentário não serão permitidas alterações manuais

#Region "Consultar"
  Private Function _consultar(ByRef BDados As BancoDeDados,
                           Optional CdPessoaUsuaria As Integer = 0,
                          Optional CdTerminalDescarga As Integer = 0,
              Optional NmTerminal As String = "") As DbDataReader Implements ITerminalDescargaDAL._consultar
    Dim SQL As String = TerminalDescargaDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTerminalDescarga, NmTerminal)
    Dim cmd As New SqlCommand(SQL, BDados.Conexao)
    ' A zero key is treated as absent, so no @CdPessoaUsuaria is bound. For example, _consultar(b,
    ' 0, 7) binds only @CdTerminalDescarga = 7.
    If CdPessoaUsuaria <> 0 Then
      cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
      cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
    End If
    If CdTerminalDescarga <> 0 Then
      cmd.Parameters.Add("@CdTerminalDescarga", SqlDbType.Int)
      cmd.Parameters("@CdTerminalDescarga").Value = CdTerminalDescarga
    End If
    ' A name made only of spaces counts as absent. When a name is bound, it is sent untrimmed, and
    ' its VarChar length comes from the value because no size is given.
    If NmTerminal.Trim <> "" Then
      cmd.Parameters.Add("@NmTerminal", SqlDbType.VarChar)
      cmd.Parameters("@NmTerminal").Value = NmTerminal
    End If


    Try
      Dim Reader As SqlDataReader
      ' The reader is returned still open and the caller owns it: it must be closed before the
      ' same connection runs another command, unless the connection allows multiple active result
      ' sets.
      Reader = cmd.ExecuteReader
      Return Reader
    Catch ex As SqlClient.SqlException
      ' SQL errors are wrapped so the new exception's message is built from both the command and
      ' the error, with the original kept as the inner exception. Non-SQL errors are rethrown as
      ' they are.
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function
#End Region


#Region "Obter"
  ''' <summary>
  ''' Fetches a record by its key pair with the same "zero means not bound" rule as _consultar. The
  ''' ByRef keys are only read here, never changed.
  ''' </summary>
  Private Function _obter(ByRef BDados As BancoDeDados,
                           ByRef CdPessoaUsuaria As Integer,
              ByRef CdTerminalDescarga As Integer) As DbDataReader Implements ITerminalDescargaDAL._obter
    Dim SQL As String = TerminalDescargaDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTerminalDescarga)
    Dim cmd As New SqlCommand(SQL, BDados.Conexao)
    If CdPessoaUsuaria <> 0 Then
      cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
      cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
    End If
    If CdTerminalDescarga <> 0 Then
      cmd.Parameters.Add("@CdTerminalDescarga", SqlDbType.Int)
      cmd.Parameters("@CdTerminalDescarga").Value = CdTerminalDescarga
    End If

    Try
      Dim Reader As SqlDataReader
      Reader = cmd.ExecuteReader
      Return Reader
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function
#End Region


#Region "Incluir"
  ''' <summary>
  ''' Inserts one row from the business object. Values are copied into the pre-declared parameters
  ''' of _consultarComandoIncluir, so every one of the seven parameters gets a Value before the
  ''' command runs.
  ''' </summary>
  Private Sub _incluir(ByRef BDados As BancoDeDados,
                       ByRef TerminalDescargaBO As TerminalDescargaBO) Implements ITerminalDescargaDAL._incluir
    Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
    With TerminalDescargaBO
      ' Key columns map 0 to NULL. For example, CdProdutoTerminal = 0 is stored as NULL, while 12
      ' is stored as 12.
      If .CdAdministradoraTerminal <> 0 Then
        cmd.Parameters("@Cd_AdministradoraTerminal").Value = .CdAdministradoraTerminal
      Else
        cmd.Parameters("@Cd_AdministradoraTerminal").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> 0 Then
        cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .CdProdutoTerminal <> 0 Then
        cmd.Parameters("@Cd_ProdutoTerminal").Value = .CdProdutoTerminal
      Else
        cmd.Parameters("@Cd_ProdutoTerminal").Value = Convert.DBNull
      End If
      If .CdTerminalDescarga <> 0 Then
        cmd.Parameters("@Cd_TerminalDescarga").Value = .CdTerminalDescarga
      Else
        cmd.Parameters("@Cd_TerminalDescarga").Value = Convert.DBNull
      End If
      ' This check uses IsDBNull, not a zero test, so a False flag or a queue number of 0 is still
      ' written as a value. Only a DBNull becomes NULL.
      If Not (IsDBNull(.IcSincronizado)) Then
        cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If
      ' Only Nothing becomes NULL. An empty string is written as an empty string.
      If .NmTerminal IsNot Nothing Then
        cmd.Parameters("@Nm_Terminal").Value = .NmTerminal
      Else
        cmd.Parameters("@Nm_Terminal").Value = Convert.DBNull
      End If
      If Not (IsDBNull(.NoProximaChamadaFila)) Then
        cmd.Parameters("@No_ProximaChamadaFila").Value = .NoProximaChamadaFila
      Else
        cmd.Parameters("@No_ProximaChamadaFila").Value = Convert.DBNull
      End If
    End With

    Try
      cmd.ExecuteNonQuery()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub
#End Region


#Region "Alterar"
  ''' <summary>
  ''' Applies the same value-to-NULL mapping as _incluir to the update command. Which row gets
  ''' changed depends on how _consultarSQLUpdate uses the key parameters.
  ''' </summary>
  Private Sub _alterar(ByRef BDados As BancoDeDados,
                       ByRef TerminalDescargaBO As TerminalDescargaBO) Implements ITerminalDescargaDAL._alterar
    Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
    With TerminalDescargaBO
      If .CdAdministradoraTerminal <> 0 Then
        cmd.Parameters("@Cd_AdministradoraTerminal").Value = .CdAdministradoraTerminal
      Else
        cmd.Parameters("@Cd_AdministradoraTerminal").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> 0 Then
        cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .CdProdutoTerminal <> 0 Then
        cmd.Parameters("@Cd_ProdutoTerminal").Value = .CdProdutoTerminal
      Else
        cmd.Parameters("@Cd_ProdutoTerminal").Value = Convert.DBNull
      End If
      If .CdTerminalDescarga <> 0 Then
        cmd.Parameters("@Cd_TerminalDescarga").Value = .CdTerminalDescarga
      Else
        cmd.Parameters("@Cd_TerminalDescarga").Value = Convert.DBNull
      End If
      If Not (IsDBNull(.IcSincronizado)) Then
        cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If
      If .NmTerminal IsNot Nothing Then
        cmd.Parameters("@Nm_Terminal").Value = .NmTerminal
      Else
        cmd.Parameters("@Nm_Terminal").Value = Convert.DBNull
      End If
      If Not (IsDBNull(.NoProximaChamadaFila)) Then
        cmd.Parameters("@No_ProximaChamadaFila").Value = .NoProximaChamadaFila
      Else
        cmd.Parameters("@No_ProximaChamadaFila").Value = Convert.DBNull
      End If
    End With

    Try
      cmd.ExecuteNonQuery()

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub
#End Region


#Region "Excluir"
  ''' <summary>
  ''' Unlike the lookups, both keys are always bound, so a zero key is sent as the value 0, not
  ''' NULL.
  ''' </summary>
  Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalDescarga As Integer) Implements ITerminalDescargaDAL._excluir
    Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTerminalDescarga)
    cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
    cmd.Parameters("@Cd_TerminalDescarga").Value = CdTerminalDescarga

    Try
      cmd.ExecuteNonQuery()
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub
#End Region

#Region "Existe"
  ''' <summary>
  ''' Reports whether the scalar query found anything for the given keys, binding only the nonzero
  ''' keys.
  ''' </summary>
  Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalDescarga As Integer) As Boolean Implements ITerminalDescargaDAL._existe
    Dim SQL As String = TerminalDescargaDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTerminalDescarga)
    Dim cmd As New SqlCommand(SQL, BDados.Conexao)
    If CdPessoaUsuaria <> 0 Then
      cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
      cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
    End If
    If CdTerminalDescarga <> 0 Then
      cmd.Parameters.Add("@CdTerminalDescarga", SqlDbType.Int)
      cmd.Parameters("@CdTerminalDescarga").Value = CdTerminalDescarga
    End If

    Try
      Dim Token As String
      Token = cmd.ExecuteScalar
      ' With no row, ExecuteScalar yields Nothing, which VB string comparison treats as equal to
      ' String.Empty, so the method returns False. Any non-empty result returns True.
      If Token <> String.Empty Then
        Return True
      Else
        Return False
      End If

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function
#End Region


#Region "Identificador"

  ''' <summary>
  ''' Runs the identifier query with no parameters and returns its scalar, converted implicitly to
  ''' Integer.
  ''' </summary>
  Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITerminalDescargaDAL._consultarIdentificador
    Dim SQL As String = TerminalDescargaDALSQL._consultarSQLSelectIdentificador()
    Dim cmd As New SqlCommand(SQL, BDados.Conexao)
    Try
      Return cmd.ExecuteScalar
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function
#End Region


#Region "PAF"
#Region "obterCheckSum"

  ''' <summary>
  ''' Reads the stored checksum for one record. Nonzero keys are bound the same way as in _obter.
  ''' </summary>
  Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalDescarga As Integer) As Integer Implements ITerminalDescargaDAL._obterNoCheckSum
    Dim SQL As String = TerminalDescargaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTerminalDescarga)
    Dim cmd As New Data.SqlClient.SqlCommand(SQL, BDados.Conexao)
    If CdPessoaUsuaria <> 0 Then
      cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
      cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
    End If
    If CdTerminalDescarga <> 0 Then
      cmd.Parameters.Add("@CdTerminalDescarga", SqlDbType.Int)
      cmd.Parameters("@CdTerminalDescarga").Value = CdTerminalDescarga
    End If


    Try
      ' A NULL checksum is reported as 0. Otherwise the query is executed again and that second
      ' result is returned, so the command is sent to the server twice.
      If IsDBNull(cmd.ExecuteScalar) Then
        Return 0
      Else
        Return cmd.ExecuteScalar
      End If
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

#End Region

#Region "atualizarCheckSumDeRegistroPAF"

  ''' <summary>
  ''' Recomputes the checksum of one record. Keys of zero are sent as NULL, following the write-side
  ''' convention.
  ''' </summary>
  Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TerminalDescargaBO As TerminalDescargaBO) Implements ITerminalDescargaDAL._atualizarCheckSumDeRegistroPAF
    Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

    With TerminalDescargaBO
      If .CdPessoaUsuaria <> 0 Then
        cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If

      If .CdTerminalDescarga <> 0 Then
        cmd.Parameters("@Cd_TerminalDescarga").Value = .CdTerminalDescarga
      Else
        cmd.Parameters("@Cd_TerminalDescarga").Value = Convert.DBNull
      End If
    End With

    Try
      cmd.ExecuteNonQuery()
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub
#End Region

#Region "atualizarCheckSumDeTabelaPAF"

  ''' <summary>
  ''' Runs the table-wide checksum update. It takes no parameters, so it always acts on whatever the
  ''' SQL text targets.
  ''' </summary>
  Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITerminalDescargaDAL._atualizarCheckSumDeTabelaPAF
    Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

    Try
      cmd.ExecuteNonQuery()
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Sub
#End Region

#Region "validarCheckSumDeTabela"

  ''' <summary>
  ''' The table counts as valid only when the scalar equals 0. Any other number makes the method
  ''' return False.
  ''' </summary>
  Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITerminalDescargaDAL._validarCheckSumDeTabelaPAF
    Dim SQL As String = TerminalDescargaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
    Dim cmd As New SqlCommand(SQL, BDados.Conexao)
    Dim Resultado As Boolean = False

    Try
      If cmd.ExecuteScalar = 0 Then
        Resultado = True
      End If
      Return Resultado
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

#End Region

#Region "validarCheckSumDeRegistroPAF"
  ''' <summary>
  ''' Checks one record's checksum. Only nonzero keys are bound, and Resultado starts as False, so
  ''' the method returns True only when the query returns 0.
  ''' </summary>
  Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TerminalDescargaBO As TerminalDescargaBO) As Boolean Implements ITerminalDescargaDAL._validarCheckSumDeRegistroPAF
    Dim SQL As String = TerminalDescargaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
    Dim cmd As New SqlCommand(SQL, BDados.Conexao)
    Dim Resultado As Boolean

    With TerminalDescargaBO
      If .CdPessoaUsuaria <> 0 Then
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = .CdPessoaUsuaria
      End If
      If .CdTerminalDescarga <> 0 Then
        cmd.Parameters.Add("@Cd_TerminalDescarga", SqlDbType.Int).Value = .CdTerminalDescarga
      End If

    End With
    Try
      If cmd.ExecuteScalar = 0 Then
        Resultado = True
      End If
      Return Resultado
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function
#End Region
#End Region

#Region "Consultar Comando SQL Incluir / Atualizar / Excluir"

  ''' <summary>
  ''' Builds the insert command with all seven parameters declared and no values yet. The fourth
  ''' argument is each parameter's source column, used when the command is paired with a
  ''' DataAdapter. The sizes given for Int and Bit parameters have no effect on those types.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
    Dim SQL As String = TerminalDescargaDALSQL._consultarSQLInsert()

    Dim Cmd As New SqlCommand(SQL, conexao)
    Cmd.Parameters.Add("@Cd_AdministradoraTerminal", SqlDbType.Int, 10, "Cd_AdministradoraTerminal")
    Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    Cmd.Parameters.Add("@Cd_ProdutoTerminal", SqlDbType.Int, 10, "Cd_ProdutoTerminal")
    Cmd.Parameters.Add("@Cd_TerminalDescarga", SqlDbType.Int, 10, "Cd_TerminalDescarga")
    Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    ' With Size 50, a longer NmTerminal is cut to 50 characters when sent, without raising an
    ' error.
    Cmd.Parameters.Add("@Nm_Terminal", SqlDbType.VarChar, 50, "Nm_Terminal")
    Cmd.Parameters.Add("@No_ProximaChamadaFila", SqlDbType.Int, 10, "No_ProximaChamadaFila")
    Return Cmd
  End Function

  ''' <summary>
  ''' Declares the same seven parameters as the insert command, since _alterar fills both commands
  ''' with identical code.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
    Dim SQL As String = TerminalDescargaDALSQL._consultarSQLUpdate()

    Dim Cmd As New SqlCommand(SQL, conexao)
    Cmd.Parameters.Add("@Cd_AdministradoraTerminal", SqlDbType.Int, 10, "Cd_AdministradoraTerminal")
    Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    Cmd.Parameters.Add("@Cd_ProdutoTerminal", SqlDbType.Int, 10, "Cd_ProdutoTerminal")
    Cmd.Parameters.Add("@Cd_TerminalDescarga", SqlDbType.Int, 10, "Cd_TerminalDescarga")
    Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    Cmd.Parameters.Add("@Nm_Terminal", SqlDbType.VarChar, 50, "Nm_Terminal")
    Cmd.Parameters.Add("@No_ProximaChamadaFila", SqlDbType.Int, 10, "No_ProximaChamadaFila")
    Return Cmd
  End Function

  ''' <summary>
  ''' The key arguments are not bound here. _excluir assigns both parameter values after this
  ''' command is returned.
  ''' </summary>
  Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalDescarga As Integer) As DbCommand
    Dim SQL As String = TerminalDescargaDALSQL._consultarSQLDelete()

    Dim Cmd As New SqlCommand(SQL, conexao)
    Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    Cmd.Parameters.Add("@Cd_TerminalDescarga", SqlDbType.Int, 10, "Cd_TerminalDescarga")
    Return Cmd
  End Function

#End Region

#Region "PAF"

  ''' <summary>
  ''' Declares only the two key parameters; _atualizarCheckSumDeRegistroPAF then fills them, using
  ''' NULL for a key of zero.
  ''' </summary>
  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
    Dim SQL As String = TerminalDescargaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

    Dim Cmd As New SqlClient.SqlCommand(SQL, conexao)
    Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    Cmd.Parameters.Add("@Cd_TerminalDescarga", SqlDbType.Int, 10, "Cd_TerminalDescarga")
    Return Cmd
  End Function

  ''' <summary>
  ''' Returns the table checksum update command with no parameters, ready to run as it is.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
    Dim SQL As String = TerminalDescargaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
    Dim Cmd As New SqlClient.SqlCommand(SQL, conexao)

    Return Cmd

  End Function
#End Region

  'A partir desse comentário não serão permitidas alterações manuais
End Class
