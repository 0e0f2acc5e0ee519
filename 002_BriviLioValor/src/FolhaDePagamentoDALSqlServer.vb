' Executes SQL Server commands for payroll-sheet rows and their related records. Each method takes
' its SQL text from FolhaDePagamentoDALSQL, creates a SqlCommand on the connection held by BDados,
' binds typed parameters, and runs the command as a reader, a scalar or a non-query. Every member
' is Private and is reached only through the IFolhaDePagamentoDAL interface it implements. In the
' query methods an Integer argument of 0 (which is what Nothing means for Int32) binds no
' parameter, so the parameters bound must match the placeholders the SQL builder emitted for the
' same arguments. Every SqlException is rethrown as ExecuteSqlException.
Option Explicit On

Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common


''' <summary>
''' The insert and update paths reuse the prebuilt parameter sets of the second region and fill them
''' from a FolhaDePagamentoBO; the delete path reuses its prebuilt set and fills it from the key
''' arguments. The remaining methods add each parameter by hand. Some add it only when its value is
''' nonzero, and others always add it.
''' </summary>
Public Class FolhaDePagamentoDALSqlServer
    Implements IFolhaDePagamentoDAL

#Region "CRUD"

    ''' <summary>
    ''' Returns an open DbDataReader over the rows that match the given filters. The caller must
    ''' read and close it, and while it is open the same connection cannot run another command
    ''' unless it allows multiple active result sets. The SQL builder receives the same seven
    ''' values, so its WHERE text and the parameters bound below must agree. Otherwise the server
    ''' rejects the command because a variable is undeclared.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFolhaDePagamento As Int32 = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal NoAnoReferenciaInicial As Int32 = Nothing, Optional ByVal NoAnoReferenciaFinal As Int32 = Nothing, Optional ByVal NoDespesa As Int32 = Nothing, Optional ByVal NoMesReferenciaInicial As Int32 = Nothing, Optional ByVal NoMesReferenciaFinal As Int32 = Nothing) As System.Data.Common.DbDataReader Implements IFolhaDePagamentoDAL._consultar
        'Montagem opcional do comando
        Dim SQL As String = FolhaDePagamentoDALSQL._consultarSQLSelect(CdFolhaDePagamento, CdPessoaUsuaria, NoAnoReferenciaInicial, NoAnoReferenciaFinal, NoDespesa, NoMesReferenciaInicial, NoMesReferenciaFinal)
        ' The connection from BDados must already be open, because ExecuteReader throws on a
        ' closed connection.
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        'Consultar
        If CdFolhaDePagamento <> Nothing Then
            With comando
                ' The parameter is added by name and then looked up by that same name to set its
                ' value. Both spellings must match, or the lookup throws.
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The year range is bound only when both ends are nonzero. If either end is 0, neither
        ' parameter is added, so a one-sided year range cannot be expressed through this method.
        If NoAnoReferenciaInicial <> Nothing And NoAnoReferenciaFinal <> Nothing Then
            With comando
                .Parameters.Add("@NoAnoReferenciaInicial", SqlDbType.Int)
                .Parameters.Add("@NoAnoReferenciaFinal", SqlDbType.Int)
                .Parameters("@NoAnoReferenciaInicial").Value = NoAnoReferenciaInicial
                .Parameters("@NoAnoReferenciaFinal").Value = NoAnoReferenciaFinal
            End With
        End If

        If NoDespesa <> Nothing Then
            With comando
                .Parameters.Add("@NoDespesa", SqlDbType.Int)
                .Parameters("@NoDespesa").Value = NoDespesa
            End With
        End If

        ' Months follow the same pairing. An initial month of 3 with a final month of 0 binds
        ' nothing, while 3 and 6 bind both @NoMesReferenciaInicial and @NoMesReferenciaFinal.
        If NoMesReferenciaInicial <> Nothing And NoMesReferenciaFinal <> Nothing Then
            With comando
                .Parameters.Add("@NoMesReferenciaInicial", SqlDbType.Int)
                .Parameters.Add("@NoMesReferenciaFinal", SqlDbType.Int)
                .Parameters("@NoMesReferenciaInicial").Value = NoMesReferenciaInicial
                .Parameters("@NoMesReferenciaFinal").Value = NoMesReferenciaFinal
            End With
        End If
        ' ExecuteReader runs with the default behaviour, so closing the returned reader leaves the
        ' connection open for the caller to reuse.
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            ' A database error is rethrown as ExecuteSqlException. Its message is built by
            ' ParaString.MergeSqlEParametro from the failing command and the error, and the
            ' SqlException is kept as the inner exception. Every method below wraps errors the
            ' same way.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches the row for one composite key (sheet code plus user code) as an open reader. As in
    ''' _consultar, a key part of 0 is left unbound, so the text from _obterSQLSelect must omit that
    ''' condition for the same case.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbDataReader Implements IFolhaDePagamentoDAL._obter
        'Montagem opcional do comando
        Dim SQL As String = FolhaDePagamentoDALSQL._obterSQLSelect(CdFolhaDePagamento, CdPessoaUsuaria)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        'Consultar
        If CdFolhaDePagamento <> Nothing Then
            With comando
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts the sheet described by the business object, filling the parameter set built by
    ''' _consultarComandoIncluir. Each of the eight parameters receives either a value or DBNull,
    ''' because a parameter whose Value stays Nothing is reported by SQL Server as not supplied.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoBO As FolhaDePagamentoBO) Implements IFolhaDePagamentoDAL._incluir
        With FolhaDePagamentoBO
            Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
            ' Integer codes are compared with Nothing, that is with 0. A CdFolhaDePagamento of 0
            ' is therefore sent as NULL, while 42 is sent as 42.
            If Not .CdFolhaDePagamento = Nothing Then comando.Parameters("@Cd_FolhaDePagamento").Value = .CdFolhaDePagamento Else comando.Parameters("@Cd_FolhaDePagamento").Value = System.Convert.DBNull
            If Not .CdPessoaUsuaria = Nothing Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            ' The description is tested with Is Nothing, so an empty string is still sent as an
            ' empty string rather than NULL. Because the parameter is declared VarChar with size
            ' 60, at most its first 60 characters are transmitted.
            If Not .DsFolhaDePagamento Is Nothing Then comando.Parameters("@Ds_FolhaDePagamento").Value = .DsFolhaDePagamento Else comando.Parameters("@Ds_FolhaDePagamento").Value = System.Convert.DBNull
            ' The flag and reference-period fields are checked with IsDBNull instead. They become
            ' NULL only when the property itself holds DBNull, so False or 0 is sent as a real
            ' value, unlike the codes above.
            If Not IsDBNull(.IcConcluido) Then comando.Parameters("@Ic_Concluido").Value = .IcConcluido Else comando.Parameters("@Ic_Concluido").Value = System.Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            If Not IsDBNull(.NoAnoReferencia) Then comando.Parameters("@No_AnoReferencia").Value = .NoAnoReferencia Else comando.Parameters("@No_AnoReferencia").Value = System.Convert.DBNull
            ' NoDespesa follows the rule for codes, so an expense number of 0 is stored as NULL.
            If Not .NoDespesa = Nothing Then comando.Parameters("@No_Despesa").Value = .NoDespesa Else comando.Parameters("@No_Despesa").Value = System.Convert.DBNull
            If Not IsDBNull(.NoMesReferencia) Then comando.Parameters("@No_MesReferencia").Value = .NoMesReferencia Else comando.Parameters("@No_MesReferencia").Value = System.Convert.DBNull

            Try
                comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Updates a sheet with the same eight assignments as _incluir, but on the command from
    ''' _consultarComandoAtualizar. The two methods must be kept in step: a parameter declared in
    ''' the builder but not filled here would reach the server without a value.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoBO As FolhaDePagamentoBO) Implements IFolhaDePagamentoDAL._alterar
        With FolhaDePagamentoBO
            Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
            ' The key parts follow the same 0-means-NULL rule. An update issued with a zero key
            ' binds NULL for that part, and what that matches is left to the SQL text.
            If Not .CdFolhaDePagamento = Nothing Then comando.Parameters("@Cd_FolhaDePagamento").Value = .CdFolhaDePagamento Else comando.Parameters("@Cd_FolhaDePagamento").Value = System.Convert.DBNull
            If Not .CdPessoaUsuaria = Nothing Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            If Not .DsFolhaDePagamento Is Nothing Then comando.Parameters("@Ds_FolhaDePagamento").Value = .DsFolhaDePagamento Else comando.Parameters("@Ds_FolhaDePagamento").Value = System.Convert.DBNull
            If Not IsDBNull(.IcConcluido) Then comando.Parameters("@Ic_Concluido").Value = .IcConcluido Else comando.Parameters("@Ic_Concluido").Value = System.Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else comando.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            If Not IsDBNull(.NoAnoReferencia) Then comando.Parameters("@No_AnoReferencia").Value = .NoAnoReferencia Else comando.Parameters("@No_AnoReferencia").Value = System.Convert.DBNull
            If Not .NoDespesa = Nothing Then comando.Parameters("@No_Despesa").Value = .NoDespesa Else comando.Parameters("@No_Despesa").Value = System.Convert.DBNull
            If Not IsDBNull(.NoMesReferencia) Then comando.Parameters("@No_MesReferencia").Value = .NoMesReferencia Else comando.Parameters("@No_MesReferencia").Value = System.Convert.DBNull

            Try
                ' The affected-row count returned by ExecuteNonQuery is not read, so an update
                ' that matches no row still returns normally.
                comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes by composite key. Unlike the query methods, it always assigns both key values, so a
    ''' 0 is sent as 0 rather than being left out or turned into NULL.
    ''' </summary>
    Private Sub _excluir(ByRef bDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdPessoaUsuaria As Integer) Implements IFolhaDePagamentoDAL._excluir
        ' The builder returns both key parameters without values, and the next two lines assign
        ' them.
        Dim _comando As DbCommand = _consultarComandoExcluir(bDados.Conexao, CdFolhaDePagamento, CdPessoaUsuaria)

        _comando.Parameters("@Cd_FolhaDePagamento").Value = CdFolhaDePagamento
        _comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            _comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a matching row exists by reading the first column of the first row returned
    ''' by the _existeSQLSelect text. As elsewhere, a key part of 0 binds no parameter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements IFolhaDePagamentoDAL._existe
        'Montagem opcional do comando
        Dim SQL As String = FolhaDePagamentoDALSQL._existeSQLSelect(CdFolhaDePagamento, CdPessoaUsuaria)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        If CdFolhaDePagamento <> Nothing Then
            With comando
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' The scalar is held as a String. When no row comes back, ExecuteScalar yields Nothing,
        ' and VB string comparison treats Nothing as equal to String.Empty, so the test gives
        ' False. An empty-string column value also counts as not found.
        Dim _resultado As String
        Try
            ' Assigning the Object result to a String relies on implicit conversion. A numeric
            ' first column such as 1 becomes "1" and makes the method return True.
            _resultado = comando.ExecuteScalar
            If _resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value produced by _consultarSQLSelectIdentificador, converted from the
    ''' scalar Object to Integer on return. No parameters are bound, so that SQL must need none.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IFolhaDePagamentoDAL._consultarIdentificador
        Dim _SQL As String = FolhaDePagamentoDALSQL._consultarSQLSelectIdentificador()
        Dim _comando As SqlCommand = New SqlCommand(_SQL, BDados.Conexao)

        Try
            Return _comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for one sheet key. A key part of 0 is left unbound, as in
    ''' _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Int32, ByRef CdPessoaUsuaria As Int32) As Integer Implements IFolhaDePagamentoDAL._obterNoCheckSum
        'Montagem opcional do comando
        Dim SQL As String = FolhaDePagamentoDALSQL._obterNoCheckSumSQLSelect(CdFolhaDePagamento, CdPessoaUsuaria)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        'Consultar
        If CdFolhaDePagamento <> Nothing Then
            With comando
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' A NULL checksum is returned as 0. Otherwise the scalar query is executed a second
            ' time, and that second result is returned converted to Integer.
            If IsDBNull(comando.ExecuteScalar) Then Return 0 Else Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sets the status flag of one sheet for one user. All three values are always bound, so a code
    ''' of 0 is sent as 0. IcStatus goes out as a Bit, with True sent as 1 and False as 0.
    ''' </summary>
    Private Sub _atualizarStatusFolhaDePagamentoSql(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal IcStatus As Boolean) Implements IFolhaDePagamentoDAL._atualizarStatusFolhaDePagamentoSql
        Dim SQL As String = FolhaDePagamentoDALSQL._atualizarStatusFolhaDePagamentoSql(CdPessoaUsuaria, CdFolhaDePagamento, IcStatus)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        ' SqlClient binds parameters by name, so the order in which these With blocks add them
        ' does not matter to the SQL text.
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
        End With

        With comando
            .Parameters.Add("@IcStatus", SqlDbType.Bit)
            .Parameters("@IcStatus").Value = IcStatus
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the checksum of a single sheet row through the command from
    ''' _obterComandoCheckSumDeRegistroPAF. Only the two key fields of the business object are read,
    ''' and a zero key part is sent as NULL. DBNull.Value is the same object as the Convert.DBNull
    ''' used in the insert and update methods.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoBO As FolhaDePagamentoBO) Implements IFolhaDePagamentoDAL._atualizarCheckSumDeRegistroPAF

        With FolhaDePagamentoBO
            Dim comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

            If Not .CdFolhaDePagamento = Nothing Then comando.Parameters("@Cd_FolhaDePagamento").Value = .CdFolhaDePagamento Else comando.Parameters("@Cd_FolhaDePagamento").Value = DBNull.Value
            If Not .CdPessoaUsuaria = Nothing Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value

            Try
                comando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the parameterless table-level checksum update built by
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF. The connection is the only input.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IFolhaDePagamentoDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the scalar of the validation SQL equals 0. Any other number, such as
    ''' 3, leaves the result at its initial False, so no Else branch is needed.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IFolhaDePagamentoDAL._validarCheckSumDeTabelaPAF
        'Montagem opcional do comando
        Dim SQL As String = FolhaDePagamentoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        Dim _resultado As Boolean = False
        Try
            ' The comparison between the Object scalar and 0 is late-bound and numeric, so a zero
            ' of any integer width, such as a bigint 0, counts as valid.
            If comando.ExecuteScalar = 0 Then _resultado = True
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return _resultado
    End Function

    ''' <summary>
    ''' Validates one row's checksum by the same rule: True only for a scalar of 0. Unlike the row
    ''' checksum update, a zero key part here adds no parameter at all, rather than binding NULL.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoBO As FolhaDePagamentoBO) As Boolean Implements IFolhaDePagamentoDAL._validarCheckSumDeRegistroPAF
        'Montagem opcional do comando
        Dim SQL As String = FolhaDePagamentoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With FolhaDePagamentoBO
            ' Parameters.Add returns the new SqlParameter, so its value is set in the same
            ' statement. These names use the underscore form of the CRUD commands, not the form
            ' used by the query methods above.
            If .CdFolhaDePagamento <> Nothing Then comando.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int).Value = .CdFolhaDePagamento
            If .CdPessoaUsuaria <> Nothing Then comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = .CdPessoaUsuaria
        End With

        ' As a Boolean local, _resultado starts as False and stays False unless the scalar is 0.
        Dim _resultado As Boolean

        Try
            If comando.ExecuteScalar = 0 Then _resultado = True
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        Return _resultado
    End Function

    ''' <summary>
    ''' Applies a sheet update for one user, sheet, employee and posting date. All four values are
    ''' always bound, so none of them is ever omitted, even when 0.
    ''' </summary>
    Private Sub _atualizarFolhaDePagamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal DtLancamento As Date) Implements IFolhaDePagamentoDAL._atualizarFolhaDePagamento
        Dim SQL As String = FolhaDePagamentoDALSQL._atualizarFolhaDePagamentoSql(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, DtLancamento)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
        End With

        With comando
            .Parameters.Add("@CdFuncionario", SqlDbType.Int)
            .Parameters("@CdFuncionario").Value = CdFuncionario
        End With

        With comando
            ' Because the parameter is bound as SqlDbType.Date, only the date part of DtLancamento
            ' reaches the server and any time of day is dropped.
            .Parameters.Add("@DtLancamento", SqlDbType.Date)
            .Parameters("@DtLancamento").Value = DtLancamento
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes, for one user, sheet and employee, whatever the SQL from
    ''' _excluriFolhaDePagamentoFuncionarioValeEContaAPagarSql targets. All three keys are always
    ''' bound, so a 0 is sent as 0 and no key is left out.
    ''' </summary>
    Private Sub _excluriFolhaDePagamentoFuncionarioValeEContaAPagar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer) Implements IFolhaDePagamentoDAL._excluriFolhaDePagamentoFuncionarioValeEContaAPagar
        Dim SQL As String = FolhaDePagamentoDALSQL._excluriFolhaDePagamentoFuncionarioValeEContaAPagarSql(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
        End With

        With comando
            .Parameters.Add("@CdFuncionario", SqlDbType.Int)
            .Parameters("@CdFuncionario").Value = CdFuncionario
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _validarAlteracaoExclusaoDaContaAPagar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, Optional ByVal CdFuncionario As Integer = Nothing) As String Implements IFolhaDePagamentoDAL._validarAlteracaoExclusaoDaContaAPagar
        Dim SQL As String = FolhaDePagamentoDALSQL._validarAlteracaoExclusaoDaContaAPagarSQL(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
        End With

        If CdFuncionario <> Nothing Then
            With comando
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        Try
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the last daily closing stored for the user. The scalar is converted to Date on return,
    ''' so a result of Nothing comes back as the default Date value. Any result that cannot be
    ''' converted to a date throws at the return.
    ''' </summary>
    Private Function _obterUltimoFechamentoDiarioNaTabelaEmpresaUsuario(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Date Implements IFolhaDePagamentoDAL._obterUltimoFechamentoDiarioNaTabelaEmpresaUsuario
        Dim SQL As String = FolhaDePagamentoDALSQL._obterUltimoFechamentoDiarioNaTabelaEmpresaUsuarioSQL(CdPessoaUsuaria)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Propagates an inserted or changed payroll event to the related expense records for one user,
    ''' sheet, employee and event. The four keys are always bound as Int, so none of them can be
    ''' left out.
    ''' </summary>
    Private Sub _atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer) Implements IFolhaDePagamentoDAL._atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioDespesa
        Dim SQL As String = FolhaDePagamentoDALSQL._atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioDespesaSql(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
        End With

        With comando
            .Parameters.Add("@CdFuncionario", SqlDbType.Int)
            .Parameters("@CdFuncionario").Value = CdFuncionario
        End With

        With comando
            .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the expense version for the receipt side, with its SQL taken from the Recebimento
    ''' builder. It uses the same four keys, each always bound as Int, so a 0 is sent as 0.
    ''' </summary>
    Private Sub _atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioRecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer) Implements IFolhaDePagamentoDAL._atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioRecebimento
        Dim SQL As String = FolhaDePagamentoDALSQL._atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioRecebimentoSql(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
        End With

        With comando
            .Parameters.Add("@CdFuncionario", SqlDbType.Int)
            .Parameters("@CdFuncionario").Value = CdFuncionario
        End With

        With comando
            .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one payroll event on the expense side together with the counterpart records selected
    ''' by its SQL, for the given user, sheet, employee and event. All four keys are bound
    ''' unconditionally, and the affected-row count is not read.
    ''' </summary>
    Private Sub _excluirEventoFolhaDePagamentoFuncionarioDespesaEContraPartida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer) Implements IFolhaDePagamentoDAL._excluirEventoFolhaDePagamentoFuncionarioDespesaEContraPartida
        Dim SQL As String = FolhaDePagamentoDALSQL._excluirEventoFolhaDePagamentoFuncionarioDespesaEContraPartidaSql(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
        End With

        With comando
            .Parameters.Add("@CdFuncionario", SqlDbType.Int)
            .Parameters("@CdFuncionario").Value = CdFuncionario
        End With

        With comando
            .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one payroll event on the receipt side together with the receivable records selected
    ''' by its SQL. It follows the same binding pattern as the expense-side delete, with all four
    ''' keys always present.
    ''' </summary>
    Private Sub _excluirEventoFolhaDePagamentoFuncionarioRecebimentoEContaAReceber(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer) Implements IFolhaDePagamentoDAL._excluirEventoFolhaDePagamentoFuncionarioRecebimentoEContaAReceber
        Dim SQL As String = FolhaDePagamentoDALSQL._excluirEventoFolhaDePagamentoFuncionarioRecebimentoEContaAReceberSql(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
        End With

        With comando
            .Parameters.Add("@CdFuncionario", SqlDbType.Int)
            .Parameters("@CdFuncionario").Value = CdFuncionario
        End With

        With comando
            .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a payroll event tied to a cash difference for the given user, sheet, employee and
    ''' event. As with the other event deletes, every key is bound, and nothing is returned to the
    ''' caller.
    ''' </summary>
    Private Sub _excluirEventoFolhaDePagamentoFuncionarioDiferencaCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer) Implements IFolhaDePagamentoDAL._excluirEventoFolhaDePagamentoFuncionarioDiferencaCaixa
        Dim SQL As String = FolhaDePagamentoDALSQL._excluirEventoFolhaDePagamentoFuncionarioDiferencaCaixaSql(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario, CdEventoFolhaDePagamento)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
        End With

        With comando
            .Parameters.Add("@CdFuncionario", SqlDbType.Int)
            .Parameters("@CdFuncionario").Value = CdFuncionario
        End With

        With comando
            .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns an open reader over whatever the comparison SQL selects for one user and sheet. The
    ''' caller owns the reader and must close it before the connection runs another command.
    ''' </summary>
    Private Function _verificarDiferencaDeValorEntreVlItemDespesaEVlEvento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer) As DbDataReader Implements IFolhaDePagamentoDAL._verificarDiferencaDeValorEntreVlItemDespesaEVlEvento
        Dim SQL As String = FolhaDePagamentoDALSQL._verificarDiferencaDeValorEntreVlItemDespesaEVlEventoSql(CdPessoaUsuaria, CdFolhaDePagamento)
        Dim comando As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With comando
            .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
        End With

        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region


#Region "Comandos Compartilhados entre os métodos do CRUD"
    'Comandos
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        ' Builds the insert command with all eight parameters declared but without values, and
        ' _incluir fills each one before execution. For fixed-length types such as Int and Bit the
        ' sizes 10 and 6 are ignored, and the last argument names a source column that is used
        ' only when a data adapter supplies the values.
        Dim SQL As String
        SQL = FolhaDePagamentoDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(SQL, conexao)
        comando.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ds_FolhaDePagamento", SqlDbType.VarChar, 60, "Ds_FolhaDePagamento")
        comando.Parameters.Add("@Ic_Concluido", SqlDbType.Bit, 6, "Ic_Concluido")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_AnoReferencia", SqlDbType.Int, 10, "No_AnoReferencia")
        comando.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
        comando.Parameters.Add("@No_MesReferencia", SqlDbType.Int, 10, "No_MesReferencia")
        Return comando
    End Function

    ''' <summary>
    ''' Declares the same eight parameters as the insert builder, but over the UPDATE text. Each
    ''' name must match a placeholder of _consultarSQLUpdate exactly, underscore included.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        SQL = FolhaDePagamentoDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(SQL, conexao)
        comando.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ds_FolhaDePagamento", SqlDbType.VarChar, 60, "Ds_FolhaDePagamento")
        comando.Parameters.Add("@Ic_Concluido", SqlDbType.Bit, 6, "Ic_Concluido")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_AnoReferencia", SqlDbType.Int, 10, "No_AnoReferencia")
        comando.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
        comando.Parameters.Add("@No_MesReferencia", SqlDbType.Int, 10, "No_MesReferencia")
        Return comando
    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the DELETE text, and _excluir assigns their values
    ''' after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdFolhaDePagamento As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand
        Dim SQL As String
        SQL = FolhaDePagamentoDALSQL._consultarSQLDelete()

        Dim comando As New SqlCommand(SQL, conexao)
        comando.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return comando
    End Function

    ''' <summary>
    ''' Declares the two key parameters for the single-row checksum update used by
    ''' _atualizarCheckSumDeRegistroPAF. That method assigns each one either a value or NULL.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        SQL = FolhaDePagamentoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim comando As New SqlCommand(SQL, conexao)
        comando.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return comando
    End Function

    ''' <summary>
    ''' Wraps the table-level checksum SQL in a command with no parameters, for
    ''' _atualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        SQL = FolhaDePagamentoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim comando As New SqlCommand(SQL, conexao)
        Return comando
    End Function
#End Region

End Class
