' Builds and runs the SQL Server commands that query, insert, update, delete and check
' transport-service rows for a user. It implements IServicoTransporteDAL, and each query takes its
' SQL text from ServicoTransporteDALSQL. Reads and scalar checks add a named parameter only for
' filter values that are set. Writes fill a fixed parameter set built by the helpers in the SQL
' region. Every method runs on the connection the caller passes in through BancoDeDados. A
' SqlException is wrapped in ExecuteSqlException together with the command's text and parameters.
Imports System.Data.Common

Public Class ServicoTransporteDALSqlServer
    Implements IServicoTransporteDAL

    ''' <summary>
    ''' Runs a filtered select and returns the open reader. The caller must read and close it. While
    ''' it stays open it holds BDados.Conexao.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                Optional ByVal CdPessoaUsuaria As Int32 = 0,
                                Optional ByVal CdServicoTransporte As Int32 = 0,
                                Optional ByVal DsServicoTransporte As String = "") As DbDataReader Implements IServicoTransporteDAL._consultar
        ' Atribui à string sql o comando
        Dim sql As String = ServicoTransporteDALSQL._consultarSQLSelect( _
            CdPessoaUsuaria, CdServicoTransporte, DsServicoTransporte)
        ' Declara o comando
        Dim cmd As System.Data.SqlClient.SqlCommand = _
            New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        '-- Não permite valores nulos nos parâmetros
        ' Cria os parâmetros de comando e preenche com os valores
        If (CdPessoaUsuaria <> 0) Then
            ' A zero code adds no parameter. The SQL built from the same arguments must therefore
            ' not refer to @CdPessoaUsuaria in that case, or SQL Server rejects the undeclared
            ' variable. The same rule applies to @CdServicoTransporte below.
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdServicoTransporte <> 0) Then
            With cmd
                .Parameters.Add("@CdServicoTransporte", System.Data.SqlDbType.Int)
                .Parameters.Item("@CdServicoTransporte").Value = CdServicoTransporte
            End With
        End If
        ' A description of only spaces, such as "  ", trims to "" and is left out. When a
        ' description is bound, it is bound untrimmed. Passing Nothing instead of the default ""
        ' fails at Trim.
        If (DsServicoTransporte.Trim() <> "") Then
            With cmd
                .Parameters.Add("@DsServicoTransporte", System.Data.SqlDbType.VarChar)
                .Parameters.Item("@DsServicoTransporte").Value = DsServicoTransporte
            End With
        End If

        ' Executa o comando SQL
        Try
            ' The reader is returned without being closed, so the connection stays busy until the
            ' caller disposes of it.
            Dim oReader As System.Data.SqlClient.SqlDataReader
            oReader = cmd.ExecuteReader()
            Return oReader

        Catch ex As System.Data.SqlClient.SqlException
            ' MergeSqlEParametro combines the command and the SQL error into the message, and the
            ' original exception is kept as the inner exception for the caller.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as _consultar, but keyed only by the two codes. The ByRef arguments
    ''' are read and never changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Int32,
                            ByRef CdServicoTransporte As Int32) As DbDataReader Implements IServicoTransporteDAL._obter
        ' Atribui à string sql o comando
        Dim sql As String = ServicoTransporteDALSQL._obterSQLSelect(CdPessoaUsuaria, CdServicoTransporte)
        ' Declara o comando
        Dim cmd As System.Data.SqlClient.SqlCommand = _
            New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        '-- Não permite valores nulos nos parâmetros
        ' Cria os parâmetros de comando e preenche com os valores
        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdServicoTransporte <> 0) Then
            With cmd
                .Parameters.Add("@CdServicoTransporte", System.Data.SqlDbType.Int)
                .Parameters.Item("@CdServicoTransporte").Value = CdServicoTransporte
            End With
        End If

        ' Executa o comando SQL
        Try
            Dim oReader As System.Data.SqlClient.SqlDataReader
            oReader = cmd.ExecuteReader()
            Return oReader

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Takes the pre-built insert command and fills each of its four parameters from the business
    ''' object before running it once.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                        ByRef ServicoTransporteBO As ServicoTransporteBO) Implements IServicoTransporteDAL._incluir
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ServicoTransporteBO
            ' A zero code is written as a database null, not as 0.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdServicoTransporte <> 0 Then
                cmd.Parameters.Item("@Cd_ServicoTransporte").Value = .CdServicoTransporte
            Else
                cmd.Parameters.Item("@Cd_ServicoTransporte").Value = Convert.DBNull
            End If
            ' Only Nothing becomes a database null here. An empty string is stored as an empty
            ' string.
            If Not IsNothing(.DsServicoTransporte) Then
                cmd.Parameters.Item("@Ds_ServicoTransporte").Value = .DsServicoTransporte
            Else
                cmd.Parameters.Item("@Ds_ServicoTransporte").Value = Convert.DBNull
            End If
            ' Any value that is not DBNull is passed on as is to the Bit parameter.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            ' The number of rows affected is not checked. An insert that changes no rows returns
            ' without error.
            cmd.ExecuteNonQuery()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same four-parameter mapping as _incluir: zero codes and a Nothing description
    ''' become nulls. Which parameters pick the row and which set the values is decided by the
    ''' update SQL text.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                        ByRef ServicoTransporteBO As ServicoTransporteBO) Implements IServicoTransporteDAL._alterar
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ServicoTransporteBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdServicoTransporte <> 0 Then
                cmd.Parameters.Item("@Cd_ServicoTransporte").Value = .CdServicoTransporte
            Else
                cmd.Parameters.Item("@Cd_ServicoTransporte").Value = Convert.DBNull
            End If
            If Not IsNothing(.DsServicoTransporte) Then
                cmd.Parameters.Item("@Ds_ServicoTransporte").Value = .DsServicoTransporte
            Else
                cmd.Parameters.Item("@Ds_ServicoTransporte").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            ' As with the insert, the number of rows affected is ignored.
            cmd.ExecuteNonQuery()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the insert and update, the codes are bound as given, so a zero is sent as 0 rather
    ''' than as a null.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Int32,
                            ByRef CdServicoTransporte As Int32) Implements IServicoTransporteDAL._excluir
        ' The two codes are passed to the helper, but the values are assigned on the next lines.
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdServicoTransporte)

        cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters.Item("@Cd_ServicoTransporte").Value = CdServicoTransporte

        Try
            cmd.ExecuteNonQuery()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Runs a scalar query and reports True when it returns a non-empty value.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Int32,
                            ByRef CdServicoTransporte As Int32) As Boolean Implements IServicoTransporteDAL._existe
        ' Atribui à string sql o comando
        Dim sql As String = ServicoTransporteDALSQL._existeSQLSelect(CdPessoaUsuaria, CdServicoTransporte)
        ' Declara o comando
        Dim cmd As System.Data.SqlClient.SqlCommand =
            New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        '-- Não permite valores nulos nos parâmetros
        ' Cria os parâmetros de comando e preenche com os valores
        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdServicoTransporte <> 0) Then
            With cmd
                .Parameters.Add("@CdServicoTransporte", System.Data.SqlDbType.Int)
                .Parameters.Item("@CdServicoTransporte").Value = CdServicoTransporte
            End With
        End If

        ' Executa o comando SQL
        Try
            ' ExecuteScalar returns Nothing when there is no row. In VB, Nothing converted to
            ' String equals String.Empty, so that case yields False. For example, an existing row
            ' whose first column is 5 gives "5" and True.
            Dim retorno As String
            retorno = cmd.ExecuteScalar
            If retorno = String.Empty Then
                Return False
            Else
                Return True
            End If


        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the identifier query, implicitly converted to Int32. There are
    ''' no parameters, so the value does not depend on the user.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IServicoTransporteDAL._consultarIdentificador
        Dim sql As String = ServicoTransporteDALSQL._consultarSQLSelectIdentificador()
        ' Declara o comando
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum-style number for one row, or 0 when the query yields a database null.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                        ByRef CdPessoaUsuaria As Int32,
                        ByRef CdServicoTransporte As Int32) As Int32 Implements IServicoTransporteDAL._obterNoCheckSum
        ' Atribui à string sql o comando
        Dim sql As String = ServicoTransporteDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdServicoTransporte)
        ' Declara o comando
        Dim cmd As System.Data.SqlClient.SqlCommand =
            New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        '-- Não permite valores nulos nos parâmetros
        ' Cria os parâmetros de comando e preenche com os valores
        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdServicoTransporte <> 0) Then
            With cmd
                .Parameters.Add("@CdServicoTransporte", System.Data.SqlDbType.Int)
                .Parameters.Item("@CdServicoTransporte").Value = CdServicoTransporte
            End With
        End If

        ' Executa o comando SQL
        Try
            ' The query runs twice, once for the null test and again for the value returned. Both
            ' runs use the same command and parameters.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar

            End If

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function

#Region "SQL"
    ''' <summary>
    ''' Declares the four insert parameters with their types. The names must match those used in
    ''' ServicoTransporteDALSQL._consultarSQLInsert and the names assigned in _incluir.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = ServicoTransporteDALSQL._consultarSQLInsert()
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, conexao)

        ' For fixed-size types such as Int and Bit, the size argument has no effect. The last
        ' argument is the source column, which only a data adapter uses.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ServicoTransporte", System.Data.SqlDbType.Int, 10, "Cd_ServicoTransporte")
        ' The description parameter is VarChar with size 100.
        cmd.Parameters.Add("@Ds_ServicoTransporte", System.Data.SqlDbType.VarChar, 100, "Ds_ServicoTransporte")
        cmd.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert helper, but over the update SQL. _alterar
    ''' relies on these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ServicoTransporteDALSQL._consultarSQLUpdate()
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ServicoTransporte", System.Data.SqlDbType.Int, 10, "Cd_ServicoTransporte")
        cmd.Parameters.Add("@Ds_ServicoTransporte", System.Data.SqlDbType.VarChar, 100, "Ds_ServicoTransporte")
        cmd.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the two code parameters for the delete SQL. The code arguments are not read
    ''' here, because _excluir assigns the values after the call.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
                                                ByRef CdPessoaUsuaria As Int32,
                                                ByRef CdServicoTransporte As Int32) As DbCommand
        Dim sql As String = ServicoTransporteDALSQL._consultarSQLDelete()
        Dim cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_ServicoTransporte", System.Data.SqlDbType.Int, 10, "Cd_ServicoTransporte")

        Return cmd
    End Function
#End Region

End Class
