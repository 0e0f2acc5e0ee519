' Implements IParametroTEFDAL against SQL Server for the ParametroTEF table, whose rows are
' addressed by IdCliente and IdTefHouse and carry a DsLoja text. Each method takes its SQL text
' from ParametroTEFDALSQL, builds a SqlCommand on BDados.Conexao, binds parameters and runs it.
' Reads return an open reader or a scalar, while inclusion, update and deletion get commands with
' predeclared parameters from the private builders in the "Comandos" region. Every SqlException is
' rethrown as ExecuteSqlException, built from the failing command and the original error, which
' stays as the inner exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class ParametroTEFDALSqlServer
    Implements IParametroTEFDAL

#Region "Consultar"
    ''' <summary>Consultar uma busca na tabela ParametroTEF</summary>
    Private Function _consultar(ByRef BDados As BancoDeDados _
                                        , Optional ByVal IdCliente As Integer = 0 _
                                        , Optional ByVal IdTefHouse As Integer = 0 _
                                        , Optional DsLoja As String = "") As System.Data.Common.DbDataReader Implements IParametroTEFDAL._consultar
        ' The SQL builder receives the same three arguments as the binding below, so the
        ' placeholders in its text must match the parameters added here. A placeholder with no
        ' parameter makes SQL Server reject the command.
        Dim SQLSelect As String = ParametroTEFDALSQL._consultarSQLSelect(IdCliente, IdTefHouse, DsLoja)

        Dim Consulta As New SqlCommand(SQLSelect, BDados.Conexao)

        ' Binds only non-zero values. For example, IdCliente = 5 with IdTefHouse = 0 adds just
        ' @IdCliente.
        If IdCliente <> 0 Then
            With Consulta
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        If IdTefHouse <> 0 Then
            With Consulta
                .Parameters.Add("@IdTefHouse", SqlDbType.Int)
                .Parameters("@IdTefHouse").Value = IdTefHouse
            End With
        End If

        If Not (DsLoja = String.Empty) Then
            With Consulta
                .Parameters.Add("@DsLoja", SqlDbType.VarChar)
                .Parameters("@DsLoja").Value = DsLoja
            End With
        End If

        Try
            ' The reader stays open on the shared connection, and the caller must close it before
            ' that connection runs another command.
            Return Consulta.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consulta, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Reads by the two ids, using the same skip-on-zero binding as _consultar. It returns an open
    ''' reader that the caller owns.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As System.Data.Common.DbDataReader Implements IParametroTEFDAL._obter
        Dim SQLSelect As String = ParametroTEFDALSQL._obterSQLSelect(IdCliente, IdTefHouse)
        Dim Consulta As New SqlCommand(SQLSelect, BDados.Conexao)

        If IdCliente <> 0 Then
            With Consulta
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        If IdTefHouse <> 0 Then
            With Consulta
                .Parameters.Add("@IdTefHouse", SqlDbType.Int)
                .Parameters("@IdTefHouse").Value = IdTefHouse
            End With
        End If


        Try
            Return Consulta.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consulta, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Incluir"
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroTEFBO As ParametroTEFBO) Implements IParametroTEFDAL._incluir
        ' The command comes with all three parameters already declared, so only their values are
        ' set here.
        Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ParametroTEFBO
            ' A missing DsLoja is stored as an empty string, not as NULL.
            If Not (.DsLoja Is Nothing) Then
                comando.Parameters("@DsLoja").Value = .DsLoja
            Else
                comando.Parameters("@DsLoja").Value = String.Empty
            End If

            ' A zero id is written as a database NULL rather than 0, so 0 never reaches the column
            ' through this path.
            If .IdCliente <> 0 Then
                comando.Parameters("@IdCliente").Value = .IdCliente
            Else
                comando.Parameters("@IdCliente").Value = System.Convert.DBNull
            End If

            If .IdTefHouse <> 0 Then
                comando.Parameters("@IdTefHouse").Value = .IdTefHouse
            Else
                comando.Parameters("@IdTefHouse").Value = System.Convert.DBNull
            End If

        End With

        Try
            comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'Incluir
#End Region

#Region "Alterar"
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroTEFBO As ParametroTEFBO) Implements IParametroTEFDAL._alterar
        ' Uses the same value rules as _incluir: Nothing becomes an empty DsLoja, and zero ids
        ' become NULL. Both ids and DsLoja are bound, and the UPDATE text decides which of them
        ' select the row.
        Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ParametroTEFBO
            If Not (.DsLoja Is Nothing) Then
                comando.Parameters("@DsLoja").Value = .DsLoja
            Else
                comando.Parameters("@DsLoja").Value = String.Empty
            End If

            If .IdCliente <> 0 Then
                comando.Parameters("@IdCliente").Value = .IdCliente
            Else
                comando.Parameters("@IdCliente").Value = System.Convert.DBNull
            End If

            If .IdTefHouse <> 0 Then
                comando.Parameters("@IdTefHouse").Value = .IdTefHouse
            Else
                comando.Parameters("@IdTefHouse").Value = System.Convert.DBNull
            End If

        End With

        Try
            comando.ExecuteNonQuery()

        Catch ex As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub 'Alterar
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Unlike the insert and update, both ids are always bound as given, so a zero is sent as 0 and
    ''' not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) Implements IParametroTEFDAL._excluir
        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, IdCliente, IdTefHouse)
        comando.Parameters("@IdCliente").Value = IdCliente
        comando.Parameters("@IdTefHouse").Value = IdTefHouse
        Try
            comando.ExecuteNonQuery()

        Catch ex As SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try

    End Sub 'Excluir
#End Region

#Region "Select Auxiliares"
    ''' <summary>
    ''' Returns True when the scalar query yields a non-empty value for the given ids. The ids are
    ''' bound with the same skip-on-zero rule as the other reads.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As Boolean Implements IParametroTEFDAL._existe
        Dim SQLSelect As String = ParametroTEFDALSQL._existeSQLSelect(IdCliente, IdTefHouse)
        Dim Consulta As New SqlCommand(SQLSelect, BDados.Conexao)
        Dim existe As String
        If IdCliente <> 0 Then
            With Consulta
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        If IdTefHouse <> 0 Then
            With Consulta
                .Parameters.Add("@IdTefHouse", SqlDbType.Int)
                .Parameters("@IdTefHouse").Value = IdTefHouse
            End With
        End If

        Try
            ' The scalar result is converted to String implicitly. When no row matches,
            ' ExecuteScalar gives Nothing, and VB's string comparison treats Nothing as equal to
            ' String.Empty, so the method returns False.
            existe = Consulta.ExecuteScalar()

            If existe <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consulta, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and converts its scalar result to Integer
    ''' implicitly on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroTEFDAL._consultarIdentificador
        Dim SQLSelect As String = ParametroTEFDALSQL._consultarSQLSelectIdentificador()
        Dim Consulta As New SqlCommand(SQLSelect, BDados.Conexao)

        Try
            Return Consulta.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consulta, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns the scalar from the checksum query for the given ids, or 0 when the database returns
    ''' NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As Integer Implements IParametroTEFDAL._obterNoCheckSum
        Dim SQLSelect As String = ParametroTEFDALSQL._obterNoCheckSumSQLSelect(IdCliente, IdTefHouse)
        Dim Consulta As New SqlCommand(SQLSelect, BDados.Conexao)

        If IdCliente <> 0 Then
            With Consulta
                .Parameters.Add("@IdCliente", SqlDbType.Int)
                .Parameters("@IdCliente").Value = IdCliente
            End With
        End If

        If IdTefHouse <> 0 Then
            With Consulta
                .Parameters.Add("@IdTefHouse", SqlDbType.Int)
                .Parameters("@IdTefHouse").Value = IdTefHouse
            End With
        End If


        Try
            ' The query runs once to test for DBNull and again to produce the value, so both
            ' executions hit the database.
            If IsDBNull(Consulta.ExecuteScalar) Then
                Return 0
            Else
                Return Consulta.ExecuteScalar()
            End If


        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Consulta, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Comandos"
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQLInsert As String = ParametroTEFDALSQL._consultarSQLInsert()

        Dim Consulta As New SqlCommand(SQLInsert, conexao)

        With Consulta

            .Parameters.Add("@DsLoja", SqlDbType.VarChar, 20, "DsLoja")
            .Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
            .Parameters.Add("@IdTefHouse", SqlDbType.Int, 10, "IdTefHouse")

        End With

        Return Consulta
    End Function

    ''' <summary>
    ''' Builds the UPDATE command with the same three parameter names and types as the insert, which
    ''' _alterar relies on when it sets their values.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQLUpdate As String = ParametroTEFDALSQL._consultarSQLUpdate()
        Dim Consulta As New SqlCommand(SQLUpdate, conexao)

        With Consulta
            .Parameters.Add("@DsLoja", SqlDbType.VarChar, 20, "DsLoja")
            .Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
            .Parameters.Add("@IdTefHouse", SqlDbType.Int, 10, "IdTefHouse")

        End With

        Return Consulta
    End Function

    ''' <summary>
    ''' The ids are accepted here but not used, because the DELETE text takes no arguments. _excluir
    ''' assigns the parameter values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As DbCommand
        Dim SQLDelete As String = ParametroTEFDALSQL._consultarSQLDelete
        Dim Consulta As New SqlCommand(SQLDelete, conexao)

        With Consulta
            .Parameters.Add("@IdCliente", SqlDbType.Int, 10, "IdCliente")
            .Parameters.Add("@IdTefHouse", SqlDbType.Int, 10, "IdTefHouse")
        End With

        Return Consulta
    End Function
#End Region
End Class
