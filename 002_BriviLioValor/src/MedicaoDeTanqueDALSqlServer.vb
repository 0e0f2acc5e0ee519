' Reads and writes tank measurement rows in SQL Server for the IMedicaoDeTanqueDAL interface,
' running every statement on the connection held by the BancoDeDados passed in, which nothing here
' opens or closes. Each method takes its SQL text from MedicaoDeTanqueDALSQL, builds a SqlCommand,
' binds parameters and executes it. The read methods add a parameter only for each nonzero key,
' and the same keys go to the SQL builder so the text and the parameters agree. The write methods
' use the helpers in the Comandos region, which declare every parameter up front, then fill them
' from a MedicaoDeTanqueBO. Every SqlException is rethrown as an ExecuteSqlException built from
' the failing command, with the original kept as the inner exception.
Option Explicit On

Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports System.Data
Imports System.Data.Common

Public Class MedicaoDeTanqueDALSqlServer
	Implements IMedicaoDeTanqueDAL

	''' <summary>
	''' The class keeps no fields, so every call depends only on the BancoDeDados and the values
	''' passed to it.
	''' </summary>
	Public Sub New()

	End Sub

	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdMedicaoDeTanque As Integer = 0, Optional ByVal CdMedidorDeTanque As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As DbDataReader Implements IMedicaoDeTanqueDAL._consultar
		Dim _SQL As String = String.Empty
		Dim cmdDados As DbCommand
		_SQL = MedicaoDeTanqueDALSQL._consultarSQLSelect(CdMedicaoDeTanque, CdMedidorDeTanque, CdPessoaUsuaria)
		cmdDados = New SqlClient.SqlCommand(_SQL, BDados.Conexao)

		' The cast is needed because Parameters.Add(name, SqlDbType) exists on the SqlClient
		' parameter collection, not on the general DbCommand one.
		With (CType(cmdDados, SqlCommand))
			If CdMedicaoDeTanque <> 0 Then
				' Read queries use names without an underscore (@CdMedicaoDeTanque), while the
				' write commands use @Cd_MedicaoDeTanque. The SELECT text from
				' MedicaoDeTanqueDALSQL has to use these exact names.
				.Parameters.Add("@CdMedicaoDeTanque", SqlDbType.Int)
				.Parameters("@CdMedicaoDeTanque").Value = CdMedicaoDeTanque
			End If

			If CdMedidorDeTanque <> 0 Then
				.Parameters.Add("@CdMedidorDeTanque", SqlDbType.Int)
				.Parameters("@CdMedidorDeTanque").Value = CdMedidorDeTanque
			End If

			If CdPessoaUsuaria <> 0 Then
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End If
		End With

		Try
			Dim drDados As SqlDataReader
			' ExecuteReader is declared on DbCommand as returning DbDataReader, so the result is
			' narrowed to SqlDataReader before it is returned.
			drDados = CType(cmdDados.ExecuteReader(), SqlDataReader)

			Return drDados
		Catch ex As SqlClient.SqlException
			' The message comes from MergeSqlEParametro, which receives both the command and the
			' exception. The SqlException stays available as the inner exception.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Same filtering and binding as _consultar, but the SELECT text comes from _obterSQLSelect.
	''' The ByRef keys are only read here, never changed.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdMedicaoDeTanque As Integer _
                       , ByRef CdMedidorDeTanque As Integer _
                       , ByRef CdPessoaUsuaria As Integer) _
                        As DbDataReader Implements IMedicaoDeTanqueDAL._obter
		Dim _SQL As String = String.Empty
		Dim cmdDados As DbCommand
		_SQL = MedicaoDeTanqueDALSQL._obterSQLSelect(CdMedicaoDeTanque, CdMedidorDeTanque, CdPessoaUsuaria)
		cmdDados = New SqlClient.SqlCommand(_SQL, BDados.Conexao)

		With (CType(cmdDados, SqlCommand))
			If CdMedicaoDeTanque <> 0 Then
				.Parameters.Add("@CdMedicaoDeTanque", SqlDbType.Int)
				.Parameters("@CdMedicaoDeTanque").Value = CdMedicaoDeTanque
			End If

			If CdMedidorDeTanque <> 0 Then
				.Parameters.Add("@CdMedidorDeTanque", SqlDbType.Int)
				.Parameters("@CdMedidorDeTanque").Value = CdMedidorDeTanque
			End If

			If CdPessoaUsuaria <> 0 Then
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End If
		End With

		Try
			Dim drDados As SqlDataReader
			drDados = CType(cmdDados.ExecuteReader(), SqlDataReader)

			Return drDados

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' The INSERT command arrives with all eight parameters already declared, so each one must get
	''' a value here. A zero key or number, or a Nothing date, is sent as DBNull. For example,
	''' NoTanque = 0 stores NULL in No_Tanque, not 0.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef MedicaoDeTanqueBO As MedicaoDeTanqueBO) Implements IMedicaoDeTanqueDAL._incluir
		Dim cmdDados As DbCommand
		cmdDados = _consultarComandoIncluir(BDados.Conexao)

		With MedicaoDeTanqueBO
			If .CdMedicaoDeTanque <> 0 Then cmdDados.Parameters("@Cd_MedicaoDeTanque").Value = .CdMedicaoDeTanque Else cmdDados.Parameters("@Cd_MedicaoDeTanque").Value = Convert.DBNull
			If .CdMedidorDeTanque <> 0 Then cmdDados.Parameters("@Cd_MedidorDeTanque").Value = .CdMedidorDeTanque Else cmdDados.Parameters("@Cd_MedidorDeTanque").Value = Convert.DBNull
			If .CdPessoaUsuaria <> 0 Then cmdDados.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmdDados.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			' For a date, Nothing is the type's default value, so an unset date is written as NULL
			' rather than as that default.
			If .DtMedicaoDoTanque <> Nothing Then cmdDados.Parameters("@Dt_MedicaoDoTanque").Value = .DtMedicaoDoTanque Else cmdDados.Parameters("@Dt_MedicaoDoTanque").Value = Convert.DBNull
			' Only a value that really is DBNull takes the Else branch. A False flag or a 0
			' quantity is sent unchanged.
			If Not IsDBNull(.IcRecebendoProduto) Then cmdDados.Parameters("@Ic_RecebendoProduto").Value = .IcRecebendoProduto Else cmdDados.Parameters("@Ic_RecebendoProduto").Value = Convert.DBNull
			If Not IsDBNull(.IcSincronizado) Then cmdDados.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmdDados.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			If .NoTanque <> 0 Then cmdDados.Parameters("@No_Tanque").Value = .NoTanque Else cmdDados.Parameters("@No_Tanque").Value = Convert.DBNull
			If Not IsDBNull(.QtLitros) Then cmdDados.Parameters("@Qt_Litros").Value = .QtLitros Else cmdDados.Parameters("@Qt_Litros").Value = Convert.DBNull
		End With

		Try
			' The count of affected rows is not checked, so an insert that writes nothing raises
			' no error here.
			cmdDados.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try
	End Sub

	''' <summary>
	''' Mirrors _incluir field for field, with the same zero/Nothing-to-NULL rule, but uses the
	''' UPDATE command. Keep both mappings in step when a column is added or changed.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef MedicaoDeTanqueBO As MedicaoDeTanqueBO) Implements IMedicaoDeTanqueDAL._alterar
		Dim cmdDados As DbCommand
		cmdDados = _consultarComandoAtualizar(BDados.Conexao)

		With MedicaoDeTanqueBO
			If .CdMedicaoDeTanque <> 0 Then cmdDados.Parameters("@Cd_MedicaoDeTanque").Value = .CdMedicaoDeTanque Else cmdDados.Parameters("@Cd_MedicaoDeTanque").Value = Convert.DBNull
			If .CdMedidorDeTanque <> 0 Then cmdDados.Parameters("@Cd_MedidorDeTanque").Value = .CdMedidorDeTanque Else cmdDados.Parameters("@Cd_MedidorDeTanque").Value = Convert.DBNull
			If .CdPessoaUsuaria <> 0 Then cmdDados.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmdDados.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			If .DtMedicaoDoTanque <> Nothing Then cmdDados.Parameters("@Dt_MedicaoDoTanque").Value = .DtMedicaoDoTanque Else cmdDados.Parameters("@Dt_MedicaoDoTanque").Value = Convert.DBNull
			If Not IsDBNull(.IcRecebendoProduto) Then cmdDados.Parameters("@Ic_RecebendoProduto").Value = .IcRecebendoProduto Else cmdDados.Parameters("@Ic_RecebendoProduto").Value = Convert.DBNull
			If Not IsDBNull(.IcSincronizado) Then cmdDados.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmdDados.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			If .NoTanque <> 0 Then cmdDados.Parameters("@No_Tanque").Value = .NoTanque Else cmdDados.Parameters("@No_Tanque").Value = Convert.DBNull
			If Not IsDBNull(.QtLitros) Then cmdDados.Parameters("@Qt_Litros").Value = .QtLitros Else cmdDados.Parameters("@Qt_Litros").Value = Convert.DBNull
		End With

		Try
			cmdDados.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try
	End Sub

	''' <summary>
	''' Unlike the insert and update paths, the three keys are assigned as given, so a zero key is
	''' sent as 0 and not as DBNull.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdMedicaoDeTanque As Integer, ByRef CdMedidorDeTanque As Integer, ByRef CdPessoaUsuaria As Integer) Implements IMedicaoDeTanqueDAL._excluir
		Dim cmdDados As DbCommand
		cmdDados = _consultarComandoExcluir(BDados.Conexao, CdMedicaoDeTanque, CdMedidorDeTanque, CdPessoaUsuaria)
		cmdDados.Parameters("@Cd_MedicaoDeTanque").Value = CdMedicaoDeTanque
		cmdDados.Parameters("@Cd_MedidorDeTanque").Value = CdMedidorDeTanque
		cmdDados.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

		Try
			cmdDados.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try
	End Sub

	''' <summary>
	''' Binds only the nonzero keys, like _consultar, and converts the first column of the first row
	''' to String. When the query returns no row, ExecuteScalar gives Nothing, which Visual Basic
	''' treats as equal to String.Empty, so the result is False. A value such as "1" gives True.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdMedicaoDeTanque As Integer, ByRef CdMedidorDeTanque As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IMedicaoDeTanqueDAL._existe
		Dim _SQL As String = String.Empty
		Dim cmdDados As SqlClient.SqlCommand
		_SQL = MedicaoDeTanqueDALSQL._existeSQLSelect(CdMedicaoDeTanque, CdMedidorDeTanque, CdPessoaUsuaria)
		cmdDados = New SqlClient.SqlCommand(_SQL, BDados.Conexao)

		With cmdDados
			If CdMedicaoDeTanque <> 0 Then
				.Parameters.Add("@CdMedicaoDeTanque", SqlDbType.Int)
				.Parameters("@CdMedicaoDeTanque").Value = CdMedicaoDeTanque
			End If

			If CdMedidorDeTanque <> 0 Then
				.Parameters.Add("@CdMedidorDeTanque", SqlDbType.Int)
				.Parameters("@CdMedidorDeTanque").Value = CdMedidorDeTanque
			End If

			If CdPessoaUsuaria <> 0 Then
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End If
		End With

		Try
			Dim _retorno As String
			' Any non-empty text counts as "exists", whatever its content.
			_retorno = CType(cmdDados.ExecuteScalar, String)

			If _retorno <> String.Empty Then
				Return True
			Else
				Return False
			End If

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Runs a parameterless query and converts the single scalar with CInt. What the number means
	''' is fixed by _consultarSQLSelectIdentificador.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMedicaoDeTanqueDAL._consultarIdentificador
		Dim _SQL As String = String.Empty
		Dim cmdDados As SqlClient.SqlCommand
		_SQL = MedicaoDeTanqueDALSQL._consultarSQLSelectIdentificador()

		cmdDados = New SqlClient.SqlCommand(_SQL, BDados.Conexao)

		Try
			Return CInt(cmdDados.ExecuteScalar())
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Filters on the nonzero keys, as _consultar does, and returns the query's scalar as an
	''' Integer.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdMedicaoDeTanque As Integer _
                             , ByRef CdMedidorDeTanque As Integer _
                             , ByRef CdPessoaUsuaria As Integer) _
                              As Integer Implements IMedicaoDeTanqueDAL._obterNoCheckSum
		Dim _SQL As String = String.Empty
		Dim cmdDados As SqlClient.SqlCommand
		_SQL = MedicaoDeTanqueDALSQL._obterNoCheckSumSQLSelect(CdMedicaoDeTanque, CdMedidorDeTanque, CdPessoaUsuaria)
		cmdDados = New SqlClient.SqlCommand(_SQL, BDados.Conexao)

		With cmdDados
			If CdMedicaoDeTanque <> 0 Then
				.Parameters.Add("@CdMedicaoDeTanque", SqlDbType.Int)
				.Parameters("@CdMedicaoDeTanque").Value = CdMedicaoDeTanque
			End If

			If CdMedidorDeTanque <> 0 Then
				.Parameters.Add("@CdMedidorDeTanque", SqlDbType.Int)
				.Parameters("@CdMedidorDeTanque").Value = CdMedidorDeTanque
			End If

			If CdPessoaUsuaria <> 0 Then
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End If
		End With

		Try
			' A DBNull scalar is reported as 0, so callers cannot tell it apart from a stored 0.
			If IsDBNull(cmdDados.ExecuteScalar()) Then
				Return 0
			End If
			Return CInt(cmdDados.ExecuteScalar())
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function


	''' <summary>
	''' Only the three keys are bound for the row-level checksum update, with zero sent as DBNull.
	''' The checksum value itself must be computed by the SQL from
	''' _selectUpDateCheckSumDeRegistroPAFSQL.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MedicaoDeTanqueBO As MedicaoDeTanqueBO) Implements IMedicaoDeTanqueDAL._atualizarCheckSumDeRegistroPAF
		Dim cmdDados As DbCommand
		cmdDados = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		With MedicaoDeTanqueBO
			If .CdMedicaoDeTanque <> 0 Then cmdDados.Parameters("@Cd_MedicaoDeTanque").Value = .CdMedicaoDeTanque Else cmdDados.Parameters("@Cd_MedicaoDeTanque").Value = Convert.DBNull
			If .CdMedidorDeTanque <> 0 Then cmdDados.Parameters("@Cd_MedidorDeTanque").Value = .CdMedidorDeTanque Else cmdDados.Parameters("@Cd_MedidorDeTanque").Value = Convert.DBNull
			If .CdPessoaUsuaria <> 0 Then cmdDados.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmdDados.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
		End With

		Try
			cmdDados.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try
	End Sub

	''' <summary>
	''' The table-level update takes no parameters, so everything it does is defined by the SQL text
	''' the helper loads.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IMedicaoDeTanqueDAL._atualizarCheckSumDeTabelaPAF
		Dim cmdDados As DbCommand
		cmdDados = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)


		Try
			cmdDados.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try
	End Sub

	''' <summary>
	''' The result is True only when the scalar equals 0, and any other number gives False. For
	''' example, a scalar of 3 means the check failed. Without Option Strict, the Object result is
	''' compared with 0 through late binding.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IMedicaoDeTanqueDAL._validarCheckSumDeTabelaPAF
		Dim _SQL As String = String.Empty
		Dim cmdDados As SqlClient.SqlCommand
		_SQL = MedicaoDeTanqueDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
		cmdDados = New SqlClient.SqlCommand(_SQL, BDados.Conexao)
		' Starts as False, so any nonzero scalar leaves it unchanged.
		Dim validaCheckSumDeTabela As Boolean = False
		Try
			If cmdDados.ExecuteScalar = 0 Then
				validaCheckSumDeTabela = True
			End If
			Return validaCheckSumDeTabela

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Row-level version of the check: the three keys are bound, with zero as DBNull, and a scalar
	''' of 0 means the row is valid.
	''' </summary>
	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef MedicaoDeTanqueBO As MedicaoDeTanqueBO) As Boolean Implements IMedicaoDeTanqueDAL._validarCheckSumDeRegistroPAF
		Dim _SQL As String = String.Empty
		Dim cmdDados As SqlClient.SqlCommand
		_SQL = MedicaoDeTanqueDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		cmdDados = New SqlClient.SqlCommand(_SQL, BDados.Conexao)
		' These parameters are declared here instead of in a Comandos helper, but they use the
		' underscored names of the write commands, not those of the read queries.
		cmdDados.Parameters.Add("@Cd_MedicaoDeTanque", SqlDbType.Int, 10, "Cd_MedicaoDeTanque")
		cmdDados.Parameters.Add("@Cd_MedidorDeTanque", SqlDbType.Int, 10, "Cd_MedidorDeTanque")
		cmdDados.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

		With MedicaoDeTanqueBO
			If .CdMedicaoDeTanque <> 0 Then cmdDados.Parameters("@Cd_MedicaoDeTanque").Value = .CdMedicaoDeTanque Else cmdDados.Parameters("@Cd_MedicaoDeTanque").Value = Convert.DBNull
			If .CdMedidorDeTanque <> 0 Then cmdDados.Parameters("@Cd_MedidorDeTanque").Value = .CdMedidorDeTanque Else cmdDados.Parameters("@Cd_MedidorDeTanque").Value = Convert.DBNull
			If .CdPessoaUsuaria <> 0 Then cmdDados.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmdDados.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
		End With

		' With no initializer this is False, so a nonzero scalar returns False.
		Dim validaCheckSumDeRegistro As Boolean
		Try
			If cmdDados.ExecuteScalar = 0 Then
				validaCheckSumDeRegistro = True
			End If
			Return validaCheckSumDeRegistro
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Runs a parameterless statement, so which rows it removes depends entirely on
	''' _excluirMedicaoDeTanqueSQL.
	''' </summary>
	Private Sub _ExcluirMedicaoDeTanque(ByRef BDados As BancoDeDados) Implements IMedicaoDeTanqueDAL._ExcluirMedicaoDeTanque
		Dim _SQL As String = String.Empty
		Dim cmdDados As SqlClient.SqlCommand
		_SQL = MedicaoDeTanqueDALSQL._excluirMedicaoDeTanqueSQL()
		cmdDados = New SqlClient.SqlCommand(_SQL, BDados.Conexao)

		Try
			cmdDados.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDados, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

#Region " Comandos "

	'-----------------------------------------------------------------
	' Consultar Commando Comum
	'-----------------------------------------------------------------
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		' Only builds the INSERT command with its eight parameters declared and does not run it.
		' _incluir sets every value before executing.
		Dim _SQL As String = String.Empty
		Dim cmdDados As SqlClient.SqlCommand

		_SQL = MedicaoDeTanqueDALSQL._consultarSQLInsert()
		cmdDados = New SqlClient.SqlCommand(_SQL, CType(conexao, SqlConnection))

		' The fourth argument names a source column, which matters only when a data adapter copies
		' values from a DataRow. Here the values are set directly by the caller.
		cmdDados.Parameters.Add("@Cd_MedicaoDeTanque", SqlDbType.Int, 10, "Cd_MedicaoDeTanque")
		cmdDados.Parameters.Add("@Cd_MedidorDeTanque", SqlDbType.Int, 10, "Cd_MedidorDeTanque")
		cmdDados.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmdDados.Parameters.Add("@Dt_MedicaoDoTanque", SqlDbType.DateTime, 10, "Dt_MedicaoDoTanque")
		cmdDados.Parameters.Add("@Ic_RecebendoProduto", SqlDbType.Bit, 6, "Ic_RecebendoProduto")
		cmdDados.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmdDados.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
		' The declared types must match what the BO values convert to: Int for keys and tank
		' number, DateTime for the date, Bit for the two flags, Decimal for litres.
		cmdDados.Parameters.Add("@Qt_Litros", SqlDbType.Decimal, 15, "Qt_Litros")
		Return cmdDados
	End Function

	''' <summary>
	''' Declares the same eight parameters as the insert helper, in the same order, for the UPDATE
	''' text. _alterar fills them using the same names.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		Dim _SQL As String = String.Empty
		Dim cmdDados As SqlClient.SqlCommand

		_SQL = MedicaoDeTanqueDALSQL._consultarSQLUpdate()
		cmdDados = New SqlClient.SqlCommand(_SQL, CType(conexao, SqlConnection))

		cmdDados.Parameters.Add("@Cd_MedicaoDeTanque", SqlDbType.Int, 10, "Cd_MedicaoDeTanque")
		cmdDados.Parameters.Add("@Cd_MedidorDeTanque", SqlDbType.Int, 10, "Cd_MedidorDeTanque")
		cmdDados.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmdDados.Parameters.Add("@Dt_MedicaoDoTanque", SqlDbType.DateTime, 10, "Dt_MedicaoDoTanque")
		cmdDados.Parameters.Add("@Ic_RecebendoProduto", SqlDbType.Bit, 6, "Ic_RecebendoProduto")
		cmdDados.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmdDados.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
		cmdDados.Parameters.Add("@Qt_Litros", SqlDbType.Decimal, 15, "Qt_Litros")
		Return cmdDados
	End Function

	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection _
                                    , ByRef CdMedicaoDeTanque As Integer _
                                    , ByRef CdMedidorDeTanque As Integer _
                                    , ByRef CdPessoaUsuaria As Integer) _
                             As DbCommand
		' Builds the DELETE command with only the three key parameters declared. The key values
		' are assigned by _excluir after this returns.
		Dim _SQL As String = String.Empty
		Dim cmdDados As SqlClient.SqlCommand

		_SQL = MedicaoDeTanqueDALSQL._consultarSQLDelete()
		cmdDados = New SqlClient.SqlCommand(_SQL, CType(conexao, SqlConnection))

		cmdDados.Parameters.Add("@Cd_MedicaoDeTanque", SqlDbType.Int, 10, "Cd_MedicaoDeTanque")
		cmdDados.Parameters.Add("@Cd_MedidorDeTanque", SqlDbType.Int, 10, "Cd_MedidorDeTanque")
		cmdDados.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		Return cmdDados
	End Function

	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
		' Declares the three key parameters used by the row-level checksum update.
		' _atualizarCheckSumDeRegistroPAF assigns their values before executing.
		Dim _SQL As String = String.Empty
		Dim cmdDados As SqlClient.SqlCommand

		_SQL = MedicaoDeTanqueDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
		cmdDados = New SqlClient.SqlCommand(_SQL, CType(conexao, SqlConnection))

		cmdDados.Parameters.Add("@Cd_MedicaoDeTanque", SqlDbType.Int, 10, "Cd_MedicaoDeTanque")
		cmdDados.Parameters.Add("@Cd_MedidorDeTanque", SqlDbType.Int, 10, "Cd_MedidorDeTanque")
		cmdDados.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		Return cmdDados
	End Function

	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
		' Returns the table-level checksum command with no parameters, ready to execute.
		Dim _SQL As String = String.Empty
		Dim cmdDados As SqlClient.SqlCommand

		_SQL = MedicaoDeTanqueDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
		cmdDados = New SqlClient.SqlCommand(_SQL, CType(conexao, SqlConnection))

		Return cmdDados
	End Function

#End Region

End Class
