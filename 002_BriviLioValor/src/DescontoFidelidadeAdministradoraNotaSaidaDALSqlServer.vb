' SQL Server data access for rows keyed by CdPessoaUsuaria, CdTipoNF and NoNota that also carry a
' CdDescontoFidelidadeAdministradora value. Each method gets its SQL text from
' DescontoFidelidadeAdministradoraNotaSaidaDALSQL, binds values to a SqlCommand on BDados.Conexao
' and runs it, so the caller's BancoDeDados supplies the connection. Read methods bind a filter
' parameter only for a nonzero argument. Write methods get a command with declared parameters from
' the private factories at the end of the class, then fill the values by name. Any SqlException is
' rethrown as ExecuteSqlException, with text built from the command and the error.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient

Public Class DescontoFidelidadeAdministradoraNotaSaidaDALSqlServer
    Implements IDescontoFidelidadeAdministradoraNotaSaidaDAL

#Region "CRUD"
    ''' <summary>
    ''' Returns an open data reader over the filtered rows. The caller must read and close it before
    ''' reusing the connection for another reader. Omitted optional arguments default to 0, and 0 is
    ''' treated as "no filter".
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados _
                                , Optional ByVal CdDescontoFidelidadeAdministradora As Integer = Nothing _
                                , Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                                , Optional ByVal CdTipoNF As Byte = Nothing _
                                , Optional ByVal NoNota As Integer = Nothing) As System.Data.Common.DbDataReader Implements IDescontoFidelidadeAdministradoraNotaSaidaDAL._consultar

        'Definição do SQL
        Dim SQL As String = DescontoFidelidadeAdministradoraNotaSaidaDALSQL._consultarSQLSelect(CdDescontoFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        ' Comparing an Integer with Nothing compares it with 0. A real key of 0 therefore cannot
        ' be used as a filter and is treated as absent.
        If CdDescontoFidelidadeAdministradora <> Nothing Then
            With Comando
                .Parameters.Add("@CdDescontoFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdDescontoFidelidadeAdministradora").Value = CdDescontoFidelidadeAdministradora
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' CdTipoNF is a Byte but is bound as SqlDbType.Int, so values 1 to 255 reach SQL Server as
        ' int.
        If CdTipoNF <> Nothing Then
            With Comando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> Nothing Then
            With Comando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        ' ExecuteReader needs BDados.Conexao to be open already, because nothing in this class
        ' opens it.
        Try
            Dim dr As SqlDataReader
            dr = Comando.ExecuteReader()
            Return dr
        Catch ex As SqlException
            ' Wrapping keeps the original SqlException as the inner exception. The message adds
            ' the command details through MergeSqlEParametro, which makes failing statements
            ' traceable.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same reader contract as _consultar, but the three arguments are required. A zero argument
    ''' still adds no parameter, so the SQL from _obterSQLSelect must agree with that.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados _
                            , ByRef CdPessoaUsuaria As Integer _
                            , ByRef CdTipoNF As Byte _
                            , ByRef NoNota As Integer) As System.Data.Common.DbDataReader Implements IDescontoFidelidadeAdministradoraNotaSaidaDAL._obter

        'Definição do SQL
        Dim SQL As String = DescontoFidelidadeAdministradoraNotaSaidaDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> Nothing Then
            With Comando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> Nothing Then
            With Comando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            Dim dr As SqlDataReader
            dr = Comando.ExecuteReader()
            Return dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef DescontoFidelidadeAdministradoraNotaSaidaBO As DescontoFidelidadeAdministradoraNotaSaidaBO) Implements IDescontoFidelidadeAdministradoraNotaSaidaDAL._incluir
        Dim Comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With DescontoFidelidadeAdministradoraNotaSaidaBO
            ' A field equal to 0 is written as DBNull, not as 0. For example, a BO with NoNota = 0
            ' stores NULL in that column.
            If .CdDescontoFidelidadeAdministradora <> Nothing Then
                Comando.Parameters("@Cd_DescontoFidelidadeAdministradora").Value = .CdDescontoFidelidadeAdministradora
            Else
                Comando.Parameters("@Cd_DescontoFidelidadeAdministradora").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoNF <> Nothing Then
                Comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                Comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If
            If .NoNota <> Nothing Then
                Comando.Parameters("@No_Nota").Value = .NoNota
            Else
                Comando.Parameters("@No_Nota").Value = Convert.DBNull
            End If
        End With

        ' ExecuteNonQuery runs on BDados.Conexao. Whatever transaction handling exists belongs to
        ' the caller, because this method neither commits nor rolls back.
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Update uses the same value mapping as _incluir. All four columns are bound, so which row
    ''' changes and which columns are set depends on the text from _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef DescontoFidelidadeAdministradoraNotaSaidaBO As DescontoFidelidadeAdministradoraNotaSaidaBO) Implements IDescontoFidelidadeAdministradoraNotaSaidaDAL._alterar
        Dim Comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With DescontoFidelidadeAdministradoraNotaSaidaBO
            ' As in the insert, any field that is 0 is sent as DBNull. A zero-valued key field
            ' would therefore reach the statement as NULL.
            If .CdDescontoFidelidadeAdministradora <> Nothing Then
                Comando.Parameters("@Cd_DescontoFidelidadeAdministradora").Value = .CdDescontoFidelidadeAdministradora
            Else
                Comando.Parameters("@Cd_DescontoFidelidadeAdministradora").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoNF <> Nothing Then
                Comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                Comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If
            If .NoNota <> Nothing Then
                Comando.Parameters("@No_Nota").Value = .NoNota
            Else
                Comando.Parameters("@No_Nota").Value = Convert.DBNull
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
    ''' Deletes by the three key values.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados _
                         , ByRef CdPessoaUsuaria As Integer _
                         , ByRef CdTipoNF As Byte _
                         , ByRef NoNota As Integer) Implements IDescontoFidelidadeAdministradoraNotaSaidaDAL._excluir
        Dim Comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, NoNota)
        ' Unlike the insert and update, values are assigned here without a zero check. A 0
        ' argument is sent as 0, not NULL.
        Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Comando.Parameters("@Cd_TipoNF").Value = CdTipoNF
        Comando.Parameters("@No_Nota").Value = NoNota
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Métodos Customizados"
    ''' <summary>
    ''' Returns whether the query yields a non-empty first column in its first row. A zero argument
    ''' adds no parameter, just as in the read methods.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As Boolean Implements IDescontoFidelidadeAdministradoraNotaSaidaDAL._existe
        Dim SQL As String = DescontoFidelidadeAdministradoraNotaSaidaDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoNF <> Nothing Then
            With Comando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If
        If NoNota <> Nothing Then
            With Comando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            Dim Dados As String
            ' When no row comes back, ExecuteScalar returns Nothing and CType gives Nothing. VB
            ' treats Nothing as equal to String.Empty, so that case returns False.
            Dados = CType(Comando.ExecuteScalar, String)
            If Dados <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and returns its scalar as an Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IDescontoFidelidadeAdministradoraNotaSaidaDAL._consultarIdentificador
        Dim SQL As String = DescontoFidelidadeAdministradoraNotaSaidaDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        Try
            Dim Dados As Integer
            ' When the query returns no row, ExecuteScalar gives Nothing, which CType converts to
            ' 0. A caller therefore sees 0 for an empty result.
            Dados = CType(Comando.ExecuteScalar, Integer)
            Return Dados
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from _obterNoCheckSumSQLSelect for one key, or 0 when there is no value.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados _
                                      , ByRef CdPessoaUsuaria As Integer _
                                      , ByRef CdTipoNF As Byte _
                                      , ByRef NoNota As Integer) As Integer Implements IDescontoFidelidadeAdministradoraNotaSaidaDAL._obterNoCheckSum
        Dim SQL As String = DescontoFidelidadeAdministradoraNotaSaidaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota)
        Dim Comando As New SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> Nothing Then
            With Comando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> Nothing Then
            With Comando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            Dim no As Integer
            ' The first execution is only used to test for a database NULL, which maps to 0. If no
            ' row comes back, ExecuteScalar gives Nothing, IsDBNull is False, and the cast below
            ' also yields 0.
            If IsDBNull(Comando.ExecuteScalar()) Then
                Return 0
            End If
            ' The returned number comes from a second execution of the same command. Both runs
            ' must see the same data for the NULL check above to match the value read here.
            no = CType(Comando.ExecuteScalar, Integer)
            Return no
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "DbCommand"
    ''' <summary>
    ''' Builds the insert command with its four parameters declared but no values set. _incluir must
    ''' fill every one, or the parameters are sent without values.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = DescontoFidelidadeAdministradoraNotaSaidaDALSQL._consultarSQLInsert()
        Dim Comando As SqlCommand = New SqlCommand(SQL, conexao)
        ' Each parameter is declared as Int with size 10 and a source column of the same name. The
        ' source column only matters when a data adapter fills values from a row; the methods in
        ' this class set values directly.
        Comando.Parameters.Add("@Cd_DescontoFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_DescontoFidelidadeAdministradora")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        Comando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        Return Comando
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert, so _alterar can use an identical fill
    ''' routine. The names must match those used in the text from _consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String = DescontoFidelidadeAdministradoraNotaSaidaDALSQL._consultarSQLUpdate()
        Dim Comando As SqlCommand = New SqlCommand(SQL, conexao)
        Comando.Parameters.Add("@Cd_DescontoFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_DescontoFidelidadeAdministradora")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        Comando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        Return Comando
    End Function

    ''' <summary>
    ''' Declares only the three key parameters. The key arguments received here are not used;
    ''' _excluir assigns the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection _
                                              , ByRef CdPessoaUsuaria As Integer _
                                              , ByRef CdTipoNF As Byte _
                                              , ByRef NoNota As Integer) As System.Data.Common.DbCommand
        Dim SQL As String = DescontoFidelidadeAdministradoraNotaSaidaDALSQL._consultarSQLDelete()
        Dim Comando As SqlCommand = New SqlCommand(SQL, conexao)
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        Comando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        Return Comando
    End Function

#End Region

End Class
