' Implements the SQL Server data access for AdministradoraFidelidade records declared by
' IAdministradoraFidelidadeDAL. Each method takes its SQL text from AdministradoraFidelidadeDALSQL
' and builds a SqlCommand on the connection held by BancoDeDados. It binds the record code and,
' for writes, the synchronization flag, then runs the command as a reader, a scalar or a
' non-query. The write commands come from the private builders at the end, which declare
' parameters without values; _incluir, _alterar, _excluir and _atualizarCheckSumDeRegistroPAF then
' fill in those values. Nothing here opens or closes the connection, so it must already be open,
' and every SQL error comes out as an ExecuteSqlException.
Imports BriviLio.Valor.Comum.Conversor
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common

Public Class AdministradoraFidelidadeDALSqlServer
    Implements IAdministradoraFidelidadeDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraFidelidade As Int32 = 0) As System.Data.Common.DbDataReader Implements IAdministradoraFidelidadeDAL._consultar
        Dim SQL As String = AdministradoraFidelidadeDALSQL._consultarSQLSelect(CdAdministradoraFidelidade)
        ' CType throws InvalidCastException if the connection held by BDados is not a
        ' SqlConnection; the same cast is repeated in every method below.
        Dim SqlComando As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        If CdAdministradoraFidelidade <> 0 Then
            With SqlComando
                .Parameters.Add("@CdAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@CdAdministradoraFidelidade").Value = CdAdministradoraFidelidade
            End With
        End If

        Try
            Dim DR As SqlClient.SqlDataReader
            DR = SqlComando.ExecuteReader()
            Return DR

        Catch ex As SqlException
            ' The SQL error becomes an ExecuteSqlException whose message MergeSqlEParametro builds
            ' from the command and the error, keeping the original as the inner exception; every
            ' method below follows this pattern.
            Throw New ExecuteSqlException(MergeSqlEParametro(SqlComando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Same shape as _consultar but with the text from _obterSQLSelect. The code is taken ByRef but
    ''' never reassigned, and the caller again must close the returned reader.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraFidelidade As Int32) As System.Data.Common.DbDataReader Implements IAdministradoraFidelidadeDAL._obter

        Dim SQL As String = AdministradoraFidelidadeDALSQL._obterSQLSelect(CdAdministradoraFidelidade)
        Dim SqlComando As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        If CdAdministradoraFidelidade <> 0 Then
            With SqlComando
                .Parameters.Add("@CdAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@CdAdministradoraFidelidade").Value = CdAdministradoraFidelidade
            End With
        End If

        Try
            Dim DR As SqlClient.SqlDataReader
            DR = SqlComando.ExecuteReader()
            Return DR

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SqlComando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from the business object. The parameters come pre-declared by
    ''' _consultarComandoIncluir and only get values here, so the names used below must match those
    ''' declared there exactly.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef AdministradoraFidelidadeBO As AdministradoraFidelidadeBO) Implements IAdministradoraFidelidadeDAL._incluir
        'Captura o comando
        Dim Comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        'Completa o comando
        With AdministradoraFidelidadeBO

            'Definicao de valor para o parametro ascodAdministradoraFidelidade
            If Not (.CdAdministradoraFidelidade = 0) Then
                Comando.Parameters("@Cd_AdministradoraFidelidade").Value = .CdAdministradoraFidelidade
            Else
                ' A code of 0 is treated as no code: the parameter carries NULL rather than 0.
                Comando.Parameters("@Cd_AdministradoraFidelidade").Value = Convert.DBNull
            End If

            'Definicao de valor para o parametro asicSincronizado
            If Not (IsDBNull(.IcSincronizado)) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ' IsDBNull is true only when the property holds DBNull.Value; that case is sent as
                ' NULL, and any other value is passed as-is to the Bit parameter.
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        'Executa o comando
        Try
            ' The affected-row count returned by ExecuteNonQuery is discarded, so an insert that
            ' touches no row raises nothing here.
            Comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates from the business object with the same binding rules as _incluir: code 0 and a
    ''' DBNull flag both become NULL. Which row changes is decided entirely by the text from
    ''' _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef AdministradoraFidelidadeBO As AdministradoraFidelidadeBO) Implements IAdministradoraFidelidadeDAL._alterar

        'Captura o comando
        Dim Comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        'Completa o comando
        With AdministradoraFidelidadeBO
            'Definicao de valor para o parametro ascodAdministradoraFidelidade
            If Not (.CdAdministradoraFidelidade = 0) Then
                Comando.Parameters("@Cd_AdministradoraFidelidade").Value = .CdAdministradoraFidelidade
            Else
                Comando.Parameters("@Cd_AdministradoraFidelidade").Value = Convert.DBNull
            End If

            'Definicao de valor para o parametro asicSincronizado
            If Not (IsDBNull(.IcSincronizado)) Then
                Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        'Executa o comando
        Try
            Comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub


    ''' <summary>
    ''' Deletes by code. Unlike _incluir and _alterar, a code of 0 is sent as the value 0, not NULL;
    ''' the code passed to _consultarComandoExcluir is not used there, only here, where the value is
    ''' set.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraFidelidade As Int32) Implements IAdministradoraFidelidadeDAL._excluir

        'Captura o comando
        Dim Comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdAdministradoraFidelidade)

        'completar comando
        With Comando
            .Parameters("@Cd_AdministradoraFidelidade").Value = CdAdministradoraFidelidade
        End With

        'Executar 
        Try
            ' A delete that matches no row is not reported, since the returned count is ignored.
            Comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub


    ''' <summary>
    ''' Returns whether the existence query yields a non-empty first value. CStr turns a missing row
    ''' (Nothing) into a Nothing string, which VB compares equal to String.Empty, so no row gives
    ''' False; any non-empty value, for example "1", gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraFidelidade As Int32) As Boolean Implements IAdministradoraFidelidadeDAL._existe

        Dim SQL As String = AdministradoraFidelidadeDALSQL._existeSQLSelect(CdAdministradoraFidelidade)
        Dim SqlComando As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        If CdAdministradoraFidelidade <> 0 Then
            With SqlComando
                .Parameters.Add("@CdAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@CdAdministradoraFidelidade").Value = CdAdministradoraFidelidade
            End With
        End If

        Try
            Dim Resultado As String
            Resultado = CStr(SqlComando.ExecuteScalar())

            If Resultado <> String.Empty Then
                Return True
            End If

            Return False


        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SqlComando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function


    ''' <summary>
    ''' Reads one integer from _consultarSQLSelectIdentificador with no parameters. CInt of Nothing
    ''' gives 0, so a query that returns no row yields 0 rather than an error.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAdministradoraFidelidadeDAL._consultarIdentificador
        Dim SQL As String = AdministradoraFidelidadeDALSQL._consultarSQLSelectIdentificador
        Dim SqlComando As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Try
            Dim CdAdministradoraFidelidade As Integer
            CdAdministradoraFidelidade = CInt(SqlComando.ExecuteScalar)
            Return CdAdministradoraFidelidade

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SqlComando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar from _obterNoCheckSumSQLSelect as an integer, mapping a database NULL to
    ''' 0. For example, a stored value of 12345 comes back as 12345, and NULL comes back as 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraFidelidade As Int32) As Int32 Implements IAdministradoraFidelidadeDAL._obterNoCheckSum

        Dim SQL As String = AdministradoraFidelidadeDALSQL._obterNoCheckSumSQLSelect(CdAdministradoraFidelidade)

        Dim SqlComando As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        If CdAdministradoraFidelidade <> 0 Then
            With SqlComando
                .Parameters.Add("@CdAdministradoraFidelidade", SqlDbType.Int)
                .Parameters("@CdAdministradoraFidelidade").Value = CdAdministradoraFidelidade
            End With
        End If

        Try
            If IsDBNull(SqlComando.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(SqlComando.ExecuteScalar)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SqlComando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Runs the text from _selectUpDateCheckSumDeRegistroPAFSQL for one record, binding only its
    ''' code; as in _incluir, a code of 0 is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AdministradoraFidelidadeBO As AdministradoraFidelidadeBO) Implements IAdministradoraFidelidadeDAL._atualizarCheckSumDeRegistroPAF
        'captura o comando
        Dim Comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        'completar comando 
        With AdministradoraFidelidadeBO
            If Not (.CdAdministradoraFidelidade = 0) Then
                Comando.Parameters("@Cd_AdministradoraFidelidade").Value = .CdAdministradoraFidelidade
            Else
                Comando.Parameters("@Cd_AdministradoraFidelidade").Value = Convert.DBNull
            End If

        End With

        'Executar 
        Try
            Comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level text with no parameters, so what it changes is fixed entirely by
    ''' _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IAdministradoraFidelidadeDAL._atualizarCheckSumDeTabelaPAF
        Dim Comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from _selectValidarCheckSumDeTabelaPAFSQL compares equal
    ''' to 0; for example, a result of 0 gives True and 3 gives False. Comparing an Object to 0 with
    ''' = is late-bound, so this relies on Option Strict being off.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IAdministradoraFidelidadeDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = AdministradoraFidelidadeDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim SqlComando As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Dim resultado As Boolean = False

        Try
            If SqlComando.ExecuteScalar = 0 Then
                resultado = True
            End If

            Return resultado

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SqlComando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AdministradoraFidelidadeBO As AdministradoraFidelidadeBO) As Boolean Implements IAdministradoraFidelidadeDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = AdministradoraFidelidadeDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim SqlComando As New SqlClient.SqlCommand(SQL, CType(BDados.Conexao, System.Data.SqlClient.SqlConnection))

        Dim resultado As Boolean

        With AdministradoraFidelidadeBO
            If Not (.CdAdministradoraFidelidade = 0) Then
                SqlComando.Parameters.Add("@Cd_AdministradoraFidelidade", SqlDbType.Int)
                SqlComando.Parameters("@Cd_AdministradoraFidelidade").Value = .CdAdministradoraFidelidade
            End If

        End With

        Try
            If SqlComando.ExecuteScalar = 0 Then
                resultado = True
            End If

            Return resultado

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SqlComando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function


#Region " Procedimentos "

#Region "Métodos Privados"

    ''' <summary>
    ''' Captura o comando SQL para inserir o objeto de negocio no banco de dados
    ''' </summary>
    ''' <returns>Um objeto Command</returns>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        'pegando o texto
        Dim SQL As String = AdministradoraFidelidadeDALSQL._consultarSQLInsert

        'montando o comando
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, CType(conexao, System.Data.SqlClient.SqlConnection))

        'parametros
        comando.Parameters.Add("@Cd_AdministradoraFidelidade", SqlDbType.Int, 10, "Cd_AdministradoraFidelidade")
        ' Only the names, types and source columns are declared here. The source column matters
        ' only when a data adapter supplies values, while _incluir sets Value directly.
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        'retornando
        Return comando
    End Function

    ''' <summary>
    ''' Captura o comando SQL para atualizar o objeto de negocio no banco de dados
    ''' </summary>
    ''' <returns>Um objeto Command</returns>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        'pegando o texto
        Dim SQL As String = AdministradoraFidelidadeDALSQL._consultarSQLUpdate

        'montando o comando
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, CType(conexao, System.Data.SqlClient.SqlConnection))

        'parametros
        comando.Parameters.Add("@Cd_AdministradoraFidelidade", SqlDbType.Int, 10, "Cd_AdministradoraFidelidade")
        ' Must declare the same two names that _alterar assigns, because looking up a name that is
        ' not in Parameters throws.
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        'retornando
        Return comando
    End Function

    ''' <summary>
    ''' Captura o comando SQL para excluir o objeto de negocio no banco de dados
    ''' </summary>
    ''' <returns>Um objeto Command</returns>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdAdministradoraFidelidade As Int32) As DbCommand

        'pegando o texto
        Dim SQL As String = AdministradoraFidelidadeDALSQL._consultarSQLDelete

        'montando o comando
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, CType(conexao, System.Data.SqlClient.SqlConnection))


        'parametros
        comando.Parameters.Add("@Cd_AdministradoraFidelidade", SqlDbType.Int, 10, "Cd_AdministradoraFidelidade")

        'retornando
        Return comando
    End Function


    ''' <summary>
    ''' Declares only the code parameter, with no value; _atualizarCheckSumDeRegistroPAF sets it
    ''' before running the command.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        'pegando o texto
        Dim SQL As String = AdministradoraFidelidadeDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        'montando o comando
        Dim comando As SqlClient.SqlCommand = New SqlClient.SqlCommand(SQL, CType(conexao, System.Data.SqlClient.SqlConnection))

        'parametros
        comando.Parameters.Add("@Cd_AdministradoraFidelidade", SqlDbType.Int, 10, "Cd_AdministradoraFidelidade")
        Return comando
    End Function

    ''' <summary>
    ''' Builds a parameterless command for the table-level update, returned as DbCommand since
    ''' nothing SqlClient-specific is added.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        'pegando o texto
        Dim SQL As String = AdministradoraFidelidadeDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        'montando o comando
        Dim comando As DbCommand = New SqlClient.SqlCommand(SQL, CType(conexao, System.Data.SqlClient.SqlConnection))
        Return comando
    End Function

#End Region

#End Region

End Class
