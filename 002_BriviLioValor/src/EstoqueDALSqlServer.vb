' Adds further queries to EstoqueDALSqlServer: scalar lookups, three readers filtered by user and
' date range, and a stored-procedure call that returns a product's stock quantity. Every
' SqlException is wrapped as an ExecuteSqlException, as in the other part of the class.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class EstoqueDALSqlServer

    ''' <summary>
    ''' Runs a parameterless scalar query. The result is implicitly converted to Integer, so an
    ''' empty result set (Nothing) comes back as 0.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEstoqueDAL._consultarIdentificador
        Dim SQL As String = EstoqueDALSQL._consultarSQLSelectIdentificador()
        Dim sc As SqlCommand = New SqlCommand(SQL, BDados.Conexao)

        Try
            Return sc.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Uses the same optional-key parameter rules as _consultar. The value returned is the scalar
    ''' result converted to Integer.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef CdTipoKardex As Integer, ByRef DtMovimento As DateTime) As Integer Implements IEstoqueDAL._obterNoCheckSum
        Dim SQL As String = EstoqueDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto, CdTipoKardex, DtMovimento)

        Dim sc As New SqlCommand(SQL, BDados.Conexao)
        If Not (CdPessoaUsuaria = Nothing) Then
            With sc
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not (CdProduto = Nothing) Then
            With sc
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If Not (CdTipoKardex = Nothing) Then
            With sc
                .Parameters.Add("@CdTipoKardex", SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If

        If Not (DtMovimento = Nothing) Then
            With sc
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If

        Try
            ' The query runs once to test for DBNull, which is returned as 0. Otherwise it runs a
            ' second time, and that second result is what gets returned. An empty result set
            ' yields Nothing, which passes the test and then converts to 0.
            If (IsDBNull(sc.ExecuteScalar())) Then
                Return 0
            Else
                Return sc.ExecuteScalar()
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Both parameters are always added, so this text has no optional filters. SqlDbType.Date sends
    ''' only the date part of DtEstoque.
    ''' </summary>
    Function _registro88STES(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtEstoque As Date) As Data.Common.DbDataReader Implements IEstoqueDAL._registro88STES
        Dim SQL As String = EstoqueDALSQL._registro88STESSQL()

        Dim sc As New SqlCommand(SQL, BDados.Conexao)
        With sc
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With sc
            .Parameters.Add("@DtEstoque", SqlDbType.Date)
            .Parameters("@DtEstoque").Value = DtEstoque
        End With

        Try
            Return sc.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same pattern with an inclusive-or-exclusive range left to the SQL text. Both dates are sent
    ''' as SqlDbType.Date, so any time of day is dropped.
    ''' </summary>
    Function _registro88EAN(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader Implements IEstoqueDAL._registro88EAN
        Dim SQL As String = EstoqueDALSQL._registro88EANSQL()

        Dim sc As New SqlCommand(SQL, BDados.Conexao)
        With sc
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With sc
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With sc
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            Return sc.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Same user-and-date-range parameters as _registro88EAN, but the text comes from
    ''' _regisIcmsStdoEstoqueSQL. The caller must close the returned reader.
    ''' </summary>
    Function _regisIcmsStdoEstoque(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader Implements IEstoqueDAL._regisIcmsStdoEstoque
        Dim SQL As String = EstoqueDALSQL._regisIcmsStdoEstoqueSQL

        Dim sc As New SqlCommand(SQL, BDados.Conexao)
        With sc
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With sc
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With sc
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            Return sc.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Calls the stored procedure Estoque_AtualizarEstoquePorProduto. It reads back three output
    ''' parameters: a quantity, a return code and an error text.
    ''' </summary>
    Function _contultarEstoquePorProduto(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer) As Decimal Implements IEstoqueDAL._contultarEstoquePorProduto
        Dim sc As SqlCommand = New SqlCommand("Estoque_AtualizarEstoquePorProduto", BDados.Conexao)
        sc.CommandType = System.Data.CommandType.StoredProcedure

        sc.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
        sc.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        sc.Parameters.Add("@Cd_Produto", SqlDbType.Int).Direction = ParameterDirection.Input
        sc.Parameters("@Cd_Produto").Value = CdProduto
        sc.Parameters.Add("@Qt_Estoque", SqlDbType.Int).Direction = ParameterDirection.Output
        sc.Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
        sc.Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output

        Try
            ' ExecuteScalar is used only to run the procedure. Output parameter values are
            ' available once it returns.
            sc.ExecuteScalar()
            ' A positive return code becomes a plain Exception carrying @Ds_Erro as its message.
            ' For example, a return code of 1 throws that text, and the Catch below rethrows it
            ' without an ExecuteSqlException wrapper.
            If (sc.Parameters("@No_Retorno").Value > 0) Then
                Throw New Exception(sc.Parameters("@Ds_Erro").Value.ToString)
            End If
            ' @Qt_Estoque is declared as Int, so the Decimal returned here never has a fractional
            ' part.
            Return sc.Parameters("@Qt_Estoque").Value
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sc, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
