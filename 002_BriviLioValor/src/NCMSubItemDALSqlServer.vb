' Runs SQL Server reads and writes for NCM sub-item rows identified by five integer codes, on the
' connection held in BDados.Conexao. The SQL text comes from NCMSubItemDALSQL, and this class only
' binds parameters and executes. In the filter queries, the value -1 for a code and a blank string
' for a text field mean "not given", so no parameter is added for them. The insert, update and
' checksum-update commands are built with a fixed set of parameters, and each one is filled with a
' value or DBNull. Every SqlException is wrapped in an ExecuteSqlException whose message merges
' the command with the error.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' The interface methods are Private and mapped with Implements, so callers reach them only through
''' an INCMSubItemDAL reference. The five-code key arrives as ByRef arguments, but no method here
''' assigns them.
''' </summary>
Public Class NCMSubItemDALSqlServer
	Implements INCMSubItemDAL

	''' <summary>
	''' Returns a filtered reader over sub-items. Any combination of the five codes and two text
	''' fields can be given, and an argument left at its default adds no condition.
	''' </summary>
	Private Function INCMSubItemDAL__consultar(ByRef BDados As BancoDeDados, Optional CdNCMCapitulo As Integer = -1, Optional CdNCMItem As Integer = -1, Optional CdNCMPosicao As Integer = -1, Optional CdNCMSubItem As Integer = -1, Optional CdNCMSubPosicao As Integer = -1, Optional DsNCM As String = "", Optional NmNCMSubItem As String = "") As DbDataReader Implements INCMSubItemDAL._consultar

		' The SQL builder receives the same markers as the checks below, so it emits exactly the
		' conditions these parameters satisfy. If the builder emits a condition this method does
		' not bind, the command fails at execution.
		Dim sql as String = NCMSubItemDALSQL._consultarSQLSelect(CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao, DsNCM, NmNCMSubItem)
		Dim comando as New SqlClient.SqlCommand(sql, Bdados.Conexao)

		' With CdNCMCapitulo = 84, @CdNCMCapitulo is added with the value 84. With the default -1,
		' no parameter is added, so the code -1 itself can never be used as a filter value.
		If CdNCMCapitulo <> -1 Then
			With comando
				.Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
				.Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
			End With
		End If

		If CdNCMItem <> -1 Then
			With comando
				.Parameters.Add("@CdNCMItem", SqlDbType.Int)
				.Parameters("@CdNCMItem").Value = CdNCMItem
			End With
		End If

		If CdNCMPosicao <> -1 Then
			With comando
				.Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
				.Parameters("@CdNCMPosicao").Value = CdNCMPosicao
			End With
		End If

		If CdNCMSubItem <> -1 Then
			With comando
				.Parameters.Add("@CdNCMSubItem", SqlDbType.Int)
				.Parameters("@CdNCMSubItem").Value = CdNCMSubItem
			End With
		End If

		If CdNCMSubPosicao <> -1 Then
			With comando
				.Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
				.Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
			End With
		End If

		' Trim is only used for the test. A whitespace-only DsNCM adds no filter, while " 01" is
		' sent with its spaces kept. Both text parameters are declared without a size.
		If ( DsNCM.Trim() <> "" ) Then
			With comando
				.Parameters.Add("@DsNCM", SqlDbType.VarChar)
				.Parameters("@DsNCM").Value = DsNCM
			End With
		End If
		If ( NmNCMSubItem.Trim() <> "" ) Then
			With comando
				.Parameters.Add("@NmNCMSubItem", SqlDbType.VarChar)
				.Parameters("@NmNCMSubItem").Value = NmNCMSubItem
			End With
		End If

		' The reader is returned open, and with SqlClient the connection stays busy until the
		' caller closes it.
		Try
			return comando.ExecuteReader()
		Catch ex As SqlClient.SqlException
			' The original SqlException is kept as the inner exception, and the merged text gives
			' the SQL together with its parameter values for diagnosis.
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex2 As Exception
			' Any non-SQL exception reaches the caller with its own type rather than being
			' wrapped.
			Throw ex2
		End Try

	End Function

	''' <summary>
	''' Reads one key's rows. It uses the same -1 rule as the filter query, but over the five codes
	''' only, so a partly given key returns a broader match.
	''' </summary>
	Private Function INCMSubItemDAL__obter(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As DbDataReader Implements INCMSubItemDAL._obter

		Dim sql as String = NCMSubItemDALSQL._obterSQLSelect( CdNCMCapitulo,  CdNCMItem,  CdNCMPosicao,  CdNCMSubItem,  CdNCMSubPosicao)
		Dim comando as New SqlClient.SqlCommand(sql, Bdados.Conexao)

		If CdNCMCapitulo <> -1 Then
			With comando
				.Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
				.Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
			End With
		End If

		If CdNCMItem <> -1 Then
			With comando
				.Parameters.Add("@CdNCMItem", SqlDbType.Int)
				.Parameters("@CdNCMItem").Value = CdNCMItem
			End With
		End If

		If CdNCMPosicao <> -1 Then
			With comando
				.Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
				.Parameters("@CdNCMPosicao").Value = CdNCMPosicao
			End With
		End If

		If CdNCMSubItem <> -1 Then
			With comando
				.Parameters.Add("@CdNCMSubItem", SqlDbType.Int)
				.Parameters("@CdNCMSubItem").Value = CdNCMSubItem
			End With
		End If

		If CdNCMSubPosicao <> -1 Then
			With comando
				.Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
				.Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
			End With
		End If

		Try
			return comando.ExecuteReader()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try

	End Function

	''' <summary>
	''' Inserts a row from the business object. Every declared parameter must receive a value,
	''' because SqlClient does not send a parameter whose Value was never set, and the SQL would
	''' then fail for the missing argument.
	''' </summary>
	Private Sub INCMSubItemDAL__incluir(ByRef BDados As BancoDeDados, ByRef NCMSubItemBO As NCMSubItemBO) Implements INCMSubItemDAL._incluir

		Dim comando as DbCommand
		comando = Me._consultarComandoIncluir(BDados.Conexao)

		With NCMSubItemBO

			' For codes, -1 on the object becomes SQL NULL. For example, CdNCMItem = -1 stores
			' NULL in Cd_NCMItem and never the number -1.
			If .CdNCMCapitulo <> -1 Then
				comando.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
			Else
				comando.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
			End If
			If .CdNCMItem <> -1 Then
				comando.Parameters("@Cd_NCMItem").Value = .CdNCMItem
			Else
				comando.Parameters("@Cd_NCMItem").Value = Convert.DBNull
			End If
			If .CdNCMPosicao <> -1 Then
				comando.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
			Else
				comando.Parameters("@Cd_NCMPosicao").Value = Convert.DBNull
			End If
			If .CdNCMSubItem <> -1 Then
				comando.Parameters("@Cd_NCMSubItem").Value = .CdNCMSubItem
			Else
				comando.Parameters("@Cd_NCMSubItem").Value = Convert.DBNull
			End If
			If .CdNCMSubPosicao <> -1 Then
				comando.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
			Else
				comando.Parameters("@Cd_NCMSubPosicao").Value = Convert.DBNull
			End If
			' Only Nothing becomes NULL; an empty string is stored as an empty string.
			If (.DsNCM) IsNot Nothing Then
				comando.Parameters("@Ds_NCM").Value = .DsNCM
			Else
				comando.Parameters("@Ds_NCM").Value = Convert.DBNull
			End If
			' Only a property holding DBNull itself sends NULL; every other value is passed
			' through as the bit value.
			If Not IsDbNull(.IcSincronizado) Then
				comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If (.NmNCMSubItem) IsNot Nothing Then
				comando.Parameters("@Nm_NCMSubItem").Value = .NmNCMSubItem
			Else
				comando.Parameters("@Nm_NCMSubItem").Value = Convert.DBNull
			End If
			' A Date compared with Nothing is compared with Date.MinValue. An unset DtInicio
			' therefore goes as NULL, and any other date is stored as given.
			If .DtInicio <> Nothing Then
				comando.Parameters("@Dt_Inicio").Value = .DtInicio
			Else
				comando.Parameters("@Dt_Inicio").Value = Convert.DBNull
			End If
			If .DtFim <> Nothing Then
				comando.Parameters("@Dt_Fim").Value = .DtFim
			Else
				comando.Parameters("@Dt_Fim").Value = Convert.DBNull
			End If

		End With

		Try
			' The affected-row count is discarded, so an insert that writes no row raises no error
			' here.
			comando.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try


	End Sub

	''' <summary>
	''' Updates with the same value-to-NULL mapping as the insert. Which columns act as the key and
	''' which are overwritten is decided by the update SQL text.
	''' </summary>
	Private Sub INCMSubItemDAL__alterar(ByRef BDados As BancoDeDados, ByRef NCMSubItemBO As NCMSubItemBO) Implements INCMSubItemDAL._alterar

		Dim comando as DbCommand
		comando = Me._consultarComandoAtualizar(BDados.Conexao)

		With NCMSubItemBO

			If .CdNCMCapitulo <> -1 Then
				comando.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
			Else
				comando.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
			End If
			If .CdNCMItem <> -1 Then
				comando.Parameters("@Cd_NCMItem").Value = .CdNCMItem
			Else
				comando.Parameters("@Cd_NCMItem").Value = Convert.DBNull
			End If
			If .CdNCMPosicao <> -1 Then
				comando.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
			Else
				comando.Parameters("@Cd_NCMPosicao").Value = Convert.DBNull
			End If
			If .CdNCMSubItem <> -1 Then
				comando.Parameters("@Cd_NCMSubItem").Value = .CdNCMSubItem
			Else
				comando.Parameters("@Cd_NCMSubItem").Value = Convert.DBNull
			End If
			If .CdNCMSubPosicao <> -1 Then
				comando.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
			Else
				comando.Parameters("@Cd_NCMSubPosicao").Value = Convert.DBNull
			End If
			If (.DsNCM) IsNot Nothing Then
				comando.Parameters("@Ds_NCM").Value = .DsNCM
			Else
				comando.Parameters("@Ds_NCM").Value = Convert.DBNull
			End If
			If Not IsDbNull(.IcSincronizado) Then
				comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If (.NmNCMSubItem) IsNot Nothing Then
				comando.Parameters("@Nm_NCMSubItem").Value = .NmNCMSubItem
			Else
				comando.Parameters("@Nm_NCMSubItem").Value = Convert.DBNull
			End If
			If .DtInicio <> Nothing Then
				comando.Parameters("@Dt_Inicio").Value = .DtInicio
			Else
				comando.Parameters("@Dt_Inicio").Value = Convert.DBNull
			End If
			If .DtFim <> Nothing Then
				comando.Parameters("@Dt_Fim").Value = .DtFim
			Else
				comando.Parameters("@Dt_Fim").Value = Convert.DBNull
			End If

		End With

		Try
			comando.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try


	End Sub

	''' <summary>
	''' Deletes by the full five-code key. The codes are bound as given without the -1 check, so -1
	''' is sent as the value -1 rather than as NULL or "any".
	''' </summary>
	Private Sub INCMSubItemDAL__excluir(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) Implements INCMSubItemDAL._excluir

		Dim comando As DbCommand
		comando = Me._consultarComandoExcluir(BDados.Conexao, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubItem, CdNCMSubPosicao)

		comando.Parameters("@Cd_NCMCapitulo").Value = CdNCMCapitulo
		comando.Parameters("@Cd_NCMItem").Value = CdNCMItem
		comando.Parameters("@Cd_NCMPosicao").Value = CdNCMPosicao
		comando.Parameters("@Cd_NCMSubItem").Value = CdNCMSubItem
		comando.Parameters("@Cd_NCMSubPosicao").Value = CdNCMSubPosicao

		Try
			comando.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try

	End Sub

	''' <summary>
	''' Reports whether a row matches the given codes. The -1 rule applies, so passing -1 for all
	''' five codes asks whether any row exists.
	''' </summary>
	Private Function INCMSubItemDAL__existe(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As Boolean Implements INCMSubItemDAL._existe

		Dim sql as String = NCMSubItemDALSQL._existeSQLSelect( CdNCMCapitulo,  CdNCMItem,  CdNCMPosicao,  CdNCMSubItem,  CdNCMSubPosicao)
		Dim comando as New SqlClient.SqlCommand(sql, Bdados.Conexao)

		If CdNCMCapitulo <> -1 Then
			With comando
				.Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
				.Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
			End With
		End If

		If CdNCMItem <> -1 Then
			With comando
				.Parameters.Add("@CdNCMItem", SqlDbType.Int)
				.Parameters("@CdNCMItem").Value = CdNCMItem
			End With
		End If

		If CdNCMPosicao <> -1 Then
			With comando
				.Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
				.Parameters("@CdNCMPosicao").Value = CdNCMPosicao
			End With
		End If

		If CdNCMSubItem <> -1 Then
			With comando
				.Parameters.Add("@CdNCMSubItem", SqlDbType.Int)
				.Parameters("@CdNCMSubItem").Value = CdNCMSubItem
			End With
		End If

		If CdNCMSubPosicao <> -1 Then
			With comando
				.Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
				.Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
			End With
		End If

		' ExecuteScalar returns Nothing when no row comes back, and VB compares a Nothing string
		' equal to String.Empty, giving False. A value of 1 converts to "1" and gives True.
		Dim achei as String
		Try
			achei = comando.ExecuteScalar()
			If achei <> String.Empty Then
				Return True
			Else
				Return False
			End If

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try

	End Function

#Region "Métodos Para A Coluna identificador"


	''' <summary>
	''' Returns the first column of the first row of the identifier query, converted to Integer by
	''' late binding.
	''' </summary>
	Private Function INCMSubItemDAL__consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INCMSubItemDAL._consultarIdentificador

		Dim sql as String = NCMSubItemDALSQL._consultarSQLSelectIdentificador()
		Dim comando as New SqlClient.SqlCommand(sql, Bdados.Conexao)

		Try
			Return comando.ExecuteScalar()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try

	End Function

#End Region

#Region "Métodos para a coluna Nu_CheckSum"

	''' <summary>
	''' Reads the stored checksum for the key given by the five codes, using the same -1 filter
	''' rule.
	''' </summary>
	Private Function INCMSubItemDAL__obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As Integer Implements INCMSubItemDAL._obterNoCheckSum

		Dim sql as String = NCMSubItemDALSQL._obterNoCheckSumSQLSelect( CdNCMCapitulo,  CdNCMItem,  CdNCMPosicao,  CdNCMSubItem,  CdNCMSubPosicao)
		Dim comando as New SqlClient.SqlCommand(sql, Bdados.Conexao)

		If CdNCMCapitulo <> -1 Then
			With comando
				.Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
				.Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
			End With
		End If

		If CdNCMItem <> -1 Then
			With comando
				.Parameters.Add("@CdNCMItem", SqlDbType.Int)
				.Parameters("@CdNCMItem").Value = CdNCMItem
			End With
		End If

		If CdNCMPosicao <> -1 Then
			With comando
				.Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
				.Parameters("@CdNCMPosicao").Value = CdNCMPosicao
			End With
		End If

		If CdNCMSubItem <> -1 Then
			With comando
				.Parameters.Add("@CdNCMSubItem", SqlDbType.Int)
				.Parameters("@CdNCMSubItem").Value = CdNCMSubItem
			End With
		End If

		If CdNCMSubPosicao <> -1 Then
			With comando
				.Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
				.Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
			End With
		End If

		Try
			' A NULL checksum yields 0. Otherwise the query runs a second time and that result,
			' converted to Integer, is returned, so both calls hit the database.
			If IsDBNull(comando.ExecuteScalar()) Then
				Return 0
			Else
				Return comando.ExecuteScalar()
			End If

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try

	End Function

#End Region

#Region "Métodos de Checagens e Alterações de Integridades"

	''' <summary>
	''' Recomputes the checksum of one row. Only the five key codes are bound, with -1 sent as NULL
	''' in the same way as the insert.
	''' </summary>
	Private Sub INCMSubItemDAL__atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubItemBO As NCMSubItemBO) Implements INCMSubItemDAL._atualizarCheckSumDeRegistroPAF

		Dim comando as DbCommand
		comando = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		With NCMSubItemBO

			If .CdNCMCapitulo <> -1 Then
				comando.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
			Else
				comando.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
			End If
			If .CdNCMItem <> -1 Then
				comando.Parameters("@Cd_NCMItem").Value = .CdNCMItem
			Else
				comando.Parameters("@Cd_NCMItem").Value = Convert.DBNull
			End If
			If .CdNCMPosicao <> -1 Then
				comando.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
			Else
				comando.Parameters("@Cd_NCMPosicao").Value = Convert.DBNull
			End If
			If .CdNCMSubItem <> -1 Then
				comando.Parameters("@Cd_NCMSubItem").Value = .CdNCMSubItem
			Else
				comando.Parameters("@Cd_NCMSubItem").Value = Convert.DBNull
			End If
			If .CdNCMSubPosicao <> -1 Then
				comando.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
			Else
				comando.Parameters("@Cd_NCMSubPosicao").Value = Convert.DBNull
			End If

		End With

		Try
			comando.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try


	End Sub

	''' <summary>
	''' Runs the table-wide checksum update, which takes no parameters.
	''' </summary>
	Private Sub INCMSubItemDAL__atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INCMSubItemDAL._atualizarCheckSumDeTabelaPAF

		Dim comando As DbCommand
		comando = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		Try
			comando.ExecuteNonQuery()

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try

	End Sub

	''' <summary>
	''' The validation query's scalar is compared with 0 by late binding. True comes back only when
	''' it equals 0, and any other value leaves igual at False.
	''' </summary>
	Private Function INCMSubItemDAL__validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INCMSubItemDAL._validarCheckSumDeTabelaPAF

		Dim sql as String = NCMSubItemDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
		Dim comando as New SqlClient.SqlCommand(sql, Bdados.Conexao)
		Dim igual As Boolean = False

		Try
			If comando.ExecuteScalar() = 0 Then
				igual = True
			End If

			Return igual

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try

	End Function

	''' <summary>
	''' Unlike the row update, a -1 code here adds no parameter at all instead of sending NULL. The
	''' validation SQL must therefore reference only the codes the object actually carries.
	''' </summary>
	Private Function INCMSubItemDAL__validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMSubItemBO As NCMSubItemBO) As Boolean Implements INCMSubItemDAL._validarCheckSumDeRegistroPAF

		Dim sql as String = NCMSubItemDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		Dim comando as New SqlClient.SqlCommand(sql, Bdados.Conexao)
		Dim igual As Boolean

		With NCMSubItemBO
			If .CdNCMCapitulo <> -1 Then
				' These parameter names use the underscore form, while the filter queries above
				' use @CdNCMCapitulo without it. Each name must match the SQL text it runs with.
				comando.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int).Value = .CdNCMCapitulo
			End If
			If .CdNCMItem <> -1 Then
				comando.Parameters.Add("@Cd_NCMItem", SqlDbType.Int).Value = .CdNCMItem
			End If
			If .CdNCMPosicao <> -1 Then
				comando.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int).Value = .CdNCMPosicao
			End If
			If .CdNCMSubItem <> -1 Then
				comando.Parameters.Add("@Cd_NCMSubItem", SqlDbType.Int).Value = .CdNCMSubItem
			End If
			If .CdNCMSubPosicao <> -1 Then
				comando.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int).Value = .CdNCMSubPosicao
			End If
		End With

		Try
			' igual starts as False by default, so a scalar other than 0 returns False.
			If comando.ExecuteScalar() = 0 Then
				igual = True
			End If

			Return igual

		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
		Catch ex2 As Exception
			Throw ex2
		End Try

	End Function

#End Region

	''' <summary>
	''' Builds the insert command with all ten parameters and no values. The caller fills each value
	''' before executing.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

		Dim sql As String = NCMSubItemDALSQL._consultarSQLInsert()
		Dim comando As New SqlClient.SqlCommand(sql, conexao)

		' The fourth argument is the SourceColumn used by data adapters. The size argument is
		' ignored for Int, Bit and Date, and for the VarChar parameters it caps the sent text at 8
		' and 600 characters.
		comando.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
		comando.Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
		comando.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
		comando.Parameters.Add("@Cd_NCMSubItem", SqlDbType.Int, 10, "Cd_NCMSubItem")
		comando.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
		comando.Parameters.Add("@Ds_NCM", SqlDbType.VarChar, 8, "Ds_NCM")
		comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		comando.Parameters.Add("@Nm_NCMSubItem", SqlDbType.VarChar, 600, "Nm_NCMSubItem")
		comando.Parameters.Add("@Dt_Inicio", SqlDbType.Date, 15, "Dt_Inicio")
		comando.Parameters.Add("@Dt_Fim", SqlDbType.Date, 15, "Dt_Fim")

		Return comando

	End Function

	''' <summary>
	''' Builds the update command with the same ten parameters as the insert. Both are filled by
	''' identical code, so any change to one parameter list has to be matched in the filling code.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

		Dim sql As String = NCMSubItemDALSQL._consultarSQLUpdate()
		Dim comando As New SqlClient.SqlCommand(sql, conexao)

		comando.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
		comando.Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
		comando.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
		comando.Parameters.Add("@Cd_NCMSubItem", SqlDbType.Int, 10, "Cd_NCMSubItem")
		comando.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
		comando.Parameters.Add("@Ds_NCM", SqlDbType.VarChar, 8, "Ds_NCM")
		comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		comando.Parameters.Add("@Nm_NCMSubItem", SqlDbType.VarChar, 600, "Nm_NCMSubItem")
		comando.Parameters.Add("@Dt_Inicio", SqlDbType.Date, 15, "Dt_Inicio")
		comando.Parameters.Add("@Dt_Fim", SqlDbType.Date, 15, "Dt_Fim")

		Return comando

	End Function

	''' <summary>
	''' Builds the delete command with the five key parameters. The code arguments it receives are
	''' not used here; the values are set afterwards by the caller.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubItem As Integer, ByRef CdNCMSubPosicao As Integer) As DbCommand

		Dim sql As String = NCMSubItemDALSQL._consultarSQLDelete()
		Dim comando As New SqlClient.SqlCommand(sql, conexao)

		comando.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
		comando.Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
		comando.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
		comando.Parameters.Add("@Cd_NCMSubItem", SqlDbType.Int, 10, "Cd_NCMSubItem")
		comando.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")

		Return comando

	End Function

	''' <summary>
	''' Builds the single-row checksum update with the five key parameters only, which the caller
	''' fills from the business object.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

		Dim sql As String = NCMSubItemDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
		Dim comando As New SqlClient.SqlCommand(sql, conexao)

		comando.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
		comando.Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
		comando.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
		comando.Parameters.Add("@Cd_NCMSubItem", SqlDbType.Int, 10, "Cd_NCMSubItem")
		comando.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")

		Return comando

	End Function

	''' <summary>
	''' Builds the table-wide checksum command with no parameters, because its SQL covers the whole
	''' table.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

		Dim sql As String = NCMSubItemDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
		Dim comando As New SqlClient.SqlCommand(sql, conexao)

		Return comando

	End Function

End Class
