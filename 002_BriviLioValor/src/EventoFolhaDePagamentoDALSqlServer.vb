' Reads and writes payroll event records on SQL Server through the interface
' IEventoFolhaDePagamentoDAL. Each method takes SQL text from EventoFolhaDePagamentoDALSQL, builds
' a SqlCommand on the connection held by BancoDeDados, binds parameters and runs the command. Read
' methods return an open data reader to the caller. Write methods first get a command whose
' parameter set is already declared by a private builder at the end of the class, then fill its
' values from the business object. Every execution turns a SqlException into an
' ExecuteSqlException whose message comes from MergeSqlEParametro, and keeps the original
' exception as the inner one.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor.ParaString

''' <summary>
''' All members are private and are reached only through an IEventoFolhaDePagamentoDAL reference.
''' The caller owns the BancoDeDados connection and must open it before calling any method here.
''' </summary>
Public Class EventoFolhaDePagamentoDALSqlServer
        Implements IEventoFolhaDePagamentoDAL

#Region "Acesso a Dados Customizado"

#Region "Consultar"



#End Region 'Consultar

#End Region 'Acesso a Dados Customizado

#Region "Fachada da Interface"

#Region "Obtenção"

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdContaGerencial As Int32 = 0, Optional ByVal CdEventoFolhaDePagamento As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NmEventoFolhaDePagamento As String = "", Optional ByVal NoTipoEventoFolhaDePagamento As Int32 = 0) As System.Data.Common.DbDataReader Implements IEventoFolhaDePagamentoDAL._consultar

        Dim sqlCommand As String = EventoFolhaDePagamentoDALSQL._consultarSQLSelect(CdContaGerencial, CdEventoFolhaDePagamento, CdPessoaUsuaria, NmEventoFolhaDePagamento, NoTipoEventoFolhaDePagamento)
        Dim cmd As New SqlCommand(sqlCommand, CType(BDados.Conexao, SqlConnection))

        If CdContaGerencial <> 0 Then
            With cmd
                .Parameters.Add("@CdContaGerencial", SqlDbType.Int)
                .Parameters("@CdContaGerencial").Value = CdContaGerencial
            End With
        End If

        If CdEventoFolhaDePagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The name is tested after trimming, so a value of only spaces adds no parameter. When the
        ' name is used, the untrimmed value is what gets bound.
        If NmEventoFolhaDePagamento.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmEventoFolhaDePagamento", SqlDbType.VarChar)
                .Parameters("@NmEventoFolhaDePagamento").Value = NmEventoFolhaDePagamento
            End With
        End If

        If NoTipoEventoFolhaDePagamento <> 0 Then
            With cmd
                .Parameters.Add("@NoTipoEventoFolhaDePagamento", SqlDbType.Int)
                .Parameters("@NoTipoEventoFolhaDePagamento").Value = NoTipoEventoFolhaDePagamento
            End With
        End If

        ' ExecuteReader returns a reader that is still open on the caller's connection. The caller
        ' must close it before running another command on that connection, unless the connection
        ' allows multiple active result sets.
        Try
            Return cmd.ExecuteReader
        Catch myException As SqlException
            ' MergeSqlEParametro gets both the command and the error, so the thrown message can
            ' include the SQL and the parameter values that failed.
            Throw New ExecuteSqlException(
                        MergeSqlEParametro(cmd, myException), myException)
        Catch ex As Exception
            ' Any other exception is rethrown unchanged in type, but Throw ex makes its stack
            ' trace start here.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Looks up one record by the pair event code plus user person code. The ByRef arguments are
    ''' only read, never changed. A zero in either key leaves out that parameter, the same way
    ''' _consultar does.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdEventoFolhaDePagamento As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbDataReader Implements IEventoFolhaDePagamentoDAL._obter

        Dim sqlCommand As String = EventoFolhaDePagamentoDALSQL._obterSQLSelect(CdEventoFolhaDePagamento, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sqlCommand, CType(BDados.Conexao, SqlConnection))

        If CdEventoFolhaDePagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch myException As SqlException
            Throw New ExecuteSqlException(
                        MergeSqlEParametro(cmd, myException), myException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region 'Obtenção

#Region "Inclusão"

    ''' <summary>
    ''' Inserts a record. The command comes from _consultarComandoIncluir with all six parameters
    ''' already declared, and this method fills only their values. Zero codes are stored as NULL,
    ''' not as 0. For example, CdContaGerencial = 0 writes NULL to Cd_ContaGerencial.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO) Implements IEventoFolhaDePagamentoDAL._incluir

        ' VB names are not case-sensitive, so conexao here is the same member as Conexao used
        ' elsewhere.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.conexao)

        With EventoFolhaDePagamentoBO

            If .CdContaGerencial <> 0 Then
                cmd.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
            Else
                cmd.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
            End If

            If .CdEventoFolhaDePagamento <> 0 Then
                cmd.Parameters("@Cd_EventoFolhaDePagamento").Value = .CdEventoFolhaDePagamento
            Else
                cmd.Parameters("@Cd_EventoFolhaDePagamento").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' IsDBNull is true only when the property holds DBNull.Value. Any other value,
            ' including False or 0, is bound as it is.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' Only Nothing becomes NULL. An empty string is stored as an empty string.
            If .NmEventoFolhaDePagamento IsNot Nothing Then
                cmd.Parameters("@Nm_EventoFolhaDePagamento").Value = .NmEventoFolhaDePagamento
            Else
                cmd.Parameters("@Nm_EventoFolhaDePagamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoEventoFolhaDePagamento) Then
                cmd.Parameters("@No_TipoEventoFolhaDePagamento").Value = .NoTipoEventoFolhaDePagamento
            Else
                cmd.Parameters("@No_TipoEventoFolhaDePagamento").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch myException As SqlException
            Throw New ExecuteSqlException(
                        MergeSqlEParametro(cmd, myException), myException)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region 'Inclusão

#Region "Alteração"

    ''' <summary>
    ''' Updates a record with the same six values and the same null mapping as _incluir. If the
    ''' mapping changes in one of the two methods, it must change in the other, or inserted and
    ''' updated rows will store the same input differently.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO) Implements IEventoFolhaDePagamentoDAL._alterar

        Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.conexao)

        With EventoFolhaDePagamentoBO

            If .CdContaGerencial <> 0 Then
                cmd.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
            Else
                cmd.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
            End If

            If .CdEventoFolhaDePagamento <> 0 Then
                cmd.Parameters("@Cd_EventoFolhaDePagamento").Value = .CdEventoFolhaDePagamento
            Else
                cmd.Parameters("@Cd_EventoFolhaDePagamento").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NmEventoFolhaDePagamento IsNot Nothing Then
                cmd.Parameters("@Nm_EventoFolhaDePagamento").Value = .NmEventoFolhaDePagamento
            Else
                cmd.Parameters("@Nm_EventoFolhaDePagamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoEventoFolhaDePagamento) Then
                cmd.Parameters("@No_TipoEventoFolhaDePagamento").Value = .NoTipoEventoFolhaDePagamento
            Else
                cmd.Parameters("@No_TipoEventoFolhaDePagamento").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch myException As SqlException
            Throw New ExecuteSqlException(
                        MergeSqlEParametro(cmd, myException), myException)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region 'Alteração

#Region "Exclusão"

    ''' <summary>
    ''' Deletes by the composite key. Unlike the other methods, the keys are bound without a zero
    ''' check, so a zero key is sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdEventoFolhaDePagamento As Int32, ByRef CdPessoaUsuaria As Int32) Implements IEventoFolhaDePagamentoDAL._excluir

        ' The builder receives the keys but only declares the parameters. Their values are set on
        ' the next two lines.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.conexao, CdEventoFolhaDePagamento, CdPessoaUsuaria)

        cmd.Parameters("@Cd_EventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch myException As SqlException
            Throw New ExecuteSqlException(
                        MergeSqlEParametro(cmd, myException), myException)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region 'Exclusão

#Region "Verificadores de Existência do Registro"

    ''' <summary>
    ''' Reports whether a record with the given keys exists. The check reads the first column of the
    ''' first row returned by the existence query.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdEventoFolhaDePagamento As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements IEventoFolhaDePagamentoDAL._existe

        Dim sqlCommand As String = EventoFolhaDePagamentoDALSQL._existeSQLSelect(CdEventoFolhaDePagamento, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sqlCommand, CType(BDados.Conexao, SqlConnection))
        Dim registro As String

        If CdEventoFolhaDePagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' With no row, ExecuteScalar returns Nothing. VB compares Nothing as equal to an empty
            ' string, so the result is False. A row whose first column is an empty string also
            ' gives False. A NULL column cannot be cast to String and ends in the general catch.
            registro = CType(cmd.ExecuteScalar, String)
            If registro <> String.Empty Then
                Return True
            Else : Return False
            End If
        Catch myException As SqlException
            Throw New ExecuteSqlException(
                        MergeSqlEParametro(cmd, myException), myException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region 'Verificadores de Existência do Registro

#Region "Obtenção de Informações da Estrutura"

    ''' <summary>
    ''' Returns the scalar from the identifier query as an Integer. An empty result set gives
    ''' Nothing from ExecuteScalar, which CType turns into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEventoFolhaDePagamentoDAL._consultarIdentificador

        Dim sqlCommand As String = EventoFolhaDePagamentoDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(sqlCommand, CType(BDados.Conexao, SqlConnection))

        Try
            Return CType(cmd.ExecuteScalar, Integer)
        Catch myException As SqlException
            Throw New ExecuteSqlException(
                        MergeSqlEParametro(cmd, myException), myException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region 'Obtenção de Informações da Estrutura

#Region "Validação de Dados"

#End Region 'Validação de Dados

#Region "Controle de Check Sum para Conformidade com o PAF"

    ''' <summary>
    ''' Reads the stored checksum for one record, with keys bound as in _obter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdEventoFolhaDePagamento As Int32, ByRef CdPessoaUsuaria As Int32) As Int32 Implements IEventoFolhaDePagamentoDAL._obterNoCheckSum

        Dim sqlCommand As String = EventoFolhaDePagamentoDALSQL._obterNoCheckSumSQLSelect(CdEventoFolhaDePagamento, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sqlCommand, CType(BDados.Conexao, SqlConnection))

        If CdEventoFolhaDePagamento <> 0 Then
            With cmd
                .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and once more to convert the value.
            ' Both runs must see the same row. Returning Nothing from an Int32 function yields 0,
            ' so a NULL checksum, a missing row (CInt(Nothing) is 0) and a real checksum of 0 all
            ' come back as 0.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return Nothing
            Else
                Return CInt(cmd.ExecuteScalar)
            End If
        Catch myException As SqlException
            Throw New ExecuteSqlException(
                        MergeSqlEParametro(cmd, myException), myException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the checksum of one record, located by the BO's event and user codes. A zero code
    ''' is sent as NULL, which matches the mapping used by _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO) Implements IEventoFolhaDePagamentoDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With EventoFolhaDePagamentoBO

            If .CdEventoFolhaDePagamento <> 0 Then
                cmd.Parameters("@Cd_EventoFolhaDePagamento").Value = .CdEventoFolhaDePagamento
            Else
                cmd.Parameters("@Cd_EventoFolhaDePagamento").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch myException As SqlException
            Throw New ExecuteSqlException(
                        MergeSqlEParametro(cmd, myException), myException)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update. It has no parameters, so it covers whatever the SQL
    ''' text selects.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IEventoFolhaDePagamentoDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch myException As SqlException
            Throw New ExecuteSqlException(
                        MergeSqlEParametro(cmd, myException), myException)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0, and False for any other
    ''' value. Comparing the Object result with 0 is late-bound and needs Option Strict Off.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IEventoFolhaDePagamentoDAL._validarCheckSumDeTabelaPAF

        Dim sqlCommand As String = EventoFolhaDePagamentoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sqlCommand, CType(BDados.Conexao, SqlConnection))
        Dim retorno As Boolean = False

        Try
            ' If the query needs more than one pass, ExecuteScalar still reads only the first
            ' column of the first row.
            If cmd.ExecuteScalar() = 0 Then
                retorno = True
            End If
            Return retorno
        Catch myException As SqlException
            Throw New ExecuteSqlException(
                        MergeSqlEParametro(cmd, myException), myException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO) As Boolean Implements IEventoFolhaDePagamentoDAL._validarCheckSumDeRegistroPAF

        Dim sqlCommand As String = EventoFolhaDePagamentoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(sqlCommand, CType(BDados.Conexao, SqlConnection))
        ' This starts as False by default, so any scalar other than 0 leaves the result False.
        Dim retorno As Boolean

        With EventoFolhaDePagamentoBO
            If .CdEventoFolhaDePagamento <> 0 Then
                cmd.Parameters.Add("@Cd_EventoFolhaDePagamento", SqlDbType.Int)
                cmd.Parameters("@Cd_EventoFolhaDePagamento").Value = .CdEventoFolhaDePagamento
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
        End With

        Try
            ' This uses the same late-bound comparison with 0 as the table check above.
            If cmd.ExecuteScalar() = 0 Then
                retorno = True
            End If
            Return retorno
        Catch myException As SqlException
            Throw New ExecuteSqlException(
                        MergeSqlEParametro(cmd, myException), myException)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region 'Controle de Check Sum para Conformidade com o PAF

#End Region 'Fachada da Interface

#Region "Fachada da Classe de Comandos"

#Region "Comandos"

    ''' <summary>
    ''' Declares the six insert parameters with their SQL types and source column names, but no
    ''' values. The declared sizes are ignored for the fixed-length Int and Bit types. The name is
    ''' declared as VarChar of 50.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sqlCommand As String = EventoFolhaDePagamentoDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(sqlCommand, CType(conexao, SqlConnection))

        With cmd
            ' Each parameter name must match a placeholder in the text from _consultarSQLInsert,
            ' because _incluir finds each parameter by this exact name.
            .Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
            .Parameters.Add("@Cd_EventoFolhaDePagamento", SqlDbType.Int, 10, "Cd_EventoFolhaDePagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_EventoFolhaDePagamento", SqlDbType.VarChar, 50, "Nm_EventoFolhaDePagamento")
            .Parameters.Add("@No_TipoEventoFolhaDePagamento", SqlDbType.Int, 10, "No_TipoEventoFolhaDePagamento")
        End With

        Return cmd

    End Function

    ''' <summary>
    ''' Declares the same six parameters as the insert builder, for the text from
    ''' _consultarSQLUpdate. _alterar fills them by name in the same way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sqlCommand As String = EventoFolhaDePagamentoDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(sqlCommand, CType(conexao, SqlConnection))

        With cmd
            .Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
            .Parameters.Add("@Cd_EventoFolhaDePagamento", SqlDbType.Int, 10, "Cd_EventoFolhaDePagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_EventoFolhaDePagamento", SqlDbType.VarChar, 50, "Nm_EventoFolhaDePagamento")
            .Parameters.Add("@No_TipoEventoFolhaDePagamento", SqlDbType.Int, 10, "No_TipoEventoFolhaDePagamento")
        End With

        Return cmd

    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the delete text. The key arguments are not used
    ''' here; _excluir assigns the values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdEventoFolhaDePagamento As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbCommand

        Dim sqlCommand As String = EventoFolhaDePagamentoDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(sqlCommand, CType(conexao, SqlConnection))

        With cmd
            .Parameters.Add("@Cd_EventoFolhaDePagamento", SqlDbType.Int, 10, "Cd_EventoFolhaDePagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return cmd

    End Function

    ''' <summary>
    ''' Declares the two key parameters for the per-record checksum update.
    ''' _atualizarCheckSumDeRegistroPAF fills them, turning zero codes into NULL.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sqlCommand As String = EventoFolhaDePagamentoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(sqlCommand, CType(conexao, SqlConnection))

        With cmd
            .Parameters.Add("@Cd_EventoFolhaDePagamento", SqlDbType.Int, 10, "Cd_EventoFolhaDePagamento")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return cmd

    End Function

    ''' <summary>
    ''' Returns the table-level checksum update command with no parameters, since the SQL text takes
    ''' no arguments.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sqlCommand As String = EventoFolhaDePagamentoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(sqlCommand, CType(conexao, SqlConnection))

        Return cmd

    End Function

#End Region 'Comandos

#End Region 'Fachada da Classe de Comandos

End Class
