' Reads and writes AdministradoraCartaoEDI rows on SQL Server through the connection held by a
' BancoDeDados, as the SQL Server implementation of IAdministradoraCartaoEDIDAL. Each method takes
' its SQL text from AdministradoraCartaoEDIDALSQL, binds the values it was given as typed
' SqlClient parameters, and runs the command on that shared connection, so the connection must
' already be open. Insert, update and delete get their commands from the private builders at the
' end, which declare the parameters before the calling method fills them. Any SqlException is
' wrapped in an ExecuteSqlException whose message merges the command text with its parameters.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient
Imports System.Data
Imports System.Transactions
Imports System.Data.Common
''' <summary>
''' Classe de acesso a camada de dados de AdministradoraCartaoEDI
''' para o SqlServer
''' </summary>
Public Class AdministradoraCartaoEDIDALSqlServer
    Implements IAdministradoraCartaoEDIDAL

    ''' <summary>
    ''' Consultar os dados de AdministradoraCartaoEDI de acordo com os parametros passados
    ''' </summary>
    Private Function IAdministradoraCartaoEDIDAL_Consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraCartaoEDI As Integer = Nothing, Optional ByVal NmAdministradoraCartaoEDI As String = "") As System.Data.Common.DbDataReader _
        Implements IAdministradoraCartaoEDIDAL._consultar
            
        ' Both filter arguments go to the SQL builder, so the statement text and the parameters
        ' bound below depend on the same inputs.
        Dim sql As String

        sql = AdministradoraCartaoEDIDALSQL._consultarSQLSelect( _
        CdAdministradoraCartaoEDI, NmAdministradoraCartaoEDI)

        Dim comando As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

        ' An Integer compared with Nothing is compared with 0, so a code of 0 means no code filter
        ' and @CdAdministradoraCartaoEDI is not bound.
        If CdAdministradoraCartaoEDI <> Nothing Then
            With comando
                .Parameters.Add("@CdAdministradoraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
            End With
        End If

        ' A blank or whitespace-only name adds no name filter, while a name with surrounding
        ' spaces such as " X " is bound as given, untrimmed.
        If NmAdministradoraCartaoEDI.Trim <> "" Then
            With comando
                .Parameters.Add("@NmAdministradoraCartaoEDI", SqlDbType.VarChar)
                .Parameters("@NmAdministradoraCartaoEDI").Value = NmAdministradoraCartaoEDI
            End With
        End If


        ' The reader is returned still open on the shared connection, so the caller must read and
        ' close it, and until then that connection cannot run another command unless multiple
        ' active result sets are enabled.
        Try
            Return comando.ExecuteReader()
        Catch ex As SqlException
            ' MergeSqlEParametro receives the command so the error message can show the statement
            ' with its bound values; the original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Obter os dados de AdministradoraCartaoEDI pelo codigo
    ''' </summary>
    Private Function IAdministradoraCartaoEDIDAL_Obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer) As System.Data.Common.DbDataReader Implements IAdministradoraCartaoEDIDAL._obter
        Dim sql As String

        sql = AdministradoraCartaoEDIDALSQL._obterSQLSelect(CdAdministradoraCartaoEDI)

        Dim comando As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

        ' Same rule as in the lookup: a code of 0 binds no parameter.
        If CdAdministradoraCartaoEDI <> Nothing Then
            With comando
                .Parameters.Add("@CdAdministradoraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
            End With
        End If

        Try
            Return comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inclusao 
    ''' </summary>
    Private Sub IAdministradoraCartaoEDIDAL_Incluir(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO) Implements IAdministradoraCartaoEDIDAL._incluir

        Dim Comando As DbCommand
        ' The builder has already declared all three parameters, so the steps below only set their
        ' values by name.
        Comando = _consultarComandoIncluir(BDados.Conexao)

        With AdministradoraCartaoEDIBO
            ' A code of 0 is sent as DBNull rather than as 0.
            If .CdAdministradoraCartaoEDI <> Nothing Then
                Comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = .CdAdministradoraCartaoEDI
            Else
                Comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' A Nothing name becomes DBNull, but an empty string is sent as an empty string.
            If Not .NmAdministradoraCartaoEDI Is Nothing Then
                Comando.Parameters("@Nm_AdministradoraCartaoEDI").Value = .NmAdministradoraCartaoEDI
            Else
                Comando.Parameters("@Nm_AdministradoraCartaoEDI").Value = Convert.DBNull
            End If

        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Alteracao de AdministradoraCartaoEDI
    ''' </summary>
    Private Sub IAdministradoraCartaoEDIDAL_Alterar(ByRef BDados As BancoDeDados, ByRef AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO) Implements IAdministradoraCartaoEDIDAL._alterar
        Dim Comando As DbCommand
        ' The update command declares the same parameter names as the insert command, so the
        ' values are filled exactly as in Incluir.
        Comando = _consultarComandoAtualizar(BDados.Conexao)

        With AdministradoraCartaoEDIBO
            ' As in the insert, a code of 0 is sent as DBNull.
            If .CdAdministradoraCartaoEDI <> Nothing Then
                Comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = .CdAdministradoraCartaoEDI
            Else
                Comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not .NmAdministradoraCartaoEDI Is Nothing Then
                Comando.Parameters("@Nm_AdministradoraCartaoEDI").Value = .NmAdministradoraCartaoEDI
            Else
                Comando.Parameters("@Nm_AdministradoraCartaoEDI").Value = Convert.DBNull
            End If

        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Exclusao de AdministradoraCartaoEDI
    ''' </summary>
    Private Sub IAdministradoraCartaoEDIDAL_Excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer) Implements IAdministradoraCartaoEDIDAL._excluir
        Dim Comando As DbCommand
        ' The builder only declares the key parameter; its value is assigned on the next step.
        Comando = _consultarComandoExcluir(BDados.Conexao, CdAdministradoraCartaoEDI)
        ' Unlike the other methods, the code is bound without a check, so 0 is sent as 0.
        Comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verficacao de existencia de AdministradoraCartaoEDI
    ''' </summary>
    Private Function IAdministradoraCartaoEDIDAL_Existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer) As Boolean Implements IAdministradoraCartaoEDIDAL._existe

        Dim sql As String
        sql = AdministradoraCartaoEDIDALSQL._existeSQLSelect(CdAdministradoraCartaoEDI)

        Dim comando As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        If CdAdministradoraCartaoEDI <> Nothing Then
            With comando
                .Parameters.Add("@CdAdministradoraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
            End With
        End If

        Try
            Dim jaExiste As String
            ' ExecuteScalar gives Nothing when the query returns no row, and in Visual Basic
            ' Nothing compared with String.Empty counts as equal, so no row yields False while any
            ' non-empty first value, for example "1", yields True.
            jaExiste = comando.ExecuteScalar
            If jaExiste <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and returns its first column of the first row,
    ''' converted to Integer on return.
    ''' </summary>
    Private Function IAdministradoraCartaoEDIDAL_ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAdministradoraCartaoEDIDAL._consultarIdentificador

        Dim Sql As String
        Sql = AdministradoraCartaoEDIDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(Sql, DirectCast(BDados.Conexao, SqlConnection))

        Try
            Return comando.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function IAdministradoraCartaoEDIDAL_ObterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer) As Integer Implements IAdministradoraCartaoEDIDAL._obterNoCheckSum
        Dim sql As String

        sql = AdministradoraCartaoEDIDALSQL._obterNoCheckSumSQLSelect(CdAdministradoraCartaoEDI)

        Dim comando As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

        If CdAdministradoraCartaoEDI <> Nothing Then
            With comando
                .Parameters.Add("@CdAdministradoraCartaoEDI", SqlDbType.Int)
                .Parameters("@CdAdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
            End With
        End If

        Try
            ' The scalar query runs once to test for DBNull and again to get the value returned,
            ' so a NULL result gives 0 and a result of 1234 gives 1234.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim Sql As String
        Sql = AdministradoraCartaoEDIDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(Sql, DirectCast(conexao, SqlConnection))

        With comando.Parameters
            ' Size has no effect on the Int and Bit values sent; the last argument names the
            ' source column, which matters only when the command is used with a DataAdapter.
            .Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' Names longer than 50 characters are cut to 50 when sent.
            .Add("@Nm_AdministradoraCartaoEDI", SqlDbType.VarChar, 50, "Nm_AdministradoraCartaoEDI")
        End With

        Return comando
    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim Sql As String
        Sql = AdministradoraCartaoEDIDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(Sql, DirectCast(conexao, SqlConnection))

        With comando.Parameters
            ' Mirrors the insert builder so that Alterar can fill the parameters in the same way
            ' as Incluir.
            .Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")
            .Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Add("@Nm_AdministradoraCartaoEDI", SqlDbType.VarChar, 50, "Nm_AdministradoraCartaoEDI")
        End With

        Return comando
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdAdministradoraCartaoEDI As Integer) As DbCommand
        Dim Sql As String
        Sql = AdministradoraCartaoEDIDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(Sql, DirectCast(conexao, SqlConnection))

        With comando.Parameters
            ' Only the key parameter is declared here; Excluir assigns its value after the command
            ' is built.
            .Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")
        End With

        Return comando
    End Function

End Class
