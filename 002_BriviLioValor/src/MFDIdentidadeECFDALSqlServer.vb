' Reads and writes identity rows, keyed by IDNumSerie, against SQL Server through a BancoDeDados
' connection. Every public operation gets its SQL text from MFDIdentidadeECFDALSQL and runs an
' SqlCommand on BDados.Conexao. Any SqlException is rewrapped as an ExecuteSqlException whose
' message ParaString.MergeSqlEParametro builds from the command and the error. Insert and update
' go through helper functions that declare the typed parameters; _incluir and _alterar then fill
' those parameters from the business object. The connection must already be open, and readers are
' returned open for the caller to consume and close.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class MFDIdentidadeECFDALSqlServer
    Implements IMFDIdentidadeECFDAL

#Region " Membros de IMFDIdentidadeECFDAL "

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IDNumSerie As String = "") As System.Data.Common.DbDataReader Implements IMFDIdentidadeECFDAL._consultar
        Dim Sql As String = MFDIdentidadeECFDALSQL._consultarSQLSelect(IDNumSerie)

        Dim cmm As New SqlCommand(Sql, BDados.Conexao)
        ' This parses as (IDNumSerie.Trim = "") = False, so it means "not blank". For example, "
        ' " trims to "" and adds no parameter, while "AB12" binds "AB12" untrimmed.
        If IDNumSerie.Trim = "" = False Then
            With cmm
                .Parameters.Add("@IDNumSerie", SqlDbType.VarChar)
                .Parameters("@IDNumSerie").Value = IDNumSerie
            End With
        End If

        Try
            ' The reader stays open on BDados.Conexao. By default SqlConnection allows one open
            ' reader, so the caller must close it before running another command on that
            ' connection.
            Return cmm.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException( _
            ParaString.MergeSqlEParametro(cmm, ex), _
            ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same conditional binding as _consultar, but takes its text from _obterSQLSelect and
    ''' requires the serial argument.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IDNumSerie As String) As System.Data.Common.DbDataReader Implements IMFDIdentidadeECFDAL._obter
        Dim Sql As String = MFDIdentidadeECFDALSQL._obterSQLSelect(IDNumSerie)

        Dim cmm As New SqlCommand(Sql, BDados.Conexao)
        If IDNumSerie.Trim = "" = False Then
            With cmm
                .Parameters.Add("@IDNumSerie", SqlDbType.VarChar)
                .Parameters("@IDNumSerie").Value = IDNumSerie
            End With
        End If

        Try
            Return cmm.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException( _
            ParaString.MergeSqlEParametro(cmm, ex), _
            ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with every parameter already declared and then assigns each value.
    ''' The parameter names here must match those in _consultarComandoIncluir, or the Parameters
    ''' indexer throws.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef MFDIdentidadeECFBO As MFDIdentidadeECFBO) Implements IMFDIdentidadeECFDAL._incluir
        Dim cmm As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With MFDIdentidadeECFBO
            ' An IcSincronizado that holds DBNull is passed on as SQL NULL.
            If IsDBNull(.IcSincronizado) = False Then
                cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' In VB a Nothing string equals String.Empty, so both Nothing and "" become NULL for
            ' the serial.
            If .IDNumSerie <> String.Empty Then
                cmm.Parameters("@IDNumSerie").Value = .IDNumSerie
            Else
                cmm.Parameters("@IDNumSerie").Value = Convert.DBNull
            End If
            ' Marca, Modelo and Tipo are tested only for Nothing; an empty string is sent as an
            ' empty string, not as NULL.
            If .Marca IsNot Nothing Then
                cmm.Parameters("@Marca").Value = .Marca
            Else
                cmm.Parameters("@Marca").Value = Convert.DBNull
            End If
            If .Modelo IsNot Nothing Then
                cmm.Parameters("@Modelo").Value = .Modelo
            Else
                cmm.Parameters("@Modelo").Value = Convert.DBNull
            End If
            If .Tipo IsNot Nothing Then
                cmm.Parameters("@Tipo").Value = .Tipo
            Else
                cmm.Parameters("@Tipo").Value = Convert.DBNull
            End If
        End With

        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException( _
            ParaString.MergeSqlEParametro(cmm, ex), _
            ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef MFDIdentidadeECFBO As MFDIdentidadeECFBO) Implements IMFDIdentidadeECFDAL._alterar
        Dim cmm As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With MFDIdentidadeECFBO
            If IsDBNull(.IcSincronizado) = False Then
                cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .IDNumSerie <> String.Empty Then
                cmm.Parameters("@IDNumSerie").Value = .IDNumSerie
            Else
                cmm.Parameters("@IDNumSerie").Value = Convert.DBNull
            End If
            If .Marca IsNot Nothing Then
                cmm.Parameters("@Marca").Value = .Marca
            Else
                cmm.Parameters("@Marca").Value = Convert.DBNull
            End If
            If .Modelo IsNot Nothing Then
                cmm.Parameters("@Modelo").Value = .Modelo
            Else
                cmm.Parameters("@Modelo").Value = Convert.DBNull
            End If
            If .Tipo IsNot Nothing Then
                cmm.Parameters("@Tipo").Value = .Tipo
            Else
                cmm.Parameters("@Tipo").Value = Convert.DBNull
            End If
        End With

        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException( _
            ParaString.MergeSqlEParametro(cmm, ex), _
            ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The serial is bound as given, with no blank test, so "" is sent as an empty string rather
    ''' than NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IDNumSerie As String) Implements IMFDIdentidadeECFDAL._excluir
        Dim cmm As DbCommand = _consultarComandoExcluir(BDados.Conexao, IDNumSerie)

        cmm.Parameters("@IDNumSerie").Value = IDNumSerie

        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException( _
            ParaString.MergeSqlEParametro(cmm, ex), _
            ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IDNumSerie As String) As Boolean Implements IMFDIdentidadeECFDAL._existe
        Dim Sql As String = MFDIdentidadeECFDALSQL._existeSQLSelect(IDNumSerie)

        Dim cmm As New SqlCommand(Sql, BDados.Conexao)
        If IDNumSerie.Trim = "" = False Then
            With cmm
                .Parameters.Add("@IDNumSerie", SqlDbType.VarChar)
                .Parameters("@IDNumSerie").Value = IDNumSerie
            End With
        End If

        Try
            Dim Retorno As Object = cmm.ExecuteScalar()
            ' When the query returns no row, ExecuteScalar yields Nothing, CStr gives "", and the
            ' result is False. Any non-empty value, such as "X", gives True.
            If IsDBNull(Retorno) OrElse CStr(Retorno) <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException( _
            ParaString.MergeSqlEParametro(cmm, ex), _
            ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs a parameterless scalar query. If no row comes back, CInt(Nothing) returns 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMFDIdentidadeECFDAL._consultarIdentificador
        Dim Sql As String = MFDIdentidadeECFDALSQL._consultarSQLSelectIdentificador()

        Dim cmm As New SqlCommand(Sql, BDados.Conexao)

        Try
            Return CInt(cmm.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException( _
            ParaString.MergeSqlEParametro(cmm, ex), _
            ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' A DBNull scalar maps to 0; any other result is converted implicitly to Integer on return.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IDNumSerie As String) As Integer Implements IMFDIdentidadeECFDAL._obterNoCheckSum
        Dim Sql As String = MFDIdentidadeECFDALSQL._obterNoCheckSumSQLSelect(IDNumSerie)

        Dim cmm As New SqlCommand(Sql, BDados.Conexao)
        If IDNumSerie.Trim = "" = False Then
            With cmm
                .Parameters.Add("@IDNumSerie", SqlDbType.VarChar)
                .Parameters("@IDNumSerie").Value = IDNumSerie
            End With
        End If

        Try
            If IsDBNull(cmm.ExecuteScalar) Then
                Return 0
            Else
                Return cmm.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException( _
            ParaString.MergeSqlEParametro(cmm, ex), _
            ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The scalar is assigned straight to a String. Nothing, meaning no row, compares equal to
    ''' String.Empty, so a missing row returns False.
    ''' </summary>
    Private Function _existeECF(ByRef BDados As BancoDeDados, ByRef IDNumSerie As String) As Boolean Implements IMFDIdentidadeECFDAL._existeECF
        Dim Sql As String = MFDIdentidadeECFDALSQL._existeECFSQLSelect(IDNumSerie)

        Dim cmm As New SqlCommand(Sql, BDados.Conexao)
        If IDNumSerie.Trim = "" = False Then
            With cmm
                .Parameters.Add("@IDNumSerie", SqlDbType.VarChar)
                .Parameters("@IDNumSerie").Value = IDNumSerie
            End With
        End If

        Try
            Dim Retorno As String = cmm.ExecuteScalar()
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException( _
            ParaString.MergeSqlEParametro(cmm, ex), _
            ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' This overload of _excluir takes no serial; it runs the fixed text from _apagarTodosSQL with
    ''' no parameters.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados) Implements IMFDIdentidadeECFDAL._excluir
        Dim Sql As String = MFDIdentidadeECFDALSQL._apagarTodosSQL()

        Dim cmm As New SqlCommand(Sql, BDados.Conexao)
        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException( _
                ParaString.MergeSqlEParametro(cmm, ex), _
                ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Métodos Auxiliares de Inclusão, Alteração e Exclusão "

    ''' <summary>
    ''' Declares, without values, the parameters that _incluir fills. The fourth argument names the
    ''' source column, and the names must match both the SQL text and the lookups in _incluir.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As System.Data.Common.DbCommand
        Dim Sql As String = MFDIdentidadeECFDALSQL._consultarSQLInsert()

        'Criar um objeto Command
        Dim cmm As New SqlCommand(Sql, conexao)

        ' The declared sizes are 30 for IDNumSerie, Marca and Modelo, and 7 for Tipo.
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmm.Parameters.Add("@IDNumSerie", SqlDbType.VarChar, 30, "IDNumSerie")
        cmm.Parameters.Add("@Marca", SqlDbType.VarChar, 30, "Marca")
        cmm.Parameters.Add("@Modelo", SqlDbType.VarChar, 30, "Modelo")
        cmm.Parameters.Add("@Tipo", SqlDbType.VarChar, 7, "Tipo")

        Return cmm
    End Function

    ''' <summary>
    ''' Declares the same five parameters, with the same types and sizes, as the insert helper,
    ''' because _alterar assigns the same set.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As System.Data.Common.DbCommand
        Dim Sql As String = MFDIdentidadeECFDALSQL._consultarSQLUpdate()

        'Criar um objeto Command
        Dim cmm As New SqlCommand(Sql, conexao)

        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmm.Parameters.Add("@IDNumSerie", SqlDbType.VarChar, 30, "IDNumSerie")
        cmm.Parameters.Add("@Marca", SqlDbType.VarChar, 30, "Marca")
        cmm.Parameters.Add("@Modelo", SqlDbType.VarChar, 30, "Modelo")
        cmm.Parameters.Add("@Tipo", SqlDbType.VarChar, 7, "Tipo")

        Return cmm
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IDNumSerie As String) As System.Data.Common.DbCommand
        Dim Sql As String = MFDIdentidadeECFDALSQL._consultarSQLDelete()

        'Criar um objeto Command
        Dim cmm As New SqlCommand(Sql, conexao)

        cmm.Parameters.Add("@IDNumSerie", SqlDbType.VarChar, 30, "IDNumSerie")

        Return cmm
    End Function

#End Region

End Class
