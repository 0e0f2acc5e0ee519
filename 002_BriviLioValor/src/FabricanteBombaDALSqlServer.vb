' Implements IFabricanteBombaDAL against SQL Server for pump manufacturer rows. Each operation
' takes its SQL text from FabricanteBombaDALSQL, builds a SqlCommand on the connection held by the
' given BancoDeDados, binds parameters and executes it. Insert, update, delete and checksum-update
' commands come from private helpers that declare the parameters, and the caller methods then fill
' in the values. Any SqlException is wrapped in an ExecuteSqlException whose message merges the
' command and the error through Conversor.ParaString.MergeSqlEParametro. Other exceptions are
' rethrown.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Data.SqlClient

Public Class FabricanteBombaDALSqlServer
    Implements IFabricanteBombaDAL

#Region "Consultar"
    ''' <summary>
    ''' Returns an open reader on the shared connection, and the caller must close it. Until then, a
    ''' SqlConnection without multiple active result sets cannot run another command.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdFabricanteBomba As Integer = 0) As DbDataReader Implements IFabricanteBombaDAL._consultar
        Dim leitor As SqlDataReader

        Dim sqlString As String

        sqlString = FabricanteBombaDALSQL._consultarSQLSelect(CdFabricanteBomba)

        Dim comando As New SqlCommand(sqlString, BDados.Conexao)

        ' The parameter is bound only for a nonzero code, so the SQL text built for 0 must not
        ' reference @CdFabricanteBomba, or execution fails with an undeclared-variable error.
        If CdFabricanteBomba <> 0 Then
            With comando
                .Parameters.Add("@CdFabricanteBomba", SqlDbType.Int)
                .Parameters("@CdFabricanteBomba").Value = CdFabricanteBomba
            End With
        End If

        Try
            leitor = comando.ExecuteReader

            Return leitor

        Catch ex2 As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex2), ex2)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Works like _consultar but takes its text from _obterSQLSelect. The returned reader likewise
    ''' stays open on the connection until the caller closes it.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdFabricanteBomba As Integer) As DbDataReader Implements IFabricanteBombaDAL._obter
        Dim leitor As SqlDataReader

        Dim sqlString As String

        sqlString = FabricanteBombaDALSQL._obterSQLSelect(CdFabricanteBomba)

        Dim comando As New SqlCommand(sqlString, BDados.Conexao)

        If CdFabricanteBomba <> 0 Then
            With comando
                .Parameters.Add("@CdFabricanteBomba", SqlDbType.Int)
                .Parameters("@CdFabricanteBomba").Value = CdFabricanteBomba
            End With
        End If

        Try
            leitor = comando.ExecuteReader

            Return leitor

        Catch ex2 As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex2), ex2)

        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Gets a command with its three parameters already declared, assigns their values, then
    ''' executes it once.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef FabricanteBombaBO As FabricanteBombaBO) Implements IFabricanteBombaDAL._incluir
        Dim comando As DbCommand
        comando = _consultarComandoIncluir(BDados.Conexao)

        With FabricanteBombaBO
            ' For an Integer, Nothing means 0, so code 0 is sent as NULL and any other code is
            ' sent as is. For example, 7 is stored as 7.
            If (.CdFabricanteBomba <> Nothing) Then
                comando.Parameters("@Cd_FabricanteBomba").Value = .CdFabricanteBomba
            Else
                comando.Parameters("@Cd_FabricanteBomba").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            ' A missing name is sent as DBNull.Value, because a parameter whose Value is Nothing
            ' is not sent at all.
            If Not .NmFabricanteBomba Is Nothing Then
                comando.Parameters("@Nm_FabricanteBomba").Value = .NmFabricanteBomba
            Else
                comando.Parameters("@Nm_FabricanteBomba").Value = DBNull.Value
            End If
        End With

        Try
            comando.ExecuteNonQuery()

        Catch ex2 As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex2), ex2)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Binds values exactly as _incluir does, but uses the update text. The parameter names must
    ''' therefore match those in _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef FabricanteBombaBO As FabricanteBombaBO) Implements IFabricanteBombaDAL._alterar
        Dim comando As DbCommand
        comando = _consultarComandoAtualizar(BDados.Conexao)

        With FabricanteBombaBO
            If (.CdFabricanteBomba <> Nothing) Then
                comando.Parameters("@Cd_FabricanteBomba").Value = .CdFabricanteBomba
            Else
                comando.Parameters("@Cd_FabricanteBomba").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If Not .NmFabricanteBomba Is Nothing Then
                comando.Parameters("@Nm_FabricanteBomba").Value = .NmFabricanteBomba
            Else
                comando.Parameters("@Nm_FabricanteBomba").Value = DBNull.Value
            End If
        End With

        Try
            comando.ExecuteNonQuery()

        Catch ex2 As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex2), ex2)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Excluir"
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFabricanteBomba As Integer) Implements IFabricanteBombaDAL._excluir
        Dim comando As DbCommand
        comando = _consultarComandoExcluir(BDados.Conexao, CdFabricanteBomba)

        comando.Parameters("@Cd_FabricanteBomba").Value = CdFabricanteBomba
        Try
            comando.ExecuteNonQuery()

        Catch ex2 As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex2), ex2)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Existe"
    ''' <summary>
    ''' Returns True when the scalar query yields a non-empty value. For example, a first column of
    ''' 5 becomes "5", which gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdFabricanteBomba As Integer) As Boolean Implements IFabricanteBombaDAL._existe
        Dim sqlString As String
        Dim comando As SqlCommand

        sqlString = FabricanteBombaDALSQL._existeSQLSelect(CdFabricanteBomba)

        comando = New SqlCommand(sqlString, BDados.Conexao)

        If CdFabricanteBomba <> 0 Then
            With comando
                .Parameters.Add("@CdFabricanteBomba", SqlDbType.Int)
                .Parameters("@CdFabricanteBomba").Value = CdFabricanteBomba
            End With
        End If

        Dim strRetorno As String

        Try
            ' With no rows, ExecuteScalar gives Nothing. Visual Basic string comparison treats
            ' Nothing as equal to String.Empty, so the result is False.
            strRetorno = comando.ExecuteScalar()

            If (strRetorno <> String.Empty) Then
                Return True
            Else
                Return False
            End If

        Catch ex2 As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex2), ex2)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "ConsultarIdentificador"

    ''' <summary>
    ''' Runs the identifier query and converts its single scalar result to Integer through implicit
    ''' conversion.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IFabricanteBombaDAL._consultarIdentificador
        Dim sqlString As String = FabricanteBombaDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(sqlString, BDados.Conexao)

        Try
            Return comando.ExecuteScalar()
        Catch ex2 As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex2), ex2)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "_obterNoCheckSum"
    ''' <summary>
    ''' Returns the scalar from the checksum query as an Integer, and returns 0 when the database
    ''' value is NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFabricanteBomba As Integer) As Integer Implements IFabricanteBombaDAL._obterNoCheckSum
        Dim sqlString As String

        sqlString = FabricanteBombaDALSQL._obterNoCheckSumSQLSelect(CdFabricanteBomba)

        Dim comando As New SqlCommand(sqlString, BDados.Conexao)

        If CdFabricanteBomba <> 0 Then
            With comando
                .Parameters.Add("@CdFabricanteBomba", SqlDbType.Int)
                .Parameters("@CdFabricanteBomba").Value = CdFabricanteBomba
            End With
        End If

        Try
            If IsDBNull(comando.ExecuteScalar()) Then
                Return 0
            Else
                ' The query is executed a second time here, and this second result is what gets
                ' converted and returned.
                Return comando.ExecuteScalar
            End If

        Catch ex2 As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex2), ex2)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "_atualizarCheckSumDeRegistroPAF"
    ''' <summary>
    ''' Only the key is bound, so the update text must compute whatever it stores from the row
    ''' itself. Code 0 is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FabricanteBombaBO As FabricanteBombaBO) Implements IFabricanteBombaDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As DbCommand

        comando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With FabricanteBombaBO
            If (.CdFabricanteBomba <> Nothing) Then
                comando.Parameters("@Cd_FabricanteBomba").Value = .CdFabricanteBomba
            Else
                comando.Parameters("@Cd_FabricanteBomba").Value = DBNull.Value
            End If
        End With

        Try
            comando.ExecuteNonQuery()

        Catch ex2 As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex2), ex2)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "_atualizarCheckSumDeTabelaPAF"
    ''' <summary>
    ''' Runs a parameterless statement that refreshes the checksum at table level. It takes no
    ''' values from the caller.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IFabricanteBombaDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As DbCommand

        comando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()

        Catch ex2 As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex2), ex2)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "_validarCheckSumDeTabelaPAF"
    ''' <summary>
    ''' A scalar of 0 gives True and any other number gives False. For example, 3 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IFabricanteBombaDAL._validarCheckSumDeTabelaPAF

        Dim sqlString As String
        Dim comando As SqlCommand

        sqlString = FabricanteBombaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        comando = New SqlCommand(sqlString, BDados.Conexao)

        Dim retorno As Boolean = False

        Try
            ' The scalar is compared with 0 through implicit conversion, so the query must return
            ' a numeric value.
            If comando.ExecuteScalar() = 0 Then
                retorno = True
            End If
            Return retorno

        Catch ex2 As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex2), ex2)

        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "_validarCheckSumDeRegistroPAF"
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FabricanteBombaBO As FabricanteBombaBO) As Boolean Implements IFabricanteBombaDAL._validarCheckSumDeRegistroPAF
        Dim sqlString As String
        Dim comando As SqlCommand

        sqlString = FabricanteBombaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        comando = New SqlCommand(sqlString, BDados.Conexao)

        comando.Parameters.Add("@Cd_FabricanteBomba", SqlDbType.Int, 10, "Cd_FabricanteBomba")

        If FabricanteBombaBO.CdFabricanteBomba <> 0 Then
            comando.Parameters("@Cd_FabricanteBomba").Value = FabricanteBombaBO.CdFabricanteBomba
        Else
            comando.Parameters("@Cd_FabricanteBomba").Value = DBNull.Value
        End If

        ' retorno starts as False, so only a scalar equal to 0 turns it True. For example, 2
        ' returns False.
        Dim retorno As Boolean
        Try
            If comando.ExecuteScalar() = 0 Then
                retorno = True
            End If
            Return retorno

        Catch ex2 As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex2), ex2)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Funções privadas"
#Region "Obter comandos"
    ''' <summary>
    ''' Builds the insert command with parameters declared but no values set, and _incluir must
    ''' assign all three before executing. The size of 10 on Int and 6 on Bit has no effect for
    ''' fixed-length types. The source-column names only matter when the command is used with a data
    ''' adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim textoDoComando As String = FabricanteBombaDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(textoDoComando, conexao)

        comando.Parameters.Add("@Cd_FabricanteBomba", SqlDbType.Int, 10, "Cd_FabricanteBomba")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' Strings longer than 60 characters are cut to 60 when sent, because the parameter Size
        ' limits the value transmitted.
        comando.Parameters.Add("@Nm_FabricanteBomba", SqlDbType.VarChar, 60, "Nm_FabricanteBomba")

        Return comando
    End Function
    ''' <summary>
    ''' Declares the same three parameters as the insert helper, so _alterar can reuse the same
    ''' binding logic on the update text.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim textoDoComando As String = FabricanteBombaDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(textoDoComando, conexao)

        comando.Parameters.Add("@Cd_FabricanteBomba", SqlDbType.Int, 10, "Cd_FabricanteBomba")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_FabricanteBomba", SqlDbType.VarChar, 60, "Nm_FabricanteBomba")

        Return comando
    End Function
    ''' <summary>
    ''' Declares only the key parameter and leaves its value for _excluir to assign.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdFabricanteBomba As Integer) As DbCommand
        Dim textoDoComando As String = FabricanteBombaDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(textoDoComando, conexao)

        comando.Parameters.Add("@Cd_FabricanteBomba", SqlDbType.Int, 10, "Cd_FabricanteBomba")

        Return comando
    End Function
    ''' <summary>
    ''' Declares the single key parameter for the per-row checksum update.
    ''' _atualizarCheckSumDeRegistroPAF assigns its value.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim textoDoComando As String = FabricanteBombaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(textoDoComando, conexao)

        comando.Parameters.Add("@Cd_FabricanteBomba", SqlDbType.Int, 10, "Cd_FabricanteBomba")

        Return comando
    End Function
    ''' <summary>
    ''' Returns the table-level checksum update with no parameters, since its SQL text needs none.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim textoDoComando As String = FabricanteBombaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(textoDoComando, conexao)
        Return comando
    End Function

#End Region

#End Region
End Class
