' Reads and writes expense item rows in SQL Server through the IItemDespesaDAL contract, using SQL
' text taken from ItemDespesaDALSQL and commands bound to the connection held by the BancoDeDados
' argument. Query methods add one integer parameter for each key argument that is not zero.
' Insert, update, delete and checksum writes build a command with a fixed parameter list in a
' helper and then fill its values from an ItemDespesaBO or from the keys. Every method wraps a
' SqlException in ExecuteSqlException, with text from ParaString.MergeSqlEParametro, and keeps the
' original as the inner exception. Callers supply the connection, and none of these methods opens
' or closes it.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Public Class ItemDespesaDALSqlServer
    Implements IItemDespesaDAL

    ''' <summary>
    ''' Runs the filtered select and hands back the open reader, which the caller must read and
    ''' close. A zero argument acts as "no filter": it gets no parameter, so the SQL text built from
    ''' the same three values must not refer to that placeholder, or the server rejects it as an
    ''' undeclared variable.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdSeqDespesa As Integer = 0, Optional NoItemDespesa As Integer = 0) As DbDataReader Implements IItemDespesaDAL._consultar

        Dim sSQL As String = ItemDespesaDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)

        Dim command As New SqlClient.SqlCommand(sSQL, BDados.Conexao)

        ' For an Integer, Nothing is 0, so this test means "not zero". For example,
        ' CdPessoaUsuaria = 7 adds @CdPessoaUsuaria = 7, while CdSeqDespesa = 0 adds no
        ' @CdSeqDespesa parameter at all.
        If CdPessoaUsuaria <> Nothing Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSeqDespesa <> Nothing Then
            With command
                .Parameters.Add("@CdSeqDespesa", SqlDbType.Int)
                .Parameters("@CdSeqDespesa").Value = CdSeqDespesa
            End With
        End If

        If NoItemDespesa <> Nothing Then
            With command
                .Parameters.Add("@NoItemDespesa", SqlDbType.Int)
                .Parameters("@NoItemDespesa").Value = NoItemDespesa
            End With
        End If

        Try

            Return command.ExecuteReader


        Catch sqlEx As SqlException
            ' The merged message carries both the command and the server error, so the failing
            ' statement and its values reach the caller. The original SqlException stays as the
            ' inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)

        Catch Ex As Exception
            Throw Ex

        End Try

    End Function

    ''' <summary>
    ''' Works like _consultar, but with the single-record select text. The three keys are still
    ''' applied only when they are not zero.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) As DbDataReader Implements IItemDespesaDAL._obter

        Dim sSQL As String = ItemDespesaDALSQL._obterSQLSelect(CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)

        Dim command As New SqlClient.SqlCommand(sSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSeqDespesa <> Nothing Then
            With command
                .Parameters.Add("@CdSeqDespesa", SqlDbType.Int)
                .Parameters("@CdSeqDespesa").Value = CdSeqDespesa
            End With
        End If

        If NoItemDespesa <> Nothing Then
            With command
                .Parameters.Add("@NoItemDespesa", SqlDbType.Int)
                .Parameters("@NoItemDespesa").Value = NoItemDespesa
            End With
        End If

        Try

            Return command.ExecuteReader


        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)

        Catch Ex As Exception
            Throw Ex

        End Try

    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemDespesaBO As ItemDespesaBO) Implements IItemDespesaDAL._incluir

        With BDados
            ' The helper has already declared all seven parameters by name, so the assignments
            ' below only set values. A name typed differently here would raise an error because
            ' the parameter is not in the collection.
            Dim command As DbCommand = _consultarComandoIncluir(.Conexao)
            With ItemDespesaBO
                If .CdCentroDeResultado <> Nothing Then
                    command.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado
                Else
                    command.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
                End If
                If .CdContaGerencial <> Nothing Then
                    command.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
                Else
                    command.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> Nothing Then
                    command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .CdSeqDespesa <> Nothing Then
                    command.Parameters("@Cd_SeqDespesa").Value = .CdSeqDespesa
                Else
                    command.Parameters("@Cd_SeqDespesa").Value = Convert.DBNull
                End If
                ' Only Nothing becomes NULL here. An empty string is sent as an empty string.
                If .NmHistoricoComplementar IsNot Nothing Then
                    command.Parameters("@Nm_HistoricoComplementar").Value = .NmHistoricoComplementar
                Else
                    command.Parameters("@Nm_HistoricoComplementar").Value = Convert.DBNull
                End If
                If .NoItemDespesa <> Nothing Then
                    command.Parameters("@No_ItemDespesa").Value = .NoItemDespesa
                Else
                    command.Parameters("@No_ItemDespesa").Value = Convert.DBNull
                End If
                ' The amount is sent as it is unless it already holds DBNull. Unlike the integer
                ' codes, a zero amount is written as 0, not NULL.
                If Not IsDBNull(.VlLancamento) Then
                    command.Parameters("@Vl_Lancamento").Value = .VlLancamento
                Else
                    command.Parameters("@Vl_Lancamento").Value = Convert.DBNull
                End If
            End With
            Try
                command.ExecuteNonQuery()
            Catch sqlEx As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)
            Catch Ex As Exception
                Throw Ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Mirrors _incluir with the same value mapping but runs the update text. The key fields
    ''' therefore follow the same zero-to-NULL rule, so an item with a zero key would be matched
    ''' against NULL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemDespesaBO As ItemDespesaBO) Implements IItemDespesaDAL._alterar

        With BDados
            Dim command As DbCommand = _consultarComandoAtualizar(.Conexao)
            With ItemDespesaBO
                If .CdCentroDeResultado <> Nothing Then
                    command.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado
                Else
                    command.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
                End If
                If .CdContaGerencial <> Nothing Then
                    command.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
                Else
                    command.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> Nothing Then
                    command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .CdSeqDespesa <> Nothing Then
                    command.Parameters("@Cd_SeqDespesa").Value = .CdSeqDespesa
                Else
                    command.Parameters("@Cd_SeqDespesa").Value = Convert.DBNull
                End If
                If .NmHistoricoComplementar IsNot Nothing Then
                    command.Parameters("@Nm_HistoricoComplementar").Value = .NmHistoricoComplementar
                Else
                    command.Parameters("@Nm_HistoricoComplementar").Value = Convert.DBNull
                End If
                If .NoItemDespesa <> Nothing Then
                    command.Parameters("@No_ItemDespesa").Value = .NoItemDespesa
                Else
                    command.Parameters("@No_ItemDespesa").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlLancamento) Then
                    command.Parameters("@Vl_Lancamento").Value = .VlLancamento
                Else
                    command.Parameters("@Vl_Lancamento").Value = Convert.DBNull
                End If
            End With
            Try
                command.ExecuteNonQuery()
            Catch sqlEx As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)
            Catch Ex As Exception
                Throw Ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes by the three keys. These values are assigned directly, without the zero-to-NULL rule
    ''' used in _incluir, so a zero key is sent as 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) Implements IItemDespesaDAL._excluir

        With BDados
            Dim command As DbCommand = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)
            command.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            command.Parameters("@Cd_SeqDespesa").Value = CdSeqDespesa
            command.Parameters("@No_ItemDespesa").Value = NoItemDespesa
            Try
                command.ExecuteNonQuery()
            Catch sqlEx As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)
            Catch Ex As Exception
                Throw Ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value. The scalar is read as a
    ''' String. When no row comes back, ExecuteScalar gives Nothing, and VB string comparison treats
    ''' Nothing as equal to String.Empty, so the result is False. A value such as 5 becomes "5" and
    ''' yields True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) As Boolean Implements IItemDespesaDAL._existe

        Dim sSQL As String = ItemDespesaDALSQL._existeSQLSelect(CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)

        Dim command As New SqlClient.SqlCommand(sSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSeqDespesa <> Nothing Then
            With command
                .Parameters.Add("@CdSeqDespesa", SqlDbType.Int)
                .Parameters("@CdSeqDespesa").Value = CdSeqDespesa
            End With
        End If

        If NoItemDespesa <> Nothing Then
            With command
                .Parameters.Add("@NoItemDespesa", SqlDbType.Int)
                .Parameters("@NoItemDespesa").Value = NoItemDespesa
            End With
        End If

        Dim retorno As String

        Try

            retorno = command.ExecuteScalar
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)

        Catch Ex As Exception
            Throw Ex

        End Try

    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and converts its scalar to Integer through
    ''' implicit conversion. An empty result (Nothing) becomes 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IItemDespesaDAL._consultarIdentificador

        Dim sSQL As String = ItemDespesaDALSQL._consultarSQLSelectIdentificador
        Dim command As New SqlClient.SqlCommand(sSQL, BDados.Conexao)

        Try
            Return command.ExecuteScalar

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Fetches a stored checksum number for one item, using the same zero-means-omitted parameter
    ''' rule as the other selects.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) As Integer Implements IItemDespesaDAL._obterNoCheckSum

        Dim sSQL As String = ItemDespesaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)

        Dim command As New SqlClient.SqlCommand(sSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSeqDespesa <> Nothing Then
            With command
                .Parameters.Add("@CdSeqDespesa", SqlDbType.Int)
                .Parameters("@CdSeqDespesa").Value = CdSeqDespesa
            End With
        End If

        If NoItemDespesa <> Nothing Then
            With command
                .Parameters.Add("@NoItemDespesa", SqlDbType.Int)
                .Parameters("@NoItemDespesa").Value = NoItemDespesa
            End With
        End If

        Try

            ' The query runs once to test for DBNull and again to return the value, so it reaches
            ' the server twice when the value is present. Both DBNull and an empty result
            ' (Nothing) end up as 0 in the Integer return.
            If IsDBNull(command.ExecuteScalar) Then
                Return Nothing
            End If
            Return command.ExecuteScalar

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)

        Catch Ex As Exception
            Throw Ex

        End Try

    End Function

    ''' <summary>
    ''' Recomputes the stored checksum of one item row. Only the sequence and item number are bound;
    ''' CdPessoaUsuaria is not part of this command. A zero in either field is sent as DBNull.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemDespesaBO As ItemDespesaBO) Implements IItemDespesaDAL._atualizarCheckSumDeRegistroPAF

        With BDados
            Dim command As DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)
            With ItemDespesaBO
                If .CdSeqDespesa <> Nothing Then
                    command.Parameters("@Cd_SeqDespesa").Value = .CdSeqDespesa
                Else
                    command.Parameters("@Cd_SeqDespesa").Value = Convert.DBNull
                End If
                If .NoItemDespesa <> Nothing Then
                    command.Parameters("@No_ItemDespesa").Value = .NoItemDespesa
                Else
                    command.Parameters("@No_ItemDespesa").Value = Convert.DBNull
                End If
            End With
            Try
                command.ExecuteNonQuery()
            Catch sqlEx As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)
            Catch Ex As Exception
                Throw Ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Refreshes the table-level checksum. The statement takes no parameters, so it acts on
    ''' whatever scope the SQL text defines.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IItemDespesaDAL._atualizarCheckSumDeTabelaPAF

        With BDados
            Dim command As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
            Try
                command.ExecuteNonQuery()
            Catch sqlEx As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)
            Catch Ex As Exception
                Throw Ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Treats the table checksum as valid only when the check query returns 0. Any other number,
    ''' such as 3, gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IItemDespesaDAL._validarCheckSumDeTabelaPAF

        Dim sSQL As String = ItemDespesaDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim command As New SqlClient.SqlCommand(sSQL, BDados.Conexao)
        Dim result As Boolean = False
        Try
            ' The comparison of the scalar Object with 0 relies on late-bound VB comparison, which
            ' converts the returned value to a number before comparing.
            If command.ExecuteScalar = 0 Then
                result = True
            End If
            Return result

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Validates one row's checksum with the same rule as the table check: a scalar of 0 means
    ''' valid. The two key parameters are declared inline here, not by a helper, and use the
    ''' underscore names of the write commands.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemDespesaBO As ItemDespesaBO) As Boolean Implements IItemDespesaDAL._validarCheckSumDeRegistroPAF

        Dim sSQL As String = ItemDespesaDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim command As New SqlClient.SqlCommand(sSQL, BDados.Conexao)
        command.Parameters.Add("@Cd_SeqDespesa", SqlDbType.Int, 10, "Cd_SeqDespesa")
        command.Parameters.Add("@No_ItemDespesa", SqlDbType.Int, 10, "No_ItemDespesa")

        With ItemDespesaBO
            If .CdSeqDespesa <> Nothing Then
                command.Parameters("@Cd_SeqDespesa").Value = .CdSeqDespesa
            Else
                command.Parameters("@Cd_SeqDespesa").Value = Convert.DBNull
            End If
            If .NoItemDespesa <> Nothing Then
                command.Parameters("@No_ItemDespesa").Value = .NoItemDespesa
            Else
                command.Parameters("@No_ItemDespesa").Value = Convert.DBNull
            End If
        End With

        ' With no initializer a Boolean starts as False, so every scalar other than 0 returns
        ' False.
        Dim result As Boolean
        Try

            If command.ExecuteScalar = 0 Then
                result = True
            End If
            Return result

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)

        Catch Ex As Exception
            Throw Ex

        End Try

    End Function

    ''' <summary>
    ''' Returns a scalar for one person and expense, implicitly converted to Integer. Unlike the
    ''' other selects, both parameters are always added, so a zero argument is sent as 0 and the SQL
    ''' text must always declare both placeholders.
    ''' </summary>
    Private Function _obeterNoItemDespesa(BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdSeqDespesa As Integer) As Integer Implements IItemDespesaDAL._obeterNoItemDespesa
        Dim sSQL As String = ItemDespesaDALSQL._obeterNoItemDespesa(CdPessoaUsuaria, CdSeqDespesa)
        Dim command As New SqlClient.SqlCommand(sSQL, BDados.Conexao)
        With command
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With command
            .Parameters.Add("@CdSeqDespesa", SqlDbType.Int)
            .Parameters("@CdSeqDespesa").Value = CdSeqDespesa
        End With
        Try
            Return command.ExecuteScalar
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, sqlEx), sqlEx)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with all seven parameters declared but without values. The caller
    ''' assigns every value before running it. The source-column names only matter when a data
    ''' adapter uses the command, since here values are assigned directly.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ItemDespesaDALSQL._consultarSQLInsert
        Dim command As New SqlClient.SqlCommand(sql, conexao)
        command.Parameters.Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
        command.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
        command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        command.Parameters.Add("@Cd_SeqDespesa", SqlDbType.Int, 10, "Cd_SeqDespesa")
        ' The history text is sized at 200 characters, and a longer value is cut to that size when
        ' sent.
        command.Parameters.Add("@Nm_HistoricoComplementar", SqlDbType.VarChar, 200, "Nm_HistoricoComplementar")
        command.Parameters.Add("@No_ItemDespesa", SqlDbType.Int, 10, "No_ItemDespesa")
        ' For Decimal the size argument does not set precision or scale. Those come from the value
        ' assigned.
        command.Parameters.Add("@Vl_Lancamento", SqlDbType.Decimal, 15, "Vl_Lancamento")
        Return command
    End Function

    ''' <summary>
    ''' Same parameter set as the insert builder, paired with the update text. _alterar depends on
    ''' these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ItemDespesaDALSQL._consultarSQLUpdate
        Dim command As New SqlClient.SqlCommand(sql, conexao)
        command.Parameters.Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
        command.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
        command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        command.Parameters.Add("@Cd_SeqDespesa", SqlDbType.Int, 10, "Cd_SeqDespesa")
        command.Parameters.Add("@Nm_HistoricoComplementar", SqlDbType.VarChar, 200, "Nm_HistoricoComplementar")
        command.Parameters.Add("@No_ItemDespesa", SqlDbType.Int, 10, "No_ItemDespesa")
        command.Parameters.Add("@Vl_Lancamento", SqlDbType.Decimal, 15, "Vl_Lancamento")
        Return command
    End Function

    ''' <summary>
    ''' Declares only the three key parameters, and _excluir fills them after this returns. The key
    ''' arguments passed in are not used while building the command.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdSeqDespesa As Integer, ByRef NoItemDespesa As Integer) As DbCommand
        Dim sql As String = ItemDespesaDALSQL._consultarSQLDelete
        Dim command As New SqlClient.SqlCommand(sql, conexao)
        command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        command.Parameters.Add("@Cd_SeqDespesa", SqlDbType.Int, 10, "Cd_SeqDespesa")
        command.Parameters.Add("@No_ItemDespesa", SqlDbType.Int, 10, "No_ItemDespesa")
        Return command
    End Function

    ''' <summary>
    ''' Declares the two key parameters that the per-row checksum update needs. They must match the
    ''' names _atualizarCheckSumDeRegistroPAF assigns.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ItemDespesaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim command As New SqlClient.SqlCommand(sql, conexao)
        command.Parameters.Add("@Cd_SeqDespesa", SqlDbType.Int, 10, "Cd_SeqDespesa")
        command.Parameters.Add("@No_ItemDespesa", SqlDbType.Int, 10, "No_ItemDespesa")
        Return command
    End Function

    ''' <summary>
    ''' Wraps the table checksum update text in a command with no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ItemDespesaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim command As New SqlClient.SqlCommand(sql, conexao)
        Return command
    End Function

End Class
