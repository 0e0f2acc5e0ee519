' Reads and writes one kind of record on SQL Server through the connection held by a BancoDeDados.
' Each record has a Byte code, a sync flag and a name. The SQL text for every operation comes from
' GrauInstrucaoDALSQL. The private builders in the Comandos region create commands with their
' parameters declared, and the insert, update, delete and checksum methods fill those parameters
' from the caller's values and run them. Query methods give the open DbDataReader straight back to
' the caller, who reads it and closes it. Every operation turns a SqlException into an
' ExecuteSqlException built from the failing command and the original exception.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common

Public Class GrauInstrucaoDALSqlServer
    Implements IGrauInstrucaoDAL

#Region "Consultar"
    ''' <summary>
    ''' Runs the listing query from GrauInstrucaoDALSQL, either filtered by code or unfiltered, and
    ''' hands back the open reader. The code is also passed to the SQL builder, so the SQL text and
    ''' the parameter it expects have to agree.
    ''' </summary>
    Private Function _consultarGrauInstrucao(ByRef BDados As BancoDeDados, Optional ByVal CdGrauInstrucao As Byte = Nothing) As DbDataReader Implements IGrauInstrucaoDAL._consultar
        Dim strSqlSelect As String = GrauInstrucaoDALSQL._consultarSQLSelect(CdGrauInstrucao)
        Dim cmdSelect As New SqlClient.SqlCommand(strSqlSelect, BDados.Conexao)
        ' A Byte compared with Nothing is compared with 0, so code 0 means no filter and no
        ' parameter is added. For example, code 5 binds @CdGrauInstrucao = 5 as Int, while code 0
        ' leaves the command with no parameters at all.
        If CdGrauInstrucao <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdGrauInstrucao", SqlDbType.Int)
                .Parameters("@CdGrauInstrucao").Value = CdGrauInstrucao
            End With
        End If
        Try
            Return cmdSelect.ExecuteReader
        Catch ex As SqlClient.SqlException
            ' The SQL error is wrapped together with the command, so the new exception can carry
            ' the parameter values as well as the original error. Any other exception is thrown
            ' again unchanged.
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Obter"
    Private Function _obterGrauInstrucao(ByRef BDados As BancoDeDados, ByRef CdGrauInstrucao As Byte) As DbDataReader Implements IGrauInstrucaoDAL._obter
        Dim strSqlSelect As String = GrauInstrucaoDALSQL._obterSQLSelect(CdGrauInstrucao)
        Dim cmdSelect As New SqlClient.SqlCommand(strSqlSelect, BDados.Conexao)
        If CdGrauInstrucao <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdGrauInstrucao", SqlDbType.Int)
                .Parameters("@CdGrauInstrucao").Value = CdGrauInstrucao
            End With
        End If
        Try
            Return cmdSelect.ExecuteReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inserts one record using the command from _consultarComandoIncluir. Every parameter that
    ''' command declares gets a value here, either from the object or as DBNull.
    ''' </summary>
    Private Sub _incluirGrauInstrucao(ByRef BDados As BancoDeDados, ByRef GrauInstrucaoBO As GrauInstrucaoBO) Implements IGrauInstrucaoDAL._incluir
        Dim cmdComando As DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
        With GrauInstrucaoBO
            ' A code of 0 is written as DBNull rather than 0, so the insert SQL or the table must
            ' deal with a null code.
            If .CdGrauInstrucao <> Nothing Then
                cmdComando.Parameters("@Cd_GrauInstrucao").Value = .CdGrauInstrucao
            Else
                cmdComando.Parameters("@Cd_GrauInstrucao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' A name that is Nothing becomes DBNull. An empty string is not Nothing, so it is
            ' stored as an empty string.
            If Not .NmGrauInstrucao Is Nothing Then
                cmdComando.Parameters("@Nm_GrauInstrucao").Value = .NmGrauInstrucao
            Else
                cmdComando.Parameters("@Nm_GrauInstrucao").Value = Convert.DBNull
            End If
        End With
        Try
            cmdComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Mirrors the insert: it fills the same three parameters from the object the same way, then
    ''' runs the update SQL. The code parameter is what the SQL uses to pick the row to change.
    ''' </summary>
    Private Sub _alterarGrauInstrucao(ByRef BDados As BancoDeDados, ByRef GrauInstrucaoBO As GrauInstrucaoBO) Implements IGrauInstrucaoDAL._alterar
        Dim cmdComando As DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
        With GrauInstrucaoBO
            If .CdGrauInstrucao <> Nothing Then
                cmdComando.Parameters("@Cd_GrauInstrucao").Value = .CdGrauInstrucao
            Else
                cmdComando.Parameters("@Cd_GrauInstrucao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmGrauInstrucao Is Nothing Then
                cmdComando.Parameters("@Nm_GrauInstrucao").Value = .NmGrauInstrucao
            Else
                cmdComando.Parameters("@Nm_GrauInstrucao").Value = Convert.DBNull
            End If
        End With
        Try
            cmdComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes by code. The parameter is set here rather than in the builder, and code 0 is bound
    ''' as 0, not as DBNull as in the insert and update.
    ''' </summary>
    Private Sub _excluirGrauInstrucao(ByRef BDados As BancoDeDados, ByRef CdGrauInstrucao As Byte) Implements IGrauInstrucaoDAL._excluir
        Dim cmdComando As DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdGrauInstrucao)
        cmdComando.Parameters("@Cd_GrauInstrucao").Value = CdGrauInstrucao
        Try
            cmdComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Existe"
    Private Function _existe(ByRef BDados As BancoDeDados, _
                             ByRef CdGrauInstrucao As Byte) As Boolean Implements IGrauInstrucaoDAL._existe
        Dim strSqlSelect As String = GrauInstrucaoDALSQL._existeSQLSelect(CdGrauInstrucao)
        Dim cmdSelect As New SqlClient.SqlCommand(strSqlSelect, BDados.Conexao)
        If CdGrauInstrucao <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdGrauInstrucao", SqlDbType.Int)
                .Parameters("@CdGrauInstrucao").Value = CdGrauInstrucao
            End With
        End If
        Try
            ' The first column of the first row is converted to String. When no row comes back,
            ' ExecuteScalar gives Nothing, and VB treats a Nothing string as equal to
            ' String.Empty, so the result is False.
            Dim retorno As String = cmdSelect.ExecuteScalar
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "ConsultarIdentificador"
    ''' <summary>
    ''' Returns the first value of the identifier query, converted to Integer. Callers use this
    ''' single number; no parameters are bound.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IGrauInstrucaoDAL._consultarIdentificador
        Dim strSqlSelect As String = GrauInstrucaoDALSQL._consultarSQLSelectIdentificador()
        Dim cmdSelect As New SqlClient.SqlCommand(strSqlSelect, BDados.Conexao)
        Try
            Return cmdSelect.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "ObterNoCheckSum"
    ''' <summary>
    ''' Returns the stored checksum for one code, or 0 when the column holds DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrauInstrucao As Byte) As Integer Implements IGrauInstrucaoDAL._obterNoCheckSum
        Dim strSqlSelect As String = GrauInstrucaoDALSQL._obterNoCheckSumSQLSelect(CdGrauInstrucao)
        Dim cmdSelect As New SqlClient.SqlCommand(strSqlSelect, BDados.Conexao)
        If CdGrauInstrucao <> Nothing Then
            With cmdSelect
                .Parameters.Add("@CdGrauInstrucao", SqlDbType.Int)
                .Parameters("@CdGrauInstrucao").Value = CdGrauInstrucao
            End With
        End If
        Try
            ' The query runs once to test for DBNull and, when the value is present, runs a second
            ' time to produce the value that is returned.
            If IsDBNull(cmdSelect.ExecuteScalar) Then
                Return 0
            Else
                Return cmdSelect.ExecuteScalar
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region

#Region "Atualizar Check Sum de Registro PAF"

    ''' <summary>
    ''' Runs the record-checksum update for one code. Only the code is taken from the object; the
    ''' rest of the object is ignored. A code of 0 is sent as DBNull.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                 ByRef GrauInstrucaoBO As GrauInstrucaoBO) Implements IGrauInstrucaoDAL._atualizarCheckSumDeRegistroPAF
        Dim cmdComando As DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With GrauInstrucaoBO
            If .CdGrauInstrucao <> Nothing Then
                cmdComando.Parameters("@Cd_GrauInstrucao").Value = .CdGrauInstrucao
            Else
                cmdComando.Parameters("@Cd_GrauInstrucao").Value = Convert.DBNull
            End If
        End With
        Try
            cmdComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Atualizar Check Sum de Tabela PAF"

    ''' <summary>
    ''' Runs the table-wide checksum update with no parameters. It is the counterpart of
    ''' _validarCheckSumDeTabelaPAF, which checks the result later.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IGrauInstrucaoDAL._atualizarCheckSumDeTabelaPAF
        Dim cmdComando As DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmdComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "ConsultarValidarCheckSumDeTabelaPAF"
    ''' <summary>
    ''' True means the table checksum check passed. The validation query must return a number, and 0
    ''' counts as valid.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IGrauInstrucaoDAL._validarCheckSumDeTabelaPAF
        Dim strSqlSelect As String = GrauInstrucaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmdSelect As New SqlClient.SqlCommand(strSqlSelect, BDados.Conexao)
        Dim pdocheckSum As Boolean = False
        Try
            ' A scalar of 0 sets the result to True; any other number leaves it False. For
            ' example, 0 gives True and 3 gives False.
            If cmdSelect.ExecuteScalar = 0 Then
                pdocheckSum = True
            End If
            Return pdocheckSum
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "ConsultarValidarCheckSumDeRegistroPAF"
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                 ByRef GrauInstrucaoBO As GrauInstrucaoBO) As Boolean Implements IGrauInstrucaoDAL._validarCheckSumDeRegistroPAF
        Dim strSqlSelect As String = GrauInstrucaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmdSelect As New SqlClient.SqlCommand(strSqlSelect, BDados.Conexao)
        Dim pdocheckSum As Boolean
        ' The parameter is always declared here. Code 0 is then sent as DBNull instead of being
        ' left out.
        cmdSelect.Parameters.Add("@Cd_GrauInstrucao", _
                                 SqlDbType.Int, 10, "Cd_GrauInstrucao")
        With GrauInstrucaoBO
            If .CdGrauInstrucao <> Nothing Then
                cmdSelect.Parameters("@Cd_GrauInstrucao").Value = .CdGrauInstrucao
            Else
                cmdSelect.Parameters("@Cd_GrauInstrucao").Value = Convert.DBNull
            End If
        End With
        Try
            If cmdSelect.ExecuteScalar = 0 Then
                pdocheckSum = True
            End If
            Return pdocheckSum
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdSelect, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Comandos"

#Region "Incluir"
    ''' <summary>
    ''' Builds the insert command with all three parameters declared but no values set.
    ''' _incluirGrauInstrucao must fill every one of them before running it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strSqlInsert As String = GrauInstrucaoDALSQL._consultarSQLInsert
        Dim cmdComando As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSqlInsert, conexao)
        cmdComando.Parameters.Add("@Cd_GrauInstrucao", _
                                  SqlDbType.Int, 10, "Cd_GrauInstrucao")
        cmdComando.Parameters.Add("@Ic_Sincronizado", _
                                  SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' A VarChar parameter declared with size 30 sends at most 30 characters of the name.
        cmdComando.Parameters.Add("@Nm_GrauInstrucao", _
                                  SqlDbType.VarChar, 30, "Nm_GrauInstrucao")
        Return cmdComando
    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Declares the same three parameters as the insert builder, against the update SQL, so
    ''' _alterarGrauInstrucao can fill them the same way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strSqlUpdate As String = GrauInstrucaoDALSQL._consultarSQLUpdate
        Dim cmdComando As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSqlUpdate, conexao)
        cmdComando.Parameters.Add("@Cd_GrauInstrucao", _
                                  SqlDbType.Int, 10, "Cd_GrauInstrucao")
        cmdComando.Parameters.Add("@Ic_Sincronizado", _
                                  SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmdComando.Parameters.Add("@Nm_GrauInstrucao", _
                                  SqlDbType.VarChar, 30, "Nm_GrauInstrucao")
        Return cmdComando
    End Function
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Declares only the code parameter. The code argument is not used here; the caller sets the
    ''' value after the command is returned.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdGrauInstrucao As Byte) As DbCommand
        Dim strSqlDelete As String = GrauInstrucaoDALSQL._consultarSQLDelete
        Dim cmdComando As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSqlDelete, conexao)
        cmdComando.Parameters.Add("@Cd_GrauInstrucao", _
                                  SqlDbType.Int, 10, "Cd_GrauInstrucao")
        Return cmdComando
    End Function
#End Region

#Region "Atualiza Check Suml de Registro PAF"
    ''' <summary>
    ''' Builds the record-checksum update with a code parameter and no value.
    ''' _atualizarCheckSumDeRegistroPAF supplies the value.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSqlComando As String = GrauInstrucaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmdComando As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSqlComando, conexao)
        cmdComando.Parameters.Add("@Cd_GrauInstrucao", _
                                  SqlDbType.Int, 10, "Cd_GrauInstrucao")
        Return cmdComando
    End Function
#End Region

#Region "Atualizar Check Sum de Tabela PAF"
    ''' <summary>
    ''' Returns the table-checksum update with no parameters, because that statement acts on the
    ''' whole table.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSqlComando As String = GrauInstrucaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Return New SqlClient.SqlCommand(strSqlComando, conexao)
    End Function
#End Region

#End Region

End Class
