' Reads and maintains checksum data for empenho records over the connection held by a
' BancoDeDados, using SQL text supplied by EmpenhoDALSQL. Per-record operations bind Cd_Cliente,
' Cd_PessoaUsuaria and Id_Empenho, sending DBNull where a code is zero or the id is Nothing, while
' table-level operations run parameterless commands. Both validation functions treat a scalar of 0
' as valid. Each SqlException is rethrown as ExecuteSqlException, with a message that
' ParaString.MergeSqlEParametro builds from the command and the error, and with the original kept
' as the inner exception.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class EmpenhoDALSqlServer
#Region "CheckSum"

    ''' <summary>
    ''' Runs the parameterless identifier query and returns the first column of its first row,
    ''' converted implicitly to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEmpenhoDAL._consultarIdentificador
        Dim _SqlEmpresa As String = EmpenhoDALSQL._consultarSQLSelectIdentificador
        Dim SqlEmpresaCommand As New SqlCommand(_SqlEmpresa, BDados.Conexao)

        Try
            Return SqlEmpresaCommand.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlEmpresaCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the checksum number for the record matching the given filters, or 0 when the query
    ''' yields DBNull. Each filter is optional: a zero code or a blank IdEmpenho adds no parameter.
    ''' EmpenhoDALSQL receives the same values to build the text, so any placeholder that text
    ''' contains must have a parameter added here, or execution fails with a SqlException.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                         ByRef CdCliente As Integer, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef IdEmpenho As String) As Integer Implements IEmpenhoDAL._obterNoCheckSum
        Dim _Sql As String = EmpenhoDALSQL._obterNoCheckSumSQLSelect(CdCliente, CdPessoaUsuaria, IdEmpenho)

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

        ' Trim is called before the blank test, so IdEmpenho must not be Nothing; a string of
        ' spaces counts as blank and adds no filter.
        If IdEmpenho.Trim <> "" Then
            With SqlCommand
                .Parameters.Add("@IdEmpenho", SqlDbType.VarChar)
                .Parameters("@IdEmpenho").Value = IdEmpenho
            End With
        End If

        Try
            ' A DBNull scalar becomes 0, and any other result is converted to the Integer return
            ' type.
            If IsDBNull(SqlCommand.ExecuteScalar()) Then
                Return 0
            Else
                Return SqlCommand.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the record-level checksum update through the prepared three-parameter command. A zero
    ''' code is stored as NULL, but only a Nothing IdEmpenho becomes NULL: an empty string is sent
    ''' as an empty string. _incluir and _alterar differ here, because they also send String.Empty
    ''' as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EmpenhoBO As EmpenhoBO) Implements IEmpenhoDAL._atualizarCheckSumDeRegistroPAF

        With BDados
            Dim DbCommand As DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)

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
                If .IdEmpenho IsNot Nothing Then
                    DbCommand.Parameters("@Id_Empenho").Value = .IdEmpenho
                Else
                    DbCommand.Parameters("@Id_Empenho").Value = Convert.DBNull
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

    ''' <summary>
    ''' Runs the table-level checksum update. The command carries no parameters, so its scope is
    ''' fixed entirely by the SQL text.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IEmpenhoDAL._atualizarCheckSumDeTabelaPAF
        With BDados
            Dim Command As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)

            Try
                Command.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Command, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Returns True only when the validation scalar equals 0, and any other number returns False.
    ''' For example, a scalar of 3 gives False and a scalar of 0 gives True.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IEmpenhoDAL._validarCheckSumDeTabelaPAF
        Dim _Sql As String = EmpenhoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim _retorno As Boolean = False
        Dim SqlCommand As New SqlCommand(_Sql, _
                                         BDados.Conexao)
        Try
            If SqlCommand.ExecuteScalar = 0 Then
                _retorno = True
            End If
            Return _retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Applies the same 0-means-valid rule as the table check, scoped to one record by the three
    ''' key parameters. Those parameters use the same zero/Nothing-to-NULL mapping as
    ''' _atualizarCheckSumDeRegistroPAF.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EmpenhoBO As EmpenhoBO) As Boolean Implements IEmpenhoDAL._validarCheckSumDeRegistroPAF
        Dim _Sql As String = EmpenhoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim _retorno As Boolean
        Dim SqlCommand As New SqlCommand(_Sql,
                                         BDados.Conexao)

        ' The fourth argument is the source column name, and 18 is the declared VarChar length for
        ' Id_Empenho.
        SqlCommand.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        SqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        SqlCommand.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")

        With EmpenhoBO
            If .CdCliente <> 0 Then
                SqlCommand.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                SqlCommand.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                SqlCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                SqlCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .IdEmpenho IsNot Nothing Then
                SqlCommand.Parameters("@Id_Empenho").Value = .IdEmpenho
            Else
                SqlCommand.Parameters("@Id_Empenho").Value = Convert.DBNull
            End If

        End With
        Try
            If SqlCommand.ExecuteScalar = 0 Then
                _retorno = True
            End If
            Return _retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(SqlCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the record update command with its three parameters declared but not yet set. The
    ''' caller fills in the values before executing, and each call creates a new command.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim _sql As String = EmpenhoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim SqlCommand As New SqlCommand(_sql, conexao)

        SqlCommand.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        SqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        SqlCommand.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")

        Return SqlCommand
    End Function

    ''' <summary>
    ''' The table-level update takes no parameters, so the command is returned ready to execute.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim _sql As String = EmpenhoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim SqlCommand As New SqlCommand(_sql, conexao)
        Return SqlCommand
    End Function
#End Region
End Class
