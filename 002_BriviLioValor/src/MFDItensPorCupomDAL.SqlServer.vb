' Runs the SQL Server side of the coupon item data access contract, where each item row is keyed
' by Ordem and contCOOCupom. Every method takes its SQL text from MFDItensPorCupomDALSQL and
' builds a SqlCommand on the connection held by BDados. Lookups add an integer parameter only when
' its argument is non-zero, and the same arguments go to the SQL builder, so the text and the
' parameter set have to agree. Inserts and updates get commands from the factories at the end of
' the class and fill in every declared parameter. A SqlException is rethrown as
' ExecuteSqlException, with MergeSqlEParametro combining the command and the error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Utilidades
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common

Public Class MFDItensPorCupomDALSqlServer
    Implements IMFDItensPorCupomDAL

#Region "Interface"
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                 Optional ByVal CodigoItem As Integer = 0,
                                 Optional ByVal contCOOCupom As Integer = 0,
                                 Optional ByVal Ordem As Integer = 0) As System.Data.Common.DbDataReader Implements IMFDItensPorCupomDAL._consultar

        ' The builder gets the same three values, so its text must name a placeholder for exactly
        ' the non-zero arguments added below.
        Dim Sql As String = MFDItensPorCupomDALSQL._consultarSQLSelect(CodigoItem, contCOOCupom, Ordem)
        Dim cmd As SqlCommand = New SqlCommand(Sql, BDados.Conexao)

        If CodigoItem <> Nothing Then
            With cmd
                .Parameters.Add("@CodigoItem", SqlDbType.Int)
                .Parameters("@CodigoItem").Value = CodigoItem
            End With
        End If

        If contCOOCupom <> Nothing Then
            With cmd
                .Parameters.Add("@contCOOCupom", SqlDbType.Int)
                .Parameters("@contCOOCupom").Value = contCOOCupom
            End With
        End If

        If Ordem <> Nothing Then
            With cmd
                .Parameters.Add("@Ordem", SqlDbType.Int)
                .Parameters("@Ordem").Value = Ordem
            End With
        End If


        ' Only SqlException is wrapped, so that the failing SQL and parameter values reach the
        ' caller. Any other exception is rethrown as it is.
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Overload that filters rows by import type code alone. Zero again adds no parameter, and the
    ''' builder gets the same value to decide whether the filter appears.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                ByVal CdTipoImportacaoVendaECF As Integer) As System.Data.Common.DbDataReader Implements IMFDItensPorCupomDAL._consultar

        Dim Sql As String = MFDItensPorCupomDALSQL._consultarSQLSelect(CdTipoImportacaoVendaECF)
        Dim cmd As SqlCommand = New SqlCommand(Sql, BDados.Conexao)

        If CdTipoImportacaoVendaECF <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoImportacaoVendaECF", SqlDbType.Int)
                .Parameters("@CdTipoImportacaoVendaECF").Value = CdTipoImportacaoVendaECF
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Gets a reader for a single item by its Ordem and contCOOCupom pair. The ByRef arguments are
    ''' only read, never reassigned. As in the queries above, a zero key adds no parameter, so the
    ''' SQL builder must leave that key out as well.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef Ordem As Integer, ByRef contCOOCupom As Integer) As DbDataReader Implements IMFDItensPorCupomDAL._obter
        Dim Sql As String = MFDItensPorCupomDALSQL._obterSQLSelect(Ordem, contCOOCupom)
        Dim cmd As SqlCommand = New SqlCommand(Sql, BDados.Conexao)

        If Ordem <> Nothing Then
            With cmd
                .Parameters.Add("@Ordem", SqlDbType.Int)
                .Parameters("@Ordem").Value = Ordem
            End With
        End If

        If contCOOCupom <> Nothing Then
            With cmd
                .Parameters.Add("@contCOOCupom", SqlDbType.Int)
                .Parameters("@contCOOCupom").Value = contCOOCupom
            End With
        End If

        Try

            Return cmd.ExecuteReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Inserts one item row. The factory declares all fourteen parameters with no values, and each
    ''' one is filled here from the matching property of the business object.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef MFDItensPorCupomBO As MFDItensPorCupomBO) Implements IMFDItensPorCupomDAL._incluir
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With MFDItensPorCupomBO
            ' Each value is tested with IsDBNull, and only an actual DBNull becomes database NULL.
            ' Any other value is passed through as it is.
            If Not IsDBNull(.AcresDescPosterior) Then
                cmd.Parameters("@AcresDescPosterior").Value = .AcresDescPosterior
            Else
                cmd.Parameters("@AcresDescPosterior").Value = Convert.DBNull
            End If
            If Not IsDBNull(.Cancelado) Then
                cmd.Parameters("@Cancelado").Value = .Cancelado
            Else
                cmd.Parameters("@Cancelado").Value = Convert.DBNull
            End If
            ' These three fields are compared with Nothing instead, so a default value becomes
            ' NULL in the row. For example, a CodigoItem of 0 is stored as NULL, not 0.
            If .CodigoItem <> Nothing Then
                cmd.Parameters("@CodigoItem").Value = .CodigoItem
            Else
                cmd.Parameters("@CodigoItem").Value = Convert.DBNull
            End If
            If .contCOOCupom <> Nothing Then
                cmd.Parameters("@contCOOCupom").Value = .contCOOCupom
            Else
                cmd.Parameters("@contCOOCupom").Value = Convert.DBNull
            End If
            If .HoraInicioCupom <> Nothing Then
                cmd.Parameters("@HoraInicioCupom").Value = .HoraInicioCupom
            Else
                cmd.Parameters("@HoraInicioCupom").Value = Convert.DBNull
            End If
            ' The property is IcSincronizado but the parameter and column are Ic_Sincronizado.
            ' Keep that naming when adding fields.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.Ordem) Then
                cmd.Parameters("@Ordem").Value = .Ordem
            Else
                cmd.Parameters("@Ordem").Value = Convert.DBNull
            End If
            If Not IsDBNull(.Quantidade) Then
                cmd.Parameters("@Quantidade").Value = .Quantidade
            Else
                cmd.Parameters("@Quantidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.SituacaoTributaria) Then
                cmd.Parameters("@SituacaoTributaria").Value = .SituacaoTributaria
            Else
                cmd.Parameters("@SituacaoTributaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.ValorAcrescimo) Then
                cmd.Parameters("@ValorAcrescimo").Value = .ValorAcrescimo
            Else
                cmd.Parameters("@ValorAcrescimo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.ValorDesconto) Then
                cmd.Parameters("@ValorDesconto").Value = .ValorDesconto
            Else
                cmd.Parameters("@ValorDesconto").Value = Convert.DBNull
            End If
            If Not IsDBNull(.ValorPosterior) Then
                cmd.Parameters("@ValorPosterior").Value = .ValorPosterior
            Else
                cmd.Parameters("@ValorPosterior").Value = Convert.DBNull
            End If
            If Not IsDBNull(.ValorTotal) Then
                cmd.Parameters("@ValorTotal").Value = .ValorTotal
            Else
                cmd.Parameters("@ValorTotal").Value = Convert.DBNull
            End If
            If Not IsDBNull(.ValorUnitario) Then
                cmd.Parameters("@ValorUnitario").Value = .ValorUnitario
            Else
                cmd.Parameters("@ValorUnitario").Value = Convert.DBNull
            End If
        End With

        ' ExecuteNonQuery's row count is discarded. The sub reports only success, or an exception
        ' wrapped as described in the class overview.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates one item row with the same field-to-parameter mapping as _incluir, only on the
    ''' update command. A field added to one method must also be added to the other and to both
    ''' command factories.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef MFDItensPorCupomBO As MFDItensPorCupomBO) Implements IMFDItensPorCupomDAL._alterar
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With MFDItensPorCupomBO
            If Not IsDBNull(.AcresDescPosterior) Then
                cmd.Parameters("@AcresDescPosterior").Value = .AcresDescPosterior
            Else
                cmd.Parameters("@AcresDescPosterior").Value = Convert.DBNull
            End If
            If Not IsDBNull(.Cancelado) Then
                cmd.Parameters("@Cancelado").Value = .Cancelado
            Else
                cmd.Parameters("@Cancelado").Value = Convert.DBNull
            End If
            ' As on insert, a default CodigoItem, contCOOCupom or HoraInicioCupom is written as
            ' NULL. Here it overwrites whatever the row held.
            If .CodigoItem <> Nothing Then
                cmd.Parameters("@CodigoItem").Value = .CodigoItem
            Else
                cmd.Parameters("@CodigoItem").Value = Convert.DBNull
            End If
            If .contCOOCupom <> Nothing Then
                cmd.Parameters("@contCOOCupom").Value = .contCOOCupom
            Else
                cmd.Parameters("@contCOOCupom").Value = Convert.DBNull
            End If
            If .HoraInicioCupom <> Nothing Then
                cmd.Parameters("@HoraInicioCupom").Value = .HoraInicioCupom
            Else
                cmd.Parameters("@HoraInicioCupom").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.Ordem) Then
                cmd.Parameters("@Ordem").Value = .Ordem
            Else
                cmd.Parameters("@Ordem").Value = Convert.DBNull
            End If
            If Not IsDBNull(.Quantidade) Then
                cmd.Parameters("@Quantidade").Value = .Quantidade
            Else
                cmd.Parameters("@Quantidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.SituacaoTributaria) Then
                cmd.Parameters("@SituacaoTributaria").Value = .SituacaoTributaria
            Else
                cmd.Parameters("@SituacaoTributaria").Value = Convert.DBNull
            End If
            If Not IsDBNull(.ValorAcrescimo) Then
                cmd.Parameters("@ValorAcrescimo").Value = .ValorAcrescimo
            Else
                cmd.Parameters("@ValorAcrescimo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.ValorDesconto) Then
                cmd.Parameters("@ValorDesconto").Value = .ValorDesconto
            Else
                cmd.Parameters("@ValorDesconto").Value = Convert.DBNull
            End If
            If Not IsDBNull(.ValorPosterior) Then
                cmd.Parameters("@ValorPosterior").Value = .ValorPosterior
            Else
                cmd.Parameters("@ValorPosterior").Value = Convert.DBNull
            End If
            If Not IsDBNull(.ValorTotal) Then
                cmd.Parameters("@ValorTotal").Value = .ValorTotal
            Else
                cmd.Parameters("@ValorTotal").Value = Convert.DBNull
            End If
            If Not IsDBNull(.ValorUnitario) Then
                cmd.Parameters("@ValorUnitario").Value = .ValorUnitario
            Else
                cmd.Parameters("@ValorUnitario").Value = Convert.DBNull
            End If
        End With


        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the single item identified by Ordem and contCOOCupom. Unlike the lookups, both
    ''' parameters are always assigned, so a zero key is sent as 0 rather than being left out.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef Ordem As Integer, ByRef contCOOCupom As Integer) Implements IMFDItensPorCupomDAL._excluir

        ' The factory declares @Ordem and @contCOOCupom but does not read the two keys it is
        ' given. Their values are set just below.
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, Ordem, contCOOCupom)


        With cmd
            .Parameters("@Ordem").Value = Ordem
            .Parameters("@contCOOCupom").Value = contCOOCupom
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether an item with the given key pair exists. The first column of the first row is
    ''' converted to String. A query that returns no row gives Nothing, and in Visual Basic Nothing
    ''' compares equal to String.Empty, so that case yields False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef Ordem As Integer, ByRef contCOOCupom As Integer) As Boolean Implements IMFDItensPorCupomDAL._existe
        Dim sql As String = MFDItensPorCupomDALSQL._existeSQLSelect(Ordem, contCOOCupom)
        Dim cmd As SqlCommand = New SqlCommand(sql, BDados.Conexao)

        ' Zero keys add no parameter, the same convention as in _consultar.
        If Ordem <> Nothing Then
            With cmd
                .Parameters.Add("@Ordem", SqlDbType.Int)
                .Parameters("@Ordem").Value = Ordem
            End With
        End If
        If contCOOCupom <> Nothing Then
            With cmd
                .Parameters.Add("@contCOOCupom", SqlDbType.Int)
                .Parameters("@contCOOCupom").Value = contCOOCupom
            End With
        End If


        Dim ex As String
        Try
            ex = cmd.ExecuteScalar
            ' Any non-empty text counts as found, whatever the value is. For example, a count of
            ' "0" returned as text would still give True.
            If ex <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex2 As System.Exception
            Throw ex2
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from the identifier query with no parameters. The object is converted
    ''' implicitly to Integer on return, so a non-numeric result raises a conversion error rather
    ''' than a SqlException.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMFDItensPorCupomDAL._consultarIdentificador
        Dim sql As String = MFDItensPorCupomDALSQL._consultarSQLSelectIdentificador
        Dim cmd As SqlCommand = New SqlCommand(sql, BDados.Conexao)


        Try
            Return cmd.ExecuteScalar

        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex2 As System.Exception
            Throw ex2
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer scalar for the given key pair, mapping a database NULL to 0. Zero keys
    ''' add no parameter, as elsewhere in the class.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef Ordem As Integer, ByRef contCOOCupom As Integer) As Integer Implements IMFDItensPorCupomDAL._obterNoCheckSum
        Dim Sql As String = MFDItensPorCupomDALSQL._obterNoCheckSumSQLSelect(Ordem, contCOOCupom)
        Dim cmd As SqlCommand = New SqlCommand(Sql, BDados.Conexao)


        If Ordem <> Nothing Then
            With cmd
                .Parameters.Add("@Ordem", SqlDbType.Int)
                .Parameters("@Ordem").Value = Ordem
            End With
        End If


        If contCOOCupom <> Nothing Then
            With cmd
                .Parameters.Add("@contCOOCupom", SqlDbType.Int)
                .Parameters("@contCOOCupom").Value = contCOOCupom
            End With
        End If


        Try
            ' The query runs twice: once to test for DBNull and again to get the value returned.
            ' When no row matches, ExecuteScalar gives Nothing, which is not DBNull. The second
            ' call then returns Nothing, which converts to 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Overload with no keys that runs the delete-all statement. Every item row the statement
    ''' covers is removed, with no parameters to narrow it.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados) Implements IMFDItensPorCupomDAL._excluir
        Dim sql As String = MFDItensPorCupomDALSQL._apagarTodosSQL
        Dim cmd As SqlCommand

        cmd = New SqlCommand(sql, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Comandos"

    ''' <summary>
    ''' Builds the insert command with each parameter's type, size and source column declared but no
    ''' value. _incluir must then set a value on every one, since a parameter declared without a
    ''' value is not sent to the server. Quantidade is single-precision Real, while the money fields
    ''' are Decimal with size 15.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = MFDItensPorCupomDALSQL._consultarSQLInsert
        Dim cmd As SqlCommand = New SqlCommand(sql, conexao)

        ' The fourth argument names the source column, which a data adapter would use to bind
        ' DataRow values. Here values are assigned directly.
        cmd.Parameters.Add("@AcresDescPosterior", SqlDbType.Int, 10, "AcresDescPosterior")
        cmd.Parameters.Add("@Cancelado", SqlDbType.Bit, 6, "Cancelado")
        cmd.Parameters.Add("@CodigoItem", SqlDbType.Int, 10, "CodigoItem")
        cmd.Parameters.Add("@contCOOCupom", SqlDbType.Int, 10, "contCOOCupom")
        cmd.Parameters.Add("@HoraInicioCupom", SqlDbType.DateTime, 10, "HoraInicioCupom")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Ordem", SqlDbType.Int, 10, "Ordem")
        cmd.Parameters.Add("@Quantidade", SqlDbType.Real, 10, "Quantidade")
        cmd.Parameters.Add("@SituacaoTributaria", SqlDbType.Int, 10, "SituacaoTributaria")
        cmd.Parameters.Add("@ValorAcrescimo", SqlDbType.Decimal, 15, "ValorAcrescimo")
        cmd.Parameters.Add("@ValorDesconto", SqlDbType.Decimal, 15, "ValorDesconto")
        cmd.Parameters.Add("@ValorPosterior", SqlDbType.Decimal, 15, "ValorPosterior")
        cmd.Parameters.Add("@ValorTotal", SqlDbType.Decimal, 15, "ValorTotal")
        cmd.Parameters.Add("@ValorUnitario", SqlDbType.Decimal, 15, "ValorUnitario")

        Return cmd
    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = MFDItensPorCupomDALSQL._consultarSQLUpdate
        Dim cmd As SqlCommand = New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@AcresDescPosterior", SqlDbType.Int, 10, "AcresDescPosterior")
        cmd.Parameters.Add("@Cancelado", SqlDbType.Bit, 6, "Cancelado")
        cmd.Parameters.Add("@CodigoItem", SqlDbType.Int, 10, "CodigoItem")
        cmd.Parameters.Add("@contCOOCupom", SqlDbType.Int, 10, "contCOOCupom")
        cmd.Parameters.Add("@HoraInicioCupom", SqlDbType.DateTime, 10, "HoraInicioCupom")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Ordem", SqlDbType.Int, 10, "Ordem")
        cmd.Parameters.Add("@Quantidade", SqlDbType.Real, 10, "Quantidade")
        cmd.Parameters.Add("@SituacaoTributaria", SqlDbType.Int, 10, "SituacaoTributaria")
        cmd.Parameters.Add("@ValorAcrescimo", SqlDbType.Decimal, 15, "ValorAcrescimo")
        cmd.Parameters.Add("@ValorDesconto", SqlDbType.Decimal, 15, "ValorDesconto")
        cmd.Parameters.Add("@ValorPosterior", SqlDbType.Decimal, 15, "ValorPosterior")
        cmd.Parameters.Add("@ValorTotal", SqlDbType.Decimal, 15, "ValorTotal")
        cmd.Parameters.Add("@ValorUnitario", SqlDbType.Decimal, 15, "ValorUnitario")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the delete SQL. The CodigoItem and contCOOCupom
    ''' arguments are not used. The caller passes Ordem into CodigoItem and sets both values
    ''' afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CodigoItem As Integer, ByRef contCOOCupom As Integer) As DbCommand
        Dim sql As String = MFDItensPorCupomDALSQL._consultarSQLDelete
        Dim cmd As SqlCommand = New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Ordem", SqlDbType.Int, 10, "Ordem")
        cmd.Parameters.Add("@contCOOCupom", SqlDbType.Int, 10, "contCOOCupom")

        Return cmd
    End Function
#End Region

End Class
