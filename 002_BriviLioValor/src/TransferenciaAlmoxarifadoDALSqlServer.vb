' Data access for warehouse transfer records on SQL Server, implementing
' ITransferenciaAlmoxarifadoDAL. Each operation takes its SQL text from
' TransferenciaAlmoxarifadoDALSQL, binds it to the SqlConnection held in BancoDeDados.Conexao,
' attaches typed parameters and runs it as a reader, a scalar or a non-query. The query methods
' add a parameter only for filters that are not zero, empty or unset. Insert and update fill a
' fixed parameter set from the private command builders at the end, sending NULL for zero or unset
' fields. Every SqlException is wrapped in ExecuteSqlException with text merged from the command
' and the error; other exceptions are rethrown.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.BancoDeDados
Imports BriviLio.Valor.Comum.Util
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Apart from _consultar, the interface members are implemented as Private methods, so callers can
''' reach them only through an ITransferenciaAlmoxarifadoDAL reference.
''' </summary>
Public Class TransferenciaAlmoxarifadoDALSqlServer
    Implements ITransferenciaAlmoxarifadoDAL

    ''' <summary>
    ''' Filtered search where zero, an empty string or an unset Date means "no filter". The same
    ''' values go to the SQL builder and to the parameter checks below, so the placeholders in the
    ''' text and the parameters added must stay in step.
    ''' </summary>
    Public Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAlmoxarifadoEntrada As Integer = 0, Optional ByVal CdAlmoxarifadoSaida As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTransferenciaAlmoxarifado As Integer = 0, Optional ByVal DtTransferenciaAlmoxarifadoInicial As Date = Nothing, Optional ByVal DtTransferenciaAlmoxarifadoFinal As Date = Nothing, Optional ByVal NmFuncionario As String = "", Optional IcSincronizado As Integer = 0) As DbDataReader Implements ITransferenciaAlmoxarifadoDAL._consultar
        ' The filter values are passed so the builder can decide which conditions to include. Only
        ' parameter names are attached afterwards, never literal values.
        Dim sql As String = TransferenciaAlmoxarifadoDALSQL._consultarSQLSelect(CdAlmoxarifadoEntrada, CdAlmoxarifadoSaida, CdFuncionario, CdPessoaUsuaria, CdTransferenciaAlmoxarifado, DtTransferenciaAlmoxarifadoInicial, DtTransferenciaAlmoxarifadoFinal, NmFuncionario, IcSincronizado)
        Dim cmm As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        ' Each filter follows the same pattern: add the parameter only when the value is set. For
        ' example, CdAlmoxarifadoEntrada = 5 adds @CdAlmoxarifadoEntrada = 5, while 0 adds
        ' nothing.
        If (CdAlmoxarifadoEntrada <> 0) Then
            With cmm
                .Parameters.Add("@CdAlmoxarifadoEntrada", SqlDbType.Int)
                .Parameters("@CdAlmoxarifadoEntrada").Value = CdAlmoxarifadoEntrada
            End With
        End If
        If (CdAlmoxarifadoSaida <> 0) Then
            With cmm
                .Parameters.Add("@CdAlmoxarifadoSaida", SqlDbType.Int)
                .Parameters("@CdAlmoxarifadoSaida").Value = CdAlmoxarifadoSaida
            End With
        End If
        If (CdFuncionario <> 0) Then
            With cmm
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If (CdPessoaUsuaria <> 0) Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdTransferenciaAlmoxarifado <> 0) Then
            With cmm
                .Parameters.Add("@CdTransferenciaAlmoxarifado", SqlDbType.Int)
                .Parameters("@CdTransferenciaAlmoxarifado").Value = CdTransferenciaAlmoxarifado
            End With
        End If
        ' #12:00:00 AM# is the default Date value, so this test detects an unset date. The range
        ' is bound only when both ends are set. If only the start date is given, neither date
        ' parameter is added.
        If (DtTransferenciaAlmoxarifadoInicial <> #12:00:00 AM# And DtTransferenciaAlmoxarifadoFinal <> #12:00:00 AM#) Then
            With cmm
                .Parameters.Add("@DtTransferenciaAlmoxarifadoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtTransferenciaAlmoxarifadoFinal", SqlDbType.DateTime)
                .Parameters("@DtTransferenciaAlmoxarifadoInicial").Value = DtTransferenciaAlmoxarifadoInicial
                .Parameters("@DtTransferenciaAlmoxarifadoFinal").Value = DtTransferenciaAlmoxarifadoFinal
            End With
        End If
        ' In VB, Nothing compares equal to String.Empty, so a Nothing name also skips this filter.
        If NmFuncionario <> String.Empty Then
            With cmm
                .Parameters.Add("@NmFuncionario", SqlDbType.VarChar)
                .Parameters("@NmFuncionario").Value = NmFuncionario
            End With
        End If
        ' Because zero means "no filter", records cannot be filtered for IcSincronizado = 0
        ' through this method.
        If (IcSincronizado <> 0) Then
            With cmm
                .Parameters.Add("@IcSincronizado", SqlDbType.Int)
                .Parameters("@IcSincronizado").Value = IcSincronizado
            End With
        End If
        Try
            ' The reader is returned still open and belongs to the caller, who must read it and
            ' close it. SqlCommand.ExecuteReader also requires the connection to be open already.
            Return cmm.ExecuteReader
        Catch ex As SqlException
            ' MergeSqlEParametro receives the command, so the wrapped message can combine the SQL
            ' and its parameters with the database error.
            Throw New BriviLio.Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Reads one transfer by its user and transfer codes. A zero key is left out of the parameters,
    ''' matching the zero passed to _obterSQLSelect.
    ''' </summary>
    Private Function ITransferenciaAlmoxarifadoDAL_obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) As DbDataReader Implements ITransferenciaAlmoxarifadoDAL._obter
        Dim sql As String = TransferenciaAlmoxarifadoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTransferenciaAlmoxarifado)
        Dim cmm As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If (CdPessoaUsuaria <> 0) Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdTransferenciaAlmoxarifado <> 0) Then
            With cmm
                .Parameters.Add("@CdTransferenciaAlmoxarifado", SqlDbType.Int)
                .Parameters("@CdTransferenciaAlmoxarifado").Value = CdTransferenciaAlmoxarifado
            End With
        End If
        Try
            Return cmm.ExecuteReader
        Catch ex As SqlException
            Throw New BriviLio.Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Inserts a transfer from the BO's fields, including its own CdTransferenciaAlmoxarifado key.
    ''' The key is not generated here.
    ''' </summary>
    Private Sub ITransferenciaAlmoxarifadoDAL_incluir(ByRef BDados As BancoDeDados, ByRef TransferenciaAlmoxarifadoBO As TransferenciaAlmoxarifadoBO) Implements ITransferenciaAlmoxarifadoDAL._incluir
        ' The builder declares all seven parameters up front, so every Parameters(...) lookup
        ' below finds an existing entry.
        Dim cmm As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With TransferenciaAlmoxarifadoBO
            ' Zero stands for "no value" in the BO and is written as NULL. For example,
            ' CdFuncionario = 0 stores NULL, while 12 stores 12.
            If .CdAlmoxarifadoEntrada <> 0 Then
                cmm.Parameters("@Cd_AlmoxarifadoEntrada").Value = .CdAlmoxarifadoEntrada
            Else
                cmm.Parameters("@Cd_AlmoxarifadoEntrada").Value = DBNull.Value
            End If
            If .CdAlmoxarifadoSaida <> 0 Then
                cmm.Parameters("@Cd_AlmoxarifadoSaida").Value = .CdAlmoxarifadoSaida
            Else
                cmm.Parameters("@Cd_AlmoxarifadoSaida").Value = DBNull.Value
            End If
            If .CdFuncionario <> 0 Then
                cmm.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                cmm.Parameters("@Cd_Funcionario").Value = DBNull.Value
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmm.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If .CdTransferenciaAlmoxarifado <> 0 Then
                cmm.Parameters("@Cd_TransferenciaAlmoxarifado").Value = .CdTransferenciaAlmoxarifado
            Else
                cmm.Parameters("@Cd_TransferenciaAlmoxarifado").Value = DBNull.Value
            End If
            ' An unset Date (the default midnight value) is stored as NULL rather than as year 1.
            If .DtTransferenciaAlmoxarifado <> #12:00:00 AM# Then
                cmm.Parameters("@Dt_TransferenciaAlmoxarifado").Value = .DtTransferenciaAlmoxarifado
            Else
                cmm.Parameters("@Dt_TransferenciaAlmoxarifado").Value = DBNull.Value
            End If
            If (.IcSincronizado <> 0) Then
                cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmm.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

        End With
        ' ExecuteNonQuery runs on whatever connection state BancoDeDados provides. No transaction
        ' is started here.
        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New BriviLio.Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Updates a transfer using the same field-to-NULL mapping as the insert, with the SQL text
    ''' taken from _consultarSQLUpdate. Both the user code and the transfer code travel as ordinary
    ''' parameters.
    ''' </summary>
    Private Sub ITransferenciaAlmoxarifadoDAL_alterar(ByRef BDados As BancoDeDados, ByRef TransferenciaAlmoxarifadoBO As TransferenciaAlmoxarifadoBO) Implements ITransferenciaAlmoxarifadoDAL._alterar
        Dim cmm As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With TransferenciaAlmoxarifadoBO
            If .CdAlmoxarifadoEntrada <> 0 Then
                cmm.Parameters("@Cd_AlmoxarifadoEntrada").Value = .CdAlmoxarifadoEntrada
            Else
                cmm.Parameters("@Cd_AlmoxarifadoEntrada").Value = DBNull.Value
            End If
            If .CdAlmoxarifadoSaida <> 0 Then
                cmm.Parameters("@Cd_AlmoxarifadoSaida").Value = .CdAlmoxarifadoSaida
            Else
                cmm.Parameters("@Cd_AlmoxarifadoSaida").Value = DBNull.Value
            End If
            If .CdFuncionario <> 0 Then
                cmm.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                cmm.Parameters("@Cd_Funcionario").Value = DBNull.Value
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmm.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            ' The key goes through the same zero-to-NULL rule, so a BO whose key is still 0 sends
            ' NULL for the transfer code.
            If .CdTransferenciaAlmoxarifado <> 0 Then
                cmm.Parameters("@Cd_TransferenciaAlmoxarifado").Value = .CdTransferenciaAlmoxarifado
            Else
                cmm.Parameters("@Cd_TransferenciaAlmoxarifado").Value = DBNull.Value
            End If
            If .DtTransferenciaAlmoxarifado <> #12:00:00 AM# Then
                cmm.Parameters("@Dt_TransferenciaAlmoxarifado").Value = .DtTransferenciaAlmoxarifado
            Else
                cmm.Parameters("@Dt_TransferenciaAlmoxarifado").Value = DBNull.Value
            End If
            If (.IcSincronizado <> 0) Then
                cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmm.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
        End With
        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New BriviLio.Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Deletes a transfer by its user and transfer codes.
    ''' </summary>
    Private Sub ITransferenciaAlmoxarifadoDAL_excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) Implements ITransferenciaAlmoxarifadoDAL._excluir
        Dim cmm As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTransferenciaAlmoxarifado)
        ' Unlike the query methods, the keys are assigned without a zero check, so a zero key is
        ' sent as 0 rather than being left out.
        cmm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmm.Parameters("@Cd_TransferenciaAlmoxarifado").Value = CdTransferenciaAlmoxarifado
        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New BriviLio.Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Reports whether a transfer exists by running a scalar query built from the same optional key
    ''' filters as _obter.
    ''' </summary>
    Private Function ITransferenciaAlmoxarifadoDAL_existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) As Boolean Implements ITransferenciaAlmoxarifadoDAL._existe
        Dim sql As String = TransferenciaAlmoxarifadoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTransferenciaAlmoxarifado)
        Dim cmm As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If (CdPessoaUsuaria <> 0) Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdTransferenciaAlmoxarifado <> 0) Then
            With cmm
                .Parameters.Add("@CdTransferenciaAlmoxarifado", SqlDbType.Int)
                .Parameters("@CdTransferenciaAlmoxarifado").Value = CdTransferenciaAlmoxarifado
            End With
        End If
        Try
            ' The scalar is converted to String implicitly. When no row comes back, ExecuteScalar
            ' returns Nothing, which VB treats as equal to String.Empty, so the result is False.
            Dim ret As String = cmm.ExecuteScalar
            If (ret <> String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New BriviLio.Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs the identifier query without parameters and returns its scalar as an Integer.
    ''' </summary>
    Private Function ITransferenciaAlmoxarifadoDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITransferenciaAlmoxarifadoDAL._consultarIdentificador
        Dim sql As String = TransferenciaAlmoxarifadoDALSQL._consultarSQLSelectIdentificador()
        Dim cmm As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        Try
            ' The Object returned by ExecuteScalar is converted to Integer by VB's implicit
            ' conversion.
            Return cmm.ExecuteScalar()
        Catch ex As SqlException
            Throw New BriviLio.Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the checksum value for one transfer, or 0 when the query yields DBNull.
    ''' </summary>
    Private Function ITransferenciaAlmoxarifadoDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) As Integer Implements ITransferenciaAlmoxarifadoDAL._obterNoCheckSum
        Dim sql As String = TransferenciaAlmoxarifadoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTransferenciaAlmoxarifado)
        Dim cmm As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        If (CdPessoaUsuaria <> 0) Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdTransferenciaAlmoxarifado <> 0) Then
            With cmm
                .Parameters.Add("@CdTransferenciaAlmoxarifado", SqlDbType.Int)
                .Parameters("@CdTransferenciaAlmoxarifado").Value = CdTransferenciaAlmoxarifado
            End With
        End If
        Try
            ' A DBNull scalar maps to 0. Otherwise the query is executed a second time, and its
            ' value is returned through implicit conversion to Integer.
            If IsDBNull(cmm.ExecuteScalar) Then
                Return 0
            Else
                Return cmm.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New BriviLio.Valor.ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'MÉTODOS QUE RETORNAM COMANDOS

    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        ' Builds the insert command with all seven parameters declared but left without values.
        ' The caller must fill every one before executing it.
        Dim sql As String = TransferenciaAlmoxarifadoDALSQL._consultarSQLInsert()
        Dim cmm As New SqlCommand(sql, CType(conexao, SqlConnection))

        ' The arguments give the parameter name, type, size and source column. The source column
        ' links each parameter to a column of the same name when the command is used with a
        ' DataAdapter.
        cmm.Parameters.Add("@Cd_AlmoxarifadoEntrada", SqlDbType.Int, 10, "Cd_AlmoxarifadoEntrada")
        cmm.Parameters.Add("@Cd_AlmoxarifadoSaida", SqlDbType.Int, 10, "Cd_AlmoxarifadoSaida")
        cmm.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@Cd_TransferenciaAlmoxarifado", SqlDbType.Int, 10, "Cd_TransferenciaAlmoxarifado")
        cmm.Parameters.Add("@Dt_TransferenciaAlmoxarifado", SqlDbType.DateTime, 10, "Dt_TransferenciaAlmoxarifado")
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Int, 10, "Ic_Sincronizado")

        Return cmm

    End Function

    ''' <summary>
    ''' Builds the update command with the same seven parameters as the insert. The caller must set
    ''' their values.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = TransferenciaAlmoxarifadoDALSQL._consultarSQLUpdate()
        Dim cmm As New SqlCommand(sql, CType(conexao, SqlConnection))

        cmm.Parameters.Add("@Cd_AlmoxarifadoEntrada", SqlDbType.Int, 10, "Cd_AlmoxarifadoEntrada")
        cmm.Parameters.Add("@Cd_AlmoxarifadoSaida", SqlDbType.Int, 10, "Cd_AlmoxarifadoSaida")
        cmm.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@Cd_TransferenciaAlmoxarifado", SqlDbType.Int, 10, "Cd_TransferenciaAlmoxarifado")
        cmm.Parameters.Add("@Dt_TransferenciaAlmoxarifado", SqlDbType.DateTime, 10, "Dt_TransferenciaAlmoxarifado")
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Int, 10, "Ic_Sincronizado")

        Return cmm

    End Function

    ''' <summary>
    ''' The key arguments are not used to set values. Only the two parameters are declared, and
    ''' ITransferenciaAlmoxarifadoDAL_excluir assigns their values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) As DbCommand
        Dim sql As String = TransferenciaAlmoxarifadoDALSQL._consultarSQLDelete()
        Dim cmm As New SqlCommand(sql, CType(conexao, SqlConnection))

        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@Cd_TransferenciaAlmoxarifado", SqlDbType.Int, 10, "Cd_TransferenciaAlmoxarifado")

        Return cmm

    End Function

End Class
