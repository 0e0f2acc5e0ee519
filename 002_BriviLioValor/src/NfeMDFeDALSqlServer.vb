' Reads and writes the records that link an NF-e key to an MDF-e number for a user, using SQL
' Server through the connection held by BancoDeDados. The read methods get their SQL text from
' NfeMDFeDALSQL, passing in the same filter values. They then bind a parameter only for each
' filter that is nonzero or nonblank. The insert, update and delete methods take a command from a
' private builder that declares a fixed set of parameters, fill in the values by name and run it
' as a non-query. Every SqlException is rethrown as an ExecuteSqlException whose message merges
' the command text and parameter values, with the original kept as the inner exception.
Option Explicit On

Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

''' <summary>
''' DAL (SQL Server) para o cadastro das NF-e vinculadas ao MDF-e.
''' </summary>
Public Class NfeMDFeDALSqlServer
    Implements INfeMDFeDAL


    ''' <summary>
    ''' Returns a reader over rows filtered by any mix of user code, NF-e key and MDF-e number,
    ''' where a zero or blank argument means no filter on that column. The reader stays open on
    ''' BDados.Conexao, so the caller has to close it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsChaveNFe As String = "", Optional ByVal NoMDFe As Integer = 0) As System.Data.Common.DbDataReader Implements INfeMDFeDAL._consultar

        Dim SQL As String
        ' Parameters are added below only for nonzero or nonblank values. The SQL text returned
        ' for these same arguments therefore has to reference exactly those parameters. For
        ' example, CdPessoaUsuaria=5, DsChaveNFe="" and NoMDFe=0 bind only @CdPessoaUsuaria.
        SQL = NfeMDFeDALSQL._consultarSQLSelect(CdPessoaUsuaria, DsChaveNFe, NoMDFe)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Because of Trim, a key made only of spaces counts as absent. A key that is present is
        ' sent untrimmed.
        If DsChaveNFe.Trim <> "" Then
            With Comando
                .Parameters.Add("@DsChaveNFe", SqlDbType.VarChar)
                .Parameters("@DsChaveNFe").Value = DsChaveNFe
            End With
        End If

        If NoMDFe <> 0 Then
            With Comando
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        ' Wrapping the error puts the SQL and its parameter values into the message, and the
        ' original SqlException stays available as the inner exception.
        Try
            Return Comando.ExecuteReader()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Binds filters exactly as _consultar does, but with the text from the _obter builder. The
    ''' ByRef arguments are only read here, never reassigned.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNFe As String, ByRef NoMDFe As Integer) As System.Data.Common.DbDataReader Implements INfeMDFeDAL._obter
        Dim SQL As String
        SQL = NfeMDFeDALSQL._obterSQLSelect(CdPessoaUsuaria, DsChaveNFe, NoMDFe)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsChaveNFe.Trim <> "" Then
            With Comando
                .Parameters.Add("@DsChaveNFe", SqlDbType.VarChar)
                .Parameters("@DsChaveNFe").Value = DsChaveNFe
            End With
        End If

        If NoMDFe <> 0 Then
            With Comando
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            Return Comando.ExecuteReader()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. Zero integer fields and an empty key are stored as
    ''' NULL, not as 0 or an empty string.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef NfeMDFeBO As NfeMDFeBO) Implements INfeMDFeDAL._incluir

        Dim cmd As System.Data.Common.DbCommand
        ' The builder returns a new command with all five parameters already declared, so each
        ' value can be set by name without adding parameters here.
        cmd = _consultarComandoIncluir(BDados.Conexao)

        With NfeMDFeBO
            If (.CdPessoaUsuaria <> 0) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If .DsChaveNFe <> String.Empty Then
                cmd.Parameters("@Ds_ChaveNFe").Value = .DsChaveNFe
            Else
                cmd.Parameters("@Ds_ChaveNFe").Value = System.Convert.DBNull
            End If

            If (.NoMDFe <> 0) Then
                cmd.Parameters("@No_MDFe").Value = .NoMDFe
            Else
                cmd.Parameters("@No_MDFe").Value = System.Convert.DBNull
            End If

            ' Unlike the integer fields, a zero here is not turned into NULL. Only a value that is
            ' already DBNull goes to the database as NULL, so a VlNFe of 0 is stored as 0.
            If (Not IsDBNull(.VlNFe)) Then
                cmd.Parameters("@Vl_NFe").Value = .VlNFe
            Else
                cmd.Parameters("@Vl_NFe").Value = System.Convert.DBNull
            End If

            If (.CdCidadeDescarga <> 0) Then
                cmd.Parameters("@Cd_CidadeDescarga").Value = .CdCidadeDescarga
            Else
                cmd.Parameters("@Cd_CidadeDescarga").Value = System.Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Applies the same value mapping as _incluir to the UPDATE command. The key columns and the
    ''' new values all come from the same five parameters, so the SQL text decides which ones select
    ''' the row.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef NfeMDFeBO As NfeMDFeBO) Implements INfeMDFeDAL._alterar
        Dim cmd As System.Data.Common.DbCommand
        ' A new command is built on each call, so no parameter values carry over from an earlier
        ' update.
        cmd = _consultarComandoAtualizar(BDados.Conexao)

        With NfeMDFeBO
            If (.CdPessoaUsuaria <> 0) Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If .DsChaveNFe <> String.Empty Then
                cmd.Parameters("@Ds_ChaveNFe").Value = .DsChaveNFe
            Else
                cmd.Parameters("@Ds_ChaveNFe").Value = System.Convert.DBNull
            End If

            If (.NoMDFe <> 0) Then
                cmd.Parameters("@No_MDFe").Value = .NoMDFe
            Else
                cmd.Parameters("@No_MDFe").Value = System.Convert.DBNull
            End If

            If (Not IsDBNull(.VlNFe)) Then
                cmd.Parameters("@Vl_NFe").Value = .VlNFe
            Else
                cmd.Parameters("@Vl_NFe").Value = System.Convert.DBNull
            End If

            If (.CdCidadeDescarga <> 0) Then
                cmd.Parameters("@Cd_CidadeDescarga").Value = .CdCidadeDescarga
            Else
                cmd.Parameters("@Cd_CidadeDescarga").Value = System.Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the three key values, which are bound exactly as given. Unlike the insert and
    ''' update, a zero or empty value is not converted to NULL here.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNFe As String, ByRef NoMDFe As Integer) Implements INfeMDFeDAL._excluir
        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DsChaveNFe, NoMDFe)

        With cmd
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Ds_ChaveNFe").Value = DsChaveNFe
            .Parameters("@No_MDFe").Value = NoMDFe
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds filters the same way as _consultar and reports whether the existence query returned a
    ''' first value that converts to a nonempty string.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNFe As String, ByRef NoMDFe As Integer) As Boolean Implements INfeMDFeDAL._existe
        Dim SQL As String
        SQL = NfeMDFeDALSQL._existeSQLSelect(CdPessoaUsuaria, DsChaveNFe, NoMDFe)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsChaveNFe.Trim <> "" Then
            With Comando
                .Parameters.Add("@DsChaveNFe", SqlDbType.VarChar)
                .Parameters("@DsChaveNFe").Value = DsChaveNFe
            End With
        End If

        If NoMDFe <> 0 Then
            With Comando
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            ' ExecuteScalar yields the first column of the first row. For example, a result of 1
            ' becomes "1" and gives True.
            Dim retorno As String = CStr(Comando.ExecuteScalar())

            If (retorno <> String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and converts the single scalar it returns to
    ''' Integer with CInt.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INfeMDFeDAL._consultarIdentificador
        Dim SQL As String
        SQL = NfeMDFeDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Return CInt(Comando.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the integer the checksum query produces for the given filters, which are bound as in
    ''' _consultar, or 0 when the query yields DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNFe As String, ByRef NoMDFe As Integer) As Integer Implements INfeMDFeDAL._obterNoCheckSum
        Dim SQL As String
        SQL = NfeMDFeDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsChaveNFe, NoMDFe)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsChaveNFe.Trim <> "" Then
            With Comando
                .Parameters.Add("@DsChaveNFe", SqlDbType.VarChar)
                .Parameters("@DsChaveNFe").Value = DsChaveNFe
            End With
        End If

        If NoMDFe <> 0 Then
            With Comando
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            ' A DBNull result maps to 0. Otherwise the scalar is read again and converted with
            ' CInt.
            If (IsDBNull(Comando.ExecuteScalar())) Then
                Return 0
            Else
                Return CInt(Comando.ExecuteScalar())
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares the insert parameters with their SQL types and sizes, including 44 characters for
    ''' the NF-e key and size 15 for the decimal value. The source column names only matter when the
    ''' command is used through a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String
        SQL = NfeMDFeDALSQL._consultarSQLInsert()
        Dim Comando As New SqlCommand(SQL, conexao)
        ' These parameter names use underscores, for example @Cd_PessoaUsuaria. They differ from
        ' the @CdPessoaUsuaria names that the query methods bind, so the insert and update SQL
        ' text must use this spelling.
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ds_ChaveNFe", SqlDbType.VarChar, 44, "Ds_ChaveNFe")
        Comando.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")
        Comando.Parameters.Add("@Vl_NFe", SqlDbType.Decimal, 15, "Vl_NFe")
        Comando.Parameters.Add("@Cd_CidadeDescarga", SqlDbType.Int, 10, "Cd_CidadeDescarga")

        Return Comando
    End Function

    ''' <summary>
    ''' Declares the same five parameters as the insert builder, for the UPDATE text. _alterar
    ''' assigns their values after this method returns.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim SQL As String
        SQL = NfeMDFeDALSQL._consultarSQLUpdate()
        Dim Comando As New SqlCommand(SQL, conexao)
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ds_ChaveNFe", SqlDbType.VarChar, 44, "Ds_ChaveNFe")
        Comando.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")
        Comando.Parameters.Add("@Vl_NFe", SqlDbType.Decimal, 15, "Vl_NFe")
        Comando.Parameters.Add("@Cd_CidadeDescarga", SqlDbType.Int, 10, "Cd_CidadeDescarga")

        Return Comando
    End Function

    ''' <summary>
    ''' Declares only the three key parameters. Their values are assigned by _excluir after the
    ''' command comes back, not inside this method.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNFe As String, ByRef NoMDFe As Integer) As System.Data.Common.DbCommand
        Dim SQL As String
        SQL = NfeMDFeDALSQL._consultarSQLDelete()
        Dim Comando As New SqlCommand(SQL, conexao)
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Ds_ChaveNFe", SqlDbType.VarChar, 44, "Ds_ChaveNFe")
        Comando.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")

        Return Comando
    End Function

End Class
