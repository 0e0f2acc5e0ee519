' Reads, tests, inserts, updates and deletes SQL Server rows keyed by a pair of integer codes,
' CdProdutoANP and CdUF, running SQL text supplied by ImpostoFecombustiveisDALSQL on the
' connection held by the caller's BancoDeDados. Each method builds a SqlCommand on that
' connection, binds its parameters, executes it, and turns any SqlException into an
' ExecuteSqlException carrying the merged command and error text, with the original as inner
' exception. The write methods take their commands from the private builders at the end, which
' declare the parameters that Incluir, Alterar and Excluir then fill by name. Readers are returned
' still open, so the caller must close one before running another command on the same connection,
' unless that connection allows multiple active result sets.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class ImpostoFecombustiveisDALSqlServer
    Implements IImpostoFecombustiveisDAL

#Region "Métodos de Consulta"

    ''' <summary>
    ''' A code of 0 means the parameter is never added. The SQL text built from the same two values
    ''' must therefore leave out a placeholder whose code is 0, or SQL Server fails because the
    ''' variable is undeclared.
    ''' </summary>
    Private Function Consultar(ByRef BDados As BancoDeDados, Optional ByVal CdProdutoANP As Integer = 0, Optional ByVal CdUF As Integer = 0) As DbDataReader Implements IImpostoFecombustiveisDAL._consultar
        Dim SQL As String = ImpostoFecombustiveisDALSQL._consultarSQLSelect(CdProdutoANP, CdUF)

        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdProdutoANP <> 0 Then
            With Cmd
                .Parameters.Add("@CdProdutoANP", SqlDbType.Int)
                .Parameters("@CdProdutoANP").Value = CdProdutoANP
            End With

        End If

        If CdUF <> 0 Then
            With Cmd
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With

        End If

        Try
            ' The open reader is handed to the caller, who owns it and must close it. The command
            ' is not disposed here.
            Return Cmd.ExecuteReader

        Catch ex As SqlException
            ' MergeSqlEParametro combines the command and the SqlException into the new message.
            ' The original exception is kept as the inner exception so its error numbers stay
            ' reachable.
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds parameters the same way as Consultar, including the rule that 0 means absent, but
    ''' takes its text from _obterSQLSelect. The ByRef codes are only read, never changed.
    ''' </summary>
    Private Function Obter(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer, ByRef CdUF As Integer) As DbDataReader Implements IImpostoFecombustiveisDAL._obter
        Dim SQL As String = ImpostoFecombustiveisDALSQL._obterSQLSelect(CdProdutoANP, CdUF)

        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdProdutoANP <> 0 Then
            With Cmd
                .Parameters.Add("@CdProdutoANP", SqlDbType.Int)
                .Parameters("@CdProdutoANP").Value = CdProdutoANP
            End With

        End If

        If CdUF <> 0 Then
            With Cmd
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With

        End If

        Try
            Return Cmd.ExecuteReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns whether the query yields a non-empty first value, using the same optional-parameter
    ''' rule as Consultar.
    ''' </summary>
    Private Function Existe(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer, ByRef CdUF As Integer) As Boolean Implements IImpostoFecombustiveisDAL._existe
        Dim SQL As String = ImpostoFecombustiveisDALSQL._existeSQLSelect(CdProdutoANP, CdUF)

        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdProdutoANP <> 0 Then
            With Cmd
                .Parameters.Add("@CdProdutoANP", SqlDbType.Int)
                .Parameters("@CdProdutoANP").Value = CdProdutoANP
            End With

        End If

        If CdUF <> 0 Then
            With Cmd
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With

        End If

        Dim Resultado As String
        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when there are
            ' no rows. That result is converted implicitly to String here.
            Resultado = Cmd.ExecuteScalar

            ' VB treats a Nothing string as equal to String.Empty. With no row, Nothing is
            ' converted and the method returns False. A row whose first value is 5 becomes "5" and
            ' returns True.
            If Resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos de Consulta"

    ''' <summary>
    ''' Runs a parameterless scalar query and converts its result implicitly to Integer. An empty
    ''' result (Nothing) converts to 0.
    ''' </summary>
    Private Function ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IImpostoFecombustiveisDAL._consultarIdentificador

        Dim SQL As String = ImpostoFecombustiveisDALSQL._consultarSQLSelectIdentificador()
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        Try
            Return Cmd.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds the optional codes as Consultar does and returns the scalar as an Integer.
    ''' </summary>
    Private Function ObterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer, ByRef CdUF As Integer) As Integer Implements IImpostoFecombustiveisDAL._obterNoCheckSum
        Dim SQL As String = ImpostoFecombustiveisDALSQL._obterNoCheckSumSQLSelect(CdProdutoANP, CdUF)

        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdProdutoANP <> 0 Then
            With Cmd
                .Parameters.Add("@CdProdutoANP", SqlDbType.Int)
                .Parameters("@CdProdutoANP").Value = CdProdutoANP
            End With

        End If

        If CdUF <> 0 Then
            With Cmd
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With

        End If

        Try
            ' The query runs twice. The first run only tests for a database NULL, which maps to 0.
            ' The value actually returned comes from the second run, so it reflects the table as
            ' it is at that moment.
            If IsDBNull(Cmd.ExecuteScalar) Then Return 0
            Return Cmd.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos de Efetivação"

    ''' <summary>
    ''' Fills the insert command built by _consultarComandoIncluir from the business object and
    ''' executes it. Parameter names must match the builder exactly, or the indexer lookup throws.
    ''' </summary>
    Private Sub Incluir(ByRef BDados As BancoDeDados, ByRef ImpostoFecombustiveisBO As ImpostoFecombustiveisBO) Implements IImpostoFecombustiveisDAL._incluir

        Dim ImpostoFecombustiveis As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ImpostoFecombustiveisBO
            ' For an Integer, Nothing means 0, so a code of 0 is stored as NULL. For example, CdUF
            ' = 0 sends DBNull for @Cd_UF.
            If (Not .CdProdutoANP = Nothing) Then
                ImpostoFecombustiveis.Parameters("@Cd_ProdutoANP").Value = .CdProdutoANP
            Else
                ImpostoFecombustiveis.Parameters("@Cd_ProdutoANP").Value = Convert.DBNull
            End If
            If (Not .CdUF = Nothing) Then
                ImpostoFecombustiveis.Parameters("@Cd_UF").Value = .CdUF
            Else
                ImpostoFecombustiveis.Parameters("@Cd_UF").Value = Convert.DBNull
            End If
            ' These three values become NULL only when they already hold DBNull. Any other value,
            ' including 0 or False, is sent as it is.
            If (Not IsDBNull(.IcSincronizado)) Then
                ImpostoFecombustiveis.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ImpostoFecombustiveis.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (Not IsDBNull(.VlEstadualSeProdutoNacional)) Then
                ImpostoFecombustiveis.Parameters("@Vl_EstadualSeProdutoNacional").Value = .VlEstadualSeProdutoNacional
            Else
                ImpostoFecombustiveis.Parameters("@Vl_EstadualSeProdutoNacional").Value = Convert.DBNull
            End If
            If (Not IsDBNull(.VlFederalSeProdutoNacional)) Then
                ImpostoFecombustiveis.Parameters("@Vl_FederalSeProdutoNacional").Value = .VlFederalSeProdutoNacional
            Else
                ImpostoFecombustiveis.Parameters("@Vl_FederalSeProdutoNacional").Value = Convert.DBNull
            End If
        End With

        Try
            ImpostoFecombustiveis.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(ImpostoFecombustiveis, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same binding rules as Incluir: zero codes are sent as NULL, and DBNull values are
    ''' sent as NULL. The only difference is that the command comes from _consultarComandoAtualizar.
    ''' </summary>
    Private Sub Alterar(ByRef BDados As BancoDeDados, ByRef ImpostoFecombustiveisBO As ImpostoFecombustiveisBO) Implements IImpostoFecombustiveisDAL._alterar
        Dim ImpostoFecombustiveis As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ImpostoFecombustiveisBO
            If (Not .CdProdutoANP = Nothing) Then
                ImpostoFecombustiveis.Parameters("@Cd_ProdutoANP").Value = .CdProdutoANP
            Else
                ImpostoFecombustiveis.Parameters("@Cd_ProdutoANP").Value = Convert.DBNull
            End If
            If (Not .CdUF = Nothing) Then
                ImpostoFecombustiveis.Parameters("@Cd_UF").Value = .CdUF
            Else
                ImpostoFecombustiveis.Parameters("@Cd_UF").Value = Convert.DBNull
            End If
            If (Not IsDBNull(.IcSincronizado)) Then
                ImpostoFecombustiveis.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ImpostoFecombustiveis.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (Not IsDBNull(.VlEstadualSeProdutoNacional)) Then
                ImpostoFecombustiveis.Parameters("@Vl_EstadualSeProdutoNacional").Value = .VlEstadualSeProdutoNacional
            Else
                ImpostoFecombustiveis.Parameters("@Vl_EstadualSeProdutoNacional").Value = Convert.DBNull
            End If
            If (Not IsDBNull(.VlFederalSeProdutoNacional)) Then
                ImpostoFecombustiveis.Parameters("@Vl_FederalSeProdutoNacional").Value = .VlFederalSeProdutoNacional
            Else
                ImpostoFecombustiveis.Parameters("@Vl_FederalSeProdutoNacional").Value = Convert.DBNull
            End If
        End With

        Try
            ImpostoFecombustiveis.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(ImpostoFecombustiveis, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Both codes are assigned unconditionally, so a 0 is sent as the value 0, not as NULL as
    ''' Incluir and Alterar would send it.
    ''' </summary>
    Private Sub Excluir(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer, ByRef CdUF As Integer) Implements IImpostoFecombustiveisDAL._excluir
        Dim ImpostoFecombustiveis As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdProdutoANP, CdUF)

        ImpostoFecombustiveis.Parameters("@Cd_ProdutoANP").Value = CdProdutoANP
        ImpostoFecombustiveis.Parameters("@Cd_UF").Value = CdUF

        Try
            ImpostoFecombustiveis.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(ImpostoFecombustiveis, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region



#Region "Métodos privados"

#Region "Obter comando para efetivação"

    ''' <summary>
    ''' Declares every parameter the insert text uses, and Incluir then sets their values by name.
    ''' The last argument names a source column, which only data adapters read. These commands are
    ''' executed directly, so the values set by callers are what is sent.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = ImpostoFecombustiveisDALSQL._consultarSQLInsert()

        Dim Cmd As New SqlCommand(SQL, conexao)

        With Cmd

            ' SqlClient ignores the size given for fixed-length types such as Int and Bit.
            .Parameters.Add("@Cd_ProdutoANP", SqlDbType.Int, 10, "Cd_ProdutoANP")
            .Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Vl_EstadualSeProdutoNacional", SqlDbType.Decimal, 15, "Vl_EstadualSeProdutoNacional")
            .Parameters.Add("@Vl_FederalSeProdutoNacional", SqlDbType.Decimal, 15, "Vl_FederalSeProdutoNacional")
        End With

        Return Cmd
    End Function

    ''' <summary>
    ''' Declares the same five parameters as the insert builder. The update text from
    ''' _consultarSQLUpdate must use exactly these names, and Alterar fills them.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String = ImpostoFecombustiveisDALSQL._consultarSQLUpdate()

        Dim Cmd As New SqlCommand(SQL, conexao)

        With Cmd

            .Parameters.Add("@Cd_ProdutoANP", SqlDbType.Int, 10, "Cd_ProdutoANP")
            .Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Vl_EstadualSeProdutoNacional", SqlDbType.Decimal, 15, "Vl_EstadualSeProdutoNacional")
            .Parameters.Add("@Vl_FederalSeProdutoNacional", SqlDbType.Decimal, 15, "Vl_FederalSeProdutoNacional")
        End With

        Return Cmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters that the delete text uses. Excluir assigns their values
    ''' after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdProdutoANP As Integer, ByRef CdUF As Integer) As DbCommand
        Dim SQL As String = ImpostoFecombustiveisDALSQL._consultarSQLDelete()

        Dim Cmd As New SqlCommand(SQL, conexao)

        With Cmd

            .Parameters.Add("@Cd_ProdutoANP", SqlDbType.Int, 10, "Cd_ProdutoANP")
            .Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
        End With

        Return Cmd
    End Function

#End Region

#End Region

End Class
