Imports System
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

''' <summary>
''' Classe TipoDocumentoECFDALSqlServer
''' Responsavel pela persistencia do objeto de negocio: TipoDocumentoECF no banco do SQL Server
''' </summary>
Public Class TipoDocumentoECFDALSqlServer
	Implements ITipoDocumentoECFDAL

	#Region " Consultar "

	#Region "Selecao dos dados"
	''' <summary>
	''' Seleciona varios registros de TipoDocumentoECF
	''' </summary>
	''' <param name="BDados">Banco de Dados</param>
	''' <param name="CdTipoDocumentoECF"> Codigo do tipo de documento de CF </param>
	''' <returns>Cursor com os registros selecionados</returns>
	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoDocumentoECF As Integer = Nothing) As DbDataReader Implements ITipoDocumentoECFDAL._consultar

		' Prepara o comando para efetuar a leitura
		Dim stbSelect As String = TipoDocumentoECFDALSQL._consultarSQLSelect(CdTipoDocumentoECF)

		Dim comandSelect As New SqlClient.SqlCommand(stbSelect, BDados.Conexao)

		' An Integer compared with Nothing is compared with 0, so a code of 0 counts as absent
		' and no parameter is added. _consultarSQLSelect receives the same value, so the SQL
		' text and the parameter list are both built from one code.
		If (CdTipoDocumentoECF <> Nothing) Then
			With comandSelect
				.Parameters.Add("@CdTipoDocumentoECF", SqlDbType.Int)
				.Parameters("@CdTipoDocumentoECF").Value = CdTipoDocumentoECF
			End With
		End If

		Dim dr As SqlDataReader
		Try
			dr = comandSelect.ExecuteReader()
		Catch ex As SqlException
			' SQL errors are wrapped with the command text and parameter values from
			' MergeSqlEParametro, keeping the original as the inner exception. Any other
			' exception is rethrown with Throw, which keeps its stack trace.
			Throw New ExecuteSqlException(MergeSqlEParametro(comandSelect, ex), ex)
		Catch ex As Exception
			Throw
		End Try

		' The reader is returned open on BDados.Conexao and the caller must close it. While it
		' is open, the connection cannot run another command unless multiple active result
		' sets are enabled.
		Return dr
	End Function

	''' <summary>
	''' Retorna os dados de um objeto TipoDocumentoECF
	''' </summary>
	''' <param name="BDados">Banco de Dados</param>
	''' <param name="CdTipoDocumentoECF"> Codigo do tipo de documento de CF </param>
	''' <returns>Os dados do objeto</returns>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoECF As Integer) As DbDataReader Implements ITipoDocumentoECFDAL._obter

		' Prepara o comando para efetuar a leitura
		Dim stbSelect As String = TipoDocumentoECFDALSQL._obterSQLSelect(CdTipoDocumentoECF)

		Dim comandSelect As New SqlClient.SqlCommand(stbSelect, BDados.Conexao)

		' A code of 0 adds no parameter here, the same rule as in _consultar.
		If (CdTipoDocumentoECF <> Nothing) Then
			With comandSelect
				.Parameters.Add("@CdTipoDocumentoECF", SqlDbType.Int)
				.Parameters("@CdTipoDocumentoECF").Value = CdTipoDocumentoECF
			End With
		End If

		Dim dr As SqlDataReader
		Try
			dr = comandSelect.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(comandSelect, ex), ex)
		Catch ex As Exception
			Throw
		End Try

		Return dr
	End Function
	#End Region

	#End Region	'" Consultar "

	#Region " Incluir "
	''' <summary>
	''' Inclui um novo registro de TipoDocumentoECF
	''' </summary>
	''' <param name="BDados">Banco de Dados</param>
	''' <param name="TipoDocumentoECFBO">Objeto TipoDocumentoECF</param>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoDocumentoECFBO As TipoDocumentoECFBO) Implements ITipoDocumentoECFDAL._incluir

		' A new command is built on each call with all three parameters already declared, so
		' only values are set below. The names used here must match the ones declared in
		' _consultarComandoIncluir.
		Dim comand As SqlCommand = DirectCast(_consultarComandoIncluir(BDados.Conexao), SqlCommand)

		With TipoDocumentoECFBO
			' A zero code is sent as SQL NULL, not as 0.
			If (.CdTipoDocumentoECF <> Nothing) Then
				comand.Parameters("@Cd_TipoDocumentoECF").Value = .CdTipoDocumentoECF
			Else
				comand.Parameters("@Cd_TipoDocumentoECF").Value = Convert.DBNull
			End If

			If Not IsDBNull(.IcSincronizado) Then
				comand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				comand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If

			' Only Nothing becomes NULL. An empty name is sent as an empty string.
			If (.NmTipoDocumentoECF IsNot Nothing) Then
				comand.Parameters("@Nm_TipoDocumentoECF").Value = .NmTipoDocumentoECF
			Else
				comand.Parameters("@Nm_TipoDocumentoECF").Value = Convert.DBNull
			End If

		End With

		Try
			comand.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(comand, ex), ex)
		Catch ex As Exception
			Throw
		End Try

	End Sub
	#End Region	'" Incluir "

	#Region " Alterar "
	''' <summary>
	''' Altera os dados de um registro de TipoDocumentoECF
	''' </summary>
	''' <param name="BDados">Banco de Dados</param>
	''' <param name="TipoDocumentoECFBO">Objeto TipoDocumentoECF</param>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoDocumentoECFBO As TipoDocumentoECFBO) Implements ITipoDocumentoECFDAL._alterar

		' The parameter names must match the ones declared in _consultarComandoAtualizar.
		Dim comand As SqlCommand = DirectCast(_consultarComandoAtualizar(BDados.Conexao), SqlCommand)

		With TipoDocumentoECFBO
			' As in _incluir, a zero code is sent as NULL, so the update cannot target a
			' record whose code is 0.
			If (.CdTipoDocumentoECF <> Nothing) Then
				comand.Parameters("@Cd_TipoDocumentoECF").Value = .CdTipoDocumentoECF
			Else
				comand.Parameters("@Cd_TipoDocumentoECF").Value = Convert.DBNull
			End If

			If Not IsDBNull(.IcSincronizado) Then
				comand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				comand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If

			If (.NmTipoDocumentoECF IsNot Nothing) Then
				comand.Parameters("@Nm_TipoDocumentoECF").Value = .NmTipoDocumentoECF
			Else
				comand.Parameters("@Nm_TipoDocumentoECF").Value = Convert.DBNull
			End If

		End With

		Try
			comand.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(comand, ex), ex)
		Catch ex As Exception
			Throw
		End Try

	End Sub
	#End Region	'" Alterar "

	#Region " Excluir "
	''' <summary>
	''' Exclui um registro de TipoDocumentoECF
	''' </summary>
	''' <param name="BDados">Banco de Dados</param>
	''' <param name="CdTipoDocumentoECF">Codigo do tipo de documento de CF</param>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoECF As Integer) Implements ITipoDocumentoECFDAL._excluir

		Dim comand As SqlCommand = DirectCast(_consultarComandoExcluir(BDados.Conexao, CdTipoDocumentoECF), SqlCommand)

		' _consultarComandoExcluir only declares the parameter, so its value is set here.
		' Unlike the selects, 0 is not treated as absent and is sent as 0.
		comand.Parameters("@Cd_TipoDocumentoECF").Value = CdTipoDocumentoECF

		Try
			comand.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(comand, ex), ex)
		Catch ex As Exception
			Throw
		End Try

	End Sub
	#End Region	'" Excluir "

	#Region " Existe "
	''' <summary>
	''' Verifica se um registro existe
	''' </summary>
	''' <param name="BDados">Banco de Dados</param>
	''' <param name="CdTipoDocumentoECF">Codigo do tipo de documento de CF</param>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoECF As Integer) As Boolean Implements ITipoDocumentoECFDAL._existe

		' Prepara o comando para efetuar o select
		Dim stbSelect As String = TipoDocumentoECFDALSQL._existeSQLSelect(CdTipoDocumentoECF)

		Dim comandSelect As New SqlClient.SqlCommand(stbSelect, BDados.Conexao)

		If (CdTipoDocumentoECF <> Nothing) Then
			With comandSelect
				.Parameters.Add("@CdTipoDocumentoECF", SqlDbType.Int)
				.Parameters("@CdTipoDocumentoECF").Value = CdTipoDocumentoECF
			End With
		End If

		' When no row is found, ExecuteScalar returns Nothing and CType turns it into Nothing.
		' In Visual Basic, a string comparison treats Nothing as equal to String.Empty.
		Dim Ret As String
		Try
			Ret = CType(comandSelect.ExecuteScalar(), String)
			' A missing row and a row whose first column is an empty string both give False.
			If Ret <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(comandSelect, ex), ex)
		Catch ex As Exception
			Throw
		End Try
	End Function
	#End Region	'" Existe "

	#Region "Pegar o identificador"
	''' <summary>
	''' Pega o proximo valor do identificador
	''' Para efetuar o select OUTPUT do Sequence no SqlServer 
	''' </summary>
	''' <param name="BDados">Banco de Dados</param>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoDocumentoECFDAL._consultarIdentificador

		' Prepara o comando para efetuar o select
		Dim stbSelect As String = TipoDocumentoECFDALSQL._consultarSQLSelectIdentificador

		Dim comandSelect As New SqlClient.SqlCommand(stbSelect, BDados.Conexao)

		Try
			' When no row comes back, CType(Nothing, Integer) gives 0. A DBNull result throws
			' InvalidCastException instead.
			Return CType(comandSelect.ExecuteScalar(), Integer)
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(comandSelect, ex), ex)
		Catch ex As Exception
			Throw
		End Try
	End Function
	#End Region

	#Region " Obter No CheckSum"
	''' <summary>
	''' Obter o valor do insert CheckSum do registro de parametrostransferencia
	''' </summary>
	''' <param name="BDados">Banco de Dados</param>
	''' <param name="CdTipoDocumentoECF">Codigo do tipo de documento de CF</param>
	''' <returns>Próximo NoCheckSum</returns>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoECF As Integer) As Integer Implements ITipoDocumentoECFDAL._obterNoCheckSum

		' Prepara o comando para efetuar o select
		Dim stbSelect As String = TipoDocumentoECFDALSQL._obterNoCheckSumSQLSelect(CdTipoDocumentoECF)

		Dim comandSelect As New SqlClient.SqlCommand(stbSelect, BDados.Conexao)

		If (CdTipoDocumentoECF <> Nothing) Then
			With comandSelect
				.Parameters.Add("@CdTipoDocumentoECF", SqlDbType.Int)
				.Parameters("@CdTipoDocumentoECF").Value = CdTipoDocumentoECF
			End With
		End If

		Try
			' A NULL result, such as an aggregate over no rows, is reported as 0 rather than
			' failing the cast.
			If IsDBNull(comandSelect.ExecuteScalar()) Then
				Return 0
			Else
				Return CType(comandSelect.ExecuteScalar(), Integer)
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(comandSelect, ex), ex)
		Catch ex As Exception
			Throw
		End Try
	End Function
	#End Region	'" Obter No CheckSum"

	#Region " Validar CheckSum"
	''' <summary>
	''' Obter o valor do somatório CheckSum do campo No_CKS na tabela
	''' </summary>
	''' <param name="BDados">Banco de Dados</param>
	''' <param name="TipoDocumentoECFBO">CheckSum da tabela</param>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoDocumentoECFBO As TipoDocumentoECFBO) Implements ITipoDocumentoECFDAL._atualizarCheckSumDeRegistroPAF

		' Refreshes the checksum of a single record, identified only by its code. A zero code
		' is sent as NULL.
		Dim comand As SqlCommand = DirectCast(_obterComandoCheckSumDeRegistroPAF(BDados.Conexao), SqlCommand)
		With TipoDocumentoECFBO
			If (.CdTipoDocumentoECF <> Nothing) Then
				comand.Parameters("@Cd_TipoDocumentoECF").Value = .CdTipoDocumentoECF
			Else
				comand.Parameters("@Cd_TipoDocumentoECF").Value = Convert.DBNull
			End If
		End With

		Try
			comand.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(comand, ex), ex)
		Catch ex As Exception
			Throw
		End Try

	End Sub
	''' <summary>
	''' Sincronizar o campo NCh_Tabela do registro da tabela TABELAPAF, com base no número Ncseq do registro
	''' com base no NCseq da tabela PARAMETROSTRANSFERENCIA
	''' </summary>
	''' <param name="BDados">Banco de Dados</param>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoDocumentoECFDAL._atualizarCheckSumDeTabelaPAF

		' Recomputes the checksum of the whole table. The command has no parameters.
		Dim comand As SqlCommand = DirectCast(_obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao), SqlCommand)

		Try
			comand.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(comand, ex), ex)
		Catch ex As Exception
			Throw
		End Try

	End Sub
	''' <summary>
	''' Select para saber se a informação de CHECK SUM está OK ou deverá ser sincronizada 
	''' </summary>
	''' <param name="BDados">Banco de Dados</param>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoDocumentoECFDAL._validarCheckSumDeTabelaPAF
		' Prepara o comando para efetuar o select
		Dim stbSelect As String = TipoDocumentoECFDALSQL._selectValidarCheckSumDeTabelaPAFSQL

		Dim comandSelect As New SqlClient.SqlCommand(stbSelect, BDados.Conexao)

		' Starts as False, so only a result of exactly 0 makes the check pass.
		Dim validar As Boolean = False

		Try
			' The scalar is compared with 0 by late binding. Any nonzero result leaves validar
			' False, which means the table checksum has to be resynchronized.
			If comandSelect.ExecuteScalar = 0 Then
				'Se o resultado for zero, o check sum da tabela está sincronizado
				validar = True
			End If

			Return validar
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(comandSelect, ex), ex)
		Catch ex As Exception
			Throw
		End Try
	End Function
	''' <summary>
	''' Select para saber se a informação de CHECK SUM está OK ou deverá ser sincronizada 
	''' </summary>
	''' <param name="BDados">Banco de Dados</param>
	''' <param name="TipoDocumentoECFBO">Objeto de Controle de Versão de Tabelas</param>
	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoDocumentoECFBO As TipoDocumentoECFBO) As Boolean Implements ITipoDocumentoECFDAL._validarCheckSumDeRegistroPAF
		' Prepara o comando para efetuar o select
		Dim stbSelect As String = TipoDocumentoECFDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

		Dim comandSelect As New SqlClient.SqlCommand(stbSelect, BDados.Conexao)

		' A Boolean defaults to False, so only a result of 0 returns True.
		Dim validar As Boolean

		' _selectValidarCheckSumDeRegistroPAFSQL takes no code, so the parameter is always
		' declared here and never left out as in the other selects.
		comandSelect.Parameters.Add("@Cd_TipoDocumentoECF", SqlDbType.Int, 10, "Cd_TipoDocumentoECF")

		With TipoDocumentoECFBO
			' A zero code is sent as NULL instead of being left out.
			If (.CdTipoDocumentoECF <> Nothing) Then
				comandSelect.Parameters("@Cd_TipoDocumentoECF").Value = .CdTipoDocumentoECF
			Else
				comandSelect.Parameters("@Cd_TipoDocumentoECF").Value = Convert.DBNull
			End If
		End With


		Try
			If comandSelect.ExecuteScalar = 0 Then
				'Se o resultado for zero, o check sum da tabela está sincronizado
				validar = True
			End If

			Return validar
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(comandSelect, ex), ex)
		Catch ex As Exception
			Throw
		End Try

	End Function
	#End Region	'" Validar CheckSum"

	#Region " Montar Comandos "
	''' <summary>
	''' Monta os comandos, parametros, e tipos para Incluir um registro
	''' </summary>
	''' <param name="conexao">Conexão utilizada</param>
	''' <returns>DbCommand com o comando de incluir</returns>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

		' Prepara o comando para efetuar o insert
		Dim stbInsert As String = TipoDocumentoECFDALSQL._consultarSQLInsert()

		Dim comand As New SqlClient.SqlCommand(stbInsert, conexao)

		'Adiciona seus parametros e tipos
		comand.Parameters.Add("@Cd_TipoDocumentoECF", SqlDbType.Int, 10, "Cd_TipoDocumentoECF")
		' For Bit the size argument has no effect. The last argument maps the parameter to the
		' source column of the same name.
		comand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		' On a VarChar input parameter, a size of 25 truncates longer names to 25 characters
		' before they are sent, without raising an error.
		comand.Parameters.Add("@Nm_TipoDocumentoECF", SqlDbType.VarChar, 25, "Nm_TipoDocumentoECF")

		Return comand
	End Function	 ' _consultarComandoIncluir

	''' <summary>
	''' Monta os comandos, parametros, e tipos para Atualizar um registro
	''' </summary>
	''' <param name="conexao">Conexão utilizada</param>
	''' <returns>DbCommand com o comando de atualizar</returns>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

		' Prepara o comando para efetuar o update
		Dim stbUpdate As String = TipoDocumentoECFDALSQL._consultarSQLUpdate()

		Dim comand As New SqlClient.SqlCommand(stbUpdate, conexao)

		'Adiciona seus parametros e tipos
		comand.Parameters.Add("@Cd_TipoDocumentoECF", SqlDbType.Int, 10, "Cd_TipoDocumentoECF")
		comand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		comand.Parameters.Add("@Nm_TipoDocumentoECF", SqlDbType.VarChar, 25, "Nm_TipoDocumentoECF")

		Return comand
	End Function	 ' _consultarComandoAtualizar

	''' <summary>
	''' Monta os comandos, parametros, e tipos para Excluir um registro
	''' </summary>
	''' <param name="conexao">Conexão utilizada</param>
	''' <param name="CdTipoDocumentoECF">Codigo do tipo de documento de CF</param>
	''' <returns>DbCommand com o comando de excluir</returns>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdTipoDocumentoECF As Integer) As DbCommand

		' Prepara o comando para efetuar a delecao
		Dim stbDelete As String = TipoDocumentoECFDALSQL._consultarSQLDelete()

		Dim comand As New SqlClient.SqlCommand(stbDelete, conexao)

		' Adiciona seus parametros e tipos
		comand.Parameters.Add("@Cd_TipoDocumentoECF", SqlDbType.Int, 10, "Cd_TipoDocumentoECF")	 ' PK

		Return comand
	End Function	 ' _consultarComandoExcluir

	''' <summary>
	''' Monta os comandos, parametros, e tipos para UpDate CheckSumDeRegistroPAF
	''' Para efetuar UpDate no NCs_Regisstro de um registrona Tabela PAF com base 
	''' no No_CKS do Registro Alterado da tabela de parametrostransferencia
	''' </summary>
	''' <param name="conexao">Conexão utilizada</param>
	''' <returns>DbCommand com o comando de UpDate CheckSumDeRegistroPAF</returns>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

		' Prepara o comando para efetuar o update
		Dim stbSelect As String = TipoDocumentoECFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

		Dim comand As New SqlClient.SqlCommand(stbSelect, conexao)

		' Adiciona seus parametros e tipos
		comand.Parameters.Add("@Cd_TipoDocumentoECF", SqlDbType.Int, 10, "Cd_TipoDocumentoECF")	 ' PK

		Return comand
	End Function	 ' _obterComandoCheckSumDeRegistroPAF
	''' <summary>
	''' Prepara o SQL e monta o comando de update de NCh_Tabela na Tabela PAF com base
	''' na tabela de parametrostransferencia
	''' </summary>
	''' <param name="conexao">Conexão utilizada</param>
	''' <returns>DbCommand com o comando de UpDate CheckSumDeRegistroPAF</returns>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

		' Prepara o comando para efetuar o update
		Dim stbSelect As String = TipoDocumentoECFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

		' The table-level update depends on no input, so the command is returned without
		' parameters.
		Dim comand As New SqlClient.SqlCommand(stbSelect, conexao)

		Return comand
	End Function
	#End Region	'" Montar Comandos "

End Class	' TipoDocumentoECFDALSqlServer
