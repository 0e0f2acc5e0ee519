' Provides SQL Server data access for client identification rows, keyed by client code, user
' person code and an extra field id. Each method takes the open connection held by the
' BancoDeDados object, builds a SqlCommand from SQL text supplied by IdentificacaoDoClienteDALSQL,
' binds parameters and executes it. Query methods bind only the keys that are nonzero or
' non-blank. Write and checksum methods get their commands from private factory methods with fixed
' parameter sets, then fill the values. A SqlException is rethrown wrapped in an
' ExecuteSqlException.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Controlador
Imports System.Data.SqlClient
''' <summary>
''' Keeps no state of its own: every call creates a new command on the caller's connection, so
''' opening and closing that connection stays with the caller.
''' </summary>
Public Class IdentificacaoDoClienteDALSqlServer
  Implements IIdentificacaoDoClienteDAL

  Private Function _consultar(ByRef BDados As BancoDeDados,
             Optional CdCliente As Int32 = 0,
             Optional CdPessoaUsuaria As Int32 = 0,
             Optional IdCampoExtraCF As String = "") As System.Data.Common.DbDataReader Implements IIdentificacaoDoClienteDAL._consultar
    ' The same three values drive both the SQL text and the parameter tests below, so the two must
    ' stay in step for every placeholder to get a value.
    Dim strSQLSelect As String = IdentificacaoDoClienteDALSQL._consultarSQLSelect(CdCliente,
                                                                           CdPessoaUsuaria,
                                                                           IdCampoExtraCF)
    Dim sqlComando As New SqlCommand(strSQLSelect, CType(BDados.Conexao, SqlConnection))
    If CdCliente <> 0 Then
      With sqlComando
        .Parameters.Add("@CdCliente", SqlDbType.Int)
        .Parameters("@CdCliente").Value = CdCliente
      End With
    End If

    If CdPessoaUsuaria <> 0 Then
      With sqlComando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    ' Trim makes a whitespace-only id count as absent, but the untrimmed value is what gets bound.
    ' Trim is called on the argument, so callers pass an empty string rather than Nothing.
    If IdCampoExtraCF.Trim() <> "" Then
      With sqlComando
        .Parameters.Add("@IdCampoExtraCF", SqlDbType.VarChar)
        .Parameters("@IdCampoExtraCF").Value = IdCampoExtraCF
      End With
    End If
    Try
      ' The caller owns the returned reader and must close it; an open reader holds the connection
      ' until then.
      Return sqlComando.ExecuteReader()
    Catch Ex As SqlException
      ' The replacement exception's message is built from the command and the SQL error, and the
      ' original SqlException is kept as its inner exception.
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, Ex), Ex)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Function

  ''' <summary>
  ''' Binds parameters exactly as _consultar does, but all keys are required and the text comes from
  ''' _obterSQLSelect; the ByRef arguments are only read.
  ''' </summary>
  Private Function _obter(ByRef BDados As BancoDeDados,
          ByRef CdCliente As Int32,
          ByRef CdPessoaUsuaria As Int32,
          ByRef IdCampoExtraCF As String) As System.Data.Common.DbDataReader Implements IIdentificacaoDoClienteDAL._obter
    Dim strSQLSelect As String = IdentificacaoDoClienteDALSQL._obterSQLSelect(CdCliente,
                                                                        CdPessoaUsuaria,
                                                                        IdCampoExtraCF)
    Dim sqlComando As New SqlCommand(strSQLSelect, CType(BDados.Conexao, SqlConnection))
    If CdCliente <> 0 Then
      With sqlComando
        .Parameters.Add("@CdCliente", SqlDbType.Int)
        .Parameters("@CdCliente").Value = CdCliente
      End With
    End If

    If CdPessoaUsuaria <> 0 Then
      With sqlComando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    If IdCampoExtraCF.Trim() <> "" Then
      With sqlComando
        .Parameters.Add("@IdCampoExtraCF", SqlDbType.VarChar)
        .Parameters("@IdCampoExtraCF").Value = IdCampoExtraCF
      End With
    End If
    Try
      Return sqlComando.ExecuteReader()
    Catch Ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, Ex), Ex)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Function

  ''' <summary>
  ''' Inserts one row from the business object, mapping absent values to DBNull before executing the
  ''' prepared insert command.
  ''' </summary>
  Private Sub _incluir(ByRef BDados As BancoDeDados,
          ByRef IdentificacaoDoClienteBO As IdentificacaoDoClienteBO) Implements IIdentificacaoDoClienteDAL._incluir
    Dim sqlCmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
    With IdentificacaoDoClienteBO
      ' A zero code is stored as NULL rather than 0.
      If .CdCliente <> 0 Then
        sqlCmd.Parameters("@Cd_Cliente").Value = .CdCliente
      Else
        sqlCmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> 0 Then
        sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      ' The flag is passed through as is unless it already holds DBNull.
      If Not IsDBNull(.IcSincronizado) Then
        sqlCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        sqlCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If
      ' VB string comparison treats Nothing as equal to String.Empty, so both Nothing and ""
      ' become NULL here.
      If .IdCampoExtraCF <> String.Empty Then
        sqlCmd.Parameters("@Id_CampoExtraCF").Value = .IdCampoExtraCF
      Else
        sqlCmd.Parameters("@Id_CampoExtraCF").Value = Convert.DBNull
      End If
      ' This field is tested only against Nothing, so an empty name is written as an empty string,
      ' not NULL.
      If .NmIdentificacaoDoCliente IsNot Nothing Then
        sqlCmd.Parameters("@Nm_IdentificacaoDoCliente").Value = .NmIdentificacaoDoCliente
      Else
        sqlCmd.Parameters("@Nm_IdentificacaoDoCliente").Value = Convert.DBNull
      End If
    End With
    Try
      sqlCmd.ExecuteNonQuery()
    Catch Ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, Ex), Ex)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Sub

  ''' <summary>
  ''' Applies the same five-value mapping as _incluir to the update command; which values act as
  ''' keys and which are assigned is decided by the update SQL.
  ''' </summary>
  Private Sub _alterar(ByRef BDados As BancoDeDados,
          ByRef IdentificacaoDoClienteBO As IdentificacaoDoClienteBO) Implements IIdentificacaoDoClienteDAL._alterar
    Dim sqlCmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
    With IdentificacaoDoClienteBO
      If .CdCliente <> 0 Then
        sqlCmd.Parameters("@Cd_Cliente").Value = .CdCliente
      Else
        sqlCmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> 0 Then
        sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If Not IsDBNull(.IcSincronizado) Then
        sqlCmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        sqlCmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If
      If .IdCampoExtraCF <> String.Empty Then
        sqlCmd.Parameters("@Id_CampoExtraCF").Value = .IdCampoExtraCF
      Else
        sqlCmd.Parameters("@Id_CampoExtraCF").Value = Convert.DBNull
      End If
      If .NmIdentificacaoDoCliente IsNot Nothing Then
        sqlCmd.Parameters("@Nm_IdentificacaoDoCliente").Value = .NmIdentificacaoDoCliente
      Else
        sqlCmd.Parameters("@Nm_IdentificacaoDoCliente").Value = Convert.DBNull
      End If
    End With
    Try
      sqlCmd.ExecuteNonQuery()
    Catch Ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, Ex), Ex)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Sub

  ''' <summary>
  ''' Deletes by the three keys; the values are bound directly with no DBNull mapping, so a zero
  ''' code is sent as 0.
  ''' </summary>
  Private Sub _excluir(ByRef BDados As BancoDeDados,
           ByRef CdCliente As Int32,
          ByRef CdPessoaUsuaria As Int32,
          ByRef IdCampoExtraCF As String) Implements IIdentificacaoDoClienteDAL._excluir
    Dim sqlCmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCliente, CdPessoaUsuaria, IdCampoExtraCF)
    sqlCmd.Parameters("@Cd_Cliente").Value = CdCliente
    sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
    sqlCmd.Parameters("@Id_CampoExtraCF").Value = IdCampoExtraCF
    Try
      sqlCmd.ExecuteNonQuery()
    Catch Ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, Ex), Ex)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Sub

  ''' <summary>
  ''' Returns whether a row matches the supplied keys, binding only the non-empty ones as in
  ''' _consultar.
  ''' </summary>
  Private Function _existe(ByRef BDados As BancoDeDados,
          ByRef CdCliente As Int32,
          ByRef CdPessoaUsuaria As Int32,
          ByRef IdCampoExtraCF As String) As Boolean Implements IIdentificacaoDoClienteDAL._existe
    Dim sqlTexto As String = IdentificacaoDoClienteDALSQL._existeSQLSelect(CdCliente, CdPessoaUsuaria, IdCampoExtraCF)
    Dim sqlComando As New SqlCommand(sqlTexto, CType(BDados.Conexao, SqlConnection))
    If CdCliente <> 0 Then
      With sqlComando
        .Parameters.Add("@CdCliente", SqlDbType.Int)
        .Parameters("@CdCliente").Value = CdCliente
      End With
    End If

    If CdPessoaUsuaria <> 0 Then
      With sqlComando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    If IdCampoExtraCF.Trim() <> "" Then
      With sqlComando
        .Parameters.Add("@IdCampoExtraCF", SqlDbType.VarChar)
        .Parameters("@IdCampoExtraCF").Value = IdCampoExtraCF
      End With
    End If
    Dim Resultado As String
    Try
      ' The scalar is converted to String; when the query yields no row it returns Nothing, and
      ' Nothing <> String.Empty is False in VB, so the method returns False. A returned value such
      ' as 1 becomes "1" and gives True.
      Resultado = sqlComando.ExecuteScalar()
      If Resultado <> String.Empty Then
        Return True
      Else
        Return False
      End If
    Catch Ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, Ex), Ex)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Function

  ''' <summary>
  ''' Runs a parameterless query and converts its single value to Int32.
  ''' </summary>
  Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IIdentificacaoDoClienteDAL._consultarIdentificador
    Dim sqlTexto As String = IdentificacaoDoClienteDALSQL._consultarSQLSelectIdentificador()
    Dim sqlComando As New SqlCommand(sqlTexto, CType(BDados.Conexao, SqlConnection))
    Try
      Return sqlComando.ExecuteScalar()
    Catch Ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, Ex), Ex)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Function

  ''' <summary>
  ''' Returns the checksum value for the row matched by the supplied keys, binding parameters as in
  ''' _consultar.
  ''' </summary>
  Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                    ByRef CdCliente As Int32,
                                    ByRef CdPessoaUsuaria As Int32,
                                    ByRef IdCampoExtraCF As String) As Int32 Implements IIdentificacaoDoClienteDAL._obterNoCheckSum
    Dim strSQLSelect As String = IdentificacaoDoClienteDALSQL._obterNoCheckSumSQLSelect(CdCliente,
                                                                                        CdPessoaUsuaria,
                                                                                        IdCampoExtraCF)
    Dim sqlComando As New SqlCommand(strSQLSelect, CType(BDados.Conexao, SqlConnection))
    If CdCliente <> 0 Then
      With sqlComando
        .Parameters.Add("@CdCliente", SqlDbType.Int)
        .Parameters("@CdCliente").Value = CdCliente
      End With
    End If

    If CdPessoaUsuaria <> 0 Then
      With sqlComando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    If IdCampoExtraCF.Trim() <> "" Then
      With sqlComando
        .Parameters.Add("@IdCampoExtraCF", SqlDbType.VarChar)
        .Parameters("@IdCampoExtraCF").Value = IdCampoExtraCF
      End With
    End If
    Try
      'Se não achar ao menos uma chave
      If IsDBNull(sqlComando.ExecuteScalar()) Then
        Return 0
      End If
      Return sqlComando.ExecuteScalar()
    Catch Ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, Ex), Ex)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Function

  ''' <summary>
  ''' Recomputes the checksum of one row identified by the object's three keys, with zero codes sent
  ''' as NULL.
  ''' </summary>
  Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef IdentificacaoDoClienteBO As IdentificacaoDoClienteBO) Implements IIdentificacaoDoClienteDAL._atualizarCheckSumDeRegistroPAF
    Dim sqlCmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
    With IdentificacaoDoClienteBO
      If .CdCliente <> 0 Then
        sqlCmd.Parameters("@Cd_Cliente").Value = .CdCliente
      Else
        sqlCmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> 0 Then
        sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        sqlCmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      ' Unlike _incluir and _alterar, only Nothing becomes NULL here, so an empty id is sent as an
      ' empty string.
      If .IdCampoExtraCF IsNot Nothing Then
        sqlCmd.Parameters("@Id_CampoExtraCF").Value = .IdCampoExtraCF
      Else
        sqlCmd.Parameters("@Id_CampoExtraCF").Value = Convert.DBNull
      End If
    End With
    Try
      sqlCmd.ExecuteNonQuery()
    Catch Ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, Ex), Ex)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Sub

  ''' <summary>
  ''' Refreshes the table-level checksum with a command that takes no parameters.
  ''' </summary>
  Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IIdentificacaoDoClienteDAL._atualizarCheckSumDeTabelaPAF
    Dim sqlCmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
    Try
      sqlCmd.ExecuteNonQuery()
    Catch Ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, Ex), Ex)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Sub

  ''' <summary>
  ''' Returns True only when the validation query's single value equals zero; any other value leaves
  ''' the result False.
  ''' </summary>
  Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IIdentificacaoDoClienteDAL._validarCheckSumDeTabelaPAF
    Dim sqlTexto As String = IdentificacaoDoClienteDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
    Dim sqlComando As New SqlCommand(sqlTexto, CType(BDados.Conexao, SqlConnection))
    Dim Resultado As Boolean = False
    Try
      ' The Object result is compared with 0 by late binding, so a numeric result is compared by
      ' value.
      If sqlComando.ExecuteScalar() = 0 Then
        Resultado = True
      End If
      Return Resultado
    Catch Ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, Ex), Ex)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Function

  ''' <summary>
  ''' Validates one row's checksum; the parameters are declared inline here, and the key values are
  ''' mapped to NULL as in _atualizarCheckSumDeRegistroPAF.
  ''' </summary>
  Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef IdentificacaoDoClienteBO As IdentificacaoDoClienteBO) As Boolean Implements IIdentificacaoDoClienteDAL._validarCheckSumDeRegistroPAF
    Dim sqlTexto As String = IdentificacaoDoClienteDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
    Dim sqlComando As New SqlCommand(sqlTexto, CType(BDados.Conexao, SqlConnection))
    With sqlComando
      .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Parameters.Add("@Id_CampoExtraCF", SqlDbType.VarChar, 50, "Id_CampoExtraCF")
    End With
    With IdentificacaoDoClienteBO
      If .CdCliente <> 0 Then
        sqlComando.Parameters("@Cd_Cliente").Value = .CdCliente
      Else
        sqlComando.Parameters("@Cd_Cliente").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> 0 Then
        sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        sqlComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .IdCampoExtraCF IsNot Nothing Then
        sqlComando.Parameters("@Id_CampoExtraCF").Value = .IdCampoExtraCF
      Else
        sqlComando.Parameters("@Id_CampoExtraCF").Value = Convert.DBNull
      End If
    End With
    ' Left at its default of False, so only a zero result sets it to True.
    Dim Resultado As Boolean
    Try
      If sqlComando.ExecuteScalar() = 0 Then
        Resultado = True
      End If
      Return Resultado
    Catch Ex As SqlException

      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, Ex), Ex)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Function

  ''' <summary>
  ''' Builds the insert command with its five parameters declared but no values set; _incluir must
  ''' assign every value before executing.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

    Dim strSQL As String = IdentificacaoDoClienteDALSQL._consultarSQLInsert
    Dim sqlCmd As New SqlCommand(strSQL, CType(conexao, SqlConnection))

    With sqlCmd
      .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
      .Parameters.Add("@Id_CampoExtraCF", SqlDbType.VarChar, 50, "Id_CampoExtraCF")
      .Parameters.Add("@Nm_IdentificacaoDoCliente", SqlDbType.VarChar, 60, "Nm_IdentificacaoDoCliente")
    End With
    Return sqlCmd

  End Function

  ''' <summary>
  ''' Declares the same parameter set as the insert factory; _alterar fills the values.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

    Dim strSQL As String = IdentificacaoDoClienteDALSQL._consultarSQLUpdate
    Dim sqlCmd As New SqlCommand(strSQL, CType(conexao, SqlConnection))

    With sqlCmd
      .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
      .Parameters.Add("@Id_CampoExtraCF", SqlDbType.VarChar, 50, "Id_CampoExtraCF")
      .Parameters.Add("@Nm_IdentificacaoDoCliente", SqlDbType.VarChar, 60, "Nm_IdentificacaoDoCliente")
    End With
    Return sqlCmd

  End Function

  ''' <summary>
  ''' The key arguments are not read here; the parameters are created empty and _excluir assigns
  ''' their values.
  ''' </summary>
  Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection,
                                 ByRef CdCliente As Int32,
                                 ByRef CdPessoaUsuaria As Int32,
                                 ByRef IdCampoExtraCF As String) As System.Data.Common.DbCommand
    Dim strSQL As String = IdentificacaoDoClienteDALSQL._consultarSQLDelete
    Dim sqlCmd As New SqlCommand(strSQL, CType(conexao, SqlConnection))
    With sqlCmd
      .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Parameters.Add("@Id_CampoExtraCF", SqlDbType.VarChar, 50, "Id_CampoExtraCF")
    End With
    Return sqlCmd
  End Function

  ''' <summary>
  ''' Builds the per-row checksum update command with the three key parameters, left empty for the
  ''' caller to fill.
  ''' </summary>
  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
    Dim strSQL As String = IdentificacaoDoClienteDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
    Dim sqlCmd As New SqlCommand(strSQL, CType(conexao, SqlConnection))
    With sqlCmd
      .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
      .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      .Parameters.Add("@Id_CampoExtraCF", SqlDbType.VarChar, 50, "Id_CampoExtraCF")
    End With
    Return sqlCmd
  End Function

  ''' <summary>
  ''' Builds the table checksum command, which needs no parameters.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
    Dim strSQL As String = IdentificacaoDoClienteDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
    Dim sqlCmd As New SqlCommand(strSQL, CType(conexao, SqlConnection))
    Return sqlCmd
  End Function

End Class
