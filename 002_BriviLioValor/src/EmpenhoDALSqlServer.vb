' Implements IEmpenhoDAL for empenho records on SQL Server: filtered queries that return open
' readers, insert, update, delete and an existence check, all run on the connection held by a
' BancoDeDados. The SQL text comes from EmpenhoDALSQL. The query methods build their text from the
' filter values and add one parameter per filter that is set. Insert, update and delete use fixed
' statements whose parameters the Comandos helpers declare and the calling method fills. Insert
' and update map zero, Nothing and empty values to DBNull, so the database stores NULL instead of
' those defaults. Each SqlException is rethrown as ExecuteSqlException carrying the command
' details.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class EmpenhoDALSqlServer
    Implements IEmpenhoDAL

#Region "Consultar"

    ''' <summary>
    ''' Returns an open SqlDataReader over the empenho rows that match the filters that are set. The
    ''' caller must close the reader, and the connection cannot run another command while it is open
    ''' unless it allows multiple active result sets. A filter is unset when it is 0, a Nothing date
    ''' or an empty IdEmpenho; with every filter unset, no parameter is added.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
                           Optional ByVal CdCliente As Integer = 0, _
                           Optional ByVal CdPessoaUsuaria As Integer = 0, _
                           Optional ByVal DtEmissaoInicial As Date = Nothing, _
                            Optional ByVal DtEmissaoFinal As Date = Nothing, _
                           Optional ByVal IdEmpenho As String = "", _
                           Optional ByVal NoSituacao As Integer = 0) As DbDataReader Implements IEmpenhoDAL._consultar

        ' The generator receives the same filter values, so each placeholder it emits needs a
        ' matching parameter added below. A placeholder left without its parameter fails at
        ' execution with a SqlException.
        Dim _Sql As String = EmpenhoDALSQL._consultarSQLSelect(CdCliente, CdPessoaUsuaria, DtEmissaoInicial, DtEmissaoFinal, IdEmpenho, NoSituacao)

        Dim SqlCommand As New SqlCommand(_Sql,
                                         BDados.Conexao)

        If CdCliente <> 0 Then
            With SqlCommand
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With SqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' The date range applies only as a pair. If either bound is Nothing (Date.MinValue),
        ' neither parameter is added. For example, setting DtEmissaoInicial but leaving out
        ' DtEmissaoFinal adds no date parameters.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
            With SqlCommand
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.DateTime)
                .Parameters("@DtEmissaoInicial").Value = DtEmissaoInicial
                .Parameters("@DtEmissaoFinal").Value = DtEmissaoFinal
            End With
        End If
        ' IdEmpenho must not be Nothing because Trim is called on it. The default empty string
        ' skips this filter, and so does a string of spaces.
        If IdEmpenho.Trim <> "" Then
            With SqlCommand
                .Parameters.Add("@IdEmpenho", SqlDbType.VarChar)
                .Parameters("@IdEmpenho").Value = IdEmpenho
            End With
        End If
        ' Zero means no situation filter, so a situation value of 0 cannot be filtered for here.
        If NoSituacao <> 0 Then
            With SqlCommand
                .Parameters.Add("@NoSituacao", SqlDbType.Int)
                .Parameters("@NoSituacao").Value = NoSituacao
            End With
        End If
        Try
            Dim dr As SqlDataReader
            ' The reader is returned open, and closing it is the caller's job.
            dr = SqlCommand.ExecuteReader()
            Return dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader for the record identified by the given keys, under the same rules as
    ''' _consultar: zero codes and a blank IdEmpenho add no parameter, and the caller must close the
    ''' reader.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdCliente As Integer, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef IdEmpenho As String) As DbDataReader Implements IEmpenhoDAL._obter

        Dim _Sql As String = EmpenhoDALSQL._obterSQLSelect(CdCliente, CdPessoaUsuaria, IdEmpenho)

        Dim SqlCommand As New SqlCommand(_Sql, BDados.Conexao)

        If CdCliente <> 0 Then
            With SqlCommand
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With SqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If IdEmpenho.Trim <> "" Then
            With SqlCommand
                .Parameters.Add("@IdEmpenho", SqlDbType.VarChar)
                .Parameters("@IdEmpenho").Value = IdEmpenho
            End With
        End If

        Try
            Dim dr As SqlDataReader
            dr = SqlCommand.ExecuteReader()
            Return dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Incluir"

    ''' <summary>
    ''' Inserts one empenho using the nine-parameter command from _consultarComandoIncluir. Before
    ''' execution, each property becomes either a value or DBNull. Codes of 0, Nothing strings and a
    ''' Nothing date become NULL. IcSincronizado, NoSituacao and VlTotal become NULL only when the
    ''' property itself holds DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef EmpenhoBO As EmpenhoBO) Implements IEmpenhoDAL._incluir

        With BDados
            Dim DbCommand As DbCommand = _consultarComandoIncluir(.Conexao)

            With EmpenhoBO
                If .CdCliente <> 0 Then
                    DbCommand.Parameters("@Cd_Cliente").Value = .CdCliente
                Else
                    DbCommand.Parameters("@Cd_Cliente").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> 0 Then
                    DbCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    DbCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .DsIdentificadorEmpenhoNaVenda IsNot Nothing Then
                    DbCommand.Parameters("@Ds_IdentificadorEmpenhoNaVenda").Value = .DsIdentificadorEmpenhoNaVenda
                Else
                    DbCommand.Parameters("@Ds_IdentificadorEmpenhoNaVenda").Value = Convert.DBNull
                End If
                If .DsObservacao IsNot Nothing Then
                    DbCommand.Parameters("@Ds_Observacao").Value = .DsObservacao
                Else
                    DbCommand.Parameters("@Ds_Observacao").Value = Convert.DBNull
                End If
                ' Comparing a Date with Nothing compares it against Date.MinValue, so an unset
                ' DtEmissao is stored as NULL.
                If .DtEmissao <> Nothing Then
                    DbCommand.Parameters("@Dt_Emissao").Value = .DtEmissao
                Else
                    DbCommand.Parameters("@Dt_Emissao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    DbCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    DbCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                ' VB string comparison treats Nothing as equal to String.Empty, so both an empty
                ' and a Nothing IdEmpenho are sent as NULL. For example, "" becomes DBNull while
                ' "A1" is sent as "A1".
                If .IdEmpenho <> String.Empty Then
                    DbCommand.Parameters("@Id_Empenho").Value = .IdEmpenho
                Else
                    DbCommand.Parameters("@Id_Empenho").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoSituacao) Then
                    DbCommand.Parameters("@No_Situacao").Value = .NoSituacao
                Else
                    DbCommand.Parameters("@No_Situacao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlTotal) Then
                    DbCommand.Parameters("@Vl_Total").Value = .VlTotal
                Else
                    DbCommand.Parameters("@Vl_Total").Value = Convert.DBNull
                End If

            End With
            Try
                DbCommand.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Updates one empenho with the statement from _consultarComandoAtualizar. It uses exactly the
    ''' same nine parameters and the same value-to-NULL mapping as _incluir. A change to one mapping
    ''' needs the same change in the other, so inserted and updated rows keep the same NULL
    ''' conventions.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef EmpenhoBO As EmpenhoBO) Implements IEmpenhoDAL._alterar

        With BDados
            Dim DbCommand As DbCommand = _consultarComandoAtualizar(.Conexao)
            With EmpenhoBO
                If .CdCliente <> 0 Then
                    DbCommand.Parameters("@Cd_Cliente").Value = .CdCliente
                Else
                    DbCommand.Parameters("@Cd_Cliente").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> 0 Then
                    DbCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    DbCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .DsIdentificadorEmpenhoNaVenda IsNot Nothing Then
                    DbCommand.Parameters("@Ds_IdentificadorEmpenhoNaVenda").Value = .DsIdentificadorEmpenhoNaVenda
                Else
                    DbCommand.Parameters("@Ds_IdentificadorEmpenhoNaVenda").Value = Convert.DBNull
                End If
                If .DsObservacao IsNot Nothing Then
                    DbCommand.Parameters("@Ds_Observacao").Value = .DsObservacao
                Else
                    DbCommand.Parameters("@Ds_Observacao").Value = Convert.DBNull
                End If
                If .DtEmissao <> Nothing Then
                    DbCommand.Parameters("@Dt_Emissao").Value = .DtEmissao
                Else
                    DbCommand.Parameters("@Dt_Emissao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    DbCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    DbCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If .IdEmpenho <> String.Empty Then
                    DbCommand.Parameters("@Id_Empenho").Value = .IdEmpenho
                Else
                    DbCommand.Parameters("@Id_Empenho").Value = Convert.DBNull
                End If
                If Not IsDBNull(.NoSituacao) Then
                    DbCommand.Parameters("@No_Situacao").Value = .NoSituacao
                Else
                    DbCommand.Parameters("@No_Situacao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlTotal) Then
                    DbCommand.Parameters("@Vl_Total").Value = .VlTotal
                Else
                    DbCommand.Parameters("@Vl_Total").Value = Convert.DBNull
                End If

            End With
            Try
                DbCommand.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub


#End Region

#Region "Excluir"

    ''' <summary>
    ''' Deletes the empenho identified by the three keys. Unlike insert and update, the values are
    ''' bound exactly as given, with no NULL mapping. For example, a CdCliente of 0 is sent as 0,
    ''' not NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                         ByRef CdCliente As Integer, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef IdEmpenho As String) Implements IEmpenhoDAL._excluir

        With BDados
            ' The key arguments are passed to the helper, but it only uses the connection; the
            ' values are set on the following lines.
            Dim DbCommand As DbCommand = _consultarComandoExcluir(.Conexao, CdCliente, CdPessoaUsuaria, IdEmpenho)
            With DbCommand
                .Parameters("@Cd_Cliente").Value = CdCliente
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
                .Parameters("@Id_Empenho").Value = IdEmpenho
            End With
            Try
                DbCommand.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DbCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

#End Region

#Region "Existe"

    ''' <summary>
    ''' Returns True when the first column of the first row converts to a non-empty string. With no
    ''' matching row, ExecuteScalar returns Nothing, which VB treats as equal to String.Empty, so
    ''' the result is False. A row whose value is "1" gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                           ByRef CdCliente As Integer, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef IdEmpenho As String) As Boolean Implements IEmpenhoDAL._existe

        Dim _Sql As String = EmpenhoDALSQL._existeSQLSelect(CdCliente, CdPessoaUsuaria, IdEmpenho)
        Dim SqlCommand As New SqlCommand(_Sql,
                                         BDados.Conexao)
        ' The parameters follow the same set/unset rules as _consultar and must match the
        ' placeholders that _existeSQLSelect emits for these values.
        If CdCliente <> 0 Then
            With SqlCommand
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With SqlCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If IdEmpenho.Trim <> "" Then
            With SqlCommand
                .Parameters.Add("@IdEmpenho", SqlDbType.VarChar)
                .Parameters("@IdEmpenho").Value = IdEmpenho
            End With
        End If
        Try
            Dim result As String = SqlCommand.ExecuteScalar()
            If result <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function

#End Region

#Region "Comandos"

    ''' <summary>
    ''' Declares the insert parameters without values. The fourth argument is the source column
    ''' name, and the sizes give each VarChar its declared length: 20 for
    ''' Ds_IdentificadorEmpenhoNaVenda, 250 for Ds_Observacao and 18 for Id_Empenho.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim _sql As String = EmpenhoDALSQL._consultarSQLInsert
        Dim SqlCommand As New SqlCommand(_sql, conexao)

        SqlCommand.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        SqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        SqlCommand.Parameters.Add("@Ds_IdentificadorEmpenhoNaVenda", SqlDbType.VarChar, 20, "Ds_IdentificadorEmpenhoNaVenda")
        SqlCommand.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 250, "Ds_Observacao")
        SqlCommand.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        SqlCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        SqlCommand.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")
        SqlCommand.Parameters.Add("@No_Situacao", SqlDbType.Int, 10, "No_Situacao")
        SqlCommand.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")

        Return SqlCommand
    End Function

    ''' <summary>
    ''' Declares the same nine parameters as the insert command, so _alterar can fill them with the
    ''' same mapping. A column added to one list must also be added to the other list and to both
    ''' fill blocks.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim _sql As String = EmpenhoDALSQL._consultarSQLUpdate
        Dim SqlCommand As New SqlCommand(_sql, conexao)

        SqlCommand.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        SqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        SqlCommand.Parameters.Add("@Ds_IdentificadorEmpenhoNaVenda", SqlDbType.VarChar, 20, "Ds_IdentificadorEmpenhoNaVenda")
        SqlCommand.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 250, "Ds_Observacao")
        SqlCommand.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        SqlCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        SqlCommand.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")
        SqlCommand.Parameters.Add("@No_Situacao", SqlDbType.Int, 10, "No_Situacao")
        SqlCommand.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")

        Return SqlCommand
    End Function

    ''' <summary>
    ''' Declares the three key parameters of the delete statement; the key arguments it receives are
    ''' not read here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, _
                                              ByRef CdCliente As Integer, _
                                              ByRef CdPessoaUsuaria As Integer, _
                                              ByRef IdEmpenho As String) As DbCommand
        Dim _sql As String = EmpenhoDALSQL._consultarSQLDelete
        Dim SqlCommand As New SqlCommand(_sql, conexao)

        SqlCommand.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        SqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        SqlCommand.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")

        Return SqlCommand
    End Function

#End Region

End Class
