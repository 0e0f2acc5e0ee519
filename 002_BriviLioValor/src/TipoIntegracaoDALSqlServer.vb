' Carries out SQL Server reads and writes for integration-type records over the connection held by
' a BancoDeDados. The query text comes from TipoIntegracaoDALSQL. Each method wraps that text in a
' SqlCommand on BDados.Conexao, binds the integration code when it is nonzero, and executes the
' command. Insert, update and delete get their commands from private builders that only declare
' parameters; the interface method then fills in values from the business object. Every
' SqlException raised during execution is rethrown as an ExecuteSqlException, and readers are
' handed back open for the caller to consume and close.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor.ParaString

Public Class TipoIntegracaoDALSqlServer

    Implements ITipoIntegracaoDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdTipoIntegracao As Integer = 0) As System.Data.Common.DbDataReader Implements ITipoIntegracaoDAL._consultar

        Dim sqlString = TipoIntegracaoDALSQL._consultarSQLSelect(CdTipoIntegracao)
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, BDados.Conexao)
        If CdTipoIntegracao <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdTipoIntegracao", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoIntegracao").Value = CdTipoIntegracao
            End With
        End If

        Try
            Dim dataReader As System.Data.SqlClient.SqlDataReader
            dataReader = sqlComando.ExecuteReader
            Return dataReader
        Catch excessao As System.Data.SqlClient.SqlException
            ' The original SqlException stays as the inner exception, and the message is produced
            ' by MergeSqlEParametro from the failing command and the error.
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Function

    ''' <summary>
    ''' Uses the same binding rule as _consultar, but with the single-record text from
    ''' _obterSQLSelect. A code of 0 leaves the command with no parameters at all.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoIntegracao As Integer) As System.Data.Common.DbDataReader Implements ITipoIntegracaoDAL._obter

        Dim sqlString = TipoIntegracaoDALSQL._obterSQLSelect(CdTipoIntegracao)
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, BDados.Conexao)
        If CdTipoIntegracao <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdTipoIntegracao", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoIntegracao").Value = CdTipoIntegracao
            End With
        End If

        Try
            Dim dataReader As System.Data.SqlClient.SqlDataReader
            dataReader = sqlComando.ExecuteReader
            Return dataReader
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Function

    ''' <summary>
    ''' The command from _consultarComandoIncluir arrives with its three parameters declared but
    ''' empty, so only values are set here. The names used must match the builder's exactly, or the
    ''' collection indexer throws before anything is executed.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoIntegracaoBO As TipoIntegracaoBO) Implements ITipoIntegracaoDAL._incluir

        Dim sqlComando = _consultarComandoIncluir(BDados.Conexao)
        With TipoIntegracaoBO
            ' A code equal to Nothing (0 if the property is numeric) is sent as DBNull rather than
            ' as zero.
            If .CdTipoIntegracao <> Nothing Then
                sqlComando.Parameters("@Cd_TipoIntegracao").Value = .CdTipoIntegracao
            Else
                sqlComando.Parameters("@Cd_TipoIntegracao").Value = Convert.DBNull
            End If

            If .DsTipoIntegracao IsNot Nothing Then
                sqlComando.Parameters("@Ds_TipoIntegracao").Value = .DsTipoIntegracao
            Else
                sqlComando.Parameters("@Ds_TipoIntegracao").Value = Convert.DBNull
            End If

            ' Only a value that is DBNull itself is replaced. Any other value, Nothing included,
            ' is assigned to the parameter unchanged.
            If Not IsDBNull(.IcSincronizado) Then
                sqlComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            sqlComando.ExecuteNonQuery()
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Sub

    ''' <summary>
    ''' Applies the same value rules as _incluir to the update command. The code is bound like any
    ''' other field rather than passed as a separate key argument, so the business object must carry
    ''' it.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoIntegracaoBO As TipoIntegracaoBO) Implements ITipoIntegracaoDAL._alterar

        Dim sqlComando = _consultarComandoAtualizar(BDados.Conexao)
        With TipoIntegracaoBO
            If .CdTipoIntegracao <> Nothing Then
                sqlComando.Parameters("@Cd_TipoIntegracao").Value = .CdTipoIntegracao
            Else
                sqlComando.Parameters("@Cd_TipoIntegracao").Value = Convert.DBNull
            End If

            If .DsTipoIntegracao IsNot Nothing Then
                sqlComando.Parameters("@Ds_TipoIntegracao").Value = .DsTipoIntegracao
            Else
                sqlComando.Parameters("@Ds_TipoIntegracao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                sqlComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                sqlComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            sqlComando.ExecuteNonQuery()
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoIntegracao As Integer) Implements ITipoIntegracaoDAL._excluir

        Dim sqlComando = _consultarComandoExcluir(BDados.Conexao, CdTipoIntegracao)
        sqlComando.Parameters("@Cd_TipoIntegracao").Value = CdTipoIntegracao
        Try
            sqlComando.ExecuteNonQuery()
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Sub

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoIntegracao As Integer) As Boolean Implements ITipoIntegracaoDAL._existe

        Dim sqlString = TipoIntegracaoDALSQL._existeSQLSelect(CdTipoIntegracao)
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, BDados.Conexao)
        If CdTipoIntegracao <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdTipoIntegracao", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoIntegracao").Value = CdTipoIntegracao
            End With
        End If

        ' ExecuteScalar yields the first column of the first row, or Nothing when there is no row.
        ' Assigning it to a String converts it, and in VB a Nothing string compares equal to
        ' String.Empty. So no row gives False, and a row whose first value converts to a non-empty
        ' string gives True. A DBNull first value cannot be converted to String and raises
        ' InvalidCastException instead.
        Dim retorno As String
        Try
            retorno = sqlComando.ExecuteScalar

            If retorno <> String.Empty Then Return True
            Return False

        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Function

    ''' <summary>
    ''' Converts the scalar from _consultarSQLSelectIdentificador to Integer. An empty result
    ''' (Nothing) becomes 0, while a DBNull result cannot be converted and raises
    ''' InvalidCastException through the general handler.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoIntegracaoDAL._consultarIdentificador

        Dim sqlString = TipoIntegracaoDALSQL._consultarSQLSelectIdentificador()
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, BDados.Conexao)
        Try
            Return CType(sqlComando.ExecuteScalar, Integer)
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoIntegracao As Integer) As Integer Implements ITipoIntegracaoDAL._obterNoCheckSum

        Dim sqlString = TipoIntegracaoDALSQL._obterNoCheckSumSQLSelect(CdTipoIntegracao)
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, BDados.Conexao)
        If CdTipoIntegracao <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdTipoIntegracao", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoIntegracao").Value = CdTipoIntegracao
            End With
        End If

        Try
            ' A DBNull result returns 0; otherwise the query runs a second time to read the value.
            ' Example: when no row matches, ExecuteScalar gives Nothing, IsDBNull(Nothing) is
            ' False, and CType(Nothing, Integer) is 0, so an empty result also returns 0.
            If IsDBNull(sqlComando.ExecuteScalar) Then
                Return 0
            End If
            Return CType(sqlComando.ExecuteScalar, Integer)
        Catch excessao As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(sqlComando, excessao), excessao)
        Catch excessao As Exception
            Throw excessao
        End Try

    End Function

    ''' <summary>
    ''' Builds the insert command with typed parameters and no values. The size argument makes the
    ''' description a VarChar of 30 and has no effect on the fixed-length Int and Bit types. The
    ''' last argument names a source column, which only matters when the command is driven by a data
    ''' adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sqlString = TipoIntegracaoDALSQL._consultarSQLInsert()
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, conexao)
        With sqlComando
            .Parameters.Add("@Cd_TipoIntegracao", System.Data.SqlDbType.Int, 10, "Cd_TipoIntegracao")
            .Parameters.Add("@Ds_TipoIntegracao", System.Data.SqlDbType.VarChar, 30, "Ds_TipoIntegracao")
            .Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return sqlComando

    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert builder, over the text from
    ''' _consultarSQLUpdate. _alterar depends on these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sqlString = TipoIntegracaoDALSQL._consultarSQLUpdate()
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, conexao)
        With sqlComando
            .Parameters.Add("@Cd_TipoIntegracao", System.Data.SqlDbType.Int, 10, "Cd_TipoIntegracao")
            .Parameters.Add("@Ds_TipoIntegracao", System.Data.SqlDbType.VarChar, 30, "Ds_TipoIntegracao")
            .Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With
        Return sqlComando

    End Function

    ''' <summary>
    ''' Declares only the code parameter. Its value is set afterwards by _excluir, not from the
    ''' argument passed in here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdTipoIntegracao As Integer) As System.Data.Common.DbCommand

        Dim sqlString = TipoIntegracaoDALSQL._consultarSQLDelete()
        Dim sqlComando = New System.Data.SqlClient.SqlCommand(sqlString, conexao)
        With sqlComando
            .Parameters.Add("@Cd_TipoIntegracao", System.Data.SqlDbType.Int, 10, "Cd_TipoIntegracao")
        End With
        Return sqlComando

    End Function

End Class
