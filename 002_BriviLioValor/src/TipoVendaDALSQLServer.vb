' Reads and writes sale-type records on SQL Server, implementing ITipoVendaDAL by pairing SQL text
' from TipoVendaDALSQL with SqlCommands on the connection held by BancoDeDados. Query methods turn
' optional filter arguments into typed parameters and hand the caller an open data reader or a
' scalar result. Write methods first get a command from a private builder that declares every
' named parameter, then fill the values from a TipoVendaBO. The checksum methods recompute or
' compare stored checksums per record or for the whole table. Every SqlException is rewrapped as
' ExecuteSqlException, with a message built from the command and the error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Public Class TipoVendaDALSqlServer
    Implements ITipoVendaDAL


#Region "Consultar"
    ''' <summary>
    ''' Zero means "no filter" for the Integer codes and -1 means "no filter" for the bit flags, so
    ''' a filter on CdTipoVenda = 0 or IcAtivo = -1 cannot be expressed. The SQL text is built from
    ''' the same arguments, and SQL Server rejects a placeholder that has no matching parameter, so
    ''' these checks must use the same sentinels as _consultarSQLSelect.
    ''' </summary>
    Private Function ITipoVendaDAL_ConsultarImplementacao(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoVenda As Integer = 0, Optional ByVal IcAtivo As Integer = -1, Optional ByVal IcExigirCliente As Integer = -1, Optional ByVal IcGerarNfNaVenda As Integer = -1, Optional ByVal NoFormaRecebimento As Integer = 0) As Common.DbDataReader Implements ITipoVendaDAL._consultar
        Dim SQL As String = TipoVendaDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTipoVenda, IcAtivo, IcExigirCliente, IcGerarNfNaVenda, NoFormaRecebimento)
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoVenda <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoVenda", SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If
        ' Example: IcAtivo = 1 adds @IcAtivo as Bit 1 and IcAtivo = 0 adds it as Bit 0, while the
        ' default -1 adds nothing.
        If Not IcAtivo = -1 Then
            With Cmd
                .Parameters.Add("@IcAtivo", SqlDbType.Bit)
                .Parameters("@IcAtivo").Value = IcAtivo
            End With
        End If
        If Not IcExigirCliente = -1 Then
            With Cmd
                .Parameters.Add("@IcExigirCliente", SqlDbType.Bit)
                .Parameters("@IcExigirCliente").Value = IcExigirCliente
            End With
        End If
        If Not IcGerarNfNaVenda = -1 Then
            With Cmd
                .Parameters.Add("@IcGerarNfNaVenda", SqlDbType.Bit)
                .Parameters("@IcGerarNfNaVenda").Value = IcGerarNfNaVenda
            End With
        End If
        If NoFormaRecebimento <> 0 Then
            With Cmd
                .Parameters.Add("@NoFormaRecebimento", SqlDbType.Int)
                .Parameters("@NoFormaRecebimento").Value = NoFormaRecebimento
            End With
        End If

        ' The reader is returned still open, so the caller must close it before running another
        ' command on the same connection. Closing the reader does not close the connection,
        ' because no CommandBehavior is passed.
        Try
            Dim Dr As SqlDataReader
            Dr = Cmd.ExecuteReader
            Return Dr
        Catch ex As SqlException
            ' The wrapped message merges the command and its parameters with the SQL error, and
            ' the original SqlException is kept as the inner exception. Other exceptions are
            ' thrown again as the same object.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "ConsultarPorChavePrimaria"
    ''' <summary>
    ''' Fetches a single sale type by the key pair (CdPessoaUsuaria, CdTipoVenda). The ByRef
    ''' arguments are only read, never changed. As in _consultar, a zero key adds no parameter.
    ''' </summary>
    Private Function ITipoVendaDAL_ObterImplementacao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoVenda As Integer) As Common.DbDataReader Implements ITipoVendaDAL._obter
        Dim SQL As String = TipoVendaDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTipoVenda)
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoVenda <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoVenda", SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If

        Try
            Dim Dr As SqlDataReader
            Dr = Cmd.ExecuteReader
            Return Dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "ConsultarTipoVenda"
    ''' <summary>
    ''' Uses the same sentinel rules and parameter names as _consultar but takes its SQL from
    ''' _consultarTipoVendaSQLSelect, so the two methods differ only in the query text they run.
    ''' </summary>
    Private Function ITipoVendaDAL_ConsultarTipoVendaImplementacao(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoVenda As Integer = 0, Optional ByVal IcAtivo As Integer = -1, Optional ByVal IcExigirCliente As Integer = -1, Optional ByVal IcGerarNfNaVenda As Integer = -1, Optional ByVal NoFormaRecebimento As Integer = 0) As Common.DbDataReader Implements ITipoVendaDAL._consultarTipoVenda
        Dim SQL As String = TipoVendaDALSQL._consultarTipoVendaSQLSelect(CdPessoaUsuaria, CdTipoVenda, IcAtivo, IcExigirCliente, IcGerarNfNaVenda, NoFormaRecebimento)
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoVenda <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoVenda", SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If
        If Not IcAtivo = -1 Then
            With Cmd
                .Parameters.Add("@IcAtivo", SqlDbType.Bit)
                .Parameters("@IcAtivo").Value = IcAtivo
            End With
        End If
        If Not IcExigirCliente = -1 Then
            With Cmd
                .Parameters.Add("@IcExigirCliente", SqlDbType.Bit)
                .Parameters("@IcExigirCliente").Value = IcExigirCliente
            End With
        End If
        If Not IcGerarNfNaVenda = -1 Then
            With Cmd
                .Parameters.Add("@IcGerarNfNaVenda", SqlDbType.Bit)
                .Parameters("@IcGerarNfNaVenda").Value = IcGerarNfNaVenda
            End With
        End If
        If NoFormaRecebimento <> 0 Then
            With Cmd
                .Parameters.Add("@NoFormaRecebimento", SqlDbType.Int)
                .Parameters("@NoFormaRecebimento").Value = NoFormaRecebimento
            End With
        End If

        Try
            Dim Dr As SqlDataReader
            Dr = Cmd.ExecuteReader
            Return Dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Incluir"
    Private Sub ITipoVendaDAL_IncluirImplementacao(ByRef BDados As BancoDeDados, ByRef TipoVendaBO As TipoVendaBO) Implements ITipoVendaDAL._incluir
        Dim Cmd As Common.DbCommand
        With BDados
            Cmd = Me._consultarComandoIncluir(BDados.Conexao)
        End With
        With TipoVendaBO
            ' A zero key or a Nothing description is sent as DBNull. For example, CdTipoVenda = 0
            ' makes @Cd_TipoVenda NULL in the insert. The flag fields and NoFormaRecebimento are
            ' sent as they are unless they already hold DBNull.
            If Not .CdPessoaUsuaria = 0 Then : Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria : Else : Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull : End If
            If Not .CdTipoVenda = 0 Then : Cmd.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda : Else : Cmd.Parameters("@Cd_TipoVenda").Value = Convert.DBNull : End If
            If Not .DsTipoVenda Is Nothing Then : Cmd.Parameters("@Ds_TipoVenda").Value = .DsTipoVenda : Else : Cmd.Parameters("@Ds_TipoVenda").Value = Convert.DBNull : End If
            If Not IsDBNull(.IcAtivo) Then : Cmd.Parameters("@Ic_Ativo").Value = .IcAtivo : Else : Cmd.Parameters("@Ic_Ativo").Value = Convert.DBNull : End If
            If Not IsDBNull(.IcExigirCliente) Then : Cmd.Parameters("@Ic_ExigirCliente").Value = .IcExigirCliente : Else : Cmd.Parameters("@Ic_ExigirCliente").Value = Convert.DBNull : End If
            If Not IsDBNull(.IcGerarNfNaVenda) Then : Cmd.Parameters("@Ic_GerarNfNaVenda").Value = .IcGerarNfNaVenda : Else : Cmd.Parameters("@Ic_GerarNfNaVenda").Value = Convert.DBNull : End If
            If Not IsDBNull(.IcSincronizado) Then : Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado : Else : Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull : End If
            If Not IsDBNull(.NoFormaRecebimento) Then : Cmd.Parameters("@No_FormaRecebimento").Value = .NoFormaRecebimento : Else : Cmd.Parameters("@No_FormaRecebimento").Value = Convert.DBNull : End If
        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Alterar"
    Private Sub ITipoVendaDAL_AlterarImplementacao(ByRef BDados As BancoDeDados, ByRef TipoVendaBO As TipoVendaBO) Implements ITipoVendaDAL._alterar
        Dim Cmd As Common.DbCommand
        With BDados
            Cmd = Me._consultarComandoAtualizar(BDados.Conexao)
        End With
        With TipoVendaBO
            ' The mapping must stay in step with the one in the insert method: both commands come
            ' from builders that declare the same eight parameter names.
            If Not .CdPessoaUsuaria = 0 Then : Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria : Else : Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull : End If
            If Not .CdTipoVenda = 0 Then : Cmd.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda : Else : Cmd.Parameters("@Cd_TipoVenda").Value = Convert.DBNull : End If
            If Not .DsTipoVenda Is Nothing Then : Cmd.Parameters("@Ds_TipoVenda").Value = .DsTipoVenda : Else : Cmd.Parameters("@Ds_TipoVenda").Value = Convert.DBNull : End If
            If Not IsDBNull(.IcAtivo) Then : Cmd.Parameters("@Ic_Ativo").Value = .IcAtivo : Else : Cmd.Parameters("@Ic_Ativo").Value = Convert.DBNull : End If
            If Not IsDBNull(.IcExigirCliente) Then : Cmd.Parameters("@Ic_ExigirCliente").Value = .IcExigirCliente : Else : Cmd.Parameters("@Ic_ExigirCliente").Value = Convert.DBNull : End If
            If Not IsDBNull(.IcGerarNfNaVenda) Then : Cmd.Parameters("@Ic_GerarNfNaVenda").Value = .IcGerarNfNaVenda : Else : Cmd.Parameters("@Ic_GerarNfNaVenda").Value = Convert.DBNull : End If
            If Not IsDBNull(.IcSincronizado) Then : Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado : Else : Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull : End If
            If Not IsDBNull(.NoFormaRecebimento) Then : Cmd.Parameters("@No_FormaRecebimento").Value = .NoFormaRecebimento : Else : Cmd.Parameters("@No_FormaRecebimento").Value = Convert.DBNull : End If
        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes by the key pair. Unlike the insert and update, the keys are bound as given with no
    ''' DBNull substitution, so a zero key is sent as 0, not NULL.
    ''' </summary>
    Private Sub ITipoVendaDAL_ExcluirImplementacao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoVenda As Integer) Implements ITipoVendaDAL._excluir
        Dim Cmd As Common.DbCommand
        With BDados
            ' The builder receives the keys but only declares the two parameters; the values are
            ' assigned right after this call.
            Cmd = Me._consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTipoVenda)
        End With
        With Cmd
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_TipoVenda").Value = CdTipoVenda
        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Existe"
    ''' <summary>
    ''' Reports whether a record with the key pair exists by reading the first column of the first
    ''' row as a string. A zero key adds no parameter, matching the argument-driven text from
    ''' _existeSQLSelect.
    ''' </summary>
    Private Function ITipoVendaDAL_ExisteImplementacao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoVenda As Integer) As Boolean Implements ITipoVendaDAL._existe
        Dim SQLString As String = TipoVendaDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTipoVenda)
        Dim Cmd As New SqlCommand(SQLString, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoVenda <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoVenda", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If
        Try
            ' When no row comes back, ExecuteScalar returns Nothing, and VB compares a Nothing
            ' string as equal to String.Empty, so the method returns False. A numeric result such
            ' as 5 converts to "5" and gives True.
            Dim Retorno As String = CType(Cmd.ExecuteScalar(), String)
            If Not Retorno = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "ConsultarIdentificador"
    ''' <summary>
    ''' Runs a parameterless scalar query and returns its value as an Integer. If the query returns
    ''' no row, ExecuteScalar yields Nothing, and CType turns that into 0.
    ''' </summary>
    Private Function ITipoVendaDAL_ConsultarIdentificadorImplementacao(ByRef BDados As BancoDeDados) As Integer Implements ITipoVendaDAL._consultarIdentificador
        Dim SQLString As String = TipoVendaDALSQL._consultarSQLSelectIdentificador()
        Dim Cmd As New SqlCommand(SQLString, BDados.Conexao)

        Try
            Dim valor As Integer
            valor = CType(Cmd.ExecuteScalar(), Integer)
            Return valor
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "CheckSum"

    ''' <summary>
    ''' Reads the stored checksum for one key pair, with the same zero-means-absent parameter rule
    ''' as the lookups above.
    ''' </summary>
    Private Function ITipoVendaDAL_ObterNoCheckSumImplementacao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoVenda As Integer) As Integer Implements ITipoVendaDAL._obterNoCheckSum
        Dim SQL As String = TipoVendaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoVenda)
        Dim Cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoVenda <> 0 Then
            With Cmd
                .Parameters.Add("@CdTipoVenda", SqlDbType.Int)
                .Parameters("@CdTipoVenda").Value = CdTipoVenda
            End With
        End If

        Try
            ' The scalar query runs twice, once to test for DBNull and once to read the value, so
            ' a NULL checksum returns 0. No row also ends as 0: Nothing is not DBNull, and
            ' CType(Nothing, Integer) is 0.
            If IsDBNull(Cmd.ExecuteScalar) = True Then
                Return 0
            Else
                Return CType(Cmd.ExecuteScalar(), Integer)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the checksum of one record. The builder declares only the two key parameters, and
    ''' a zero key is sent as NULL, as in the insert.
    ''' </summary>
    Private Sub ITipoVendaDAL_AtualizarCheckSumDeRegistroPAFImplementacao(ByRef BDados As BancoDeDados, ByRef TipoVendaBO As TipoVendaBO) Implements ITipoVendaDAL._atualizarCheckSumDeRegistroPAF
        Dim Cmd As Common.DbCommand
        With BDados
            Cmd = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        End With
        With TipoVendaBO
            If Not .CdPessoaUsuaria = 0 Then : Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria : Else : Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull : End If
            If Not .CdTipoVenda = 0 Then : Cmd.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda : Else : Cmd.Parameters("@Cd_TipoVenda").Value = Convert.DBNull : End If
        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the table-level checksum. The command has no parameters, so it always targets the
    ''' whole table.
    ''' </summary>
    Private Sub ITipoVendaDAL_AtualizarCheckSumDeTabelaPAFImplementacao(ByRef BDados As BancoDeDados) Implements ITipoVendaDAL._atualizarCheckSumDeTabelaPAF
        Dim Cmd As Common.DbCommand
        With BDados
            Cmd = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0, and False for any other
    ''' number. For example, a result of 0 gives True and a result of 3 gives False.
    ''' </summary>
    Private Function ITipoVendaDAL_ValidarCheckSumDeTabelaPAFImplementacao(ByRef BDados As BancoDeDados) As Boolean Implements ITipoVendaDAL._validarCheckSumDeTabelaPAF
        Dim SQLString As String = TipoVendaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Cmd As New SqlCommand(SQLString, BDados.Conexao)
        Dim Retorno As Boolean = False
        Try
            ' The scalar is an Object compared with an Integer, so VB compares them late-bound at
            ' run time rather than checking the types at compile time.
            If Cmd.ExecuteScalar = CType(0, Integer) Then
                Retorno = True
            End If
            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates the checksum of one record. The parameters are added inline here with underscore
    ''' names, because this command does not come from a builder. A zero key adds no parameter at
    ''' all, so the text from _selectValidarCheckSumDeRegistroPAFSQL must match that choice.
    ''' </summary>
    Private Function ITipoVendaDAL_ValidarCheckSumDeRegistroPAFImplementacao(ByRef BDados As BancoDeDados, ByRef TipoVendaBO As TipoVendaBO) As Boolean Implements ITipoVendaDAL._validarCheckSumDeRegistroPAF
        Dim SQLString As String = TipoVendaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Cmd As New SqlCommand(SQLString, BDados.Conexao)
        With TipoVendaBO
            If Not .CdPessoaUsuaria = 0 Then : Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = .CdPessoaUsuaria : End If
            If Not .CdTipoVenda = 0 Then : Cmd.Parameters.Add("@Cd_TipoVenda", SqlDbType.Int).Value = .CdTipoVenda : End If
        End With
        ' Starts as False, so the method returns True only when the scalar is 0.
        Dim Retorno As Boolean
        Try
            If Cmd.ExecuteScalar = CType(0, Integer) Then
                Retorno = True
            End If
            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Comandos"

    ''' <summary>
    ''' Declares the insert parameters with types, sizes and source-column names but no values; the
    ''' caller fills the values. The source columns only matter if a data adapter uses the command.
    ''' For the fixed-size Int and Bit types the size argument has no effect.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = TipoVendaDALSQL._consultarSQLInsert()
        Dim Cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))
        With Cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")
            ' Ds_TipoVenda is declared as VarChar 60, so a longer description is cut to 60
            ' characters when sent.
            .Parameters.Add("@Ds_TipoVenda", SqlDbType.VarChar, 60, "Ds_TipoVenda")
            .Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
            .Parameters.Add("@Ic_ExigirCliente", SqlDbType.Bit, 6, "Ic_ExigirCliente")
            .Parameters.Add("@Ic_GerarNfNaVenda", SqlDbType.Bit, 6, "Ic_GerarNfNaVenda")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_FormaRecebimento", SqlDbType.Int, 10, "No_FormaRecebimento")
        End With
        Return Cmd
    End Function
    ''' <summary>
    ''' Must declare exactly the names the update method assigns, or the by-name lookups there fail.
    ''' It currently matches the insert builder one for one.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = TipoVendaDALSQL._consultarSQLUpdate()
        Dim Cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))
        With Cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")
            .Parameters.Add("@Ds_TipoVenda", SqlDbType.VarChar, 60, "Ds_TipoVenda")
            .Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
            .Parameters.Add("@Ic_ExigirCliente", SqlDbType.Bit, 6, "Ic_ExigirCliente")
            .Parameters.Add("@Ic_GerarNfNaVenda", SqlDbType.Bit, 6, "Ic_GerarNfNaVenda")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_FormaRecebimento", SqlDbType.Int, 10, "No_FormaRecebimento")
        End With
        Return Cmd
    End Function
    ''' <summary>
    ''' Only the two key parameters are declared. The CdPessoaUsuaria and CdTipoVenda arguments are
    ''' not used to build the command.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoVenda As Integer) As Common.DbCommand
        Dim SQL As String = TipoVendaDALSQL._consultarSQLDelete()
        Dim Cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))
        With Cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")
        End With
        Return Cmd
    End Function

    ''' <summary>
    ''' Provides the command for the per-record checksum update, with the two keys declared for the
    ''' caller to fill.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = TipoVendaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))
        With Cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")
        End With
        Return Cmd
    End Function

    ''' <summary>
    ''' Returns the table checksum update command with no parameters, since the statement covers the
    ''' whole table.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim SQL As String = TipoVendaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))
        Return Cmd
    End Function
#End Region
End Class
