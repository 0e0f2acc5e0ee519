' Reads and writes city records in SQL Server for the ICidadeDAL contract. Each method gets its
' SQL text from CidadeDALSQL and builds a SqlCommand on BDados.Conexao. It binds parameters,
' executes the command and rewraps any SqlException as an ExecuteSqlException whose message merges
' the command's parameters with the error. The insert, update, delete and checksum-update methods
' first get a command from a private builder that declares typed parameters. They then fill those
' parameters by name from CidadeBO or the code argument. The query methods return an open reader
' that the caller must read and close.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class CidadeDALSqlServer
    Implements ICidadeDAL

#Region "Pesquisar"
    ''' <summary>
    ''' Searches cities with optional filters. A filter counts as absent when it is 0 or blank, and
    ''' only the present filters get a parameter. The SQL from _consultarSQLSelect, which receives
    ''' the same four values, must reference each parameter only under those same conditions, or SQL
    ''' Server will report an undeclared variable.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCidade As Integer = 0, Optional CdUF As Integer = 0, Optional NmCidade As String = "", Optional DsSiglaUF As String = "") As Common.DbDataReader Implements ICidadeDAL._consultar
        Dim SQL As String = CidadeDALSQL._consultarSQLSelect(CdCidade, CdUF, NmCidade, DsSiglaUF)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' The Integer is converted to Boolean, so any nonzero value adds the filter. For example,
        ' CdCidade = 0 adds no @CdCidade, while CdCidade = 7 or -7 adds it.
        If CdCidade Then Comando.Parameters.Add("@CdCidade", SqlDbType.Int).Value = CdCidade
        If CdUF Then Comando.Parameters.Add("@CdUF", SqlDbType.Int).Value = CdUF
        ' The blank test trims, so "   " counts as no filter, but when a name is present the
        ' untrimmed text is bound.
        If NmCidade.Trim <> "" Then Comando.Parameters.Add("@NmCidade", SqlDbType.VarChar).Value = NmCidade
        If DsSiglaUF.Trim <> "" Then Comando.Parameters.Add("@DsSiglaUF", SqlDbType.VarChar).Value = DsSiglaUF

        Try
            ' The reader stays attached to the shared connection, so the caller must close it
            ' before running another command on that connection.
            Return Comando.ExecuteReader
        Catch ex As SqlException
            ' Only SQL errors are wrapped, and the inner exception is kept; other errors are
            ' rethrown without wrapping.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "Obter"
    ''' <summary>
    ''' Reads a single city by code using the SQL from _obterSQLSelect, and returns the open reader
    ''' to the caller.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer) As Common.DbDataReader Implements ICidadeDAL._obter
        Dim SQL As String = CidadeDALSQL._obterSQLSelect(CdCidade)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        ' A code of 0 binds no parameter, so the SQL for that case must not reference @CdCidade.
        If CdCidade Then Comando.Parameters.Add("@CdCidade", SqlDbType.Int).Value = CdCidade

        Try
            Return Comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "Incluir"
    ''' <summary>
    ''' Inserts the city held in CidadeBO. The parameter names set here must match the names
    ''' declared in _consultarComandoIncluir, or the indexer throws.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO) Implements ICidadeDAL._incluir
        Dim Comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With CidadeBO
            ' Each kind of field uses its own null rule. For the numeric codes CdCidade and CdUF,
            ' 0 becomes DBNull, so CdUF = 0 stores NULL. CdCidadeIBGE and IcSincronizado are bound
            ' as they are unless they already hold DBNull. The text fields become DBNull only when
            ' they are Nothing.
            If .CdCidade Then Comando.Parameters("@Cd_Cidade").Value = .CdCidade Else Comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
            If Not IsDBNull(.CdCidadeIBGE) Then Comando.Parameters("@Cd_CidadeIBGE").Value = .CdCidadeIBGE Else Comando.Parameters("@Cd_CidadeIBGE").Value = Convert.DBNull
            If Not IsNothing(.CdEpFinal) Then Comando.Parameters("@Cd_EpFinal").Value = .CdEpFinal Else Comando.Parameters("@Cd_EpFinal").Value = Convert.DBNull
            If Not IsNothing(.CdEpInicial) Then Comando.Parameters("@Cd_EpInicial").Value = .CdEpInicial Else Comando.Parameters("@Cd_EpInicial").Value = Convert.DBNull
            If .CdUF Then Comando.Parameters("@Cd_UF").Value = .CdUF Else Comando.Parameters("@Cd_UF").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not IsNothing(.NmCidade) Then Comando.Parameters("@Nm_Cidade").Value = .NmCidade Else Comando.Parameters("@Nm_Cidade").Value = Convert.DBNull
        End With

        Try
            ' The command runs on whatever transaction state the shared connection already has,
            ' and no transaction is begun here.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region "Alterar"
    ''' <summary>
    ''' Updates the city using the same binding rules as _incluir, so a zero CdCidade is sent as
    ''' NULL to the update SQL too.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO) Implements ICidadeDAL._alterar
        Dim Comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With CidadeBO
            If .CdCidade Then Comando.Parameters("@Cd_Cidade").Value = .CdCidade Else Comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
            If Not IsDBNull(.CdCidadeIBGE) Then Comando.Parameters("@Cd_CidadeIBGE").Value = .CdCidadeIBGE Else Comando.Parameters("@Cd_CidadeIBGE").Value = Convert.DBNull
            If Not IsNothing(.CdEpFinal) Then Comando.Parameters("@Cd_EpFinal").Value = .CdEpFinal Else Comando.Parameters("@Cd_EpFinal").Value = Convert.DBNull
            If Not IsNothing(.CdEpInicial) Then Comando.Parameters("@Cd_EpInicial").Value = .CdEpInicial Else Comando.Parameters("@Cd_EpInicial").Value = Convert.DBNull
            If .CdUF Then Comando.Parameters("@Cd_UF").Value = .CdUF Else Comando.Parameters("@Cd_UF").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not IsNothing(.NmCidade) Then Comando.Parameters("@Nm_Cidade").Value = .NmCidade Else Comando.Parameters("@Nm_Cidade").Value = Convert.DBNull
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region "Excluir"
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer) Implements ICidadeDAL._excluir
        Dim Comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCidade)
        ' Binds the code directly, without the zero-to-NULL rule the other writers use, so 0 is
        ' sent as 0.
        Comando.Parameters("@Cd_Cidade").Value = CdCidade

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region "Existe"
    ''' <summary>
    ''' Reports whether a city with this code exists, using the scalar returned by _existeSQLSelect.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer) As Boolean Implements ICidadeDAL._existe
        Dim SQL As String = CidadeDALSQL._existeSQLSelect(CdCidade)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdCidade Then Comando.Parameters.Add("@CdCidade", SqlDbType.Int).Value = CdCidade

        Dim result As String

        Try
            ' The scalar is converted to String. When no row comes back the result is Nothing,
            ' which VB compares as equal to String.Empty, so the method returns False. Any
            ' non-empty first column returns True.
            result = Comando.ExecuteScalar()

            If result <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "Auxiliares"
    ''' <summary>
    ''' Returns the scalar from _consultarSQLSelectIdentificador, converted implicitly to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICidadeDAL._consultarIdentificador
        Dim SQL As String = CidadeDALSQL._consultarSQLSelectIdentificador()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        Try
            Return Comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares every insert parameter with its type, size and source column, but leaves the values
    ''' unset for _incluir to fill.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = CidadeDALSQL._consultarSQLInsert()
        Dim Comando As New SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        Comando.Parameters.Add("@Cd_CidadeIBGE", SqlDbType.Int, 10, "Cd_CidadeIBGE")
        ' For input values, SqlClient cuts VarChar text to the declared size. Text longer than 9
        ' characters here, or 40 for Nm_Cidade, is sent shortened.
        Comando.Parameters.Add("@Cd_EpFinal", SqlDbType.VarChar, 9, "Cd_EpFinal")
        Comando.Parameters.Add("@Cd_EpInicial", SqlDbType.VarChar, 9, "Cd_EpInicial")
        Comando.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
        ' Size has no effect for a fixed-length type such as Bit.
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@Nm_Cidade", SqlDbType.VarChar, 40, "Nm_Cidade")

        _consultarComandoIncluir = Comando
    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert builder, so _alterar and _incluir can share
    ''' one binding pattern.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = CidadeDALSQL._consultarSQLUpdate()
        Dim Comando As New SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        Comando.Parameters.Add("@Cd_CidadeIBGE", SqlDbType.Int, 10, "Cd_CidadeIBGE")
        Comando.Parameters.Add("@Cd_EpFinal", SqlDbType.VarChar, 9, "Cd_EpFinal")
        Comando.Parameters.Add("@Cd_EpInicial", SqlDbType.VarChar, 9, "Cd_EpInicial")
        Comando.Parameters.Add("@Cd_UF", SqlDbType.Int, 10, "Cd_UF")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@Nm_Cidade", SqlDbType.VarChar, 40, "Nm_Cidade")

        _consultarComandoAtualizar = Comando
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdCidade As Integer) As Common.DbCommand
        Dim SQL As String = CidadeDALSQL._consultarSQLDelete()
        Dim Comando As New SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")

        _consultarComandoExcluir = Comando
    End Function
#End Region
#Region "CheckSumPAF"
    ''' <summary>
    ''' Returns 0 when the scalar is DBNull. Otherwise the query is executed again, and that second
    ''' result is converted to Integer and returned.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer) As Integer Implements ICidadeDAL._obterNoCheckSum
        Dim SQL As String = CidadeDALSQL._obterNoCheckSumSQLSelect(CdCidade)
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        If CdCidade Then Comando.Parameters.Add("@CdCidade", SqlDbType.Int).Value = CdCidade

        Try
            If IsDBNull(Comando.ExecuteScalar()) Then
                Return 0
            Else
                Return Comando.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for CidadeBO's code, with a zero code bound as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO) Implements ICidadeDAL._atualizarCheckSumDeRegistroPAF
        Dim Comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With CidadeBO
            If .CdCidade Then Comando.Parameters("@Cd_Cidade").Value = .CdCidade Else Comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Runs the table-wide checksum update, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICidadeDAL._atualizarCheckSumDeTabelaPAF
        Dim Comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from the validation query compares equal to 0. Any other
    ''' value leaves retorno at False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICidadeDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = CidadeDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Dim retorno As Boolean = False

        Try
            If Comando.ExecuteScalar() = 0 Then
                retorno = True
            End If

            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates one record's checksum, and is True only when the scalar equals 0. The parameter is
    ''' declared inline here instead of in a builder.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO) As Boolean Implements ICidadeDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = CidadeDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)

        Comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")

        With CidadeBO
            ' A zero code is sent as NULL, just as in the writers.
            If .CdCidade Then Comando.Parameters("@Cd_Cidade").Value = .CdCidade Else Comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
        End With

        ' The Boolean defaults to False, so only a 0 result changes the answer.
        Dim retorno As Boolean

        Try
            If Comando.ExecuteScalar() = 0 Then
                retorno = True
            End If

            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = CidadeDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlCommand(SQL, conexao)

        Comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")

        _obterComandoCheckSumDeRegistroPAF = Comando
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update with no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = CidadeDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlCommand(SQL, conexao)

        _obterComandoAtualizarCheckSumDeTabelaPAF = Comando
    End Function
#End Region

End Class
