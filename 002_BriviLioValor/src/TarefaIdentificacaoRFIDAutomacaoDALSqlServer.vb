' Provides SQL Server data access for RFID identification task records, addressed by pump
' automation code, user person code and task identification number. Each public method gets SQL
' text from TarefaIdentificacaoRFIDAutomacaoDALSQL, builds a SqlCommand on the connection held by
' the given BancoDeDados, binds the parameters it needs and runs the command. Queries return an
' open DbDataReader or a scalar, and insert, update and delete run with ExecuteNonQuery. A
' SqlException is wrapped in ExecuteSqlException, with a message built by
' ParaString.MergeSqlEParametro from the command and the error. Filter values go both to the SQL
' builder and to the binding code here, so the conditions that decide which parameters are added
' must agree with the placeholders the builder emits.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Public Class TarefaIdentificacaoRFIDAutomacaoDALSqlServer
    Implements ITarefaIdentificacaoRFIDAutomacaoDAL
#Region "Membros Públicos"
    ''' <summary>
    ''' Consulta a TarefaIdentificacaoRFIDAutomacao existente no banco de dados por parâmetros
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdAutomacaoBomba"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="DsIdentificadorCartao"></param>
    ''' <param name="IcConcluido"></param>
    ''' <param name="NoTarefa"></param>
    ''' <param name="NoTarefaIdentificacaoRFIDAutomacao"></param>
    ''' <returns>DataReader</returns>
    ''' <remarks></remarks>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAutomacaoBomba As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsIdentificadorCartao As String = "", Optional ByVal IcConcluido As Integer = -1, Optional ByVal NoTarefa As Integer = 0, Optional ByVal NoTarefaIdentificacaoRFIDAutomacao As Long = 0) As System.Data.Common.DbDataReader Implements ITarefaIdentificacaoRFIDAutomacaoDAL._consultar

        'Obtém o comando sql e os parâmetros já tipados
        Dim sql As String = TarefaIdentificacaoRFIDAutomacaoDALSQL._consultarSQLSelect(CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao, IcConcluido, NoTarefa, NoTarefaIdentificacaoRFIDAutomacao)
        ' The command runs on the connection of BDados, which must already be open for
        ' ExecuteReader to succeed.
        Dim sqlComando As New SqlClient.SqlCommand(sql, BDados.Conexao)
        'Atribui os valores aos parâmetros
        If CdAutomacaoBomba <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Whitespace-only text counts as absent, but a non-blank value is bound untrimmed. Trim is
        ' called on the argument, so callers must pass a string and not Nothing.
        If DsIdentificadorCartao.Trim <> "" Then
            With sqlComando
                ' No size is given, so the parameter length follows the value that is bound.
                .Parameters.Add("@DsIdentificadorCartao", SqlDbType.VarChar)
                .Parameters("@DsIdentificadorCartao").Value = DsIdentificadorCartao
            End With
        End If
        ' -1 is the absent marker here because 0 is a meaningful filter. For example, 0 binds bit
        ' false and selects unfinished tasks, while 1 binds true.
        If IcConcluido <> -1 Then
            With sqlComando
                .Parameters.Add("@IcConcluido", SqlDbType.Bit)
                .Parameters("@IcConcluido").Value = IcConcluido
            End With
        End If
        If NoTarefa <> Nothing Then
            With sqlComando
                .Parameters.Add("@NoTarefa", SqlDbType.Int)
                .Parameters("@NoTarefa").Value = NoTarefa
            End With
        End If
        ' A Long compared with Nothing is compared with 0, so identification number 0 adds no
        ' parameter.
        If NoTarefaIdentificacaoRFIDAutomacao <> Nothing Then
            With sqlComando
                .Parameters.Add("@NoTarefaIdentificacaoRFIDAutomacao", SqlDbType.BigInt)
                .Parameters("@NoTarefaIdentificacaoRFIDAutomacao").Value = NoTarefaIdentificacaoRFIDAutomacao
            End With
        End If
        'Executa o comando SQL
        Try
            ' The reader is returned still open, and the caller must read it and close it.
            Return sqlComando.ExecuteReader

        Catch ex As SqlClient.SqlException
            ' The wrapped exception carries the SQL text and parameter values, and the original
            ' SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Obtem uma TarefaIdentificacaoRFIDAutomacao do banco de dados
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdAutomacaoBomba"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="NoTarefaIdentificacaoRFIDAutomacao"></param>
    ''' <returns>DataReader</returns>
    ''' <remarks></remarks>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoTarefaIdentificacaoRFIDAutomacao As Long) As System.Data.Common.DbDataReader Implements ITarefaIdentificacaoRFIDAutomacaoDAL._obter
        'Obtém o comando sql e os parametros já tipados
        Dim sql As String = TarefaIdentificacaoRFIDAutomacaoDALSQL._obterSQLSelect(CdAutomacaoBomba, CdPessoaUsuaria, NoTarefaIdentificacaoRFIDAutomacao)
        ' The three key parts are passed ByRef but are only read. Any part equal to 0 is left
        ' unbound, in the same way as in _consultar.
        Dim sqlComando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        'Atribui os valores aos parâmetros
        If CdAutomacaoBomba <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoTarefaIdentificacaoRFIDAutomacao <> Nothing Then
            With sqlComando
                .Parameters.Add("@NoTarefaIdentificacaoRFIDAutomacao", SqlDbType.BigInt)
                .Parameters("@NoTarefaIdentificacaoRFIDAutomacao").Value = NoTarefaIdentificacaoRFIDAutomacao
            End With
        End If
        Try
            ' The open reader is handed to the caller, which reads the matching rows and closes
            ' it.
            Return sqlComando.ExecuteReader

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inclui uma nova TarefaIdentificacaoRFIDAutomacao do banco de dados
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="TarefaIdentificacaoRFIDAutomacaoBO"></param>
    ''' <remarks></remarks>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO) Implements ITarefaIdentificacaoRFIDAutomacaoDAL._incluir
        'Obtém o comando
        Dim sqlComando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao, TarefaIdentificacaoRFIDAutomacaoBO.NoTarefa)

        ' Zero codes and empty text are stored as DBNull and not as 0 or an empty string.
        ' IcConcluido and NoTarefa are tested for DBNull instead.
        With TarefaIdentificacaoRFIDAutomacaoBO
            'Passa os parâmetros para o comando SQL
            If .CdAutomacaoBomba <> Nothing Then
                ' For example, CdAutomacaoBomba = 0 writes NULL into the column, and
                ' CdAutomacaoBomba = 7 writes 7.
                sqlComando.Parameters("@Cd_AutomacaoBomba").Value = .CdAutomacaoBomba
            Else
                sqlComando.Parameters("@Cd_AutomacaoBomba").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' The VB string comparison treats Nothing as equal to String.Empty, so both a Nothing
            ' and an empty card identifier are written as DBNull.
            If .DsIdentificadorCartao <> System.String.Empty Then
                sqlComando.Parameters("@Ds_IdentificadorCartao").Value = TarefaIdentificacaoRFIDAutomacaoBO.DsIdentificadorCartao
            Else
                sqlComando.Parameters("@Ds_IdentificadorCartao").Value = Convert.DBNull
            End If
            ' Only a property value that is itself DBNull.Value takes the null branch. A
            ' completion flag of 0 is written as a real value.
            If Not IsDBNull(.IcConcluido) Then
                sqlComando.Parameters("@Ic_Concluido").Value = .IcConcluido
            Else
                sqlComando.Parameters("@Ic_Concluido").Value = Convert.DBNull
            End If
            ' Unlike the codes, NoTarefa = 0 is written as 0 and not as NULL. The same NoTarefa
            ' was already given to the insert SQL builder when the command was created.
            If Not IsDBNull(.NoTarefa) Then
                sqlComando.Parameters("@No_Tarefa").Value = TarefaIdentificacaoRFIDAutomacaoBO.NoTarefa
            Else
                sqlComando.Parameters("@No_Tarefa").Value = Convert.DBNull
            End If
            ' An identification number of 0 is sent as NULL.
            If .NoTarefaIdentificacaoRFIDAutomacao <> Nothing Then
                sqlComando.Parameters("@No_TarefaIdentificacaoRFIDAutomacao").Value = .NoTarefaIdentificacaoRFIDAutomacao
            Else
                sqlComando.Parameters("@No_TarefaIdentificacaoRFIDAutomacao").Value = Convert.DBNull
            End If
        End With
        'Executa o comando SQL
        Try
            ' The affected-row count is discarded, so an insert that touches no rows raises no
            ' error here.
            sqlComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Altera uma TarefaIdentificacaoRFIDAutomacao no banco de dados
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="TarefaIdentificacaoRFIDAutomacaoBO"></param>
    ''' <remarks></remarks>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO) Implements ITarefaIdentificacaoRFIDAutomacaoDAL._alterar
        'Obtém o comando
        Dim sqlComando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        ' The values are mapped exactly as in _incluir, and all six parameters are always bound.
        ' The update SQL takes no arguments, so the columns that select the row are defined by
        ' _consultarSQLUpdate.
        With TarefaIdentificacaoRFIDAutomacaoBO
            'Passa os parâmetros para o comando SQL
            If .CdAutomacaoBomba <> Nothing Then
                sqlComando.Parameters("@Cd_AutomacaoBomba").Value = .CdAutomacaoBomba
            Else
                sqlComando.Parameters("@Cd_AutomacaoBomba").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                sqlComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsIdentificadorCartao <> System.String.Empty Then
                sqlComando.Parameters("@Ds_IdentificadorCartao").Value = .DsIdentificadorCartao
            Else
                sqlComando.Parameters("@Ds_IdentificadorCartao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcConcluido) Then
                sqlComando.Parameters("@Ic_Concluido").Value = .IcConcluido
            Else
                sqlComando.Parameters("@Ic_Concluido").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTarefa) Then
                sqlComando.Parameters("@No_Tarefa").Value = .NoTarefa
            Else
                sqlComando.Parameters("@No_Tarefa").Value = Convert.DBNull
            End If
            If .NoTarefaIdentificacaoRFIDAutomacao <> Nothing Then
                sqlComando.Parameters("@No_TarefaIdentificacaoRFIDAutomacao").Value = .NoTarefaIdentificacaoRFIDAutomacao
            Else
                sqlComando.Parameters("@No_TarefaIdentificacaoRFIDAutomacao").Value = Convert.DBNull
            End If
        End With

        'Executa o comando SQL
        Try
            ' The affected-row count is discarded, so updating a row that does not exist completes
            ' without an error.
            sqlComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma TarefaIdentificacaoRFIDAutomacao do banco de dados
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdAutomacaoBomba"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="NoTarefaIdentificacaoRFIDAutomacao"></param>
    ''' <remarks></remarks>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoTarefaIdentificacaoRFIDAutomacao As Long) Implements ITarefaIdentificacaoRFIDAutomacaoDAL._excluir
        'Obtém o comando
        Dim sqlComando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdAutomacaoBomba, CdPessoaUsuaria, NoTarefaIdentificacaoRFIDAutomacao)

        'Passa os parâmetros para o comando SQL
        sqlComando.Parameters("@Cd_AutomacaoBomba").Value = CdAutomacaoBomba
        ' The key values are bound directly, without the zero-to-NULL mapping used by insert and
        ' update, so a 0 is sent as 0. The three values given to _consultarComandoExcluir are not
        ' used by it; the values bound here are the ones that reach the command.
        sqlComando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        ' The Long identification number is bound to a BigInt parameter.
        sqlComando.Parameters("@No_TarefaIdentificacaoRFIDAutomacao").Value = NoTarefaIdentificacaoRFIDAutomacao

        'Executa o comando SQL
        Try
            ' As with update, a delete that matches no row completes silently.
            sqlComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Retorna se a TarefaIdentificacaoRFIDAutomacao existe no banco de dados
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdAutomacaoBomba"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="NoTarefaIdentificacaoRFIDAutomacao"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoTarefaIdentificacaoRFIDAutomacao As Long) As Boolean Implements ITarefaIdentificacaoRFIDAutomacaoDAL._existe
        'Obtém o comando
        Dim sql As String = TarefaIdentificacaoRFIDAutomacaoDALSQL._existeSQLSelect(CdAutomacaoBomba, CdPessoaUsuaria, NoTarefaIdentificacaoRFIDAutomacao)
        ' Parameter names here have no underscores, unlike the insert, update and delete commands,
        ' so they must match the placeholders of _existeSQLSelect.
        Dim sqlComando As New SqlClient.SqlCommand(sql, BDados.Conexao)
        ' Zero key parts are left unbound, in the same way as in _consultar and _obter.
        If CdAutomacaoBomba <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoTarefaIdentificacaoRFIDAutomacao <> Nothing Then
            With sqlComando
                .Parameters.Add("@NoTarefaIdentificacaoRFIDAutomacao", SqlDbType.BigInt)
                .Parameters("@NoTarefaIdentificacaoRFIDAutomacao").Value = NoTarefaIdentificacaoRFIDAutomacao
            End With
        End If
        'Executa o comando SQL
        Try
            ' When the query returns no row, ExecuteScalar gives Nothing and CStr turns it into an
            ' empty string. For example, a first column value of 1 gives "1" and True, while no
            ' row gives "" and False.
            Dim Retorno As String = CStr(sqlComando.ExecuteScalar)

            ' An empty string stored in the first column also gives False, the same as a missing
            ' row.
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Retorna o último identificador da TarefaIdentificacaoRFIDAutomacao do banco de dados
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <returns>Long</returns>
    ''' <remarks></remarks>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Long Implements ITarefaIdentificacaoRFIDAutomacaoDAL._consultarIdentificador
        ' No parameters are bound. Any filtering lives entirely in the SQL text.
        Dim sql As String = TarefaIdentificacaoRFIDAutomacaoDALSQL._consultarSQLSelectIdentificador()
        Dim sqlComando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        'Executa o comando SQL
        Try
            ' The first column of the first row is converted to Long. When no row comes back,
            ' ExecuteScalar gives Nothing and CLng(Nothing) gives 0.
            Return CLng(sqlComando.ExecuteScalar)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Retorna o NoCheckSum da TarefaIdentificacaoRFIDAutomacao existente no banco de dados
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdAutomacaoBomba"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="NoTarefaIdentificacaoRFIDAutomacao"></param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoTarefaIdentificacaoRFIDAutomacao As Long) As Integer Implements ITarefaIdentificacaoRFIDAutomacaoDAL._obterNoCheckSum
        'Obtém o comando sql
        Dim sql As String = TarefaIdentificacaoRFIDAutomacaoDALSQL._obterNoCheckSumSQLSelect(CdAutomacaoBomba, CdPessoaUsuaria, NoTarefaIdentificacaoRFIDAutomacao)
        ' Binding follows the same zero-means-absent rule as the other key lookups.
        Dim sqlComando As New SqlClient.SqlCommand(sql, BDados.Conexao)

        'Atribui os valores aos parâmetros
        If CdAutomacaoBomba <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
                .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With sqlComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoTarefaIdentificacaoRFIDAutomacao <> Nothing Then
            With sqlComando
                .Parameters.Add("@NoTarefaIdentificacaoRFIDAutomacao", SqlDbType.BigInt)
                .Parameters("@NoTarefaIdentificacaoRFIDAutomacao").Value = NoTarefaIdentificacaoRFIDAutomacao
            End With
        End If
        Try
            ' The query runs once for the DBNull check and a second time to read the value.
            If IsDBNull(sqlComando.ExecuteScalar) Then
                ' Nothing returned from an Integer function becomes 0. When no row comes back,
                ' ExecuteScalar gives Nothing, which is not DBNull, and CInt(Nothing) is also 0. A
                ' NULL checksum, a missing row and a real checksum of 0 therefore all return 0.
                Return Nothing
            Else
                Return CInt(sqlComando.ExecuteScalar)
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Membros Privados"
    ''' <summary>
    ''' Builds the insert command with all six column parameters declared but not yet valued, and
    ''' _incluir fills them. NoTarefa is the only value that reaches the SQL builder.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection, ByVal NoTarefa As Integer) As System.Data.Common.DbCommand
        'Obtém o comando sql com as variáveis convertidas
        Dim sql As String = TarefaIdentificacaoRFIDAutomacaoDALSQL._consultarSQLInsert(NoTarefa)
        'Obtém o comando
        Dim sqlComando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        'Descreve os parâmetros do comando SQL e anexa ao comando
        With sqlComando
            ' Each parameter also records its source column name, for use when the command is
            ' driven from a DataRow.
            .Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int, 10, "Cd_AutomacaoBomba")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' The card identifier is declared as VarChar of size 16, so a longer value is cut to
            ' that length when sent.
            .Parameters.Add("@Ds_IdentificadorCartao", SqlDbType.VarChar, 16, "Ds_IdentificadorCartao")
            .Parameters.Add("@Ic_Concluido", SqlDbType.Bit, 6, "Ic_Concluido")
            .Parameters.Add("@No_Tarefa", SqlDbType.Int, 10, "No_Tarefa")
            ' The sizes given for Int, Bit and BigInt do not change the fixed storage of those
            ' types.
            .Parameters.Add("@No_TarefaIdentificacaoRFIDAutomacao", SqlDbType.BigInt, 15, "No_TarefaIdentificacaoRFIDAutomacao")
        End With

        Return sqlComando
    End Function

    ''' <summary>
    ''' Declares the same six parameters as the insert command, in the same order, so that _alterar
    ''' can fill them with the same code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        'Obtém o comando sql
        Dim sql As String = TarefaIdentificacaoRFIDAutomacaoDALSQL._consultarSQLUpdate()
        'Obtém o comando
        Dim sqlComando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        'Descreve os parâmetros do comando SQL e anexa ao comando
        With sqlComando
            .Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int, 10, "Cd_AutomacaoBomba")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_IdentificadorCartao", SqlDbType.VarChar, 16, "Ds_IdentificadorCartao")
            .Parameters.Add("@Ic_Concluido", SqlDbType.Bit, 6, "Ic_Concluido")
            .Parameters.Add("@No_Tarefa", SqlDbType.Int, 10, "No_Tarefa")
            .Parameters.Add("@No_TarefaIdentificacaoRFIDAutomacao", SqlDbType.BigInt, 15, "No_TarefaIdentificacaoRFIDAutomacao")
        End With

        Return sqlComando
    End Function

    ''' <summary>
    ''' Declares only the three key parameters. The key arguments are not used here, and the values
    ''' are bound afterwards by _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoTarefaIdentificacaoRFIDAutomacao As String) As System.Data.Common.DbCommand
        'Obtém o comando sql
        Dim sql As String = TarefaIdentificacaoRFIDAutomacaoDALSQL._consultarSQLDelete()
        'Obtém o comando
        Dim sqlComando As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

        'Descreve os parâmetros do comando SQL e anexa ao comando
        With sqlComando
            ' These names use underscores, matching the placeholders expected from
            ' _consultarSQLDelete.
            .Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int, 10, "Cd_AutomacaoBomba")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@No_TarefaIdentificacaoRFIDAutomacao", SqlDbType.BigInt, 15, "No_TarefaIdentificacaoRFIDAutomacao")
        End With

        Return sqlComando
    End Function
#End Region
End Class
