' Reads and writes item rows of an empenho in SQL Server through ADO.NET commands on the
' connection held by BancoDeDados, with all SQL text coming from ItemEmpenhoDALSQL and this class
' only binding parameters and executing. Lookup methods bind a key parameter only when its value
' is non-zero or non-blank, while insert and update map zero or empty values to DBNull. A second
' group keeps and checks PAF checksums per row and per table. Every executing method turns a
' SqlException into an ExecuteSqlException whose message ParaString.MergeSqlEParametro builds from
' the command and the error, keeping the original as inner exception.
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Every member is Private and reached only through its Implements clause, so callers must hold the
''' object typed as IItemEmpenhoDAL.
''' </summary>
Public Class ItemEmpenhoDALSqlServer
    Implements IItemEmpenhoDAL

#Region "Métodos Privados"

#Region "Consulta: Métodos de Consulta"

#Region "Consulta: Retornado DataReader"

    ''' <summary>
    ''' Each filter defaults to 0 or "", and such a value binds no parameter. The same four values
    ''' go to the SQL builder, so its text must name a placeholder only for values bound here, or
    ''' the command fails for want of a value. IdEmpenho must not be Nothing, because Trim is called
    ''' on it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal IdEmpenho As String = "", Optional ByVal NoItem As Byte = 0) As Common.DbDataReader Implements IItemEmpenhoDAL._consultar


        ' Lookup placeholders have no underscore (@CdCliente), unlike the write commands
        ' (@Cd_Cliente), and must match the text returned for each method.
        Dim sql As String = ItemEmpenhoDALSQL._consultarSQLSelect(CdCliente, CdPessoaUsuaria, IdEmpenho, NoItem)
        Dim sqlComand As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdCliente <> 0 Then
            With sqlComand
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With sqlComand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A whitespace-only IdEmpenho counts as blank, so "  " binds nothing, while " 12" is bound
        ' untrimmed as " 12".
        If IdEmpenho.Trim <> "" Then
            With sqlComand
                .Parameters.Add("@IdEmpenho", SqlDbType.VarChar)
                .Parameters("@IdEmpenho").Value = IdEmpenho
            End With
        End If

        ' NoItem is a Byte, so a bound value is 1 to 255, sent as Int.
        If NoItem <> 0 Then
            With sqlComand
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        Try

            Dim dataReader As SqlClient.SqlDataReader
            ' The reader comes back open and the caller owns it and must close it. On a
            ' SqlConnection without multiple active result sets, no other command can run on
            ' BDados.Conexao until then.
            dataReader = sqlComand.ExecuteReader()
            Return dataReader

        Catch exc As SqlClient.SqlException
            ' The wrapper's message is built from the failed command and the error so the
            ' parameters show up in the report, and the SqlException is kept as inner exception.
            Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComand, exc), exc))

        Catch exc As Exception
            Throw exc

        End Try

    End Function

    ''' <summary>
    ''' Binds parameters exactly as _consultar does but takes the SQL from _obterSQLSelect, and all
    ''' four keys must be passed, with no defaults. The same zero or blank rules decide which
    ''' placeholders get a value.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) As Common.DbDataReader Implements IItemEmpenhoDAL._obter


        Dim sql As String = ItemEmpenhoDALSQL._obterSQLSelect(CdCliente, CdPessoaUsuaria, IdEmpenho, NoItem)
        Dim sqlComand As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdCliente <> 0 Then
            With sqlComand
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With sqlComand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If IdEmpenho.Trim <> "" Then
            With sqlComand
                .Parameters.Add("@IdEmpenho", SqlDbType.VarChar)
                .Parameters("@IdEmpenho").Value = IdEmpenho
            End With
        End If

        If NoItem <> 0 Then
            With sqlComand
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        Try

            Dim dataReader As SqlClient.SqlDataReader
            dataReader = sqlComand.ExecuteReader()
            Return dataReader

        Catch exc As SqlClient.SqlException
            Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComand, exc), exc))

        Catch exc As Exception
            Throw exc

        End Try

    End Function

#End Region

#End Region

    ''' <summary>
    ''' Gets an insert command that already holds all eight named parameters, fills each one from
    ''' the business object, and executes it once. A zero code or empty id is stored as NULL, not as
    ''' 0 or "".
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemEmpenhoBO As ItemEmpenhoBO) Implements IItemEmpenhoDAL._incluir

        With BDados
            Dim sqlComand As Common.DbCommand = _consultarComandoIncluir(.Conexao)

            With ItemEmpenhoBO

                ' Zero means "no value" here: a CdCliente of 0 is written as NULL, so a real code
                ' of 0 cannot be stored through this path.
                If .CdCliente <> 0 Then
                    sqlComand.Parameters("@Cd_Cliente").Value = .CdCliente
                Else
                    sqlComand.Parameters("@Cd_Cliente").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> 0 Then
                    sqlComand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    sqlComand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdProduto <> 0 Then
                    sqlComand.Parameters("@Cd_Produto").Value = .CdProduto
                Else
                    sqlComand.Parameters("@Cd_Produto").Value = Convert.DBNull
                End If

                ' Only a DBNull value is replaced by Convert.DBNull; any other value is passed
                ' through as it is.
                If Not IsDBNull(.IcSincronizado) Then
                    sqlComand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    sqlComand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                ' In VB both Nothing and "" compare equal to String.Empty, so either is written as
                ' NULL, while a string of spaces is written unchanged.
                If Not .IdEmpenho = String.Empty Then
                    sqlComand.Parameters("@Id_Empenho").Value = .IdEmpenho
                Else
                    sqlComand.Parameters("@Id_Empenho").Value = Convert.DBNull
                End If

                If .NoItem <> 0 Then
                    sqlComand.Parameters("@No_Item").Value = .NoItem
                Else
                    sqlComand.Parameters("@No_Item").Value = Convert.DBNull
                End If

                If Not IsDBNull(.QtUnidade) Then
                    sqlComand.Parameters("@Qt_Unidade").Value = .QtUnidade
                Else
                    sqlComand.Parameters("@Qt_Unidade").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlUnitario) Then
                    sqlComand.Parameters("@Vl_Unitario").Value = .VlUnitario
                Else
                    sqlComand.Parameters("@Vl_Unitario").Value = Convert.DBNull
                End If

            End With

            Try
                ' The affected-row count is not checked, so an insert that touches no row raises
                ' no error here.
                sqlComand.ExecuteNonQuery()

            Catch exc As SqlClient.SqlException
                Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComand, exc), exc))

            Catch exc As Exception
                Throw exc

            End Try

        End With

    End Sub

    ''' <summary>
    ''' Fills the same eight parameters as _incluir with the same zero-to-NULL and empty-to-NULL
    ''' rules and runs the update. A change to the parameter list must be made in both builders and
    ''' both SQL texts.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemEmpenhoBO As ItemEmpenhoBO) Implements IItemEmpenhoDAL._alterar

        With BDados
            Dim sqlComand As Common.DbCommand = _consultarComandoAtualizar(.Conexao)

            With ItemEmpenhoBO

                If .CdCliente <> 0 Then
                    sqlComand.Parameters("@Cd_Cliente").Value = .CdCliente
                Else
                    sqlComand.Parameters("@Cd_Cliente").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> 0 Then
                    sqlComand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    sqlComand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdProduto <> 0 Then
                    sqlComand.Parameters("@Cd_Produto").Value = .CdProduto
                Else
                    sqlComand.Parameters("@Cd_Produto").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcSincronizado) Then
                    sqlComand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    sqlComand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If Not .IdEmpenho = String.Empty Then
                    sqlComand.Parameters("@Id_Empenho").Value = .IdEmpenho
                Else
                    sqlComand.Parameters("@Id_Empenho").Value = Convert.DBNull
                End If

                If .NoItem <> 0 Then
                    sqlComand.Parameters("@No_Item").Value = .NoItem
                Else
                    sqlComand.Parameters("@No_Item").Value = Convert.DBNull
                End If

                If Not IsDBNull(.QtUnidade) Then
                    sqlComand.Parameters("@Qt_Unidade").Value = .QtUnidade
                Else
                    sqlComand.Parameters("@Qt_Unidade").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlUnitario) Then
                    sqlComand.Parameters("@Vl_Unitario").Value = .VlUnitario
                Else
                    sqlComand.Parameters("@Vl_Unitario").Value = Convert.DBNull
                End If

            End With

            Try
                sqlComand.ExecuteNonQuery()

            Catch exc As SqlClient.SqlException
                Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComand, exc), exc))

            Catch exc As Exception
                Throw exc

            End Try

        End With

    End Sub

    ''' <summary>
    ''' Unlike insert and update, the four keys are bound as given with no mapping to DBNull, so a
    ''' zero CdCliente is sent as 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) Implements IItemEmpenhoDAL._excluir

        With BDados
            Dim sqlComand As Common.DbCommand = _consultarComandoExcluir(.Conexao, CdCliente, CdPessoaUsuaria, IdEmpenho, NoItem)

            With sqlComand

                ' These names must match the four parameters created by _consultarComandoExcluir;
                ' assigning through a missing name throws.
                .Parameters("@Cd_Cliente").Value = CdCliente
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
                .Parameters("@Id_Empenho").Value = IdEmpenho
                .Parameters("@No_Item").Value = NoItem

            End With

            Try
                sqlComand.ExecuteNonQuery()

            Catch exc As SqlClient.SqlException
                Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComand, exc), exc))

            Catch exc As Exception
                Throw exc

            End Try

        End With

    End Sub

    ''' <summary>
    ''' Answers whether a matching row exists by reading the first value of the first row that
    ''' _existeSQLSelect returns. Filters are bound under the same zero or blank rules as
    ''' _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) As Boolean Implements IItemEmpenhoDAL._existe

        Dim sql As String = ItemEmpenhoDALSQL._existeSQLSelect(CdCliente, CdPessoaUsuaria, IdEmpenho, NoItem)
        Dim sqlComand As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdCliente <> 0 Then
            With sqlComand
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With sqlComand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If IdEmpenho.Trim <> "" Then
            With sqlComand
                .Parameters.Add("@IdEmpenho", SqlDbType.VarChar)
                .Parameters("@IdEmpenho").Value = IdEmpenho
            End With
        End If

        If NoItem <> 0 Then
            With sqlComand
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        Try
            Dim result As String
            ' The scalar is converted to String, so a numeric first column such as 1 becomes "1".
            result = sqlComand.ExecuteScalar()

            ' Nothing compares equal to String.Empty in VB, so a query that returns no row gives
            ' False. Any non-empty first value, for example "1", gives True.
            If result <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch exc As SqlClient.SqlException
            Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComand, exc), exc))

        Catch exc As Exception
            Throw exc

        End Try

    End Function

    ''' <summary>
    ''' All three parameters are bound every time, even when zero or empty, so here the SQL text
    ''' must reference each of them.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal IdEmpenho As String, ByVal CdCliente As Integer) As Integer Implements IItemEmpenhoDAL._consultarIdentificador

        Dim stringSQLSelect As String = ItemEmpenhoDALSQL._consultarSQLSelectIdentificador(CdPessoaUsuaria, IdEmpenho, CdCliente)
        Dim sqlCommand As New SqlClient.SqlCommand(stringSQLSelect, BDados.Conexao)

        With sqlCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With sqlCommand
            .Parameters.Add("@IdEmpenho", SqlDbType.VarChar)
            .Parameters("@IdEmpenho").Value = IdEmpenho
        End With

        With sqlCommand
            .Parameters.Add("@CdCliente", SqlDbType.Int)
            .Parameters("@CdCliente").Value = CdCliente
        End With

        Try

            ' The scalar is converted to Integer on return, so a result of 7 comes back as 7.
            Return sqlCommand.ExecuteScalar()

        Catch exc As SqlClient.SqlException
            Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, exc), exc))

        Catch exc As Exception
            Throw exc

        End Try

    End Function

#Region "Métodos para PAF"

    ''' <summary>
    ''' Reads one stored checksum number for a row or filter, with parameters bound under the same
    ''' zero or blank rules as _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) As Integer Implements IItemEmpenhoDAL._obterNoCheckSum

        Dim sql As String = ItemEmpenhoDALSQL._obterNoCheckSumSQLSelect(CdCliente, CdPessoaUsuaria, IdEmpenho, NoItem)
        Dim sqlComand As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdCliente <> 0 Then
            With sqlComand
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With sqlComand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If IdEmpenho.Trim <> "" Then
            With sqlComand
                .Parameters.Add("@IdEmpenho", SqlDbType.VarChar)
                .Parameters("@IdEmpenho").Value = IdEmpenho
            End With
        End If

        If NoItem <> 0 Then
            With sqlComand
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If

        Try

            If (IsDBNull(sqlComand.ExecuteScalar())) Then 'Como o sql retornava Nothing entao essa verificacao foi colocada para  retornar 0
                Return 0
            Else
                ' A non-null result is read by executing the command a second time, and that
                ' second value is converted to Integer.
                Return sqlComand.ExecuteScalar
            End If

        Catch exc As SqlClient.SqlException
            Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComand, exc), exc))

        Catch exc As Exception
            Throw exc

        End Try

    End Function

    ''' <summary>
    ''' Refreshes the checksum of one row, identified by its four key fields. Zero codes are sent as
    ''' NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemEmpenhoBO As ItemEmpenhoBO) Implements IItemEmpenhoDAL._atualizarCheckSumDeRegistroPAF

        With BDados
            Dim sqlComand As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)

            With ItemEmpenhoBO

                If .CdCliente <> 0 Then
                    sqlComand.Parameters("@Cd_Cliente").Value = .CdCliente
                Else
                    sqlComand.Parameters("@Cd_Cliente").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> 0 Then
                    sqlComand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    sqlComand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                ' Only Nothing becomes NULL here; unlike _incluir, an empty string is sent as "".
                If Not IsNothing(.IdEmpenho) Then
                    sqlComand.Parameters("@Id_Empenho").Value = .IdEmpenho
                Else
                    sqlComand.Parameters("@Id_Empenho").Value = Convert.DBNull
                End If

                If .NoItem <> 0 Then
                    sqlComand.Parameters("@No_Item").Value = .NoItem
                Else
                    sqlComand.Parameters("@No_Item").Value = Convert.DBNull
                End If

            End With

            Try
                ' The affected-row count is not checked.
                sqlComand.ExecuteNonQuery()

            Catch exc As SqlClient.SqlException
                Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComand, exc), exc))

            Catch exc As Exception
                Throw exc

            End Try

        End With

    End Sub

    ''' <summary>
    ''' Recomputes the table-level checksum with a parameterless command. The call order relative to
    ''' the row updates is left to the caller.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IItemEmpenhoDAL._atualizarCheckSumDeTabelaPAF

        With BDados
            Dim sqlComand As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)

            Try
                sqlComand.ExecuteNonQuery()

            Catch exc As SqlClient.SqlException
                Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComand, exc), exc))

            Catch exc As Exception
                Throw exc

            End Try

        End With

    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0; any other number gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IItemEmpenhoDAL._validarCheckSumDeTabelaPAF

        Dim stringSQLSelect As String = ItemEmpenhoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim sqlCommand As New SqlClient.SqlCommand(stringSQLSelect, BDados.Conexao)
        Dim resultado As Boolean = False

        Try

            ' For example, a scalar of 0 gives True and 3 gives False.
            If (sqlCommand.ExecuteScalar() = 0) Then
                resultado = True
            End If

            Return resultado

        Catch exc As SqlClient.SqlException
            Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, exc), exc))

        Catch exc As Exception
            Throw exc

        End Try

    End Function

    ''' <summary>
    ''' Checks one row's checksum, binding its four key fields with the same NULL rules as
    ''' _atualizarCheckSumDeRegistroPAF, and returns True only when the scalar equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemEmpenhoBO As ItemEmpenhoBO) As Boolean Implements IItemEmpenhoDAL._validarCheckSumDeRegistroPAF

        Dim stringSQLSelect As String = ItemEmpenhoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim sqlCommand As New SqlClient.SqlCommand(stringSQLSelect, BDados.Conexao)
        ' Left unassigned, this starts as False, which is the result for any non-zero scalar.
        Dim resultado As Boolean

        ' Size is ignored for the fixed-length Int type; for VarChar at most 18 characters of
        ' Id_Empenho are sent. The source column only matters when a data adapter uses the
        ' command.
        sqlCommand.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        sqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCommand.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")
        sqlCommand.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")

        With ItemEmpenhoBO

            If .CdCliente <> 0 Then
                sqlCommand.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                sqlCommand.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' Nothing becomes NULL, while "" is bound as an empty string.
            If Not IsNothing(.IdEmpenho) Then
                sqlCommand.Parameters("@Id_Empenho").Value = .IdEmpenho
            Else
                sqlCommand.Parameters("@Id_Empenho").Value = Convert.DBNull
            End If

            If .NoItem <> 0 Then
                sqlCommand.Parameters("@No_Item").Value = .NoItem
            Else
                sqlCommand.Parameters("@No_Item").Value = Convert.DBNull
            End If

        End With

        Try

            ' For example, a scalar of 0 gives True and 1 gives False.
            If (sqlCommand.ExecuteScalar() = 0) Then
                resultado = True
            End If

            Return resultado

        Catch exc As SqlClient.SqlException
            Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCommand, exc), exc))

        Catch exc As Exception
            Throw exc

        End Try

    End Function

    ''' <summary>
    ''' Returns a pending quantity as Decimal for the given filters. Its argument order (user,
    ''' client, product, empenho) differs from the other lookups, so positional calls must follow
    ''' it.
    ''' </summary>
    Private Function _consultarQtEmpenhoPendenteProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer, ByVal IdEmpenho As String) As Decimal Implements IItemEmpenhoDAL._consultarQtEmpenhoPendenteProduto
        Dim sql As String = ItemEmpenhoDALSQL._consultarQtEmpenhoPendenteProdutoSQL(CdPessoaUsuaria, CdCliente, CdProduto, IdEmpenho)
        Dim sqlComand As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdCliente <> 0 Then
            With sqlComand
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With sqlComand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With sqlComand
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        ' There is no Trim here. Nothing and "" bind nothing, but "  " is bound as spaces, unlike
        ' the Trim-based checks in the other lookups.
        If IdEmpenho <> String.Empty Then
            With sqlComand
                .Parameters.Add("@IdEmpenho", SqlDbType.VarChar)
                .Parameters("@IdEmpenho").Value = IdEmpenho
            End With
        End If

        Try

            ' The scalar is converted to Decimal on return, so 12.5 comes back as 12.5D.
            Return sqlComand.ExecuteScalar()

        Catch exc As SqlClient.SqlException
            Throw (New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComand, exc), exc))

        Catch exc As Exception
            Throw exc

        End Try
    End Function

#End Region

#Region "Métodos Auxiliares"

#Region "Métodos: Comando Sql"

#Region "Métodos: Dao"

    ''' <summary>
    ''' Creates the insert command with its eight underscore-named parameters and no values, leaving
    ''' _incluir to fill every one. Each name must match the placeholders in _consultarSQLInsert.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim stringSQLInsert As String = ItemEmpenhoDALSQL._consultarSQLInsert()
        Dim sqlCommand As New SqlClient.SqlCommand(stringSQLInsert, conexao)

        sqlCommand.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        sqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCommand.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        ' Size is ignored for the fixed-length Bit type.
        sqlCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sqlCommand.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")
        sqlCommand.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
        ' SqlDbType.Float is an 8-byte floating point, so Qt_Unidade holds a Double-style value,
        ' while Vl_Unitario is Decimal.
        sqlCommand.Parameters.Add("@Qt_Unidade", SqlDbType.Float, 15, "Qt_Unidade")
        sqlCommand.Parameters.Add("@Vl_Unitario", SqlDbType.Decimal, 15, "Vl_Unitario")

        Return sqlCommand

    End Function

    ''' <summary>
    ''' Holds the same eight parameters as _consultarComandoIncluir, matching the placeholders in
    ''' _consultarSQLUpdate, and values are left for _alterar to set.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim stringSQLUpdate As String = ItemEmpenhoDALSQL._consultarSQLUpdate()
        Dim sqlCommand As New SqlClient.SqlCommand(stringSQLUpdate, conexao)

        sqlCommand.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        sqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCommand.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        sqlCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        sqlCommand.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")
        sqlCommand.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
        sqlCommand.Parameters.Add("@Qt_Unidade", SqlDbType.Float, 15, "Qt_Unidade")
        sqlCommand.Parameters.Add("@Vl_Unitario", SqlDbType.Decimal, 15, "Vl_Unitario")

        Return sqlCommand

    End Function

    ''' <summary>
    ''' Creates the delete command with only the four key parameters, with no values set. _excluir
    ''' assigns them after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, _
                                              ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) As Common.DbCommand

        Dim stringSQLDelete As String = ItemEmpenhoDALSQL._consultarSQLDelete()
        Dim sqlCommand As New SqlClient.SqlCommand(stringSQLDelete, conexao)

        sqlCommand.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        sqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCommand.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")
        sqlCommand.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")

        Return sqlCommand

    End Function

#End Region

#Region "Métodos Para PAF"

    ''' <summary>
    ''' Creates the row-checksum command with the four key parameters. Its text comes from
    ''' _selectUpDateCheckSumDeRegistroPAFSQL, and the caller fills the values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim stringSQLUpdate As String = ItemEmpenhoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim sqlCommand As New SqlClient.SqlCommand(stringSQLUpdate, conexao)

        sqlCommand.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        sqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        sqlCommand.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")
        sqlCommand.Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")

        Return sqlCommand

    End Function

    ''' <summary>
    ''' The table-checksum command takes no parameters, so it is returned ready to execute.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim stringSQLUpdate As String = ItemEmpenhoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim sqlCommand As New SqlClient.SqlCommand(stringSQLUpdate, conexao)

        Return sqlCommand

    End Function

#End Region

#End Region

#End Region

#End Region

End Class
