' Reads and writes inventory records in SQL Server through the IInventarioDeEstoqueDAL contract,
' using the pair CdInventarioDeEstoque and CdPessoaUsuaria as the key. Each public method gets its
' SQL text from InventarioDeEstoqueDALSQL and builds a SqlCommand on the connection held by
' BancoDeDados, binds whatever parameters apply, and then executes it. The private builders at the
' end declare every parameter of the insert, update, delete and checksum commands, so the public
' methods only have to assign values by name. Arguments equal to their type's default (Nothing)
' count as absent: the query methods leave the parameter out, while insert, update and the record
' checksum send DBNull. A SqlException is rethrown as an ExecuteSqlException that wraps the
' original error.
Imports System.Data.SqlClient
Imports System.Data.Common

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador


''' <summary>
''' Has no fields, so every call works only through the BancoDeDados passed in, and one instance can
''' serve any connection.
''' </summary>
Public Class InventarioDeEstoqueDALSqlServer
	Implements IInventarioDeEstoqueDAL
	
	Public Function _consultar(ByRef BDados As BancoDeDados,Optional ByVal CdInventarioDeEstoque As Integer = Nothing,Optional ByVal CdPessoaUsuaria As Integer = Nothing,Optional ByVal HrGeracaoInicial As DateTime = Nothing,Optional ByVal HrGeracaoFinal As DateTime = Nothing) As DbDataReader Implements IInventarioDeEstoqueDAL._consultar
		
		' The same arguments are passed to the SQL builder, so the placeholders in the returned
		' text must match the parameters added below. A placeholder with no parameter fails at
		' execution with a SqlException.
		Dim SQL As String = InventarioDeEstoqueDALSQL._consultarSQLSelect(CdInventarioDeEstoque, CdPessoaUsuaria, HrGeracaoInicial, HrGeracaoFinal)
		Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

		If CdInventarioDeEstoque <> nothing Then
			With Comando
				.Parameters.Add("@CdInventarioDeEstoque", SqlDbType.Int)
				.Parameters("@CdInventarioDeEstoque").Value = CdInventarioDeEstoque
			End With
		End If

		If CdPessoaUsuaria <> nothing Then
			With Comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		' The date range is bound only when both ends are set. If HrGeracaoFinal is left at
		' DateTime.MinValue, neither date parameter is added, even when HrGeracaoInicial has a
		' value.
		If HrGeracaoInicial <> nothing And HrGeracaoFinal <> nothing Then
			With Comando
				.Parameters.Add("@HrGeracaoInicial", SqlDbType.DateTime)
				.Parameters.Add("@HrGeracaoFinal", SqlDbType.DateTime)
				.Parameters("@HrGeracaoInicial").Value = HrGeracaoInicial
				.Parameters("@HrGeracaoFinal").Value = HrGeracaoFinal
			End With
		End If

		Try
			Return Comando.ExecuteReader()
		Catch ex As System.Data.SqlClient.SqlException
			' MergeSqlEParametro receives the command and the error to build the message, and the
			' SqlException is kept as the inner exception.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando,ex),ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	
	''' <summary>
	''' Same rules as _consultar: a key part of 0 is not bound, and the caller must close the
	''' returned reader before reusing the connection.
	''' </summary>
	Public Function _obter(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IInventarioDeEstoqueDAL._obter
		
		Dim SQL As String = InventarioDeEstoqueDALSQL._obterSQLSelect(CdInventarioDeEstoque, CdPessoaUsuaria)
		Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

		If CdInventarioDeEstoque <> nothing then
			With Comando
				.Parameters.Add("@CdInventarioDeEstoque", SqlDbType.Int)
				.Parameters("@CdInventarioDeEstoque").Value = CdInventarioDeEstoque
			End With
		End If

		If CdPessoaUsuaria <> nothing then
			With Comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try
			Return Comando.ExecuteReader()
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando,ex),ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	
	''' <summary>
	''' The insert command arrives with all eight parameters already declared, and each must hold a
	''' value before execution, so every field is mapped either to its own value or to DBNull.
	''' </summary>
	Public Sub _incluir(ByRef BDados As BancoDeDados, ByRef InventarioDeEstoqueBO As InventarioDeEstoqueBO) Implements IInventarioDeEstoqueDAL._incluir
				
		Dim Comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

		With(InventarioDeEstoqueBO)
			' Comparing with Nothing catches the default value of the property's type, such as
			' zero for a number, a missing or empty string, or DateTime.MinValue for a date. Such
			' a value is written as NULL rather than as itself.
			If Not .CdInventarioDeEstoque = nothing Then
				Comando.Parameters("@Cd_InventarioDeEstoque").Value = .CdInventarioDeEstoque
			Else
				Comando.Parameters("@Cd_InventarioDeEstoque").Value = Convert.DBNull
			End If
			If Not .CdPessoaUsuaria = nothing Then
				Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If Not .HrGeracao = nothing Then
				Comando.Parameters("@Hr_Geracao").Value = .HrGeracao
			Else
				Comando.Parameters("@Hr_Geracao").Value = Convert.DBNull
			End If

   ' IcSincronizado and NoAndamento are tested with IsDBNull instead of against Nothing. As a
   ' result, False or 0 is sent as that value, and only a DBNull held in the property becomes
   ' NULL.
   If Not IsDBNull(.IcSincronizado) Then
    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
   Else
    Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
   End If


   If Not IsDBNull(.NoAndamento) Then
    Comando.Parameters("@No_Andamento").Value = .NoAndamento
   Else
    Comando.Parameters("@No_Andamento").Value = Convert.DBNull
   End If

			If Not .DsInventarioDeEstoque = nothing Then
				Comando.Parameters("@Ds_InventarioDeEstoque").Value = .DsInventarioDeEstoque
			Else
				Comando.Parameters("@Ds_InventarioDeEstoque").Value = Convert.DBNull
			End If
			If Not .CdFuncionarioContagem = nothing Then
				Comando.Parameters("@Cd_FuncionarioContagem").Value = .CdFuncionarioContagem
			Else
				Comando.Parameters("@Cd_FuncionarioContagem").Value = Convert.DBNull
			End If
			If Not .CdFuncionarioAjuste = nothing Then
				Comando.Parameters("@Cd_FuncionarioAjuste").Value = .CdFuncionarioAjuste
			Else
				Comando.Parameters("@Cd_FuncionarioAjuste").Value = Convert.DBNull
			End If
		End With

		Try
			Comando.ExecuteNonQuery
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando,ex),ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
	
	''' <summary>
	''' Mirrors _incluir field for field on the update command. A change to how one field is mapped
	''' has to be repeated in _incluir and in both command builders.
	''' </summary>
	Public Sub _alterar(ByRef BDados As BancoDeDados, ByRef InventarioDeEstoqueBO As InventarioDeEstoqueBO) Implements IInventarioDeEstoqueDAL._alterar

		Dim Comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With(InventarioDeEstoqueBO)
			If Not .CdInventarioDeEstoque = nothing Then
				Comando.Parameters("@Cd_InventarioDeEstoque").Value = .CdInventarioDeEstoque
			Else
				Comando.Parameters("@Cd_InventarioDeEstoque").Value = Convert.DBNull
			End If
			If Not .CdPessoaUsuaria = nothing Then
				Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If Not .HrGeracao = nothing Then
				Comando.Parameters("@Hr_Geracao").Value = .HrGeracao
			Else
				Comando.Parameters("@Hr_Geracao").Value = Convert.DBNull
			End If

   If Not IsDBNull(.IcSincronizado) Then
    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
   Else
    Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
   End If


   If Not IsDBNull(.NoAndamento) Then
    Comando.Parameters("@No_Andamento").Value = .NoAndamento
   Else
    Comando.Parameters("@No_Andamento").Value = Convert.DBNull
   End If

			If Not .DsInventarioDeEstoque = nothing Then
				Comando.Parameters("@Ds_InventarioDeEstoque").Value = .DsInventarioDeEstoque
			Else
				Comando.Parameters("@Ds_InventarioDeEstoque").Value = Convert.DBNull
			End If
			If Not .CdFuncionarioContagem = nothing Then
				Comando.Parameters("@Cd_FuncionarioContagem").Value = .CdFuncionarioContagem
			Else
				Comando.Parameters("@Cd_FuncionarioContagem").Value = Convert.DBNull
			End If
			If Not .CdFuncionarioAjuste = nothing Then
				Comando.Parameters("@Cd_FuncionarioAjuste").Value = .CdFuncionarioAjuste
			Else
				Comando.Parameters("@Cd_FuncionarioAjuste").Value = Convert.DBNull
			End If
		End With

		Try
			Comando.ExecuteNonQuery
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando,ex),ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
	
	''' <summary>
	''' Both key parts are bound exactly as given, without the Nothing test used by the other
	''' writes, so a key of 0 is sent as 0 and not as NULL.
	''' </summary>
	Public Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) Implements IInventarioDeEstoqueDAL._excluir

		Dim Comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdInventarioDeEstoque, CdPessoaUsuaria)

		With Comando
			.Parameters("@Cd_InventarioDeEstoque").Value = CdInventarioDeEstoque
			.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
		End With

		Try
			Comando.ExecuteNonQuery
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando,ex),ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
	
	''' <summary>
	''' Uses only the first column of the first row of the query result. The key parts follow the
	''' same rule as _obter: a part of 0 is not bound.
	''' </summary>
	Public Function _existe(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IInventarioDeEstoqueDAL._existe
		
		Dim SQL As String = InventarioDeEstoqueDALSQL._existeSQLSelect(CdInventarioDeEstoque, CdPessoaUsuaria)
		Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

		If CdInventarioDeEstoque <> nothing Then
			With Comando
				.Parameters.Add("@CdInventarioDeEstoque", SqlDbType.Int)
				.Parameters("@CdInventarioDeEstoque").Value = CdInventarioDeEstoque
			End With
		End If

		If CdPessoaUsuaria <> nothing Then
			With Comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Dim resultado As String
		Try
			resultado = Comando.ExecuteScalar() 'CType como não permite String vazio, estava dando erro quando você fazia um select para validar se existe e não tinha este registro
			' When no row matches, ExecuteScalar returns Nothing and the String stays Nothing. VB
			' compares Nothing as equal to String.Empty, so the result is False. A row whose first
			' column converts to a non-empty string gives True.
			If Not resultado = String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando,ex),ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	
	''' <summary>
	''' The query takes no parameters. The scalar is converted to Integer on return, so an empty
	''' result (Nothing) comes back as 0.
	''' </summary>
	Public Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IInventarioDeEstoqueDAL._consultarIdentificador
		
		Dim SQL As String = InventarioDeEstoqueDALSQL._consultarSQLSelectIdentificador()
		Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

		Try
			Return Comando.ExecuteScalar()
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando,ex),ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	
	''' <summary>
	''' Key parts left at 0 are not bound, in the same way as in _obter.
	''' </summary>
	Public Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IInventarioDeEstoqueDAL._obterNoCheckSum
		
		Dim SQL As String = InventarioDeEstoqueDALSQL._obterNoCheckSumSQLSelect(CdInventarioDeEstoque, CdPessoaUsuaria)
		Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

		If CdInventarioDeEstoque <> nothing then
			With Comando
				.Parameters.Add("@CdInventarioDeEstoque", SqlDbType.Int)
				.Parameters("@CdInventarioDeEstoque").Value = CdInventarioDeEstoque
			End With
		End If

		If CdPessoaUsuaria <> nothing then
			With Comando
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		Try
			' A NULL result returns 0. Otherwise the query is executed a second time and that
			' second result is converted to Integer. With no row at all, the conversion of Nothing
			' also ends as 0.
			If IsDBNull(Comando.ExecuteScalar()) Then
				Return 0
			Else
				Return Comando.ExecuteScalar()
			End If
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando,ex),ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	
	''' <summary>
	''' Binds only the two key parts of the record, using the same Nothing-to-DBNull rule as
	''' _incluir, then runs the per-record checksum command.
	''' </summary>
	Public Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef InventarioDeEstoqueBO as InventarioDeEstoqueBO) Implements IInventarioDeEstoqueDAL._atualizarCheckSumDeRegistroPAF
			
		Dim Comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
		
		With(InventarioDeEstoqueBO)
			If Not .CdInventarioDeEstoque = nothing Then
				Comando.Parameters("@Cd_InventarioDeEstoque").Value = .CdInventarioDeEstoque
			Else
				Comando.Parameters("@Cd_InventarioDeEstoque").Value = Convert.DBNull
			End If
			If Not .CdPessoaUsuaria = nothing Then
				Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
		End With

		Try
			Comando.ExecuteNonQuery
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
	
	''' <summary>
	''' Runs the table-level checksum command, which has no parameters to fill.
	''' </summary>
	Public Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IInventarioDeEstoqueDAL._atualizarCheckSumDeTabelaPAF
			
		Dim Comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
		

		Try
			Comando.ExecuteNonQuery
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
	
	Public Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IInventarioDeEstoqueDAL._validarCheckSumDeTabelaPAF
		
		Dim SQL As String = InventarioDeEstoqueDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
		Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)
		Dim validação As Boolean = False

		Try
			' The table passes only when the scalar equals 0; for example, a result of 3 returns
			' False.
			If Comando.ExecuteScalar() = 0 Then
				validação = True
			End If
	
			Return validação

		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando,ex),ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	
	Public Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef InventarioDeEstoqueBO As InventarioDeEstoqueBO) As Boolean Implements IInventarioDeEstoqueDAL._validarCheckSumDeRegistroPAF
			
		Dim SQL As String = InventarioDeEstoqueDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)
		Dim validação As Boolean

		With (InventarioDeEstoqueBO)
			If Not .CdInventarioDeEstoque = nothing Then
				' These parameter names use the underscore form (@Cd_InventarioDeEstoque), unlike
				' @CdInventarioDeEstoque in the query methods above, so the validation SQL must
				' use that same form. A key part left at its default is not bound at all, rather
				' than sent as NULL.
				Comando.Parameters.Add("@Cd_InventarioDeEstoque", SqlDbType.Int)
				Comando.Parameters("@Cd_InventarioDeEstoque").Value = .CdInventarioDeEstoque
			End If
			
			If Not .CdPessoaUsuaria = nothing Then
				Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
				Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			End If
		End With

		Try
			' validação starts at the Boolean default of False, so any scalar other than 0 returns
			' False.
			If Comando.ExecuteScalar() = 0 Then
				validação = True
			End If
	
			Return validação

		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando,ex),ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	
	''' <summary>
	''' Declares every insert parameter with a type, a size and a source column. The source column
	''' matters only to a data adapter, because the public methods set Value directly. For a VarChar
	''' the size of 100 caps what is sent, so a longer Ds_InventarioDeEstoque is cut to 100
	''' characters.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

		Dim SQL As String = InventarioDeEstoqueDALSQL._consultarSQLInsert()
		Dim Comando As New SqlClient.SqlCommand(SQL, conexao)

		Comando.Parameters.Add("@Cd_InventarioDeEstoque", System.Data.SqlDbType.Int, 10, "Cd_InventarioDeEstoque")
		Comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		Comando.Parameters.Add("@Hr_Geracao", System.Data.SqlDbType.DateTime, 10, "Hr_Geracao")
		' For the fixed-size Int, DateTime and Bit types, the size argument has no effect.
		Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado") 
		Comando.Parameters.Add("@No_Andamento", SqlDbType.Int, 10, "No_Andamento") 
		Comando.Parameters.Add("@Ds_InventarioDeEstoque", System.Data.SqlDbType.VarChar, 100, "Ds_InventarioDeEstoque")
		Comando.Parameters.Add("@Cd_FuncionarioContagem", System.Data.SqlDbType.Int, 10, "Cd_FuncionarioContagem")
		Comando.Parameters.Add("@Cd_FuncionarioAjuste", System.Data.SqlDbType.Int, 10, "Cd_FuncionarioAjuste")

		Return Comando

	End Function

	''' <summary>
	''' Must declare the same names as _consultarComandoIncluir because _alterar assigns values by
	''' those names. Looking up a name that was not declared raises an IndexOutOfRangeException.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

		Dim SQL As String = InventarioDeEstoqueDALSQL._consultarSQLUpdate()
		Dim Comando As New SqlClient.SqlCommand(SQL, conexao)

		Comando.Parameters.Add("@Cd_InventarioDeEstoque", System.Data.SqlDbType.Int, 10, "Cd_InventarioDeEstoque")
		Comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		Comando.Parameters.Add("@Hr_Geracao", System.Data.SqlDbType.DateTime, 10, "Hr_Geracao")
		Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado") 
		Comando.Parameters.Add("@No_Andamento", SqlDbType.Int, 10, "No_Andamento") 
		Comando.Parameters.Add("@Ds_InventarioDeEstoque", System.Data.SqlDbType.VarChar, 100, "Ds_InventarioDeEstoque")
		Comando.Parameters.Add("@Cd_FuncionarioContagem", System.Data.SqlDbType.Int, 10, "Cd_FuncionarioContagem")
		Comando.Parameters.Add("@Cd_FuncionarioAjuste", System.Data.SqlDbType.Int, 10, "Cd_FuncionarioAjuste")

		Return Comando

	End Function

	''' <summary>
	''' Declares only the two key parameters; _excluir then assigns their values by name.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand

		Dim SQL As String = InventarioDeEstoqueDALSQL._consultarSQLDelete()
		Dim Comando As New SqlClient.SqlCommand(SQL, conexao)

            Comando.Parameters.Add("@Cd_InventarioDeEstoque", System.Data.SqlDbType.Int, 10, "Cd_InventarioDeEstoque")
            Comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            Return Comando

    End Function

    ''' <summary>
    ''' Prepares the per-record checksum command with the two key parameters that
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = InventarioDeEstoqueDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlClient.SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_InventarioDeEstoque", System.Data.SqlDbType.Int, 10, "Cd_InventarioDeEstoque")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return Comando

    End Function

    ''' <summary>
    ''' Returns the table checksum command with no parameters, so its SQL text must contain no
    ''' placeholders.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String = InventarioDeEstoqueDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlClient.SqlCommand(SQL, conexao)

        Return Comando

    End Function
    
End Class
