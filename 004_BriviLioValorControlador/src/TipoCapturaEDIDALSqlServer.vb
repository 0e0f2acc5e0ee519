' Gives SQL Server data access for capture types identified by IdTipoCaptura and described by
' DsTipoCaptura. Statement text comes from TipoCapturaEDIDALSQL, and each command runs on the
' caller's BDados.Conexao. Readers are returned open for the caller to close. Insert and update
' fill parameters declared by the private builders, whereas delete receives a bare command and
' binds its own key. A SqlException is rewrapped as ExecuteSqlException with a message built from
' the command and the error, and other exceptions are rethrown as they are.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class TipoCapturaEDIDALSqlServer
    Implements ITipoCapturaEDIDAL

    Function _consultar(ByRef BDados As BancoDeDados, Optional DsTipoCaptura As String = "", Optional IdTipoCaptura As Integer = 0) As System.Data.Common.DbDataReader Implements ITipoCapturaEDIDAL._consultar

        Dim strSql As String = TipoCapturaEDIDALSQL._consultarSQLSelect(DsTipoCaptura, IdTipoCaptura)
        Dim cmdSelect As New SqlCommand(strSql, BDados.Conexao)

        If (DsTipoCaptura.Trim() <> "") Then
            With cmdSelect
                ' Declared without a size, so the provider sizes the parameter from the assigned
                ' value.
                .Parameters.Add("@DsTipoCaptura", SqlDbType.VarChar)
                .Parameters.Item("@DsTipoCaptura").Value = DsTipoCaptura
            End With
        End If

        If (IdTipoCaptura <> 0) Then
            With cmdSelect
                .Parameters.Add("@IdTipoCaptura", SqlDbType.Int)
                .Parameters.Item("@IdTipoCaptura").Value = IdTipoCaptura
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
    ''' Takes no filters, so the reader covers whatever _obterSQLSelect selects, and the caller must
    ''' close it.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader Implements ITipoCapturaEDIDAL._obter

        Dim strSql As String = TipoCapturaEDIDALSQL._obterSQLSelect()
        Dim cmdSelect As New SqlCommand(strSql, BDados.Conexao)

        Try
            Return cmdSelect.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' A Nothing description is sent as an empty string. The Integer id is written as it stands, so
    ''' an id of 0 is sent as 0 rather than NULL, unlike the adjustment-type insert.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCapturaEDIBO As TipoCapturaEDIBO) Implements ITipoCapturaEDIDAL._incluir

        Dim cmdInsert As System.Data.Common.DbCommand

        cmdInsert = _consultarComandoIncluir(BDados.Conexao)
        With TipoCapturaEDIBO
            If (Not .DsTipoCaptura Is Nothing) Then
                cmdInsert.Parameters.Item("@DsTipoCaptura").Value = .DsTipoCaptura
            Else
                cmdInsert.Parameters.Item("@DsTipoCaptura").Value = String.Empty
            End If
            If (Not IsDBNull(.IdTipoCaptura)) Then
                cmdInsert.Parameters.Item("@IdTipoCaptura").Value = .IdTipoCaptura
            Else
                cmdInsert.Parameters.Item("@IdTipoCaptura").Value = Convert.DBNull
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
    ''' Applies the same value rules as _incluir to the update statement: a Nothing description
    ''' becomes an empty string, and the id is passed unchanged.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCapturaEDIBO As TipoCapturaEDIBO) Implements ITipoCapturaEDIDAL._alterar

        Dim cmdUpdate As System.Data.Common.DbCommand

        cmdUpdate = _consultarComandoAtualizar(BDados.Conexao)
        With TipoCapturaEDIBO
            If (Not .DsTipoCaptura Is Nothing) Then
                cmdUpdate.Parameters.Item("@DsTipoCaptura").Value = .DsTipoCaptura
            Else
                cmdUpdate.Parameters.Item("@DsTipoCaptura").Value = String.Empty
            End If
            If (Not IsDBNull(.IdTipoCaptura)) Then
                cmdUpdate.Parameters.Item("@IdTipoCaptura").Value = .IdTipoCaptura
            Else
                cmdUpdate.Parameters.Item("@IdTipoCaptura").Value = Convert.DBNull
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

    ''' <summary>
    ''' Deletes the row of IdTipoCaptura, bound to the statement from _consultarSQLDelete.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByVal IdTipoCaptura As Integer) Implements ITipoCapturaEDIDAL._excluir

        Dim cmdDelete As System.Data.Common.DbCommand
        cmdDelete = _consultarComandoExcluir(BDados.Conexao)
        ' This is the only parameter on the command, so the delete text must reference exactly
        ' @IdTipoCaptura.
        cmdDelete.Parameters.Add(New SqlParameter("@IdTipoCaptura", SqlDbType.Int) With {.Value = IdTipoCaptura})

        Try
            cmdDelete.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmdDelete, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Runs the unfiltered _existeSQLSelect and returns True when the scalar has non-empty text.
    ''' When no row comes back, the scalar is Nothing, which VB compares as equal to String.Empty,
    ''' so the result is False.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados) As Boolean Implements ITipoCapturaEDIDAL._existe

        Dim strSql As String = TipoCapturaEDIDALSQL._existeSQLSelect()
        Dim cmdSelect As New SqlCommand(strSql, BDados.Conexao)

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
    ''' Returns the scalar from _consultarSQLSelectIdentificador converted with CInt, with no
    ''' parameters bound.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoCapturaEDIDAL._consultarIdentificador

        Dim strSql As String = TipoCapturaEDIDALSQL._consultarSQLSelectIdentificador()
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
    ''' Reads the unfiltered check-sum value: a database NULL is reported as 0, and any other value
    ''' is converted with CInt.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer Implements ITipoCapturaEDIDAL._obterNoCheckSum

        Dim strSql As String = TipoCapturaEDIDALSQL._obterNoCheckSumSQLSelect()
        Dim cmdSelect As New SqlCommand(strSql, BDados.Conexao)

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
    ''' Declares the description as VarChar 20, so SqlClient cuts longer input to 20 characters when
    ''' sending. _incluir supplies the values under these names.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strInsert As String = TipoCapturaEDIDALSQL._consultarSQLInsert()

        Dim cmdInsert As New SqlCommand(strInsert, conexao)
        cmdInsert.Parameters.Add("@DsTipoCaptura", SqlDbType.VarChar, 20, "DsTipoCaptura")
        cmdInsert.Parameters.Add("@IdTipoCaptura", SqlDbType.Int, 10, "IdTipoCaptura")

        Return cmdInsert

    End Function

    ''' <summary>
    ''' Declares the same two parameters as the insert builder, with the same 20-character
    ''' description limit, and _alterar looks them up by name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strUpdate As String = TipoCapturaEDIDALSQL._consultarSQLUpdate()

        Dim cmdUpdate As New SqlCommand(strUpdate, conexao)
        cmdUpdate.Parameters.Add("@DsTipoCaptura", SqlDbType.VarChar, 20, "DsTipoCaptura")
        cmdUpdate.Parameters.Add("@IdTipoCaptura", SqlDbType.Int, 10, "IdTipoCaptura")

        Return cmdUpdate

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strDelete As String = TipoCapturaEDIDALSQL._consultarSQLDelete()

        ' Returned with no parameters; _excluir binds @IdTipoCaptura.
        Dim cmdDelete As New SqlCommand(strDelete, conexao)
        Return cmdDelete

    End Function

End Class
