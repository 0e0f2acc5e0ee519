' Implements the TipoLogradouro data access contract for SQL Server, using the connection in
' BancoDeDados. Nothing here opens or closes that connection, so the caller must open it first.
' The query methods get their SQL text from helper functions and bind @CdTipoLogradouro or
' @NmTipoLogradouro only when the filter value is non-zero or non-empty. They then return either
' an open reader or a scalar result. The write methods first get a command with typed, sized
' parameters from a builder in the Command regions, copy the TipoLogradouroBO fields into it with
' absent values mapped to DBNull, and run ExecuteNonQuery. Each method that executes SQL rewraps a
' SqlException as ExecuteSqlException, built from the command and the error.
Option Explicit On
Option Infer Off
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.TipoLogradouroDALSQL

Imports System.Data.SqlClient

''' <summary>
''' Holds no fields: every call builds a new command from its arguments, so nothing carries over
''' from one call to the next.
''' </summary>
Public Class TipoLogradouroDALSqlServer
   Implements ITipoLogradouroDAL


#Region "Métodos Obter dos dados"
   ''' <summary>
   ''' Obter os dados de um TipoLogradouro de acordo com os parâmetros informados.
   ''' </summary>
   ''' <param name="BDados">Banco de Dados conectado no banco de dados</param>
   ''' <param name="CdTipoLogradouro">@CdTipoLogradouro</param>
   ''' <param name="NmTipoLogradouro">@NmTipoLogradouro</param>
   Private Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdTipoLogradouro As Integer = 0, _
                               Optional ByVal NmTipoLogradouro As String = "" _
                              ) As Data.Common.DbDataReader Implements ITipoLogradouroDAL._consultar

      ' Pega o SQL Padrão de consulta das tabelas relacionadas
      Dim SQL As String = _consultarSQLSelect(CdTipoLogradouro, NmTipoLogradouro) 
      ' The cast runs before the Try, so a connection from another provider raises
      ' InvalidCastException directly rather than ExecuteSqlException.
      Dim DbComando As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

      ' Define os parâmetros
      If CdTipoLogradouro <> 0 Then
         ' Zero means no code filter. For example, CdTipoLogradouro = 0 with NmTipoLogradouro =
         ' "Rua" binds only @NmTipoLogradouro. The SQL built from the same two values may
         ' reference only the parameters bound here, or SQL Server reports an undeclared variable.
         With DbComando
            .Parameters.Add("@CdTipoLogradouro", SqlDbType.Int)
            .Parameters.Item("@CdTipoLogradouro").Value = CdTipoLogradouro
         End With
      End If
      If NmTipoLogradouro <> String.Empty Then
         With DbComando
            ' No size is given, so the provider infers it from the length of the string.
            .Parameters.Add("@NmTipoLogradouro", SqlDbType.VarChar)
            .Parameters.Item("@NmTipoLogradouro").Value = NmTipoLogradouro
         End With
      End If

      Try
         ' The reader is returned still open, and the caller owns it and must close it. Until then
         ' the connection cannot run another command unless multiple active result sets are
         ' enabled.
         Return DbComando.ExecuteReader()

      Catch ex As SqlException
         ' MergeSqlEParametro receives the command so the message can carry its SQL and parameter
         ' values. The original SqlException stays as InnerException.
         Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbComando, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Function

   ''' <summary>
   ''' Obtém as informações de um determinado TipoLogradouro.
   ''' </summary>
   ''' <param name="BDados">Banco de Dados conectado no banco de dados</param>
   ''' <param name="CdTipoLogradouro">@CdTipoLogradouro - </param>
   Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoLogradouro As Integer) As Data.Common.DbDataReader Implements ITipoLogradouroDAL._obter

      ' Pega o SQL Padrão das tabelas relacionadas
      Dim SQL As String = _obterSQLSelect(CdTipoLogradouro)
      Dim DbComando As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

      ' Define os parâmetros
      If CdTipoLogradouro <> 0 Then
         ' With CdTipoLogradouro = 0 no parameter is bound, so the text from _obterSQLSelect(0)
         ' must not reference @CdTipoLogradouro.
         With DbComando
            .Parameters.Add("@CdTipoLogradouro", SqlDbType.Int)
            .Parameters.Item("@CdTipoLogradouro").Value = CdTipoLogradouro
         End With
      End If

      Try
         ' As in _consultar, the caller must close this reader.
         Return DbComando.ExecuteReader()

      Catch ex As SqlException
         Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbComando, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Function

#End Region

#Region "Métodos de Alterar/Incluir/Excluir"
   Private Sub _incluir(ByRef BDados As BancoDeDados, _
                        ByRef TipoLogradouroBO As TipoLogradouroBO _
                        ) Implements ITipoLogradouroDAL._incluir

      Dim DbComando As Data.Common.DbCommand
      ' The command comes back with its parameters declared but without values. Each one is
      ' assigned below, because a parameter left without a value is not sent and the statement
      ' fails.
      DbComando = _consultarComandoIncluir(BDados.Conexao)

      With TipoLogradouroBO

         ' A code of 0 is sent as NULL, not as 0.
         If .CdTipoLogradouro <> 0 Then
            DbComando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
         Else
            DbComando.Parameters("@Cd_TipoLogradouro").Value = DBNull.Value
         End If
         ' These two fields are tested with IsDBNull, while the name below is tested against
         ' Nothing. An empty name string is therefore sent as an empty value, not as NULL.
         If Not IsDBNull(.DsAbreviadoTipoLogradouro) Then
            DbComando.Parameters("@Ds_AbreviadoTipoLogradouro").Value = .DsAbreviadoTipoLogradouro
         Else
            DbComando.Parameters("@Ds_AbreviadoTipoLogradouro").Value = DBNull.Value
         End If
         If Not IsDBNull(.IcSincronizado) Then
            DbComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
         Else
            DbComando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
         End If
         If .NmTipoLogradouro IsNot Nothing Then
            DbComando.Parameters("@Nm_TipoLogradouro").Value = .NmTipoLogradouro
         Else
            DbComando.Parameters("@Nm_TipoLogradouro").Value = DBNull.Value
         End If

      End With

      Try
         ' The affected row count is discarded, so a statement that touches no rows raises nothing
         ' here.
         DbComando.ExecuteNonQuery()

      Catch ex As SqlException
         Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbComando, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Sub

   Private Sub _alterar(ByRef BDados As BancoDeDados, _
                        ByRef TipoLogradouroBO As TipoLogradouroBO _
                        ) Implements ITipoLogradouroDAL._alterar

      Dim DbComando As Data.Common.DbCommand
      ' Uses the same parameter names and the same value mapping as _incluir. Only the SQL text
      ' from _consultarSQLUpdate differs, so a field added to one method needs the same handling
      ' in the other.
      DbComando = _consultarComandoAtualizar(BDados.Conexao)

      With TipoLogradouroBO

         ' A code of 0 becomes NULL here too.
         If .CdTipoLogradouro <> 0 Then
            DbComando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
         Else
            DbComando.Parameters("@Cd_TipoLogradouro").Value = DBNull.Value
         End If
         If Not IsDBNull(.DsAbreviadoTipoLogradouro) Then
            DbComando.Parameters("@Ds_AbreviadoTipoLogradouro").Value = .DsAbreviadoTipoLogradouro
         Else
            DbComando.Parameters("@Ds_AbreviadoTipoLogradouro").Value = DBNull.Value
         End If
         If Not IsDBNull(.IcSincronizado) Then
            DbComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
         Else
            DbComando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
         End If
         If .NmTipoLogradouro IsNot Nothing Then
            DbComando.Parameters("@Nm_TipoLogradouro").Value = .NmTipoLogradouro
         Else
            DbComando.Parameters("@Nm_TipoLogradouro").Value = DBNull.Value
         End If

      End With

      Try
         ' The row count is ignored, as it is for inserts.
         DbComando.ExecuteNonQuery()

      Catch ex As SqlException
         Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbComando, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Sub

   Private Sub _excluir(ByRef BDados As BancoDeDados, _
                        ByRef CdTipoLogradouro As Integer _
                       ) Implements ITipoLogradouroDAL._excluir

      Dim DbComando As Data.Common.DbCommand
      ' The builder receives the code but only declares the parameter; its value is set on the
      ' next line. Unlike insert and update, a code of 0 is sent as 0, not as NULL.
      DbComando = _consultarComandoExcluir(BDados.Conexao, CdTipoLogradouro)
      DbComando.Parameters("@Cd_TipoLogradouro").Value = CdTipoLogradouro

      Try
         ' An ignored row count means that deleting a code with no matching row raises nothing.
         DbComando.ExecuteNonQuery()

      Catch ex As SqlException
         Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbComando, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Sub
#End Region

#Region "Outros Métodos"
   ''' <summary>
   ''' Verifica se existe um TipoLogradouro relacionada com seus respectivos parâmetros.
   ''' </summary>
   ''' <param name="BDados">Banco de Dados conectado no banco de dados</param>
   ''' <param name="CdTipoLogradouro">@CdTipoLogradouro</param>
   Private Function _existe(ByRef BDados As BancoDeDados, _
                            ByRef CdTipoLogradouro As Integer _
                           ) As Boolean Implements ITipoLogradouroDAL._existe

      ' Pega o SQL Padrão das tabelas relacionadas
      Dim SQL As String = _existeSQLSelect(CdTipoLogradouro)
      Dim DbComando As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
      Dim DbRetorno As String
      Dim Retorno As Boolean = False

      ' Define os parâmetros
      If CdTipoLogradouro <> 0 Then
         ' With CdTipoLogradouro = 0 no parameter is bound.
         With DbComando
            .Parameters.Add("@CdTipoLogradouro", SqlDbType.Int)
            .Parameters.Item("@CdTipoLogradouro").Value = CdTipoLogradouro
         End With
      End If

      Try
         ' ExecuteScalar returns the first column of the first row, or Nothing when no row comes
         ' back. CStr(Nothing) gives Nothing, which VB compares as equal to String.Empty, so no
         ' row yields False. A first value of 7 gives "7" and so True.
         DbRetorno = CStr(DbComando.ExecuteScalar())
         If DbRetorno <> String.Empty Then Retorno = True
         Return (Retorno)

      Catch ex As SqlException
         Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbComando, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Function

   ''' <summary>
   ''' Consulta o Identificador da Tabela TipoLogradouro.
   ''' </summary>
   ''' <param name="BDados">Banco de Dados conectado no banco de dados</param>
   Private Function _consultarIdentificador(ByRef BDados As BancoDeDados _
                                   ) As Integer Implements ITipoLogradouroDAL._consultarIdentificador

      ' Pega o SQL Padrão das tabelas relacionadas
      Dim SQL As String = _consultarSQLSelectIdentificador()
      Dim DbComando As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))

      Try
         ' CInt of Nothing is 0, so an empty result returns 0 instead of failing.
         Return CInt(DbComando.ExecuteScalar) ' retorna o numero do Identificador

      Catch ex As SqlException
         Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbComando, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try

   End Function

   ''' <summary>
   ''' obtem o Valor do checksun de um registro
   ''' </summary>
   ''' <param name="BDados">Elemento de conexao com o Banco de dados</param>
   ''' <returns>CheckSun de um TipoLogradouro</returns>
   Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                    ByRef CdTipoLogradouro As Integer
                                   ) As Integer Implements ITipoLogradouroDAL._obterNoCheckSum
      Dim SQL As String = _obterNoCheckSumSQLSelect(CdTipoLogradouro)
      Dim DbComando As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

      ' Define os parâmetros
      If CdTipoLogradouro <> 0 Then
         With DbComando
            .Parameters.Add("@CdTipoLogradouro", SqlDbType.Int)
            .Parameters.Item("@CdTipoLogradouro").Value = CdTipoLogradouro
         End With
      End If

      Try
         ' The command runs twice: once to test for DBNull, which returns 0, and again to read the
         ' number. The returned value comes from the second execution.
         If IsDBNull(DbComando.ExecuteScalar) Then
            Return (0)
         Else
            Return CInt(DbComando.ExecuteScalar)
         End If

      Catch ex As SqlException
         Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbComando, ex), ex)

      Catch ex As Exception
         Throw ex
      End Try

   End Function

   Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                             ByRef TipoLogradouroBO As TipoLogradouroBO) Implements ITipoLogradouroDAL._atualizarCheckSumDeRegistroPAF

      Dim DbComando As Data.Common.DbCommand
      ' Only the code is bound, and a code of 0 is sent as NULL.
      DbComando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

      With TipoLogradouroBO
         If .CdTipoLogradouro <> 0 Then
            DbComando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
         Else
            DbComando.Parameters("@Cd_TipoLogradouro").Value = DBNull.Value
         End If

      End With

      Try
         DbComando.ExecuteNonQuery()

      Catch ex As SqlException
         Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbComando, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try
   End Sub

   Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoLogradouroDAL._atualizarCheckSumDeTabelaPAF

      Dim DbComando As Data.Common.DbCommand
      ' The table-wide command declares no parameters and runs as built.
      DbComando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

      Try
         DbComando.ExecuteNonQuery()

      Catch ex As SqlException
         Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbComando, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try
   End Sub

   Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoLogradouroDAL._validarCheckSumDeTabelaPAF
      Dim SQL As String = _selectValidarCheckSumDeTabelaPAFSQL()
      Dim DbComando As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
      Dim Result As Boolean = False
      Try
         ' True only when the scalar equals 0; any other number leaves Result False.
         If DbComando.ExecuteScalar = 0 Then
            Result = True
         End If
         Return Result
      Catch ex As SqlException
         Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbComando, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try
   End Function

   Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoLogradouroBO As TipoLogradouroBO) As Boolean Implements ITipoLogradouroDAL._validarCheckSumDeRegistroPAF
      Dim SQL As String = _selectValidarCheckSumDeRegistroPAFSQL()
      Dim DbComando As New SqlClient.SqlCommand(SQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
      Dim Result As Boolean

      ' Define os parâmetros
      DbComando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")

      ' Unlike the other read methods, this one always declares the code parameter and sends a
      ' code of 0 as NULL instead of leaving it out.
      With TipoLogradouroBO
         If .CdTipoLogradouro <> 0 Then
            DbComando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
         Else
            DbComando.Parameters("@Cd_TipoLogradouro").Value = DBNull.Value
         End If

      End With

      Try
         ' Same rule as the table check: True only for a scalar equal to 0.
         If DbComando.ExecuteScalar = 0 Then
            Result = True
         End If
         Return Result
      Catch ex As SqlException
         Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(DbComando, ex), ex)
      Catch ex As Exception
         Throw ex
      End Try
   End Function

#End Region


#Region "CommandIncluir"
   ''' <summary>
   ''' Declares the four parameters without values, and _incluir fills them. The sizes limit what is
   ''' sent: Ds_AbreviadoTipoLogradouro to 5 characters and Nm_TipoLogradouro to 20. For example, a
   ''' 25-character name arrives as its first 20. The fourth argument names the source column, which
   ''' only a data adapter uses.
   ''' </summary>
   Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection _
                                            ) As Data.Common.DbCommand

      ' Pega o SQL Padrão
      Dim SQL As String = _consultarSQLInsert()
      Dim DbComando As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))

      ' Define os parâmetros
      DbComando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
      DbComando.Parameters.Add("@Ds_AbreviadoTipoLogradouro", SqlDbType.VarChar, 5, "Ds_AbreviadoTipoLogradouro")
      ' The size has no effect on Bit, a fixed-length type.
      DbComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
      DbComando.Parameters.Add("@Nm_TipoLogradouro", SqlDbType.VarChar, 20, "Nm_TipoLogradouro")


      Return DbComando

   End Function
#End Region

#Region "CommandAlterar"
   ''' <summary>
   ''' The names, types and sizes match _consultarComandoIncluir, which lets _alterar fill this
   ''' command with the same code used by _incluir.
   ''' </summary>
   Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection _
                                       ) As Data.Common.DbCommand

      ' Pega o SQL Padrão
      Dim SQL As String = _consultarSQLUpdate()
      Dim DbComando As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))

      ' Define os parâmetros

      DbComando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
      DbComando.Parameters.Add("@Ds_AbreviadoTipoLogradouro", SqlDbType.VarChar, 5, "Ds_AbreviadoTipoLogradouro")
      DbComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
      DbComando.Parameters.Add("@Nm_TipoLogradouro", SqlDbType.VarChar, 20, "Nm_TipoLogradouro")


      Return DbComando

   End Function
#End Region

#Region "CommandExcluir"
   ''' <summary>
   ''' The CdTipoLogradouro argument is not read here; _excluir assigns the value after this
   ''' returns.
   ''' </summary>
   Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, _
                                             ByRef CdTipoLogradouro As Integer _
                                            ) As Data.Common.DbCommand

      ' Pega o SQL Padrão
      Dim SQL As String = _consultarSQLDelete()
      Dim DbComando As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))

      ' Define os parâmetros
      DbComando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")

      Return DbComando

   End Function
#End Region

#Region "Comand ChekSun"
   Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection _
                                                       ) As Data.Common.DbCommand

      ' Pega o SQL Padrão
      Dim SQL As String = _selectUpDateCheckSumDeRegistroPAFSQL()
      Dim DbComando As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))

      ' Define os parâmetros
      DbComando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")

      Return DbComando

   End Function

   ''' <summary>
   ''' Declares no parameters and runs the text from _selectUpDateCheckSumDeTabelaPAFSQL as it is.
   ''' </summary>
   Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection _
                                                                              ) As Data.Common.DbCommand

      ' Pega o SQL Padrão
      Dim SQL As String = _selectUpDateCheckSumDeTabelaPAFSQL()
      Dim DbComando As New SqlClient.SqlCommand(SQL, DirectCast(conexao, SqlClient.SqlConnection))

      Return DbComando

   End Function
#End Region

End Class
