' Implements the SQL Server data access for ContaDRE rows through IContaDREDAL, covering read,
' insert, update, delete, existence checks and checksum upkeep. Each public operation builds a new
' SqlCommand on the connection held by BancoDeDados, using SQL text supplied by ContaDREDALSQL,
' and runs it once. A key value of 0 is treated as absent: lookups leave its parameter out, and
' writes send DBNull. Every SqlException raised while executing is rethrown as
' ExecuteSqlException, with a message built by MergeSqlEParametro from the command and the error,
' and the original exception kept as the inner exception. The auxiliary builders at the end only
' declare parameters and never execute anything.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds no fields, so no state is shared between calls; every method depends only on its arguments
''' and on the open connection in BDados.
''' </summary>
Public Class ContaDREDALSqlServer
    Implements IContaDREDAL

#Region "Interface Methods"

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaDRE As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As DbDataReader Implements IContaDREDAL._consultar
        Dim __sql As String = ContaDREDALSQL._consultarSQLSelect(CdContaDRE, CdPessoaUsuaria)
        Dim comando As New SqlCommand(__sql, BDados.Conexao)
        If CdContaDRE <> 0 Then comando.Parameters.Add("@CdContaDRE", SqlDbType.Int).Value = CdContaDRE
        If CdPessoaUsuaria <> 0 Then comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria

        Try
            Return comando.ExecuteReader()
        Catch __ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, __ex), __ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Builds a parameterized query in the same way as _consultar, but both keys are required
    ''' arguments. They are passed ByRef and are never changed here.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IContaDREDAL._obter
        Dim __sql As String = ContaDREDALSQL._obterSQLSelect(CdContaDRE, CdPessoaUsuaria)
        Dim comando As New SqlCommand(__sql, BDados.Conexao)
        If CdContaDRE <> 0 Then comando.Parameters.Add("@CdContaDRE", SqlDbType.Int).Value = CdContaDRE
        If CdPessoaUsuaria <> 0 Then comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria

        Try
            Return comando.ExecuteReader()
        Catch __ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, __ex), __ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Gets a command with all five parameters already declared, then fills them from the business
    ''' object. Zero keys and a Nothing description are written as NULL, so a ContaDREBO with
    ''' CdSubGrupoContaDRE = 0 is inserted with no subgroup.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContaDREBO As ContaDREBO) Implements IContaDREDAL._incluir

        Dim _cmdDb As DbCommand
        _cmdDb = _consultarComandoIncluir(BDados.Conexao)
        With ContaDREBO
            If Not .CdContaDRE = 0 Then _cmdDb.Parameters("@Cd_ContaDRE").Value = .CdContaDRE Else _cmdDb.Parameters("@Cd_ContaDRE").Value = System.Convert.DBNull
            If Not .CdPessoaUsuaria = 0 Then _cmdDb.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else _cmdDb.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            If Not .CdSubGrupoContaDRE = 0 Then _cmdDb.Parameters("@Cd_SubGrupoContaDRE").Value = .CdSubGrupoContaDRE Else _cmdDb.Parameters("@Cd_SubGrupoContaDRE").Value = System.Convert.DBNull
            If Not .DsContaDRE Is Nothing Then _cmdDb.Parameters("@Ds_ContaDRE").Value = .DsContaDRE Else _cmdDb.Parameters("@Ds_ContaDRE").Value = System.Convert.DBNull
            ' The flag becomes DBNull only when the property itself holds DBNull. Unlike the zero
            ' checks above, a False value is not treated as absent here.
            If Not IsDBNull(.IcSincronizado) Then _cmdDb.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else _cmdDb.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull

        End With
        Try
            _cmdDb.ExecuteNonQuery()
        Catch __ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmdDb, __ex), __ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Uses the same value mapping as _incluir, applied to the update SQL. Clearing a field on the
    ''' object, by setting it to 0 or Nothing, sends NULL for that parameter.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContaDREBO As ContaDREBO) Implements IContaDREDAL._alterar

        Dim _cmdDb As DbCommand
        _cmdDb = _consultarComandoAtualizar(BDados.Conexao)
        With ContaDREBO
            If Not .CdContaDRE = 0 Then _cmdDb.Parameters("@Cd_ContaDRE").Value = .CdContaDRE Else _cmdDb.Parameters("@Cd_ContaDRE").Value = System.Convert.DBNull
            If Not .CdPessoaUsuaria = 0 Then _cmdDb.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else _cmdDb.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            If Not .CdSubGrupoContaDRE = 0 Then _cmdDb.Parameters("@Cd_SubGrupoContaDRE").Value = .CdSubGrupoContaDRE Else _cmdDb.Parameters("@Cd_SubGrupoContaDRE").Value = System.Convert.DBNull
            If Not .DsContaDRE Is Nothing Then _cmdDb.Parameters("@Ds_ContaDRE").Value = .DsContaDRE Else _cmdDb.Parameters("@Ds_ContaDRE").Value = System.Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then _cmdDb.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else _cmdDb.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull

        End With
        Try
            _cmdDb.ExecuteNonQuery()
        Catch __ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmdDb, __ex), __ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Assigns the keys directly, without the zero-to-DBNull mapping used elsewhere, so a key of 0
    ''' is sent as the number 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) Implements IContaDREDAL._excluir

        Dim _cmdDb As DbCommand
        _cmdDb = _consultarComandoExcluir(BDados.Conexao, CdContaDRE, CdPessoaUsuaria)
        _cmdDb.Parameters("@Cd_ContaDRE").Value = CdContaDRE
        _cmdDb.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            _cmdDb.ExecuteNonQuery()
        Catch __ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_cmdDb, __ex), __ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' ExecuteScalar returns Nothing when no row matches. VB's string = treats Nothing as equal to
    ''' String.Empty, so that case returns False. Any nonempty first column returns True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IContaDREDAL._existe
        Dim __sql As String = ContaDREDALSQL._existeSQLSelect(CdContaDRE, CdPessoaUsuaria)
        Dim comando As New SqlCommand(__sql, BDados.Conexao)
        If CdContaDRE <> 0 Then comando.Parameters.Add("@CdContaDRE", SqlDbType.Int).Value = CdContaDRE
        If CdPessoaUsuaria <> 0 Then comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria

        Try
            ' The Object returned by ExecuteScalar is implicitly converted to String. As a result,
            ' a first column holding an empty string is also reported as not existing.
            Dim existe As String = comando.ExecuteScalar
            If Not existe = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch __ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, __ex), __ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs the parameterless SQL from _consultarSQLSelectIdentificador. The scalar is implicitly
    ''' converted to Integer on return, and a Nothing result (no rows) becomes 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IContaDREDAL._consultarIdentificador
        Dim __sql As String = ContaDREDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(__sql, BDados.Conexao)
        Try
            Return comando.ExecuteScalar
        Catch __ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, __ex), __ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Reads the stored checksum for one row. Keys of 0 are left out of the parameter list, just as
    ''' in the other lookups.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IContaDREDAL._obterNoCheckSum

        Dim __sql As String = ContaDREDALSQL._obterNoCheckSumSQLSelect(CdContaDRE, CdPessoaUsuaria)
        Dim comando As New SqlCommand(__sql, BDados.Conexao)
        If CdContaDRE <> 0 Then comando.Parameters.Add("@CdContaDRE", SqlDbType.Int).Value = CdContaDRE
        If CdPessoaUsuaria <> 0 Then comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria

        Try
            ' The query runs twice: first to test for DBNull, which maps to 0, and then again to
            ' read the value, which is converted with CInt.
            If IsDBNull(comando.ExecuteScalar) Then Return 0
            Return CInt(comando.ExecuteScalar)

        Catch __ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, __ex), __ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Only the two key parameters are filled. The checksum itself is computed by the SQL from
    ''' _selectUpDateCheckSumDeRegistroPAFSQL for the row those keys select.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaDREBO As ContaDREBO) Implements IContaDREDAL._atualizarCheckSumDeRegistroPAF
        Dim _cmdDb As DbCommand
        _cmdDb = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ContaDREBO
            If Not .CdContaDRE = 0 Then _cmdDb.Parameters("@Cd_ContaDRE").Value = .CdContaDRE Else _cmdDb.Parameters("@Cd_ContaDRE").Value = System.Convert.DBNull
            If Not .CdPessoaUsuaria = 0 Then _cmdDb.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else _cmdDb.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull

        End With
        Try
            _cmdDb.ExecuteNonQuery()
        Catch __ex As SqlException

            Throw New ExecuteSqlException(MergeSqlEParametro(_cmdDb, __ex), __ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Takes no parameters, because the table-level SQL covers the whole table.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IContaDREDAL._atualizarCheckSumDeTabelaPAF
        Dim _cmdDb As DbCommand
        _cmdDb = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            _cmdDb.ExecuteNonQuery()
        Catch __ex As SqlException

            Throw New ExecuteSqlException(MergeSqlEParametro(_cmdDb, __ex), __ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar equals 0. For example, a result of 0 gives True and a
    ''' result of 3 gives False. The comparison on the returned Object is late-bound.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IContaDREDAL._validarCheckSumDeTabelaPAF
        Dim __sql As String = ContaDREDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(__sql, BDados.Conexao)

        Dim res As Boolean = False
        Try
            If comando.ExecuteScalar = 0 Then
                res = True
            End If
            Return res

        Catch __ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, __ex), __ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares its two parameters inline rather than through a builder, then maps zero keys to
    ''' DBNull in the same way as the write methods.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaDREBO As ContaDREBO) As Boolean Implements IContaDREDAL._validarCheckSumDeRegistroPAF
        Dim __sql As String = ContaDREDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(__sql, BDados.Conexao)
        comando.Parameters.Add("@Cd_ContaDRE", SqlDbType.Int, 10, "Cd_ContaDRE")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")


        With ContaDREBO
            If Not .CdContaDRE = 0 Then comando.Parameters("@Cd_ContaDRE").Value = .CdContaDRE Else comando.Parameters("@Cd_ContaDRE").Value = System.Convert.DBNull
            If Not .CdPessoaUsuaria = 0 Then comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
        End With


        ' res starts as False by default, so it stays False unless the scalar is 0.
        Dim res As Boolean
        Try
            If comando.ExecuteScalar = 0 Then
                res = True
            End If
            Return res

        Catch __ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, __ex), __ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos Auxiliares"


    ''' <summary>
    ''' The parameter names, types and sizes must match the placeholders in _consultarSQLInsert.
    ''' _incluir looks parameters up by these exact names, so renaming one here without renaming it
    ''' there throws when the value is assigned. The fourth argument sets SourceColumn, which only
    ''' affects DataAdapter mapping.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String
        sql = ContaDREDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_ContaDRE", SqlDbType.Int, 10, "Cd_ContaDRE")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_SubGrupoContaDRE", SqlDbType.Int, 10, "Cd_SubGrupoContaDRE")
        ' SqlClient truncates input strings longer than the declared Size, so descriptions beyond
        ' 200 characters are cut rather than rejected.
        comando.Parameters.Add("@Ds_ContaDRE", SqlDbType.VarChar, 200, "Ds_ContaDRE")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return comando
    End Function


    ''' <summary>
    ''' Declares the same parameter set as _consultarComandoIncluir, because _alterar fills them
    ''' with identical code. Both builders have to change together with their SQL.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String
        sql = ContaDREDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_ContaDRE", SqlDbType.Int, 10, "Cd_ContaDRE")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_SubGrupoContaDRE", SqlDbType.Int, 10, "Cd_SubGrupoContaDRE")
        comando.Parameters.Add("@Ds_ContaDRE", SqlDbType.VarChar, 200, "Ds_ContaDRE")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return comando
    End Function


    ''' <summary>
    ''' Declares only the two key parameters. Their values are assigned afterwards by _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand

        Dim sql As String
        sql = ContaDREDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_ContaDRE", SqlDbType.Int, 10, "Cd_ContaDRE")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return comando
    End Function


    ''' <summary>
    ''' Declares the key parameters that _atualizarCheckSumDeRegistroPAF fills before executing the
    ''' row checksum update.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        sql = ContaDREDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_ContaDRE", SqlDbType.Int, 10, "Cd_ContaDRE")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return comando
    End Function


    ''' <summary>
    ''' Returns a command with no parameters, since the table checksum SQL needs none.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        sql = ContaDREDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(sql, conexao)

        Return comando
    End Function

#End Region

End Class
