' Implements the SQL Server data access for descarga records and a few expense lookups, using
' plain SqlCommand objects on the connection held by BancoDeDados. The read methods get their SQL
' text from DescargaDALSQL or DespesaDALSQL, add a typed parameter only for each filter value that
' is not zero, and return a reader, a scalar or a Boolean. The write methods take a command that a
' private builder has created with every parameter declared, fill the values from a DescargaBO,
' and run it with ExecuteNonQuery. The three values CdPessoaUsuaria, NoEntrada and NoTanque
' together pick out one record in _obter, _excluir, _existe and the checksum methods. Each
' execution wraps a SqlException in ExecuteSqlException, whose message merges the command text
' with its parameters and whose inner exception is the original error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Every member is Private, so the IDescargaDAL methods can only be reached through a reference
''' typed as that interface, not through this class.
''' </summary>
Public Class DescargaDALSqlServer
    Implements IDescargaDAL

    ''' <summary>
    ''' Filtered search: zero in any optional argument means that filter is not used. The same five
    ''' values go to the SQL builder, so the text it returns must reference only the parameters this
    ''' method adds.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdFornecedor As Integer = 0, Optional NoEntrada As Integer = 0, Optional NoTanque As Byte = 0, Optional NoNota As Integer = 0) As Common.DbDataReader Implements IDescargaDAL._consultar
        Dim sql As String = DescargaDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdFornecedor, NoEntrada, NoTanque, NoNota)

        ' The command runs on whatever connection BDados holds, so the caller must open that
        ' connection before calling.
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        ' Example: _consultar(BDados, 5, 0, 12) adds @CdPessoaUsuaria = 5 and @NoEntrada = 12 and
        ' leaves out @CdFornecedor, @NoTanque and @NoNota entirely.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdFornecedor <> 0 Then
            With cmd
                .Parameters.Add("@CdFornecedor", SqlDbType.Int)
                .Parameters.Item("@CdFornecedor").Value = CdFornecedor
            End With
        End If
        If NoEntrada <> 0 Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters.Item("@NoEntrada").Value = NoEntrada
            End With
        End If
        ' NoTanque is a Byte, so usable values are 1 to 255, because 0 means no filter. It is
        ' widened and sent as an Int parameter.
        If NoTanque <> 0 Then
            With cmd
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters.Item("@NoTanque").Value = NoTanque
            End With
        End If
        If NoNota <> 0 Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters.Item("@NoNota").Value = NoNota
            End With
        End If

        ' A SQL error is rethrown as ExecuteSqlException so the message shows the failing
        ' statement together with its parameter values.
        Try
            ' The open reader goes back to the caller, who must close it. Under SqlClient's usual
            ' rules, the same connection cannot run another command while a reader is open unless
            ' multiple active result sets are enabled.
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one record by its three identifiers. A zero identifier is not added as a parameter, so
    ''' it works the same way as the optional filters in _consultar.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte) As Common.DbDataReader Implements IDescargaDAL._obter
        Dim sql As String = DescargaDALSQL._obterSQLSelect(CdPessoaUsuaria, NoEntrada, NoTanque)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoEntrada <> 0 Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters.Item("@NoEntrada").Value = NoEntrada
            End With
        End If
        If NoTanque <> 0 Then
            With cmd
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters.Item("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes its SQL from the expense builder, not the descarga one, and returns the first column
    ''' of the first row converted to Integer.
    ''' </summary>
    Private Function _consultarIdentificadorSeqDespesa(ByRef BDados As BancoDeDados) As Integer Implements IDescargaDAL._consultarIdentificadorSeqDespesa
        Dim sql As String = DespesaDALSQL._consultarSQLSelectIdentificadorSeqDespesa()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Both parameters are always added, even when zero, unlike the filtered queries. The scalar
    ''' result is returned as a String, and its meaning depends on the expense builder's query.
    ''' </summary>
    Private Function _validarExclusaoDaDespesa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoDespesa As Integer) As String Implements IDescargaDAL._validarExclusaoDaDespesa
        Dim sql As String = DespesaDALSQL._validarExclusaoDaDespesa()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With cmd
            .Parameters.Add("@NoDespesa", SqlDbType.Int)
            .Parameters.Item("@NoDespesa").Value = NoDespesa
        End With

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record from DescargaBO. The command comes from _consultarComandoIncluir with all
    ''' seven parameters already declared, so this method only assigns their values.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef DescargaBO As DescargaBO) Implements IDescargaDAL._incluir
        Dim cmd As Common.DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
        With DescargaBO
            ' A zero key or code is stored as database NULL, not 0. For example, CdSisTubulacao =
            ' 0 writes NULL into Cd_SisTubulacao.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProdutoDescarga <> 0 Then
                cmd.Parameters.Item("@Cd_ProdutoDescarga").Value = .CdProdutoDescarga
            Else
                cmd.Parameters.Item("@Cd_ProdutoDescarga").Value = Convert.DBNull
            End If
            If .CdSisTubulacao <> 0 Then
                cmd.Parameters.Item("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                cmd.Parameters.Item("@Cd_SisTubulacao").Value = Convert.DBNull
            End If
            ' These two fields are checked with IsDBNull, not compared with zero, so a DBNull
            ' value in the business object passes straight through as NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoEntrada <> 0 Then
                cmd.Parameters.Item("@No_Entrada").Value = .NoEntrada
            Else
                cmd.Parameters.Item("@No_Entrada").Value = Convert.DBNull
            End If
            If .NoTanque <> 0 Then
                cmd.Parameters.Item("@No_Tanque").Value = .NoTanque
            Else
                cmd.Parameters.Item("@No_Tanque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidadeDescarga) Then
                cmd.Parameters.Item("@Qt_UnidadeDescarga").Value = .QtUnidadeDescarga
            Else
                cmd.Parameters.Item("@Qt_UnidadeDescarga").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected row count from ExecuteNonQuery is not read, so this method cannot tell
            ' whether a row was inserted.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates one record. It maps values exactly as _incluir does, zero or DBNull becoming NULL,
    ''' and the same seven parameter names must appear in the update text from DescargaDALSQL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef DescargaBO As DescargaBO) Implements IDescargaDAL._alterar
        Dim cmd As Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
        With DescargaBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProdutoDescarga <> 0 Then
                cmd.Parameters.Item("@Cd_ProdutoDescarga").Value = .CdProdutoDescarga
            Else
                cmd.Parameters.Item("@Cd_ProdutoDescarga").Value = Convert.DBNull
            End If
            If .CdSisTubulacao <> 0 Then
                cmd.Parameters.Item("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                cmd.Parameters.Item("@Cd_SisTubulacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoEntrada <> 0 Then
                cmd.Parameters.Item("@No_Entrada").Value = .NoEntrada
            Else
                cmd.Parameters.Item("@No_Entrada").Value = Convert.DBNull
            End If
            If .NoTanque <> 0 Then
                cmd.Parameters.Item("@No_Tanque").Value = .NoTanque
            Else
                cmd.Parameters.Item("@No_Tanque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidadeDescarga) Then
                cmd.Parameters.Item("@Qt_UnidadeDescarga").Value = .QtUnidadeDescarga
            Else
                cmd.Parameters.Item("@Qt_UnidadeDescarga").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the record identified by the three keys.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte) Implements IDescargaDAL._excluir
        Dim cmd As Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoEntrada, NoTanque)
        With cmd
            ' Unlike the insert and update, the keys are assigned as they are, so a zero key is
            ' sent as 0 and not as NULL.
            .Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Item("@No_Entrada").Value = NoEntrada
            .Parameters.Item("@No_Tanque").Value = NoTanque
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Tells whether a record with the given identifiers exists, using the same rule as _obter for
    ''' leaving out zero identifiers.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte) As Boolean Implements IDescargaDAL._existe
        Dim sql As String = DescargaDALSQL._existeSQLSelect(CdPessoaUsuaria, NoEntrada, NoTanque)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoEntrada <> 0 Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters.Item("@NoEntrada").Value = NoEntrada
            End With
        End If
        If NoTanque <> 0 Then
            With cmd
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters.Item("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            Dim qt As String = cmd.ExecuteScalar
            ' If the query returns no row, ExecuteScalar gives Nothing. VB string comparison
            ' treats Nothing as equal to String.Empty, so that case returns False, and any
            ' non-empty value returns True.
            If qt <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from the identifier query as an Integer. No parameters are sent.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IDescargaDAL._consultarIdentificador
        Dim sql As String = DescargaDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum number for one record. If the result is database NULL, it
    ''' returns 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte) As Integer Implements IDescargaDAL._obterNoCheckSum
        Dim sql As String = DescargaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoEntrada, NoTanque)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoEntrada <> 0 Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters.Item("@NoEntrada").Value = NoEntrada
            End With
        End If
        If NoTanque <> 0 Then
            With cmd
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters.Item("@NoTanque").Value = NoTanque
            End With
        End If

        Try
            Dim qt As Integer
            ' The NULL check and the value read each execute the query, so the command runs twice
            ' whenever the result is not NULL.
            If Not IsDBNull(cmd.ExecuteScalar) Then
                qt = cmd.ExecuteScalar
                Return qt
            Else
                Return 0
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the record whose three identifiers are in
    ''' DescargaBO. Zero identifiers are sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DescargaBO As DescargaBO) Implements IDescargaDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With DescargaBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NoEntrada <> 0 Then
                cmd.Parameters.Item("@No_Entrada").Value = .NoEntrada
            Else
                cmd.Parameters.Item("@No_Entrada").Value = Convert.DBNull
            End If
            If .NoTanque <> 0 Then
                cmd.Parameters.Item("@No_Tanque").Value = .NoTanque
            Else
                cmd.Parameters.Item("@No_Tanque").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update. The command has no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IDescargaDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. For example, a result of 0
    ''' gives True and a result of 3 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IDescargaDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = DescargaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim r As Boolean = False
        Try
            ' The scalar is an Object, so the comparison with 0 is done with late binding at run
            ' time.
            If cmd.ExecuteScalar = 0 Then
                r = True
            End If
            Return r
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates the checksum of one record. It follows the same rule as the table check: a scalar
    ''' of 0 means valid, and any other value gives False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef DescargaBO As DescargaBO) As Boolean Implements IDescargaDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = DescargaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Dim r As Boolean
        ' Parameters here use the underscored names such as @Cd_PessoaUsuaria, matching the write
        ' commands, not the @CdPessoaUsuaria names used by the filtered reads. Each name must
        ' match the SQL text from its own builder.
        With cmd.Parameters
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Add("@No_Entrada", SqlDbType.Int)
            .Add("@No_Tanque", SqlDbType.Int)
        End With
        With DescargaBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .NoEntrada <> 0 Then
                cmd.Parameters.Item("@No_Entrada").Value = .NoEntrada
            Else
                cmd.Parameters.Item("@No_Entrada").Value = Convert.DBNull
            End If
            If .NoTanque <> 0 Then
                cmd.Parameters.Item("@No_Tanque").Value = .NoTanque
            Else
                cmd.Parameters.Item("@No_Tanque").Value = Convert.DBNull
            End If
        End With
        Try
            If cmd.ExecuteScalar = 0 Then
                r = True
            End If
            Return r
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over the descarga total for one product in one entry. Zero arguments are
    ''' left out as parameters, but the SQL text is built without arguments, so it does not change
    ''' when a parameter is missing.
    ''' </summary>
    Private Function _somaDescargaDeUmProduto(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer, CdProduto As Integer) As Common.DbDataReader Implements IDescargaDAL._somaDescargaDeUmProduto
        Dim sql As String = DescargaDALSQL._somaDescargaDeUmProdutoSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoEntrada <> 0 Then
            With cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters.Item("@NoEntrada").Value = NoEntrada
            End With
        End If
        If CdProduto <> 0 Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters.Item("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over purchases of a product for a user and date. As in
    ''' _somaDescargaDeUmProduto, the SQL text is fixed while the parameters depend on which values
    ''' are non-zero.
    ''' </summary>
    Private Function _compras(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer, DtLmc As Date) As Common.DbDataReader Implements IDescargaDAL._compras
        Dim sql As String = DescargaDALSQL._comprasSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> 0 Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters.Item("@CdProduto").Value = CdProduto
            End With
        End If
        ' Date.MinValue means no date. This is also the value of an uninitialised VB Date
        ' (Nothing), so a caller that leaves DtLmc unset sends no @DtLmc.
        If DtLmc <> System.DateTime.MinValue Then
            With cmd
                ' SqlDbType.Date carries only the calendar day, so any time of day in DtLmc does
                ' not take part in the comparison.
                .Parameters.Add("@DtLmc", SqlDbType.Date)
                .Parameters.Item("@DtLmc").Value = DtLmc
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with every column parameter declared by type and source column but
    ''' with no value. The caller, _incluir, must assign all seven values before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = DescargaDALSQL._consultarSQLInsert()

        Dim cmd As New SqlCommand(sql, conexao)
        With cmd.Parameters
            ' The fourth argument sets SourceColumn, which ties the parameter to a DataTable
            ' column name in the ADO.NET parameter model. The values set in _incluir do not depend
            ' on it.
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Cd_ProdutoDescarga", SqlDbType.Int, 10, "Cd_ProdutoDescarga")
            .Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
            .Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
            .Add("@Qt_UnidadeDescarga", SqlDbType.Real, 10, "Qt_UnidadeDescarga")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the update command with the same seven parameters as the insert command. The values
    ''' are filled in by _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = DescargaDALSQL._consultarSQLUpdate

        Dim cmd As New SqlCommand(sql, conexao)
        With cmd.Parameters
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@Cd_ProdutoDescarga", SqlDbType.Int, 10, "Cd_ProdutoDescarga")
            .Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
            .Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
            .Add("@Qt_UnidadeDescarga", SqlDbType.Real, 10, "Qt_UnidadeDescarga")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the delete command with the three key parameters declared. _excluir assigns their
    ''' values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoTanque As Byte) As Common.DbCommand
        Dim sql As String = DescargaDALSQL._consultarSQLDelete

        Dim cmd As New SqlCommand(sql, conexao)
        With cmd.Parameters
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
            .Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the per-record checksum command keyed by the three identifiers.
    ''' _atualizarCheckSumDeRegistroPAF fills in the values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = DescargaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim cmd As New SqlCommand(sql, conexao)
        With cmd.Parameters
            .Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
            .Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum command with no parameters, ready to be executed as returned.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = DescargaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Dim cmd As New SqlCommand(sql, conexao)
        Return cmd
    End Function

End Class
