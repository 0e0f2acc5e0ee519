' Runs SQL Server commands against rows identified by the three codes CdPessoaUsuaria,
' CdTipoRecebimento and CdTipoVenda, through the ITipoRecebimentoAceitoEmTipoVendaDAL interface.
' The operations are querying, inserting, updating, deleting, checking existence, and reading,
' refreshing or validating checksum values per row and per table. Every SQL text comes from
' TipoRecebimentoAceitoEmTipoVendaDALSQL, and every command runs on the connection held by the
' BancoDeDados argument, which the caller must have ready. Throughout, a zero key means "not
' supplied": the filtering methods leave out its parameter, and the write methods send DBNull in
' its place. Every SqlException is rethrown as ExecuteSqlException, carrying text that
' MergeSqlEParametro builds from the command and the error.
Imports System.Data.SqlClient
Imports System.Transactions
Imports BriviLio.Valor.Comum.Conversor.ParaString

Public Class TipoRecebimentoAceitoEmTipoVendaDALSqlServer
    Implements ITipoRecebimentoAceitoEmTipoVendaDAL

    ''' <summary>
    ''' Returns an open reader over the matching rows, and the caller must close it. Any of the
    ''' three codes may be zero, which means that filter is left out.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal CdTipoVenda As Integer = 0) As System.Data.Common.DbDataReader Implements ITipoRecebimentoAceitoEmTipoVendaDAL._consultar

        ' The SQL text is built from the same three values used below to decide which parameters
        ' exist. The text produced for a given combination must therefore refer only to the codes
        ' that are nonzero.
        Dim sql As String = TipoRecebimentoAceitoEmTipoVendaDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTipoRecebimento, CdTipoVenda)

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                ' CdTipoRecebimento is declared as a Byte below but is sent as Int, so a Byte
                ' value such as 5 simply widens to 5. CdPessoaUsuaria is already an Integer.
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoRecebimento <> 0 Then
            With comando
                .Parameters.Add("@CdTipoRecebimento", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If
        If CdTipoVenda <> 0 Then
            With comando
                .Parameters.Add("@CdTipoVenda", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If

        Try
            Dim data As SqlClient.SqlDataReader
            ' The reader is handed back still open, so the connection stays busy until the caller
            ' closes it.
            data = comando.ExecuteReader()
            Return data
        Catch erro As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erro), erro)
        Catch erro As Exception
            Throw erro
        End Try

    End Function

    ''' <summary>
    ''' Works the same way as _consultar, but all three codes are passed in and none is optional; a
    ''' zero code still drops its parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Integer) As System.Data.Common.DbDataReader Implements ITipoRecebimentoAceitoEmTipoVendaDAL._obter

        ' The SQL text and the parameter set are both driven by which codes are nonzero, so the
        ' two must agree.
        Dim sql As String = TipoRecebimentoAceitoEmTipoVendaDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTipoRecebimento, CdTipoVenda)

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoRecebimento <> 0 Then
            With comando
                .Parameters.Add("@CdTipoRecebimento", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If
        If CdTipoVenda <> 0 Then
            With comando
                .Parameters.Add("@CdTipoVenda", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If

        Try
            Dim data As SqlClient.SqlDataReader
            data = comando.ExecuteReader()
            Return data
        Catch erro As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erro), erro)
        Catch erro As Exception
            Throw erro
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row by filling the prepared INSERT command with values from the business object.
    ''' Any key left at zero is written as a database NULL instead of 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO) Implements ITipoRecebimentoAceitoEmTipoVendaDAL._incluir

        ' The command comes with its four parameters already declared; this method only assigns
        ' their values.
        Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With TipoRecebimentoAceitoEmTipoVendaBO
            ' For example, CdTipoVenda = 0 produces NULL in the row, while CdTipoVenda = 3
            ' produces 3.
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoRecebimento <> 0 Then
                comando.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                comando.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If
            If .CdTipoVenda <> 0 Then
                comando.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda
            Else
                comando.Parameters("@Cd_TipoVenda").Value = Convert.DBNull
            End If
            ' IcSincronizado is passed through unchanged unless it already holds DBNull, in which
            ' case DBNull is sent.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()
        Catch erro As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erro), erro)
        Catch erro As Exception
            Throw erro
        End Try

    End Sub

    ''' <summary>
    ''' Updates one row using the same value mapping as _incluir: zero keys become NULL, and
    ''' IcSincronizado passes through unless it is DBNull. Which row gets changed depends on the
    ''' UPDATE text.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO) Implements ITipoRecebimentoAceitoEmTipoVendaDAL._alterar

        Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With TipoRecebimentoAceitoEmTipoVendaBO
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoRecebimento <> 0 Then
                comando.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                comando.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If
            If .CdTipoVenda <> 0 Then
                comando.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda
            Else
                comando.Parameters("@Cd_TipoVenda").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()
        Catch erro As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erro), erro)
        Catch erro As Exception
            Throw erro
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the row with the given three codes.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Integer) Implements ITipoRecebimentoAceitoEmTipoVendaDAL._excluir

        ' The codes passed to the builder do not change the command it returns; the parameter
        ' values are assigned on the next lines.
        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTipoRecebimento, CdTipoVenda)

        ' Unlike insert and update, a zero code is sent here as 0, not as NULL.
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters("@Cd_TipoRecebimento").Value = CdTipoRecebimento
        comando.Parameters("@Cd_TipoVenda").Value = CdTipoVenda

        Try
            comando.ExecuteNonQuery()
        Catch erro As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erro), erro)
        Catch erro As Exception
            Throw erro
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the existence query yields a first-column value whose text is not empty,
    ''' and False otherwise. Zero codes leave out their filter parameters, just as in _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Integer) As Boolean Implements ITipoRecebimentoAceitoEmTipoVendaDAL._existe

        Dim sql As String = TipoRecebimentoAceitoEmTipoVendaDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTipoRecebimento, CdTipoVenda)

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoRecebimento <> 0 Then
            With comando
                .Parameters.Add("@CdTipoRecebimento", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If
        If CdTipoVenda <> 0 Then
            With comando
                .Parameters.Add("@CdTipoVenda", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If

        Dim retorno As String

        Try
            ' ExecuteScalar reads only the first column of the first row. The result is converted
            ' to String so it can be compared as text.
            retorno = comando.ExecuteScalar()
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch erro As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erro), erro)
        Catch erro As Exception
            Throw erro
        End Try

    End Function

    ''' <summary>
    ''' Returns the single value produced by the identifier query, which has no parameters,
    ''' converted to Integer on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoRecebimentoAceitoEmTipoVendaDAL._consultarIdentificador

        Dim sql As String = TipoRecebimentoAceitoEmTipoVendaDALSQL._consultarSQLSelectIdentificador()

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            Return comando.ExecuteScalar
        Catch erro As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erro), erro)
        Catch erro As Exception
            Throw erro
        End Try

    End Function

    ''' <summary>
    ''' Reads the stored checksum for the row given by the three codes, where zero codes leave out
    ''' their filter parameters. A NULL result is returned as 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Integer) As Integer Implements ITipoRecebimentoAceitoEmTipoVendaDAL._obterNoCheckSum

        Dim sql As String = TipoRecebimentoAceitoEmTipoVendaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoRecebimento, CdTipoVenda)

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoRecebimento <> 0 Then
            With comando
                .Parameters.Add("@CdTipoRecebimento", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If
        If CdTipoVenda <> 0 Then
            With comando
                .Parameters.Add("@CdTipoVenda", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If

        Try
            ' The scalar query runs once here to test for DBNull and again on the next branch to
            ' produce the value, so each non-null call runs it twice.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If
        Catch erro As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erro), erro)
        Catch erro As Exception
            Throw erro
        End Try

    End Function

    ''' <summary>
    ''' Runs the row checksum update for the row identified by the business object's codes, mapping
    ''' zero codes to NULL as _incluir does. IcSincronizado is not involved in this command.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO) Implements ITipoRecebimentoAceitoEmTipoVendaDAL._atualizarCheckSumDeRegistroPAF

        Dim comando As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With TipoRecebimentoAceitoEmTipoVendaBO
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoRecebimento <> 0 Then
                comando.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                comando.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If
            If .CdTipoVenda <> 0 Then
                comando.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda
            Else
                comando.Parameters("@Cd_TipoVenda").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()
        Catch erro As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erro), erro)
        Catch erro As Exception
            Throw erro
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, which takes no parameters. Like every command here, it
    ''' uses only the connection from BDados.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoRecebimentoAceitoEmTipoVendaDAL._atualizarCheckSumDeTabelaPAF

        Dim comando As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch erro As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erro), erro)
        Catch erro As Exception
            Throw erro
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the table validation query yields a value equal to zero, and False
    ''' for any other value.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoRecebimentoAceitoEmTipoVendaDAL._validarCheckSumDeTabelaPAF

        Dim sql As String = TipoRecebimentoAceitoEmTipoVendaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        Dim resultado As Boolean = False

        Try
            ' The scalar is compared numerically with 0, so a result of 0 gives True and a result
            ' of 2 gives False.
            If comando.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch erro As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erro), erro)
        Catch erro As Exception
            Throw erro
        End Try

    End Function

    ''' <summary>
    ''' Validates the checksum of one row. It returns True only when the validation query yields
    ''' zero, and otherwise keeps the default False of an unassigned Boolean.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO) As Boolean Implements ITipoRecebimentoAceitoEmTipoVendaDAL._validarCheckSumDeRegistroPAF

        ' The SQL text is fetched without the codes, so the same text is used whether or not each
        ' parameter below gets added.
        Dim sql As String = TipoRecebimentoAceitoEmTipoVendaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

        With TipoRecebimentoAceitoEmTipoVendaBO
            ' AddWithValue works out the SQL type from the .NET value, so a Byte CdTipoRecebimento
            ' is sent as tinyint rather than the Int used elsewhere. A code of zero adds no
            ' parameter at all.
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters.AddWithValue("@Cd_PessoaUsuaria", .CdPessoaUsuaria)
            End If
            If .CdTipoRecebimento <> 0 Then
                comando.Parameters.AddWithValue("@Cd_TipoRecebimento", .CdTipoRecebimento)
            End If
            If .CdTipoVenda <> 0 Then
                comando.Parameters.AddWithValue("@Cd_TipoVenda", .CdTipoVenda)
            End If
        End With

        Dim resultado As Boolean

        Try
            If comando.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch erro As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, erro), erro)
        Catch erro As Exception
            Throw erro
        End Try

    End Function

#Region "Obtenção de Comandos"

    ''' <summary>
    ''' Creates the INSERT command with all four parameters declared but left without values, for
    ''' _incluir to fill in.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = TipoRecebimentoAceitoEmTipoVendaDALSQL._consultarSQLInsert()

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        ' The fourth argument names a source column, which is used only when a data adapter binds
        ' rows; here the values are assigned directly. For the fixed-size Int and Bit types, the
        ' size argument has no effect.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        comando.Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return comando

    End Function

    ''' <summary>
    ''' Creates the UPDATE command with the same four parameters as the INSERT command, for _alterar
    ''' to fill in.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = TipoRecebimentoAceitoEmTipoVendaDALSQL._consultarSQLUpdate()

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        comando.Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return comando

    End Function

    ''' <summary>
    ''' Creates the DELETE command with the three key parameters declared. The key arguments it
    ''' receives are not used in building it.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Integer) As System.Data.Common.DbCommand

        Dim sql As String = TipoRecebimentoAceitoEmTipoVendaDALSQL._consultarSQLDelete()

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        comando.Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")

        Return comando

    End Function

    ''' <summary>
    ''' Creates the row checksum update command with the three key parameters, for
    ''' _atualizarCheckSumDeRegistroPAF to fill in.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = TipoRecebimentoAceitoEmTipoVendaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        comando.Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")

        Return comando

    End Function

    ''' <summary>
    ''' Creates the table checksum update command, which needs no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = TipoRecebimentoAceitoEmTipoVendaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Return New SqlClient.SqlCommand(sql, conexao)

    End Function
#End Region

End Class
