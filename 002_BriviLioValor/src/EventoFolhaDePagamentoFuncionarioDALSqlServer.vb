' Data access for payroll-event-per-employee records on SQL Server, run over the connection held
' by the BancoDeDados passed into every method. SQL text comes from
' EventoFolhaDePagamentoFuncionarioDALSQL; each method wraps it in a SqlCommand, binds Integer
' parameters and executes it as a reader, a scalar or a non-query. Inserts, updates, deletes and
' the per-record checksum update use command factories from the lower region that declare
' parameters without values; the public-facing method then fills every value before executing.
' Throughout, an Integer of 0 counts as "not supplied", and every SqlException is rethrown as
' ExecuteSqlException built from the command and the original error.
Imports BriviLio.Valor.Comum

''' <summary>
''' Implements IEventoFolhaDePagamentoFuncionarioDAL with private members, so callers reach these
''' methods only through the interface. The class holds no fields, and every method works only on
''' the connection it receives.
''' </summary>
Public Class EventoFolhaDePagamentoFuncionarioDALSqlServer
    Implements IEventoFolhaDePagamentoFuncionarioDAL

#Region "MÉTODOS"

    Private Function _consultar(ByRef BDados As BancoDeDados,
                            Optional ByVal CdContaAReceber As Integer = Nothing,
                            Optional ByVal CdContaGerencial As Integer = Nothing,
                            Optional ByVal CdEventoFolhaDePagamento As Integer = Nothing,
                            Optional ByVal CdFolhaDePagamento As Integer = Nothing,
                            Optional ByVal CdFuncionario As Integer = Nothing,
                            Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                            Optional ByVal CdSeqDespesa As Integer = Nothing,
                            Optional ByVal NoItemDespesa As Integer = Nothing,
                            Optional ByVal NoRecebimento As Integer = Nothing) As Common.DbDataReader Implements IEventoFolhaDePagamentoFuncionarioDAL._consultar
        'obter sql para o select
        Dim sql = EventoFolhaDePagamentoFuncionarioDALSQL._consultarSQLSelect(CdContaAReceber, CdContaGerencial, CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa, NoRecebimento)
        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        'adicionar parâmetros
        If CdContaAReceber <> Nothing Then
            ' For an Integer, comparing with Nothing is comparing with 0, so a key whose real
            ' value is 0 is never bound here.
            With comando
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If
        If CdContaGerencial <> Nothing Then
            With comando
                .Parameters.Add("@CdContaGerencial", SqlDbType.Int)
                .Parameters("@CdContaGerencial").Value = CdContaGerencial
            End With
        End If
        If CdEventoFolhaDePagamento <> Nothing Then
            With comando
                .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
            End With
        End If
        If CdFolhaDePagamento <> Nothing Then
            With comando
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If
        If CdFuncionario <> Nothing Then
            With comando
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdSeqDespesa <> Nothing Then
            With comando
                .Parameters.Add("@CdSeqDespesa", SqlDbType.Int)
                .Parameters("@CdSeqDespesa").Value = CdSeqDespesa
            End With
        End If
        If NoItemDespesa <> Nothing Then
            With comando
                .Parameters.Add("@NoItemDespesa", SqlDbType.Int)
                .Parameters("@NoItemDespesa").Value = NoItemDespesa
            End With
        End If
        If NoRecebimento <> Nothing Then
            With comando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        'tentar executar e retornar
        Try
            ' The reader is returned open on the caller's connection. The caller must close it
            ' before that connection is used for another reader.
            Return comando.ExecuteReader()
        Catch ex As SqlClient.SqlException
            ' The command and the SqlException are both handed to the message builder, and the
            ' original stays as the inner exception, so the failing SQL and its parameters travel
            ' with the error.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            ' Non-SQL failures, such as an invalid cast of the connection, are passed on without
            ' wrapping.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one record by its four-part key: event, payroll, employee and user person. As in
    ''' _consultar, a key of 0 is left unbound, so the SQL builder decides how a missing key is
    ''' handled.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                           ByRef CdEventoFolhaDePagamento As Integer,
                           ByRef CdFolhaDePagamento As Integer,
                           ByRef CdFuncionario As Integer,
                           ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader Implements IEventoFolhaDePagamentoFuncionarioDAL._obter
        'obter sql para o select
        Dim sql = EventoFolhaDePagamentoFuncionarioDALSQL._obterSQLSelect(CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)
        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        'adicionar parâmetros
        If CdEventoFolhaDePagamento <> Nothing Then
            ' Parameter names here use the @CdX form, unlike the @Cd_X form of the insert, update
            ' and delete commands. They must match the text from _obterSQLSelect.
            With comando
                .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
            End With
        End If
        If CdFolhaDePagamento <> Nothing Then
            With comando
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If
        If CdFuncionario <> Nothing Then
            With comando
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        'tentar executar e retornar
        Try
            ' The open reader belongs to the caller, who must close it.
            Return comando.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record from the business object, using the prepared command that has all twelve
    ''' parameters declared. Every parameter receives a value, so none is left unset when
    ''' ExecuteNonQuery runs.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                         ByRef EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO) Implements IEventoFolhaDePagamentoFuncionarioDAL._incluir
        'obter comando para a operação direta no banco
        With BDados
            ' The command is created with empty parameter slots. Each slot is filled in the block
            ' below.
            Dim comando = _consultarComandoIncluir(.Conexao)
            'atribuir valores aos parâmetros do comando
            With EventoFolhaDePagamentoFuncionarioBO
                ' Integer codes of 0 are written as NULL. Example: CdContaAReceber = 0 stores NULL
                ' in Cd_ContaAReceber, while 15 stores 15.
                If .CdContaAReceber <> Nothing Then
                    comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
                Else
                    comando.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
                End If
                If .CdContaGerencial <> Nothing Then
                    comando.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
                Else
                    comando.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
                End If
                If .CdEventoFolhaDePagamento <> Nothing Then
                    comando.Parameters("@Cd_EventoFolhaDePagamento").Value = .CdEventoFolhaDePagamento
                Else
                    comando.Parameters("@Cd_EventoFolhaDePagamento").Value = Convert.DBNull
                End If
                If .CdFolhaDePagamento <> Nothing Then
                    comando.Parameters("@Cd_FolhaDePagamento").Value = .CdFolhaDePagamento
                Else
                    comando.Parameters("@Cd_FolhaDePagamento").Value = Convert.DBNull
                End If
                If .CdFuncionario <> Nothing Then
                    comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
                Else
                    comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> Nothing Then
                    comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                ' The flag and the two amounts are tested with IsDBNull rather than against 0, so
                ' a false flag or a 0.00 amount is stored as given, not as NULL.
                If Not IsDBNull(.IcSincronizado) Then
                    comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If .NoRecebimento <> Nothing Then
                    comando.Parameters("@No_Recebimento").Value = .NoRecebimento
                Else
                    comando.Parameters("@No_Recebimento").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlEvento) Then
                    comando.Parameters("@Vl_Evento").Value = .VlEvento
                Else
                    comando.Parameters("@Vl_Evento").Value = Convert.DBNull
                End If

                ' No_ItemDespesa and Cd_SeqDespesa follow the integer rule: 0 becomes NULL.
                If .NoItemDespesa <> Nothing Then
                    comando.Parameters("@No_ItemDespesa").Value = .NoItemDespesa
                Else
                    comando.Parameters("@No_ItemDespesa").Value = Convert.DBNull
                End If

                If .CdSeqDespesa <> Nothing Then
                    comando.Parameters("@Cd_SeqDespesa").Value = .CdSeqDespesa
                Else
                    comando.Parameters("@Cd_SeqDespesa").Value = Convert.DBNull
                End If

                ' Vl_Sistema, like Vl_Evento, is passed through unless it already holds DBNull.
                If Not IsDBNull(.VlSistema) Then
                    comando.Parameters("@Vl_Sistema").Value = .VlSistema
                Else
                    comando.Parameters("@Vl_Sistema").Value = Convert.DBNull
                End If
            End With

            'tentar executar
            Try
                ' ExecuteNonQuery's affected-row count is discarded, so inserting no row raises
                ' nothing here.
                comando.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Updates a record with the same twelve-field mapping as _incluir, applied to the update
    ''' command. Which fields act as the key is set by _consultarSQLUpdate's text.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                         ByRef EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO) Implements IEventoFolhaDePagamentoFuncionarioDAL._alterar
        'obter comando para a operação direta no banco
        With BDados
            ' The update factory declares the same parameter names and types as the insert
            ' factory, so the mapping blocks of the two methods can stay identical.
            Dim comando = _consultarComandoAtualizar(.Conexao)
            'atribuir valores aos parâmetros do comando
            With EventoFolhaDePagamentoFuncionarioBO
                ' Zero codes are again sent as NULL. A key field that is 0 is therefore sent as
                ' NULL in the update too.
                If .CdContaAReceber <> Nothing Then
                    comando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
                Else
                    comando.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
                End If
                If .CdContaGerencial <> Nothing Then
                    comando.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
                Else
                    comando.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
                End If
                If .CdEventoFolhaDePagamento <> Nothing Then
                    comando.Parameters("@Cd_EventoFolhaDePagamento").Value = .CdEventoFolhaDePagamento
                Else
                    comando.Parameters("@Cd_EventoFolhaDePagamento").Value = Convert.DBNull
                End If
                If .CdFolhaDePagamento <> Nothing Then
                    comando.Parameters("@Cd_FolhaDePagamento").Value = .CdFolhaDePagamento
                Else
                    comando.Parameters("@Cd_FolhaDePagamento").Value = Convert.DBNull
                End If
                If .CdFuncionario <> Nothing Then
                    comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
                Else
                    comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> Nothing Then
                    comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                ' The flag and amounts use the DBNull test, so 0 and False are written as real
                ' values.
                If Not IsDBNull(.IcSincronizado) Then
                    comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If .NoRecebimento <> Nothing Then
                    comando.Parameters("@No_Recebimento").Value = .NoRecebimento
                Else
                    comando.Parameters("@No_Recebimento").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlEvento) Then
                    comando.Parameters("@Vl_Evento").Value = .VlEvento
                Else
                    comando.Parameters("@Vl_Evento").Value = Convert.DBNull
                End If

                If .NoItemDespesa <> Nothing Then
                    comando.Parameters("@No_ItemDespesa").Value = .NoItemDespesa
                Else
                    comando.Parameters("@No_ItemDespesa").Value = Convert.DBNull
                End If

                If .CdSeqDespesa <> Nothing Then
                    comando.Parameters("@Cd_SeqDespesa").Value = .CdSeqDespesa
                Else
                    comando.Parameters("@Cd_SeqDespesa").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlSistema) Then
                    comando.Parameters("@Vl_Sistema").Value = .VlSistema
                Else
                    comando.Parameters("@Vl_Sistema").Value = Convert.DBNull
                End If
            End With

            'tentar executar
            Try
                comando.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes one record by its four key codes. Unlike the insert and update, the values are
    ''' assigned as given, so a 0 is sent as 0, not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                         ByRef CdEventoFolhaDePagamento As Integer,
                         ByRef CdFolhaDePagamento As Integer,
                         ByRef CdFuncionario As Integer,
                         ByRef CdPessoaUsuaria As Integer) Implements IEventoFolhaDePagamentoFuncionarioDAL._excluir
        'obter comando para a operação direta no banco
        With BDados
            ' The factory declares the four @Cd_ parameters. The key values are then set just
            ' below.
            Dim comando = _consultarComandoExcluir(.Conexao, CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)
            'atribuir valores aos parâmetros do comando
            comando.Parameters("@Cd_EventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
            ' All four parameters must be assigned before execution. A declared parameter without
            ' a value would make the delete fail.
            comando.Parameters("@Cd_FolhaDePagamento").Value = CdFolhaDePagamento
            comando.Parameters("@Cd_Funcionario").Value = CdFuncionario
            comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            'tentar executar
            Try
                comando.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Checks whether a record exists for the given key, binding only the non-zero codes as in
    ''' _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                            ByRef CdEventoFolhaDePagamento As Integer,
                            ByRef CdFolhaDePagamento As Integer,
                            ByRef CdFuncionario As Integer,
                            ByRef CdPessoaUsuaria As Integer) As Boolean Implements IEventoFolhaDePagamentoFuncionarioDAL._existe
        'obter sql para o select
        Dim sql = EventoFolhaDePagamentoFuncionarioDALSQL._existeSQLSelect(CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)
        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        'adicionar parâmetros
        If CdEventoFolhaDePagamento <> Nothing Then
            ' Same @CdX naming as the selects. It must match the text from _existeSQLSelect.
            With comando
                .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
            End With
        End If
        If CdFolhaDePagamento <> Nothing Then
            With comando
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If
        If CdFuncionario <> Nothing Then
            With comando
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The scalar result is converted to String so that one comparison can decide presence.
        Dim retorno As String

        'executar o comando e retornar o resultado econvertê-lo
        Try
            'executar o comando
            retorno = comando.ExecuteScalar()

            'verificar se existe (visto este expediente do IsDBNull
            If Not retorno = String.Empty Then Return True

            ' A result that compares equal to String.Empty, including no row at all, reports
            ' False. Any other value reports True.
            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value from _consultarSQLSelectIdentificador, converted to Integer. The
    ''' command takes no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IEventoFolhaDePagamentoFuncionarioDAL._consultarIdentificador
        'obter sql para o select
        Dim sql = EventoFolhaDePagamentoFuncionarioDALSQL._consultarSQLSelectIdentificador()
        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        'executar o comando e retornar o resultado econvertê-lo
        Try
            Return comando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum number for one record, binding only the non-zero key codes.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                           ByRef CdEventoFolhaDePagamento As Integer,
                           ByRef CdFolhaDePagamento As Integer,
                           ByRef CdFuncionario As Integer,
                           ByRef CdPessoaUsuaria As Integer) As Integer Implements IEventoFolhaDePagamentoFuncionarioDAL._obterNoCheckSum

        'obter sql para o select
        Dim sql = EventoFolhaDePagamentoFuncionarioDALSQL._obterNoCheckSumSQLSelect(CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)
        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        'adicionar parâmetros
        If CdEventoFolhaDePagamento <> Nothing Then
            ' Same @CdX naming and the same zero-means-absent rule as _obter.
            With comando
                .Parameters.Add("@CdEventoFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdEventoFolhaDePagamento").Value = CdEventoFolhaDePagamento
            End With
        End If
        If CdFolhaDePagamento <> Nothing Then
            With comando
                .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
                .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
            End With
        End If
        If CdFuncionario <> Nothing Then
            With comando
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        'executar o comando e retornar o resultado econvertê-lo
        Try
            'executar o comando
            If IsDBNull(comando.ExecuteScalar()) Then Return 0
            ' A DBNull first result yields 0. Otherwise the command runs a second time, and that
            ' second result, converted to Integer, is returned.
            Return comando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Counts receipts for a user person and an account receivable. Both parameters are always
    ''' bound, even when 0.
    ''' </summary>
    Private Function _obterQtRecebimento(ByRef BDados As BancoDeDados,
                                         ByVal CdPessoaUsuaria As Integer,
                                         ByVal CdContaAReceber As Integer) As Integer Implements IEventoFolhaDePagamentoFuncionarioDAL._obterQtRecebimento

        Dim sql As String

        ' SelectQtRecebimento is used as fixed text, so it must contain both the @CdPessoaUsuaria
        ' and @CdContaAReceber placeholders.
        sql = EventoFolhaDePagamentoFuncionarioDALSQL.SelectQtRecebimento

        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        'Parametros
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With comando
            .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
            .Parameters("@CdContaAReceber").Value = CdContaAReceber
        End With
        Try
            ' The scalar is converted to Integer on return.
            Return comando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a total amount for one payroll of one user person, converted to Decimal from the
    ''' scalar.
    ''' </summary>
    Private Function _obterTotalDaDespesaNoEventoFolhaDePagamentoFuncionario(ByRef BDados As BancoDeDados,
                                                             ByRef CdPessoaUsuaria As Integer,
                                                             ByRef CdFolhaDePagamento As Integer) As Decimal Implements IEventoFolhaDePagamentoFuncionarioDAL._obterTotalDaDespesaNoEventoFolhaDePagamentoFuncionario

        Dim sql As String

        ' The text is fixed, and both parameters below are bound unconditionally.
        sql = EventoFolhaDePagamentoFuncionarioDALSQL.SelectTotalDaDespesaNoEventoFolhaDePagamentoFuncionario

        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        'Parametros
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With comando
            .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
        End With

        Try
            ' The result goes through implicit conversion to Decimal, the declared return type.
            Return comando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the check from ValidarAlteracaoExclusaoDaDespesaSQL and returns its raw scalar as
    ''' Object. Interpreting that value is left to the caller.
    ''' </summary>
    Private Function _validarAlteracaoExclusaoDaDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, Optional ByVal CdFuncionario As Integer = Nothing) As Object Implements IEventoFolhaDePagamentoFuncionarioDAL._validarAlteracaoExclusaoDaDespesa

        Dim sql As String

        ' CdFuncionario goes to the SQL builder as well, so the generated text and the optional
        ' @CdFuncionario parameter below must agree.
        sql = EventoFolhaDePagamentoFuncionarioDALSQL.ValidarAlteracaoExclusaoDaDespesaSQL(CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario)

        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        'Parametros
        With comando
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With comando
            .Parameters.Add("@CdFolhaDePagamento", SqlDbType.Int)
            .Parameters("@CdFolhaDePagamento").Value = CdFolhaDePagamento
        End With

        If Not CdFuncionario = Nothing Then  'Comando de Inclusão não tem Funcionario, trabalhar como nulo
            With comando
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        Try
            ' Returned without conversion, so the caller receives whatever type the query yields.
            Return comando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the stored checksum of one record, identified by the four key fields of the
    ''' business object. No other field of the object is read.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO) Implements IEventoFolhaDePagamentoFuncionarioDAL._atualizarCheckSumDeRegistroPAF
        'obter comando para a operação direta no banco
        With BDados
            ' The factory supplies the four @Cd_ parameters without values.
            Dim comando = _obterComandoCheckSumDeRegistroPAF(.Conexao)
            'atribuir valores aos parâmetros do comando
            With EventoFolhaDePagamentoFuncionarioBO
                ' As in _incluir, a key code of 0 is sent as NULL.
                If .CdEventoFolhaDePagamento <> Nothing Then
                    comando.Parameters("@Cd_EventoFolhaDePagamento").Value = .CdEventoFolhaDePagamento
                Else
                    comando.Parameters("@Cd_EventoFolhaDePagamento").Value = Convert.DBNull
                End If
                If .CdFolhaDePagamento <> Nothing Then
                    comando.Parameters("@Cd_FolhaDePagamento").Value = .CdFolhaDePagamento
                Else
                    comando.Parameters("@Cd_FolhaDePagamento").Value = Convert.DBNull
                End If
                If .CdFuncionario <> Nothing Then
                    comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
                Else
                    comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
                End If
                If .CdPessoaUsuaria <> Nothing Then
                    comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
            End With

            'tentar executar
            Try
                comando.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Recomputes the table-level checksum with a command that carries no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IEventoFolhaDePagamentoFuncionarioDAL._atualizarCheckSumDeTabelaPAF
        'obter comando para a operação direta no banco
        With BDados
            ' The command text comes from _selectUpDateCheckSumDeTabelaPAFSQL, and nothing is
            ' bound before execution.
            Dim comando = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
            'tentar executar
            Try
                comando.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports True only when the validation query returns 0. Example: a result of 0 gives True,
    ''' and a result of 3 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IEventoFolhaDePagamentoFuncionarioDAL._validarCheckSumDeTabelaPAF
        'obter sql para o select
        Dim sql = EventoFolhaDePagamentoFuncionarioDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        'executar o comando e retornar o resultado econvertê-lo
        Dim retorno = False
        Try
            'executar o comando
            If comando.ExecuteScalar() = 0 Then retorno = True
            ' retorno starts as False, so only an exact 0 changes the outcome.
            Return retorno
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO) As Boolean Implements IEventoFolhaDePagamentoFuncionarioDAL._validarCheckSumDeRegistroPAF
        'obter sql para o select
        Dim sql = EventoFolhaDePagamentoFuncionarioDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(BDados.Conexao, SqlClient.SqlConnection))
        'adicionar parâmetros
        With EventoFolhaDePagamentoFuncionarioBO
            ' Parameters.Add returns the new parameter, so its value is set in the same statement.
            If .CdEventoFolhaDePagamento <> Nothing Then
                comando.Parameters.Add("@Cd_EventoFolhaDePagamento", SqlDbType.Int).Value = .CdEventoFolhaDePagamento
            End If
            If .CdFolhaDePagamento <> Nothing Then
                comando.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int).Value = .CdFolhaDePagamento
            End If
            If .CdFuncionario <> Nothing Then
                comando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int).Value = .CdFuncionario
            End If
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = .CdPessoaUsuaria
            End If
        End With
        'executar o comando e retornar o resultado econvertê-lo
        Dim retorno = False
        ' As in the table check, only a scalar equal to 0 yields True.
        Try
            'executar o comando
            If comando.ExecuteScalar() = 0 Then retorno = True
            Return retorno
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region

#Region "FUNÇÕES"

    ''' <summary>
    ''' Factory for the insert command. It declares twelve parameters with no values, and _incluir
    ''' must set every one before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        'obter sql para o insert
        Dim sql = EventoFolhaDePagamentoFuncionarioDALSQL._consultarSQLInsert()
        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))
        'adicionar parâmetros
        comando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        ' The fourth argument sets SourceColumn, which ties each parameter to a column name of the
        ' same spelling without the @.
        comando.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
        comando.Parameters.Add("@Cd_EventoFolhaDePagamento", SqlDbType.Int, 10, "Cd_EventoFolhaDePagamento")
        comando.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        comando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The flag is typed Bit, and the two amounts below are typed Decimal. The rest are Int.
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        comando.Parameters.Add("@Vl_Evento", SqlDbType.Decimal, 15, "Vl_Evento")
        comando.Parameters.Add("@No_ItemDespesa", SqlDbType.Int, 10, "No_ItemDespesa")
        comando.Parameters.Add("@Cd_SeqDespesa", SqlDbType.Int, 10, "Cd_SeqDespesa")
        comando.Parameters.Add("@Vl_Sistema", SqlDbType.Decimal, 15, "Vl_Sistema")
        'retornar o comando
        Return comando
    End Function

    ''' <summary>
    ''' Factory for the update command. Its parameter list must stay the same as the insert
    ''' factory's, because _alterar fills it with the same mapping.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        'obter sql para o update
        Dim sql = EventoFolhaDePagamentoFuncionarioDALSQL._consultarSQLUpdate
        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))
        'adicionar parâmetros
        comando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
        comando.Parameters.Add("@Cd_EventoFolhaDePagamento", SqlDbType.Int, 10, "Cd_EventoFolhaDePagamento")
        comando.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        comando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        comando.Parameters.Add("@Vl_Evento", SqlDbType.Decimal, 15, "Vl_Evento")
        comando.Parameters.Add("@No_ItemDespesa", SqlDbType.Int, 10, "No_ItemDespesa")
        comando.Parameters.Add("@Cd_SeqDespesa", SqlDbType.Int, 10, "Cd_SeqDespesa")
        comando.Parameters.Add("@Vl_Sistema", SqlDbType.Decimal, 15, "Vl_Sistema")
        'retornar o comando
        Return comando
    End Function

    ''' <summary>
    ''' Factory for the delete command. The key arguments are not read here, and _excluir assigns
    ''' the four parameter values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
                                              ByRef CdEventoFolhaDePagamento As Integer,
                                              ByRef CdFolhaDePagamento As Integer,
                                              ByRef CdFuncionario As Integer,
                                              ByRef CdPessoaUsuaria As Integer) As Common.DbCommand
        'obter sql para o delete
        Dim sql = EventoFolhaDePagamentoFuncionarioDALSQL._consultarSQLDelete
        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))
        'adicionar parâmetros
        comando.Parameters.Add("@Cd_EventoFolhaDePagamento", SqlDbType.Int, 10, "Cd_EventoFolhaDePagamento")
        ' Names use the @Cd_X form and must match the text from _consultarSQLDelete.
        comando.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        comando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        'retornar o comando
        Return comando
    End Function

    ''' <summary>
    ''' Factory for the per-record checksum update. It declares only the four key parameters, which
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        'obter sql para o updat
        Dim sql = EventoFolhaDePagamentoFuncionarioDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        'obter um comando para processar a sql
        Dim comando = New SqlClient.SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))
        'adicionar parâmetros
        comando.Parameters.Add("@Cd_EventoFolhaDePagamento", SqlDbType.Int, 10, "Cd_EventoFolhaDePagamento")
        comando.Parameters.Add("@Cd_FolhaDePagamento", SqlDbType.Int, 10, "Cd_FolhaDePagamento")
        comando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        'retornar o comando
        Return comando
    End Function

    ''' <summary>
    ''' Factory for the table-level checksum update. The command is returned with no parameters,
    ''' matching how _atualizarCheckSumDeTabelaPAF executes it directly.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        'obter sql para o updat
        Dim sql = EventoFolhaDePagamentoFuncionarioDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        'obter um comando para processar a sql
        'retornar o comando
        Return New SqlClient.SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))
    End Function

#End Region

End Class
