' Gives SQL Server data access for adjustment types keyed by a card administrator id and an
' adjustment type id. Each public method takes its statement text from TipoAjusteEDIDALSQL, builds
' a SqlCommand on the caller's BDados.Conexao, binds parameters and runs it. Readers are returned
' open for the caller to read and close. Insert and update fill a fixed parameter set prepared by
' the private builders, while the selects bind a filter only for a non-zero id. A SqlException is
' rewrapped as ExecuteSqlException with a message built from the command and the error, and other
' exceptions propagate unchanged.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class TipoAjusteEDIDALSqlServer
    Implements ITipoAjusteEDIDAL

    Function _consultar(ByRef BDados As BancoDeDados, Optional IdAdministradoraCartao As Integer = 0, Optional IdTipoAjusteEDI As Integer = 0) As System.Data.Common.DbDataReader Implements ITipoAjusteEDIDAL._consultar

        Dim strSql As String = TipoAjusteEDIDALSQL._consultarSQLSelect(IdAdministradoraCartao, IdTipoAjusteEDI)
        Dim cmdSelect As New SqlCommand(strSql, BDados.Conexao)

        If (IdAdministradoraCartao <> 0) Then
            With cmdSelect
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters.Item("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If (IdTipoAjusteEDI <> 0) Then
            With cmdSelect
                .Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int)
                .Parameters.Item("@IdTipoAjusteEDI").Value = IdTipoAjusteEDI
            End With
        End If

        ' The reader goes back still open, so the caller must close it before running another
        ' command on the same connection, unless that connection allows multiple active result
        ' sets.
        Try
            Return cmdSelect.ExecuteReader()
        Catch ex As SqlException
            ' Only SQL errors are rewrapped, and the original is kept as the inner exception. The
            ' catch-all below uses a bare Throw, so the original stack trace survives.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Binds parameters the same way as _consultar, where zero means the filter is absent, but uses
    ''' the text from _obterSQLSelect. The ids are taken ByRef but never reassigned, so the caller's
    ''' variables stay unchanged.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef IdAdministradoraCartao As Integer, ByRef IdTipoAjusteEDI As Integer) As System.Data.Common.DbDataReader Implements ITipoAjusteEDIDAL._obter

        Dim strSql As String = TipoAjusteEDIDALSQL._obterSQLSelect(IdAdministradoraCartao, IdTipoAjusteEDI)
        Dim cmdSelect As New SqlCommand(strSql, BDados.Conexao)

        If (IdAdministradoraCartao <> 0) Then
            With cmdSelect
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters.Item("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If (IdTipoAjusteEDI <> 0) Then
            With cmdSelect
                .Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int)
                .Parameters.Item("@IdTipoAjusteEDI").Value = IdTipoAjusteEDI
            End With
        End If

        Try
            Return cmdSelect.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Fills the parameters created by _consultarComandoIncluir from the business object and runs
    ''' the insert. A Nothing description is stored as an empty string, and an id of 0 is sent as
    ''' database NULL, so IdTipoAjusteEDI = 0 inserts NULL in that column.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoAjusteEDIBO As TipoAjusteEDIBO) Implements ITipoAjusteEDIDAL._incluir

        Dim cmdInsert As System.Data.Common.DbCommand

        ' The parameter names read below must match those added in _consultarComandoIncluir, or
        ' Parameters.Item throws before the insert runs.
        cmdInsert = _consultarComandoIncluir(BDados.Conexao)
        With TipoAjusteEDIBO
            If (Not .DsTipoAjusteEDI Is Nothing) Then
                cmdInsert.Parameters.Item("@DsTipoAjusteEDI").Value = .DsTipoAjusteEDI
            Else
                cmdInsert.Parameters.Item("@DsTipoAjusteEDI").Value = String.Empty
            End If
            If (.IdAdministradoraCartao <> 0) Then
                cmdInsert.Parameters.Item("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
            Else
                cmdInsert.Parameters.Item("@IdAdministradoraCartao").Value = Convert.DBNull
            End If
            If (.IdTipoAjusteEDI <> 0) Then
                cmdInsert.Parameters.Item("@IdTipoAjusteEDI").Value = .IdTipoAjusteEDI
            Else
                cmdInsert.Parameters.Item("@IdTipoAjusteEDI").Value = Convert.DBNull
            End If
        End With

        Try
            cmdInsert.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdInsert, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same value rules as _incluir against the update statement, so an object with
    ''' IdAdministradoraCartao = 0 sends NULL for that parameter.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoAjusteEDIBO As TipoAjusteEDIBO) Implements ITipoAjusteEDIDAL._alterar

        Dim cmdUpdate As System.Data.Common.DbCommand

        cmdUpdate = _consultarComandoAtualizar(BDados.Conexao)
        With TipoAjusteEDIBO
            If (Not .DsTipoAjusteEDI Is Nothing) Then
                cmdUpdate.Parameters.Item("@DsTipoAjusteEDI").Value = .DsTipoAjusteEDI
            Else
                cmdUpdate.Parameters.Item("@DsTipoAjusteEDI").Value = String.Empty
            End If
            If (.IdAdministradoraCartao <> 0) Then
                cmdUpdate.Parameters.Item("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
            Else
                cmdUpdate.Parameters.Item("@IdAdministradoraCartao").Value = Convert.DBNull
            End If
            If (.IdTipoAjusteEDI <> 0) Then
                cmdUpdate.Parameters.Item("@IdTipoAjusteEDI").Value = .IdTipoAjusteEDI
            Else
                cmdUpdate.Parameters.Item("@IdTipoAjusteEDI").Value = Convert.DBNull
            End If
        End With

        Try
            cmdUpdate.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdUpdate, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdAdministradoraCartao As Integer, ByRef IdTipoAjusteEDI As Integer) Implements ITipoAjusteEDIDAL._excluir

        Dim cmdDelete As System.Data.Common.DbCommand
        cmdDelete = _consultarComandoExcluir(BDados.Conexao, IdAdministradoraCartao, IdTipoAjusteEDI)
        cmdDelete.Parameters.Item("@IdAdministradoraCartao").Value = IdAdministradoraCartao
        cmdDelete.Parameters.Item("@IdTipoAjusteEDI").Value = IdTipoAjusteEDI

        Try
            cmdDelete.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDelete, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the scalar from _existeSQLSelect has non-empty text. When no row comes back,
    ''' ExecuteScalar gives Nothing, which VB string comparison treats as equal to String.Empty, so
    ''' the result is False. A value such as 1 becomes "1" and gives True.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef IdAdministradoraCartao As Integer, ByRef IdTipoAjusteEDI As Integer) As Boolean Implements ITipoAjusteEDIDAL._existe

        Dim strSql As String = TipoAjusteEDIDALSQL._existeSQLSelect(IdAdministradoraCartao, IdTipoAjusteEDI)
        Dim cmdSelect As New SqlCommand(strSql, BDados.Conexao)

        If (IdAdministradoraCartao <> 0) Then
            With cmdSelect
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters.Item("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If (IdTipoAjusteEDI <> 0) Then
            With cmdSelect
                .Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int)
                .Parameters.Item("@IdTipoAjusteEDI").Value = IdTipoAjusteEDI
            End With
        End If

        Try
            Dim resultadoDoScalar As String = CStr(cmdSelect.ExecuteScalar())
            If resultadoDoScalar <> String.Empty Then
                Return True
            End If

            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns the single value from _consultarSQLSelectIdentificador, converted with CInt. No
    ''' parameters are bound, so the result depends only on the table state at the moment of the
    ''' call.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoAjusteEDIDAL._consultarIdentificador

        Dim strSql As String = TipoAjusteEDIDALSQL._consultarSQLSelectIdentificador()
        Dim cmdSelect As New SqlCommand(strSql, BDados.Conexao)

        Try
            Return CInt(cmdSelect.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Binds the ids with the same rule, where zero means absent, and returns the scalar from
    ''' _obterNoCheckSumSQLSelect as an Integer. A database NULL result is reported as 0.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdAdministradoraCartao As Integer, ByRef IdTipoAjusteEDI As Integer) As Integer Implements ITipoAjusteEDIDAL._obterNoCheckSum

        Dim strSql As String = TipoAjusteEDIDALSQL._obterNoCheckSumSQLSelect(IdAdministradoraCartao, IdTipoAjusteEDI)
        Dim cmdSelect As New SqlCommand(strSql, BDados.Conexao)

        If (IdAdministradoraCartao <> 0) Then
            With cmdSelect
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters.Item("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If (IdTipoAjusteEDI <> 0) Then
            With cmdSelect
                .Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int)
                .Parameters.Item("@IdTipoAjusteEDI").Value = IdTipoAjusteEDI
            End With
        End If

        Try
            If IsDBNull(cmdSelect.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(cmdSelect.ExecuteScalar())
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Declares all three insert parameters without values, and _incluir assigns those values
    ''' afterwards. With a VarChar size of 100, SqlClient cuts a longer description to 100
    ''' characters when sending. The fourth argument names a source column, which matters only when
    ''' a DataAdapter uses the command.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strInsert As String = TipoAjusteEDIDALSQL._consultarSQLInsert()

        Dim cmdInsert As New SqlCommand(strInsert, conexao)
        cmdInsert.Parameters.Add("@DsTipoAjusteEDI", SqlDbType.VarChar, 100, "DsTipoAjusteEDI")
        cmdInsert.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        cmdInsert.Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int, 10, "IdTipoAjusteEDI")

        Return cmdInsert

    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert builder, and _alterar looks these parameters
    ''' up by exactly these names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strUpdate As String = TipoAjusteEDIDALSQL._consultarSQLUpdate()

        Dim cmdUpdate As New SqlCommand(strUpdate, conexao)
        cmdUpdate.Parameters.Add("@DsTipoAjusteEDI", SqlDbType.VarChar, 100, "DsTipoAjusteEDI")
        cmdUpdate.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        cmdUpdate.Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int, 10, "IdTipoAjusteEDI")

        Return cmdUpdate

    End Function

    ''' <summary>
    ''' Declares both key parameters empty, and _excluir assigns their values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef IdAdministradoraCartao As Integer, ByRef IdTipoAjusteEDI As Integer) As System.Data.Common.DbCommand

        Dim strDelete As String = TipoAjusteEDIDALSQL._consultarSQLDelete()

        Dim cmdDelete As New SqlCommand(strDelete, conexao)
        cmdDelete.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        cmdDelete.Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int, 10, "IdTipoAjusteEDI")

        Return cmdDelete

    End Function

End Class
