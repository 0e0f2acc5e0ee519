' Reads and writes rows of a record made of an integer code, a name and an integer priority
' against SQL Server, using the open connection held by the BancoDeDados passed to every method.
' Each method gets its SQL text from FonteIncidenciaImpostoDALSQL, binds parameters on a
' SqlCommand over BDados.Conexao and runs it. Queries hand back a live DbDataReader or a scalar,
' while insert, update and delete first obtain a prepared command from a private builder and then
' fill its three parameters from a FonteIncidenciaImpostoBO. Any SqlException is rethrown as
' ExecuteSqlException, with the original as its inner exception.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

Public Class FonteIncidenciaImpostoDALSqlServer
    Implements IFonteIncidenciaImpostoDAL
#Region "Consultar"
    ''' <summary>
    ''' The Int32 and Integer Optional defaults of Nothing are 0, so a caller that omits the code or
    ''' priority passes 0 and that filter is left unbound. The same three values go to the SQL
    ''' builder.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFonteIncidenciaImposto As Int32 = Nothing, Optional ByVal NmFonteIncidenciaImposto As String = "", Optional ByVal NoPrioridade As Integer = Nothing) As Common.DbDataReader Implements IFonteIncidenciaImpostoDAL._consultar
        Dim sSql As String = FonteIncidenciaImpostoDALSQL._consultarSQLSelect(CdFonteIncidenciaImposto, NmFonteIncidenciaImposto, NoPrioridade)
        ' The connection is cast to SqlConnection, so BDados.Conexao must hold a SqlConnection or
        ' the cast throws InvalidCastException.
        Dim sqlCmd As New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))
        If CdFonteIncidenciaImposto <> 0 Then
            With sqlCmd
                .Parameters.Add("@CdFonteIncidenciaImposto", SqlDbType.Int)
                .Parameters("@CdFonteIncidenciaImposto").Value = CdFonteIncidenciaImposto
            End With
        End If

        ' Comparing a String with Nothing in VB treats Nothing as "". A name such as "   " trims
        ' to "" and adds no parameter, while " Abc " is bound untrimmed.
        If NmFonteIncidenciaImposto.Trim <> Nothing Then
            With sqlCmd
                .Parameters.Add("@NmFonteIncidenciaImposto", SqlDbType.VarChar)
                .Parameters("@NmFonteIncidenciaImposto").Value = NmFonteIncidenciaImposto
            End With
        End If

        ' For an Integer, `<> Nothing` means `<> 0`, so a priority of 0 cannot be used as a
        ' filter.
        If NoPrioridade <> Nothing Then
            With sqlCmd
                .Parameters.Add("@NoPrioridade", SqlDbType.Int)
                .Parameters("@NoPrioridade").Value = NoPrioridade
            End With
        End If

        Try
            ' The open reader is returned to the caller, who must read and close it. The command
            ' is not disposed here.
            Return sqlCmd.ExecuteReader
        Catch sqlEx As SqlException
            ' The wrapper receives the text built by MergeSqlEParametro from the failing command
            ' and the SqlException, and keeps the SqlException as its inner exception.
            Throw New ExecuteSqlException(sqlCmd.MergeSqlEParametro(sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Returns an open reader for one code. A code of 0 binds no parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdFonteIncidenciaImposto As Int32) As Common.DbDataReader Implements IFonteIncidenciaImpostoDAL._obter
        Dim sSql As String = FonteIncidenciaImpostoDALSQL._obterSQLSelect(CdFonteIncidenciaImposto)
        Dim sqlCmd As New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))
        If CdFonteIncidenciaImposto <> 0 Then
            With sqlCmd
                .Parameters.Add("@CdFonteIncidenciaImposto", SqlDbType.Int)
                .Parameters("@CdFonteIncidenciaImposto").Value = CdFonteIncidenciaImposto
            End With
        End If

        Try
            Return sqlCmd.ExecuteReader
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(sqlCmd.MergeSqlEParametro(sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' The builder creates the three parameters by name before any value is set, so the names used
    ''' below must match those in _consultarComandoIncluir exactly.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef FonteIncidenciaImpostoBO As FonteIncidenciaImpostoBO) Implements IFonteIncidenciaImpostoDAL._incluir
        Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With FonteIncidenciaImpostoBO
            ' A code of 0 is stored as DBNull rather than 0.
            If FonteIncidenciaImpostoBO.CdFonteIncidenciaImposto <> Nothing Then
                cmd.Parameters.Item("@Cd_FonteIncidenciaImposto").Value = FonteIncidenciaImpostoBO.CdFonteIncidenciaImposto
            Else
                cmd.Parameters.Item("@Cd_FonteIncidenciaImposto").Value = Convert.DBNull
            End If

            ' A Nothing name is written as an empty string, not NULL.
            If Not FonteIncidenciaImpostoBO.NmFonteIncidenciaImposto Is Nothing Then
                cmd.Parameters.Item("@Nm_FonteIncidenciaImposto").Value = FonteIncidenciaImpostoBO.NmFonteIncidenciaImposto
            Else
                cmd.Parameters.Item("@Nm_FonteIncidenciaImposto").Value = String.Empty
            End If

            If Not IsDBNull(FonteIncidenciaImpostoBO.NoPrioridade) Then
                cmd.Parameters.Item("@No_Prioridade").Value = FonteIncidenciaImpostoBO.NoPrioridade
            Else
                cmd.Parameters.Item("@No_Prioridade").Value = Convert.DBNull
            End If

        End With
        Try
            cmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Mirrors _incluir with the UPDATE command. The same code, name and priority fallbacks apply,
    ''' and the code is bound under the same parameter name as in the insert.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef FonteIncidenciaImpostoBO As FonteIncidenciaImpostoBO) Implements IFonteIncidenciaImpostoDAL._alterar
        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With FonteIncidenciaImpostoBO
            If FonteIncidenciaImpostoBO.CdFonteIncidenciaImposto <> Nothing Then
                cmd.Parameters.Item("@Cd_FonteIncidenciaImposto").Value = FonteIncidenciaImpostoBO.CdFonteIncidenciaImposto
            Else
                cmd.Parameters.Item("@Cd_FonteIncidenciaImposto").Value = Convert.DBNull
            End If

            If Not FonteIncidenciaImpostoBO.NmFonteIncidenciaImposto Is Nothing Then
                cmd.Parameters.Item("@Nm_FonteIncidenciaImposto").Value = FonteIncidenciaImpostoBO.NmFonteIncidenciaImposto
            Else
                cmd.Parameters.Item("@Nm_FonteIncidenciaImposto").Value = String.Empty
            End If

            If Not IsDBNull(FonteIncidenciaImpostoBO.NoPrioridade) Then
                cmd.Parameters.Item("@No_Prioridade").Value = FonteIncidenciaImpostoBO.NoPrioridade
            Else
                cmd.Parameters.Item("@No_Prioridade").Value = Convert.DBNull
            End If

        End With
        Try
            cmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Excluir"
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFonteIncidenciaImposto As Int32) Implements IFonteIncidenciaImpostoDAL._excluir
        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdFonteIncidenciaImposto)
        cmd.Parameters("@Cd_FonteIncidenciaImposto").Value = CdFonteIncidenciaImposto
        Try
            cmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Existe"
    ''' <summary>
    ''' Reports whether the scalar query for the code returned anything.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdFonteIncidenciaImposto As Int32) As Boolean Implements IFonteIncidenciaImpostoDAL._existe
        Dim sSql As String = FonteIncidenciaImpostoDALSQL._existeSQLSelect(CdFonteIncidenciaImposto)
        Dim sqlCmd As New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))
        If CdFonteIncidenciaImposto <> Nothing Then
            With sqlCmd
                .Parameters.Add("@CdFonteIncidenciaImposto", SqlDbType.Int)
                .Parameters("@CdFonteIncidenciaImposto").Value = CdFonteIncidenciaImposto
            End With
        End If

        Try
            ' With Option Strict off, the scalar Object is converted to String. When no row comes
            ' back, ExecuteScalar yields Nothing, which becomes a Nothing String.
            Dim idEncontrado As String = sqlCmd.ExecuteScalar
            ' A Nothing String compares equal to String.Empty in VB, so no row gives False and any
            ' non-empty first column gives True.
            If idEncontrado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(sqlCmd.MergeSqlEParametro(sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Runs a parameterless scalar query and converts its result implicitly to Integer on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IFonteIncidenciaImpostoDAL._consultarIdentificador
        Dim sSql As String = FonteIncidenciaImpostoDALSQL._consultarSQLSelectIdentificador()
        Dim sqlCmd As New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))
        Try
            Return sqlCmd.ExecuteScalar
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(sqlCmd.MergeSqlEParametro(sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "ObterNoCheckSum"
    ''' <summary>
    ''' Returns the scalar for the code as an Integer.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFonteIncidenciaImposto As Int32) As Integer Implements IFonteIncidenciaImpostoDAL._obterNoCheckSum
        Dim sSql As String = FonteIncidenciaImpostoDALSQL._obterNoCheckSumSQLSelect(CdFonteIncidenciaImposto)
        Dim sqlCmd As New SqlCommand(sSql, CType(BDados.Conexao, SqlConnection))
        If CdFonteIncidenciaImposto <> 0 Then
            With sqlCmd
                .Parameters.Add("@CdFonteIncidenciaImposto", SqlDbType.Int)
                .Parameters("@CdFonteIncidenciaImposto").Value = CdFonteIncidenciaImposto
            End With
        End If

        Try
            ' A DBNull result returns Nothing, which is 0 for an Integer. When no row is found,
            ' ExecuteScalar gives Nothing, the DBNull test is false and the second call also
            ' converts to 0.
            If IsDBNull(sqlCmd.ExecuteScalar) Then
                Return Nothing
            Else
                Return sqlCmd.ExecuteScalar
            End If
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(sqlCmd.MergeSqlEParametro(sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "ComandoInserir"
    ''' <summary>
    ''' Builds the INSERT command with parameters declared but no values set. _incluir fills them in
    ''' afterwards.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sSql As String = FonteIncidenciaImpostoDALSQL._consultarSQLInsert()
        Dim cmd2 As New SqlCommand(sSql, CType(conexao, SqlConnection))
        ' Each Add also sets a source column of the same name without the @. Size 10 on an Int
        ' parameter has no effect on its value, and the name is declared as VarChar(40).
        cmd2.Parameters.Add("@Cd_FonteIncidenciaImposto", SqlDbType.Int, 10, "Cd_FonteIncidenciaImposto")
        cmd2.Parameters.Add("@Nm_FonteIncidenciaImposto", SqlDbType.VarChar, 40, "Nm_FonteIncidenciaImposto")
        cmd2.Parameters.Add("@No_Prioridade", SqlDbType.Int, 10, "No_Prioridade")
        Return cmd2
    End Function
#End Region

#Region "ComandoAtualizar"
    ''' <summary>
    ''' Same parameter layout as the insert builder, over the UPDATE text.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sSql As String = FonteIncidenciaImpostoDALSQL._consultarSQLUpdate()
        Dim cmd2 As New SqlCommand(sSql, CType(conexao, SqlConnection))
        cmd2.Parameters.Add("@Cd_FonteIncidenciaImposto", SqlDbType.Int, 10, "Cd_FonteIncidenciaImposto")
        cmd2.Parameters.Add("@Nm_FonteIncidenciaImposto", SqlDbType.VarChar, 40, "Nm_FonteIncidenciaImposto")
        cmd2.Parameters.Add("@No_Prioridade", SqlDbType.Int, 10, "No_Prioridade")
        Return cmd2
    End Function
#End Region

#Region "ComandoExcluir"
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdFonteIncidenciaImposto As Int32) As Common.DbCommand
        Dim sSql As String = FonteIncidenciaImpostoDALSQL._consultarSQLDelete()
        Dim cmd2 As New SqlCommand(sSql, CType(conexao, SqlConnection))
        cmd2.Parameters.Add("@Cd_FonteIncidenciaImposto", SqlDbType.Int, 10, "Cd_FonteIncidenciaImposto")

        Return cmd2
    End Function
#End Region

End Class
