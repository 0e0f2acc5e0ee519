' SQL Server data access for records keyed by four integer codes (cost centre of client, client,
' user person, product) that also carry a sync flag and a quantity. Read methods get SQL text from
' ProdutoPermitidoCentroDeCustoClienteDALSQL, passing the same codes, and then bind a parameter
' only for each code that is not zero. Write methods first get a command from a private builder
' that declares the parameters, then fill the values from the BO or the key arguments. Every
' command runs on the caller's BDados.Conexao. Each SqlException is rethrown as
' ExecuteSqlException, carrying the SQL and parameter text merged by
' Conversor.ParaString.MergeSqlEParametro.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Holds no fields, so each call depends only on its arguments and on the connection state the
''' caller supplies.
''' </summary>
Public Class ProdutoPermitidoCentroDeCustoClienteDALSqlServer
    Implements IProdutoPermitidoCentroDeCustoClienteDAL

'Consultar
#Region "_consultar"
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCentroDeCustoCliente As Integer = 0, Optional ByVal CdCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As System.Data.Common.DbDataReader Implements IProdutoPermitidoCentroDeCustoClienteDAL._consultar

        Dim strSQLSelect As String

        strSQLSelect = ProdutoPermitidoCentroDeCustoClienteDALSQL._consultarSQLSelect(CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, CdProduto)

        Dim cmdX As New SqlCommand(strSQLSelect, BDados.Conexao)

        ' Because zero is the "absent" marker, a real code of 0 can never be used as a filter.
        If CdCentroDeCustoCliente <> 0 Then
            With cmdX
                .Parameters.Add("@CdCentroDeCustoCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCentroDeCustoCliente").Value = CdCentroDeCustoCliente
            End With
        End If

        If CdCliente <> 0 Then
            With cmdX
                .Parameters.Add("@CdCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdX
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cmdX
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            Dim dtrX As SqlDataReader

            ' The reader is returned open and is not closed here. The caller owns it and must
            ' close it before running another command on the same connection, unless that
            ' connection allows multiple active result sets.
            dtrX = cmdX.ExecuteReader

            'Retorna o DataReader contendo o objeto solicitado
            Return dtrX

        Catch ex As SqlException
            ' Keeps the original SqlException as the inner exception and adds the command text and
            ' bound values to help diagnose the failing statement.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdX, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

'Obter
#Region "_obter"
    ''' <summary>
    ''' Binds filters the same way as _consultar, with 0 skipping a code, but takes its text from
    ''' _obterSQLSelect. The ByRef arguments are only read, never written back.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As System.Data.Common.DbDataReader Implements IProdutoPermitidoCentroDeCustoClienteDAL._obter
        Dim strSQLSelect As String

        strSQLSelect = ProdutoPermitidoCentroDeCustoClienteDALSQL._obterSQLSelect(CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, CdProduto)

        Dim cmdX As New SqlCommand(strSQLSelect, BDados.Conexao)

        If CdCentroDeCustoCliente <> 0 Then
            With cmdX
                .Parameters.Add("@CdCentroDeCustoCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCentroDeCustoCliente").Value = CdCentroDeCustoCliente
            End With
        End If

        If CdCliente <> 0 Then
            With cmdX
                .Parameters.Add("@CdCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdX
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cmdX
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            Dim dtrX As SqlDataReader

            ' As in _consultar, the open reader passes to the caller, who must close it.
            dtrX = cmdX.ExecuteReader

            Return dtrX

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdX, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

'Incluir
#Region "_incluir"
    ''' <summary>
    ''' Builds the insert command and maps each BO property onto its parameter. A NULL is sent in
    ''' place of a value when the property is missing by the tests below.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO) Implements IProdutoPermitidoCentroDeCustoClienteDAL._incluir
        Dim cmdX As DbCommand


        cmdX = _consultarComandoIncluir(BDados.Conexao)
        With ProdutoPermitidoCentroDeCustoClienteBO
            ' Comparing with Nothing tests against the type's default value. A numeric code of 0
            ' therefore goes to the database as NULL rather than 0.
            If .CdCentroDeCustoCliente <> Nothing Then
                cmdX.Parameters("@Cd_CentroDeCustoCliente").Value = .CdCentroDeCustoCliente
            Else
                cmdX.Parameters("@Cd_CentroDeCustoCliente").Value = Convert.DBNull
            End If
            If .CdCliente <> Nothing Then
                cmdX.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                cmdX.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                cmdX.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdX.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                cmdX.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmdX.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            ' IsDBNull is true only when the property holds DBNull.Value. Any other value,
            ' including False or 0, is sent as is.
            If Not IsDBNull(.IcSincronizado) Then
                cmdX.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdX.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtUnidade) Then
                cmdX.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                cmdX.Parameters("@Qt_Unidade").Value = Convert.DBNull
            End If
        End With

        'Executa o comando SQL
        Try
            ' The affected-row count is discarded, so the method gives no sign of how many rows
            ' were inserted.
            cmdX.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdX, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

'Alterar
#Region "_alterar"
    ''' <summary>
    ''' Mirrors _incluir step for step, with the same default-to-NULL and DBNull rules. It differs
    ''' only in taking its command from _consultarComandoAtualizar. Both the key codes and the data
    ''' fields are bound from the BO's current values.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO) Implements IProdutoPermitidoCentroDeCustoClienteDAL._alterar
        Dim cmdX As DbCommand
        cmdX = _consultarComandoAtualizar(BDados.Conexao)
        With ProdutoPermitidoCentroDeCustoClienteBO
            If .CdCentroDeCustoCliente <> Nothing Then
                cmdX.Parameters("@Cd_CentroDeCustoCliente").Value = .CdCentroDeCustoCliente
            Else
                cmdX.Parameters("@Cd_CentroDeCustoCliente").Value = Convert.DBNull
            End If

            If .CdCliente <> Nothing Then
                cmdX.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                cmdX.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                cmdX.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdX.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdProduto <> Nothing Then
                cmdX.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmdX.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmdX.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdX.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtUnidade) Then
                cmdX.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                cmdX.Parameters("@Qt_Unidade").Value = Convert.DBNull
            End If

        End With

        'Executa o comando SQL

        Try
            ' The row count is not checked, so an update that matches no row finishes without an
            ' error.
            cmdX.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdX, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

'Excluir
#Region "_excluir"
    ''' <summary>
    ''' Fills the four key parameters straight from the arguments. Unlike insert and update, it
    ''' never substitutes NULL, so a code of 0 is sent as the value 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) Implements IProdutoPermitidoCentroDeCustoClienteDAL._excluir
        Dim cmdX As DbCommand

        ' The builder declares the parameters but leaves their values unset. The four assignments
        ' that follow must cover every one of them, or SqlClient rejects the command for a missing
        ' parameter value.
        cmdX = _consultarComandoExcluir(BDados.Conexao, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, CdProduto)

        cmdX.Parameters("@Cd_CentroDeCustoCliente").Value = CdCentroDeCustoCliente
        cmdX.Parameters("@Cd_Cliente").Value = CdCliente
        cmdX.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmdX.Parameters("@Cd_Produto").Value = CdProduto


        'Executa o comando SQL
        Try
            cmdX.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdX, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Reports whether the filtered query returns a non-empty first value. Filters are bound with
    ''' the same zero-skipping rule as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean Implements IProdutoPermitidoCentroDeCustoClienteDAL._existe
        Dim strSQLSelect As String
        Dim strAux As String

        strSQLSelect = ProdutoPermitidoCentroDeCustoClienteDALSQL._existeSQLSelect(CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, CdProduto)

        Dim cmdX As New SqlCommand(strSQLSelect, BDados.Conexao)

        If CdCentroDeCustoCliente <> 0 Then
            With cmdX
                .Parameters.Add("@CdCentroDeCustoCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCentroDeCustoCliente").Value = CdCentroDeCustoCliente
            End With
        End If

        If CdCliente <> 0 Then
            With cmdX
                .Parameters.Add("@CdCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdX
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cmdX
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when there are
            ' no rows. The result is converted implicitly to String.
            strAux = cmdX.ExecuteScalar

            ' In Visual Basic, a Nothing string compares equal to String.Empty. So no rows gives
            ' False, while a first value of 7 becomes "7" and gives True.
            If strAux <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdX, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "_consultarIdentificador"
    ''' <summary>
    ''' Runs a parameterless query and returns its scalar converted implicitly to Integer. If the
    ''' query returns no rows, the result is Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IProdutoPermitidoCentroDeCustoClienteDAL._consultarIdentificador
        Dim strSQLSelect As String

        strSQLSelect = ProdutoPermitidoCentroDeCustoClienteDALSQL._consultarSQLSelectIdentificador()

        Dim cmdX As New SqlCommand(strSQLSelect, BDados.Conexao)

        Try


            Return cmdX.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdX, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "_obterNoCheckSum"
    ''' <summary>
    ''' Returns an integer from the filtered query, with 0 standing in for a NULL result. Filters
    ''' are bound with the same zero-skipping rule as the other reads.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer Implements IProdutoPermitidoCentroDeCustoClienteDAL._obterNoCheckSum
        Dim strSQLSelect As String

        strSQLSelect = ProdutoPermitidoCentroDeCustoClienteDALSQL._obterNoCheckSumSQLSelect(CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, CdProduto)

        Dim cmdX As New SqlCommand(strSQLSelect, BDados.Conexao)
        If CdCentroDeCustoCliente <> 0 Then
            With cmdX
                .Parameters.Add("@CdCentroDeCustoCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCentroDeCustoCliente").Value = CdCentroDeCustoCliente
            End With
        End If

        If CdCliente <> 0 Then
            With cmdX
                .Parameters.Add("@CdCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdX
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cmdX
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            ' The query runs twice, once for the DBNull test and again for the returned value, so
            ' the two reads can see different data. With no rows, the first call yields Nothing,
            ' which is not DBNull, and the second Nothing converts to 0.
            If IsDBNull(cmdX.ExecuteScalar) Then
                Return 0
            Else
                Return cmdX.ExecuteScalar
            End If


        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdX, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "_consultarComandoIncluir"
    ''' <summary>
    ''' Declares all six parameters, with their database types and source column names, but assigns
    ''' no values. _incluir must set each one before execution.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strSQLComando As String
        Dim cmdX As SqlCommand

        'Define o comando SQL
        strSQLComando = ProdutoPermitidoCentroDeCustoClienteDALSQL._consultarSQLInsert()

        'Cria o comando
        cmdX = New SqlCommand(strSQLComando, conexao)

        'Cria os campos de parâmetro do comando
        With cmdX
            ' The size argument has no effect on fixed-length types such as Int and Bit. The
            ' source column name matters only when the command is used with a data adapter.
            .Parameters.Add("@Cd_CentroDeCustoCliente", System.Data.SqlDbType.Int, 10, "Cd_CentroDeCustoCliente")
            .Parameters.Add("@Cd_Cliente", System.Data.SqlDbType.Int, 10, "Cd_Cliente")
            .Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", System.Data.SqlDbType.Int, 10, "Cd_Produto")
            .Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Qt_Unidade", System.Data.SqlDbType.Decimal, 15, "Qt_Unidade")
        End With

        'Retorna o comando
        Return cmdX
    End Function
#End Region
#Region "_consultarComandoAtualizar"
    ''' <summary>
    ''' Must declare exactly the same parameter names as the insert builder, because _alterar uses
    ''' the same six assignments on the command it returns.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strSQLComando As String
        Dim cmdX As SqlCommand

        'Define o comando SQL
        strSQLComando = ProdutoPermitidoCentroDeCustoClienteDALSQL._consultarSQLUpdate()

        'Cria o comando
        cmdX = New SqlCommand(strSQLComando, conexao)

        'Cria os campos de parâmetro do comando
        With cmdX
            .Parameters.Add("@Cd_CentroDeCustoCliente", System.Data.SqlDbType.Int, 10, "Cd_CentroDeCustoCliente")
            .Parameters.Add("@Cd_Cliente", System.Data.SqlDbType.Int, 10, "Cd_Cliente")
            .Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", System.Data.SqlDbType.Int, 10, "Cd_Produto")
            .Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Qt_Unidade", System.Data.SqlDbType.Decimal, 15, "Qt_Unidade")
        End With

        'Retorna o comando
        Return cmdX
    End Function
#End Region

#Region "_consultarComandoExcluir"
    ''' <summary>
    ''' Declares only the four key parameters, which _excluir fills right after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbCommand
        Dim strSQLComando As String
        Dim cmdX As SqlCommand

        'Define o comando SQL
        strSQLComando = ProdutoPermitidoCentroDeCustoClienteDALSQL._consultarSQLDelete()

        'Cria o comando
        cmdX = New SqlCommand(strSQLComando, conexao)

        'Cria os campos de parâmetro do comando
        With cmdX
            .Parameters.Add("@Cd_CentroDeCustoCliente", System.Data.SqlDbType.Int, 10, "Cd_CentroDeCustoCliente")
            .Parameters.Add("@Cd_Cliente", System.Data.SqlDbType.Int, 10, "Cd_Cliente")
            .Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", System.Data.SqlDbType.Int, 10, "Cd_Produto")


        End With

        'Retorna o comando
        Return cmdX
    End Function
#End Region
End Class
