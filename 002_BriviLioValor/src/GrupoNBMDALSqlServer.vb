' Reads and writes NBM group rows in SQL Server for the IGrupoNBMDAL contract. Each method takes
' the connection held by BDados, gets its SQL text from GrupoNBMDALSQL, builds a SqlCommand, binds
' the group code and other fields as parameters, and runs it as a reader, a scalar or a non-query.
' Insert, update, delete and per-row checksum updates get a command with its parameters already
' declared from the private helpers at the end, then set the values by name. A SqlException from
' any execution is rethrown as ExecuteSqlException, built by MergeSqlEParametro from the command
' and the error, with the original kept as inner exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds no fields and its constructor does nothing, so every call depends only on its arguments.
''' BDados.Conexao must already be open, because SqlCommand refuses to execute on a closed
''' connection and nothing here opens one.
''' </summary>
Public Class GrupoNBMDALSqlServer
    Implements IGrupoNBMDAL
    Public Sub New()
        ' NOP
    End Sub
    ''' <summary>
    ''' Returns an open reader over the rows selected by _consultarSQLSelect, which receives the
    ''' same code that is bound below.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, Optional ByVal CdGrupoNBM As Integer = 0) As Data.Common.DbDataReader Implements IGrupoNBMDAL._consultar

        Dim comandoSQL As String = Nothing ' Inicializando a instrução SQL
        comandoSql = GrupoNBMDALSQL._consultarSQLSelect(CdGrupoNBM)
        Dim cmdGrupoNBM As New SqlCommand(comandoSql, BDados.Conexao)

        ' A code of 0 binds no parameter, so the text built for 0 must not reference @CdGrupoNBM,
        ' or SQL Server rejects it as an undeclared variable.
        If CdGrupoNBM <> 0 Then
            With cmdGrupoNBM
                .Parameters.Add("@CdGrupoNBM", SqlDbType.Int)
                .Parameters("@CdGrupoNBM").Value = CdGrupoNBM
            End With
        End If
        Try
            ' The caller owns the returned reader and must close it. While it is open the
            ' connection cannot run another command unless it allows multiple active result sets.
            Return cmdGrupoNBM.ExecuteReader()
        Catch Excecao As SqlException
            ' The cast selects the DbCommand overload of MergeSqlEParametro, so the new exception
            ' carries the command's parameters along with the original error.
            Throw New ExecuteSqlException(CType(cmdGrupoNBM, DbCommand).MergeSqlEParametro(Excecao), Excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _consultar, with the text from _obterSQLSelect. A code of 0 again binds no
    ''' parameter, and the reader likewise stays open for the caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdGrupoNBM As Integer) As Data.Common.DbDataReader Implements IGrupoNBMDAL._obter
        Dim comandoSQL As String = Nothing ' Inicializando a instrução SQL
        comandoSql = GrupoNBMDALSQL._obterSQLSelect(CdGrupoNBM)
        Dim cmdGrupoNBM As New SqlCommand(comandoSql, BDados.Conexao)

        If CdGrupoNBM <> 0 Then
            With cmdGrupoNBM
                .Parameters.Add("@CdGrupoNBM", SqlDbType.Int)
                .Parameters("@CdGrupoNBM").Value = CdGrupoNBM
            End With
        End If
        Try
            Return cmdGrupoNBM.ExecuteReader()
        Catch Excecao As SqlException
            Throw New ExecuteSqlException(CType(cmdGrupoNBM, DbCommand).MergeSqlEParametro(Excecao), Excecao)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Sub _incluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef GrupoNBMBO As BriviLio.Valor.GrupoNBMBO) Implements IGrupoNBMDAL._incluir

        Dim GrupoNBMCommand As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With GrupoNBMBO
            ' Code 0 is sent as database NULL rather than as 0.
            If (.CdGrupoNBM <> 0) Then
                GrupoNBMCommand.Parameters.Item("@Cd_GrupoNBM").Value = .CdGrupoNBM
            Else
                GrupoNBMCommand.Parameters.Item("@Cd_GrupoNBM").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                GrupoNBMCommand.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                GrupoNBMCommand.Parameters.Item("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            ' A Nothing name becomes NULL. A longer name is cut to the 30 characters declared for
            ' the parameter before it is sent.
            If Not .NmGrupoNBM Is Nothing Then
                GrupoNBMCommand.Parameters.Item("@Nm_GrupoNBM").Value = .NmGrupoNBM
            Else
                GrupoNBMCommand.Parameters.Item("@Nm_GrupoNBM").Value = System.Convert.DBNull
            End If

        End With
        Try

            GrupoNBMCommand.ExecuteNonQuery()

        Catch Excecao As SqlException
            Throw New ExecuteSqlException(GrupoNBMCommand.MergeSqlEParametro(Excecao), Excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds the same three values as _incluir, with the same rules: code 0 and a Nothing name both
    ''' become NULL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef GrupoNBMBO As BriviLio.Valor.GrupoNBMBO) Implements IGrupoNBMDAL._alterar

        Dim GrupoNBMCommand As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With GrupoNBMBO
            If (.CdGrupoNBM <> 0) Then
                GrupoNBMCommand.Parameters.Item("@Cd_GrupoNBM").Value = .CdGrupoNBM
            Else
                GrupoNBMCommand.Parameters.Item("@Cd_GrupoNBM").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                GrupoNBMCommand.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                GrupoNBMCommand.Parameters.Item("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If Not .NmGrupoNBM Is Nothing Then
                GrupoNBMCommand.Parameters.Item("@Nm_GrupoNBM").Value = .NmGrupoNBM
            Else
                GrupoNBMCommand.Parameters.Item("@Nm_GrupoNBM").Value = System.Convert.DBNull
            End If

        End With
        Try

            GrupoNBMCommand.ExecuteNonQuery()

        Catch Excecao As SqlException
            Throw New ExecuteSqlException(GrupoNBMCommand.MergeSqlEParametro(Excecao), Excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdGrupoNBM As Integer) Implements IGrupoNBMDAL._excluir

        ' The helper only declares @Cd_GrupoNBM, and its value is assigned on the next line.
        ' Unlike insert and update, a code of 0 is sent here as 0, not as NULL.
        Dim GrupoNBMMCommand As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdGrupoNBM)
        GrupoNBMMCommand.Parameters.Item("@Cd_GrupoNBM").Value = CdGrupoNBM

        Try
            GrupoNBMMCommand.ExecuteNonQuery()
        Catch Excecao As SqlException
            Throw New ExecuteSqlException(GrupoNBMMCommand.MergeSqlEParametro(Excecao), Excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _existe(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdGrupoNBM As Integer) As Boolean Implements IGrupoNBMDAL._existe
        Dim result As String ' Vou utilizar para carregar o resultado do Executar Consulta antes de comparar. Ficou mais legível.
        Dim comandoSQL As String = Nothing ' Inicializando a instrução SQL

        comandoSQL = GrupoNBMDALSQL._existeSQLSelect(CdGrupoNBM)

        Dim GrupoNBMCmd As New SqlCommand(comandoSQL, BDados.Conexao)

        If CdGrupoNBM <> 0 Then
            With GrupoNBMCmd
                .Parameters.Add("@CdGrupoNBM", SqlDbType.Int)
                .Parameters("@CdGrupoNBM").Value = CdGrupoNBM
            End With
        End If

        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' comes back.
            result = CStr(GrupoNBMCmd.ExecuteScalar()) ' Executar consulta retorna um objeto então se for vazio não existe.

            ' VB string comparison treats Nothing as equal to String.Empty, so no row gives False.
            ' A first value of 5 becomes "5" and gives True.
            If result <> String.Empty Then
                Return (True)
            Else
                Return (False)
            End If
        Catch Excecao As SqlException
            Throw New ExecuteSqlException(CType(GrupoNBMCmd, DbCommand).MergeSqlEParametro(Excecao), Excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarIdentificador(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Integer Implements IGrupoNBMDAL._consultarIdentificador

        Dim sqlScript As String

        sqlScript = GrupoNBMDALSQL._consultarSQLSelectIdentificador()

        Dim GrupoNBMCmd As New SqlCommand(sqlScript, BDados.Conexao)

        Try
            ' Runs the identifier query, which takes no parameters. If it returns no row,
            ' ExecuteScalar gives Nothing, and CInt(Nothing) turns that into 0.
            Return (CInt(GrupoNBMCmd.ExecuteScalar()))
        Catch Excecao As SqlException
            Throw New ExecuteSqlException(CType(GrupoNBMCmd, DbCommand).MergeSqlEParametro(Excecao), Excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region " StoredProceduresNoCheckSum "
    Private Function _obterNoCheckSum(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdGrupoNBM As Integer) As Integer Implements IGrupoNBMDAL._obterNoCheckSum
        Dim comandoSQL As String = Nothing ' Inicializando a instrução SQL
        comandoSQL = GrupoNBMDALSQL._obterNoCheckSumSQLSelect(CdGrupoNBM)
        Dim cmdGrupoNBM As New SqlCommand(comandoSQL, BDados.Conexao)

        If CdGrupoNBM <> 0 Then
            With cmdGrupoNBM
                .Parameters.Add("@CdGrupoNBM", SqlDbType.Int)
                .Parameters("@CdGrupoNBM").Value = CdGrupoNBM
            End With
        End If
        Try
            ' A database NULL maps to 0. Otherwise the scalar is converted with CInt. A missing
            ' row gives Nothing, which is not DBNull, so it also reaches CInt and becomes 0.
            If IsDBNull(cmdGrupoNBM.ExecuteScalar()) Then
                Return (0)
            Else
                Return (CInt(cmdGrupoNBM.ExecuteScalar()))
            End If
        Catch Excecao As SqlException
            Throw New ExecuteSqlException(CType(cmdGrupoNBM, DbCommand).MergeSqlEParametro(Excecao), Excecao)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "Checksum PAF"

    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef GrupoNBMBO As BriviLio.Valor.GrupoNBMBO) Implements IGrupoNBMDAL._atualizarCheckSumDeRegistroPAF

        Dim SqlCmmand As Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With GrupoNBMBO
            ' Only the code is bound for the per-row checksum update. Code 0 is sent as NULL, as
            ' in _incluir.
            If (.CdGrupoNBM <> 0) Then
                SqlCmmand.Parameters.Item("@Cd_GrupoNBM").Value = .CdGrupoNBM
            Else
                SqlCmmand.Parameters.Item("@Cd_GrupoNBM").Value = System.Convert.DBNull
            End If
        End With
        Try
            SqlCmmand.ExecuteNonQuery()
        Catch Excecao As SqlException
            Throw New ExecuteSqlException(SqlCmmand.MergeSqlEParametro(Excecao), Excecao)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) Implements IGrupoNBMDAL._atualizarCheckSumDeTabelaPAF

        ' Updates the table-level checksum. The command has no parameters, so nothing from a
        ' business object is needed.
        Dim SqlCmmand As Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            SqlCmmand.ExecuteNonQuery()
        Catch Excecao As SqlException
            Throw New ExecuteSqlException(SqlCmmand.MergeSqlEParametro(Excecao), Excecao)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Boolean Implements IGrupoNBMDAL._validarCheckSumDeTabelaPAF


        Dim sqlScript As String
        sqlScript = GrupoNBMDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim SqlCmmand As New SqlCommand(sqlScript, BDados.Conexao)
        Dim icValido As Boolean = False

        Try
            ' The scalar is compared with 0 by late binding. A result of 0 gives True and a result
            ' such as 3 gives False.
            If SqlCmmand.ExecuteScalar = 0 Then
                icValido = True
            End If
            Return icValido
        Catch Excecao As SqlException
            Throw New ExecuteSqlException(CType(SqlCmmand, DbCommand).MergeSqlEParametro(Excecao), Excecao)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef GrupoNBMBO As BriviLio.Valor.GrupoNBMBO) As Boolean Implements IGrupoNBMDAL._validarCheckSumDeRegistroPAF

        Dim sqlScript As String
        sqlScript = GrupoNBMDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim SqlCmmand As New SqlCommand(sqlScript, BDados.Conexao)
        ' The Boolean starts as False, so the method returns True only when the comparison below
        ' succeeds.
        Dim icValido As Boolean

        ' Declared here rather than by a helper. It uses the underscore spelling expected by
        ' _selectValidarCheckSumDeRegistroPAFSQL, and code 0 is sent as NULL.
        SqlCmmand.Parameters.Add("@Cd_GrupoNBM", SqlDbType.Int, 10, "Cd_GrupoNBM")

        With GrupoNBMBO
            If (.CdGrupoNBM <> 0) Then
                SqlCmmand.Parameters.Item("@Cd_GrupoNBM").Value = .CdGrupoNBM
            Else
                SqlCmmand.Parameters.Item("@Cd_GrupoNBM").Value = System.Convert.DBNull
            End If

        End With
        Try
            If SqlCmmand.ExecuteScalar = 0 Then
                icValido = True
            End If
            Return icValido
        Catch Excecao As SqlException
            Throw New ExecuteSqlException(CType(SqlCmmand, DbCommand).MergeSqlEParametro(Excecao), Excecao)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region
#Region "Funções comuns"
    ''' <summary>
    ''' Builds the insert command with its three parameters declared but no values. _incluir sets
    ''' the values by name, so the names here must match the ones used there and in the SQL text.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As Data.Common.DbCommand

        Dim sqlScriptInsert As String

        sqlScriptInsert = GrupoNBMDALSQL._consultarSQLInsert()

        Dim meuComandoSql As New SqlCommand(sqlScriptInsert, conexao)

        ' The fourth argument is the source column used only by data adapters. Direct execution
        ' here relies on the parameter name alone.
        meuComandoSql.Parameters.Add("@Cd_GrupoNBM", SqlDbType.Int, 10, "Cd_GrupoNBM")
        meuComandoSql.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        meuComandoSql.Parameters.Add("@Nm_GrupoNBM", SqlDbType.VarChar, 30, "Nm_GrupoNBM")

        Return (meuComandoSql)

    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert helper, with the same types and sizes, so
    ''' _alterar can fill both commands the same way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As Data.Common.DbCommand

        Dim sqlScriptUpdate As String

        sqlScriptUpdate = GrupoNBMDALSQL._consultarSQLUpdate()

        Dim meuComandoSql As New SqlCommand(sqlScriptUpdate, conexao)

        meuComandoSql.Parameters.Add("@Cd_GrupoNBM", SqlDbType.Int, 10, "Cd_GrupoNBM")
        meuComandoSql.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        meuComandoSql.Parameters.Add("@Nm_GrupoNBM", SqlDbType.VarChar, 30, "Nm_GrupoNBM")

        Return (meuComandoSql)

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdGrupoNBM As Integer) As Data.Common.DbCommand
        Dim meuComandoSql As SqlCommand
        Dim sqlScriptDelete As String

        sqlScriptDelete = GrupoNBMDALSQL._consultarSQLDelete()

        meuComandoSql = New SqlCommand(sqlScriptDelete, conexao)

        meuComandoSql.Parameters.Add("@Cd_GrupoNBM", SqlDbType.Int, 10, "Cd_GrupoNBM")

        Return (meuComandoSql)

    End Function



#End Region
#Region "StoredProceduresCheckSumPAF"
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As Data.Common.DbCommand

        Dim sqlScript As String

        sqlScript = GrupoNBMDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim meuComandoSql As New SqlCommand(sqlScript, conexao)

        meuComandoSql.Parameters.Add("@Cd_GrupoNBM", SqlDbType.Int, 10, "Cd_GrupoNBM")

        Return (meuComandoSql)

    End Function
    ''' <summary>
    ''' Returns the table checksum command as built from the SQL text, with no parameters to fill.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As Data.Common.DbCommand

        Dim sqlScript As String

        sqlScript = GrupoNBMDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim meuComandoSql As New SqlCommand(sqlScript, conexao)

        Return (meuComandoSql)

    End Function
#End Region

End Class
