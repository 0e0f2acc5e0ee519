' Reads and writes invoice correction records in SQL Server for ICorrecaoNotaFiscalDAL, using SQL
' text taken from CorrecaoNotaFiscalDALSQL and the connection held by the caller's BancoDeDados.
' The query methods pass their filter values both to the SQL builder and to the command
' parameters, and add a parameter only when its value is non-zero, so the generated text and the
' parameter set must agree. Insert, update and delete build a command with every parameter
' declared through the private CRUD builders, then fill the values from the business object or the
' keys. Every SqlException is rewrapped as ExecuteSqlException built from the command and the
' error; any other exception is rethrown unchanged.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Transactions


''' <summary>
''' Interface members are implemented as Private, so callers reach them through
''' ICorrecaoNotaFiscalDAL; _obterUltimaCartaCorrecao is the one member also public on the class
''' itself.
''' </summary>
Public Class CorrecaoNotaFiscalDALSqlServer
    Implements ICorrecaoNotaFiscalDAL


    ''' <summary>
    ''' Runs a filtered select and hands back an open reader; every filter defaults to zero (or the
    ''' default date), and a default value means that filter is not applied to the command.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdCorrecaoNotaFiscal As Int32 = 0, Optional CdFornecedor As Int32 = 0, Optional CdPessoaUsuaria As Int32 = 0, Optional CdTipoNFEntrada As Byte = 0, Optional CdTipoNFSaida As Byte = 0, Optional DtEnvio As DateTime = Nothing, Optional NoNotaEntrada As Int32 = 0, Optional NoNotaSaida As Int32 = 0, Optional NoSequencialNotaSaida As Int32 = 0, Optional NoSequencialNotaEntrada As Int32 = 0, Optional NoTipoNotaFiscal As Int32 = 0) As DbDataReader Implements ICorrecaoNotaFiscalDAL._consultar

        ' The same values go to the SQL builder, so any parameter the generated text references
        ' must be one this method also adds below.
        Dim sql As String = CorrecaoNotaFiscalDALSQL._consultarSQLSelect(CdCorrecaoNotaFiscal, CdFornecedor, CdPessoaUsuaria, CdTipoNFEntrada, CdTipoNFSaida, DtEnvio, NoNotaEntrada, NoNotaSaida, NoSequencialNotaSaida, NoSequencialNotaEntrada, NoTipoNotaFiscal)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        ' For an Int32, comparing with Nothing is comparing with 0, so a real key of 0 cannot be
        ' used as a filter here; it is skipped like an omitted argument.
        If CdCorrecaoNotaFiscal <> Nothing Then
            cmd.Parameters.Add("@CdCorrecaoNotaFiscal", SqlDbType.Int)
            cmd.Parameters("@CdCorrecaoNotaFiscal").Value = CdCorrecaoNotaFiscal
        End If
        If CdFornecedor <> Nothing Then
            cmd.Parameters.Add("@CdFornecedor", SqlDbType.Int)
            cmd.Parameters("@CdFornecedor").Value = CdFornecedor
        End If
        If CdPessoaUsuaria <> Nothing Then
            cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If
        ' The type codes arrive as Byte but are declared as Int parameters; the value widens
        ' without loss, for example 3 is sent as the integer 3.
        If CdTipoNFEntrada <> Nothing Then
            cmd.Parameters.Add("@CdTipoNFEntrada", SqlDbType.Int)
            cmd.Parameters("@CdTipoNFEntrada").Value = CdTipoNFEntrada
        End If
        If CdTipoNFSaida <> Nothing Then
            cmd.Parameters.Add("@CdTipoNFSaida", SqlDbType.Int)
            cmd.Parameters("@CdTipoNFSaida").Value = CdTipoNFSaida
        End If
        ' DtEnvio is skipped when it equals DateTime's default value; the Date parameter type
        ' keeps only the day, so 10:30 on a date matches that whole date.
        If DtEnvio <> Nothing Then
            cmd.Parameters.Add("@DtEnvio", SqlDbType.Date)
            cmd.Parameters("@DtEnvio").Value = DtEnvio
        End If
        If NoNotaEntrada <> Nothing Then
            cmd.Parameters.Add("@NoNotaEntrada", SqlDbType.Int)
            cmd.Parameters("@NoNotaEntrada").Value = NoNotaEntrada
        End If
        If NoNotaSaida <> Nothing Then
            cmd.Parameters.Add("@NoNotaSaida", SqlDbType.Int)
            cmd.Parameters("@NoNotaSaida").Value = NoNotaSaida
        End If
        If NoSequencialNotaSaida <> Nothing Then
            cmd.Parameters.Add("@NoSequencialNotaSaida", SqlDbType.Int)
            cmd.Parameters("@NoSequencialNotaSaida").Value = NoSequencialNotaSaida
        End If
        If NoSequencialNotaEntrada <> Nothing Then
            cmd.Parameters.Add("@NoSequencialNotaEntrada", SqlDbType.Int)
            cmd.Parameters("@NoSequencialNotaEntrada").Value = NoSequencialNotaEntrada
        End If
        If NoTipoNotaFiscal <> Nothing Then
            cmd.Parameters.Add("@NoTipoNotaFiscal", SqlDbType.Int)
            cmd.Parameters("@NoTipoNotaFiscal").Value = NoTipoNotaFiscal
        End If


        ' The reader is returned open on BDados.Conexao, so the caller must close it before
        ' issuing another command on the same connection; no transaction is assigned to this
        ' command.
        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Selects one correction by its key and the owning user; either key equal to 0 is left off the
    ''' command, the same way _consultar treats its filters.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCorrecaoNotaFiscal As Int32, ByRef CdPessoaUsuaria As Int32) As DbDataReader Implements ICorrecaoNotaFiscalDAL._obter

        Dim sql As String = CorrecaoNotaFiscalDALSQL._obterSQLSelect(CdCorrecaoNotaFiscal, CdPessoaUsuaria)


        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdCorrecaoNotaFiscal <> Nothing Then
            cmd.Parameters.Add("@CdCorrecaoNotaFiscal", SqlDbType.Int)
            cmd.Parameters("@CdCorrecaoNotaFiscal").Value = CdCorrecaoNotaFiscal
        End If
        If CdPessoaUsuaria <> Nothing Then
            cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns a number for the correction letters of an output invoice; both parameters are always
    ''' added, even when zero, so the builder's text can reference them unconditionally.
    ''' </summary>
    Private Function _obterNoSequencialCartaCorrecaoNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByRef NoNotaNotaSaida As Int32) As Integer Implements ICorrecaoNotaFiscalDAL._obterNoSequencialCartaCorrecaoNotaSaida
        Dim sql As String = CorrecaoNotaFiscalDALSQL.ObterNoSequencialCartaCorrecaoNotaSaidaSQL(CdPessoaUsuaria, NoNotaNotaSaida)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters.Add("@NoNotaSaida", SqlDbType.Int)
        cmd.Parameters("@NoNotaSaida").Value = NoNotaNotaSaida
        Try
            ' ExecuteScalar yields Nothing when the query returns no row and CInt turns that into
            ' 0; a DBNull result instead raises InvalidCastException, which passes through the
            ' second catch unchanged.
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlException
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw
        End Try
    End Function

    Private Function _obterNoSequencialCartaCorrecaoNotaEntrada(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByRef NoNotaEntrada As Int32) As Integer Implements ICorrecaoNotaFiscalDAL._obterNoSequencialCartaCorrecaoNotaEntrada
        Dim sql As String = CorrecaoNotaFiscalDALSQL.ObterNoSequencialCartaCorrecaoNotaEntradaSQL(CdPessoaUsuaria, NoNotaEntrada)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters.Add("@NoNotaEntrada", SqlDbType.Int)
        cmd.Parameters("@NoNotaEntrada").Value = NoNotaEntrada
        Try
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlException
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Fetches a single text value for the user's invoice; NoNotaSaida and NoNotaEntrada are each
    ''' optional and added only when non-zero, so a call may supply either one.
    ''' </summary>
    Public Function _obterUltimaCartaCorrecao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, Optional ByVal NoNotaSaida As Int32 = 0, Optional ByVal NoNotaEntrada As Int32 = 0) As String Implements ICorrecaoNotaFiscalDAL._obterUltimaCartaCorrecao

        Dim sql As String = CorrecaoNotaFiscalDALSQL._obterUltimaCartaCorrecaoSQL(CdPessoaUsuaria, NoNotaSaida, NoNotaEntrada)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        ' The user key is always sent, unlike the optional invoice numbers below.
        cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        If NoNotaSaida <> Nothing Then
            cmd.Parameters.Add("@NoNotaSaida", SqlDbType.Int)
            cmd.Parameters("@NoNotaSaida").Value = NoNotaSaida
        End If
        If NoNotaEntrada <> Nothing Then
            cmd.Parameters.Add("@NoNotaEntrada", SqlDbType.Int)
            cmd.Parameters("@NoNotaEntrada").Value = NoNotaEntrada
        End If
        Try
            ' This is the only method in the class that attaches BDados.transacao to its command;
            ' when no transaction is open the command runs on the connection alone.
            If BDados.transacao IsNot Nothing Then
                cmd.Transaction = BDados.transacao
            End If
            ' The Object from ExecuteScalar is converted implicitly to String; with no matching
            ' row the method returns Nothing.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Inserts one correction from the business object; each property that holds its default
    ''' becomes a SQL NULL instead of a zero or empty value.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CorrecaoNotaFiscalBO As CorrecaoNotaFiscalBO) Implements ICorrecaoNotaFiscalDAL._incluir
        Dim cmd As DbCommand
        With BDados
            ' A new command with all sixteen parameters declared but no values is built on every
            ' call; the With block below must fill each of them before execution.
            cmd = _consultarComandoIncluir(.Conexao)
        End With

        With CorrecaoNotaFiscalBO
            ' Numeric and date properties are compared with Nothing, so 0 becomes NULL: a
            ' CdFornecedor of 0 is stored as NULL, while 12 is stored as 12.
            If .CdCorrecaoNotaFiscal <> Nothing Then
                cmd.Parameters("@Cd_CorrecaoNotaFiscal").Value = .CdCorrecaoNotaFiscal
            Else
                cmd.Parameters("@Cd_CorrecaoNotaFiscal").Value = Convert.DBNull
            End If
            If .CdFornecedor <> Nothing Then
                cmd.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
            Else
                cmd.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoNFEntrada <> Nothing Then
                cmd.Parameters("@Cd_TipoNFEntrada").Value = .CdTipoNFEntrada
            Else
                cmd.Parameters("@Cd_TipoNFEntrada").Value = Convert.DBNull
            End If
            If .CdTipoNFSaida <> Nothing Then
                cmd.Parameters("@Cd_TipoNFSaida").Value = .CdTipoNFSaida
            Else
                cmd.Parameters("@Cd_TipoNFSaida").Value = Convert.DBNull
            End If
            ' Text properties become NULL only when they are Nothing; an empty string is sent as
            ' an empty string.
            If .DsCorrecao IsNot Nothing Then
                cmd.Parameters("@Ds_Correcao").Value = .DsCorrecao
            Else
                cmd.Parameters("@Ds_Correcao").Value = Convert.DBNull
            End If
            If .DsMotivoRejeicao IsNot Nothing Then
                cmd.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                cmd.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
            End If
            If .DsProtocolo IsNot Nothing Then
                cmd.Parameters("@Ds_Protocolo").Value = .DsProtocolo
            Else
                cmd.Parameters("@Ds_Protocolo").Value = Convert.DBNull
            End If
            If .DsProtocoloCancelamento IsNot Nothing Then
                cmd.Parameters("@Ds_ProtocoloCancelamento").Value = .DsProtocoloCancelamento
            Else
                cmd.Parameters("@Ds_ProtocoloCancelamento").Value = Convert.DBNull
            End If
            ' A DtEnvio equal to its type's default value is stored as NULL instead of that
            ' default.
            If .DtEnvio <> Nothing Then
                cmd.Parameters("@Dt_Envio").Value = .DtEnvio
            Else
                cmd.Parameters("@Dt_Envio").Value = Convert.DBNull
            End If
            ' These four properties are tested with IsDBNull rather than against Nothing, so a 0
            ' or False is written as is and only a DBNull value becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoNotaEntrada <> Nothing Then
                cmd.Parameters("@No_NotaEntrada").Value = .NoNotaEntrada
            Else
                cmd.Parameters("@No_NotaEntrada").Value = Convert.DBNull
            End If
            If .NoNotaSaida <> Nothing Then
                cmd.Parameters("@No_NotaSaida").Value = .NoNotaSaida
            Else
                cmd.Parameters("@No_NotaSaida").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSequencialNotaSaida) Then
                cmd.Parameters("@No_SequencialNotaSaida").Value = .NoSequencialNotaSaida
            Else
                cmd.Parameters("@No_SequencialNotaSaida").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSequencialNotaEntrada) Then
                cmd.Parameters("@No_SequencialNotaEntrada").Value = .NoSequencialNotaEntrada
            Else
                cmd.Parameters("@No_SequencialNotaEntrada").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoNotaFiscal) Then
                cmd.Parameters("@No_TipoNotaFiscal").Value = .NoTipoNotaFiscal
            Else
                cmd.Parameters("@No_TipoNotaFiscal").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected row count is discarded; an insert that changes no rows raises nothing
            ' here.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Updates a correction using the same property-to-parameter mapping as _incluir; the key
    ''' columns are sent like any other field, so which row changes depends on the update text.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CorrecaoNotaFiscalBO As CorrecaoNotaFiscalBO) Implements ICorrecaoNotaFiscalDAL._alterar

        Dim cmd As DbCommand
        With BDados
            cmd = _consultarComandoAtualizar(.Conexao)
        End With

        With CorrecaoNotaFiscalBO
            ' A CdCorrecaoNotaFiscal of 0 is sent as NULL, so the key passed to the update text is
            ' NULL in that case.
            If .CdCorrecaoNotaFiscal <> Nothing Then
                cmd.Parameters("@Cd_CorrecaoNotaFiscal").Value = .CdCorrecaoNotaFiscal
            Else
                cmd.Parameters("@Cd_CorrecaoNotaFiscal").Value = Convert.DBNull
            End If
            If .CdFornecedor <> Nothing Then
                cmd.Parameters("@Cd_Fornecedor").Value = .CdFornecedor
            Else
                cmd.Parameters("@Cd_Fornecedor").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdTipoNFEntrada <> Nothing Then
                cmd.Parameters("@Cd_TipoNFEntrada").Value = .CdTipoNFEntrada
            Else
                cmd.Parameters("@Cd_TipoNFEntrada").Value = Convert.DBNull
            End If
            If .CdTipoNFSaida <> Nothing Then
                cmd.Parameters("@Cd_TipoNFSaida").Value = .CdTipoNFSaida
            Else
                cmd.Parameters("@Cd_TipoNFSaida").Value = Convert.DBNull
            End If
            If .DsCorrecao IsNot Nothing Then
                cmd.Parameters("@Ds_Correcao").Value = .DsCorrecao
            Else
                cmd.Parameters("@Ds_Correcao").Value = Convert.DBNull
            End If
            If .DsMotivoRejeicao IsNot Nothing Then
                cmd.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                cmd.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
            End If
            If .DsProtocolo IsNot Nothing Then
                cmd.Parameters("@Ds_Protocolo").Value = .DsProtocolo
            Else
                cmd.Parameters("@Ds_Protocolo").Value = Convert.DBNull
            End If
            If .DsProtocoloCancelamento IsNot Nothing Then
                cmd.Parameters("@Ds_ProtocoloCancelamento").Value = .DsProtocoloCancelamento
            Else
                cmd.Parameters("@Ds_ProtocoloCancelamento").Value = Convert.DBNull
            End If
            If .DtEnvio <> Nothing Then
                cmd.Parameters("@Dt_Envio").Value = .DtEnvio
            Else
                cmd.Parameters("@Dt_Envio").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoNotaEntrada <> Nothing Then
                cmd.Parameters("@No_NotaEntrada").Value = .NoNotaEntrada
            Else
                cmd.Parameters("@No_NotaEntrada").Value = Convert.DBNull
            End If
            If .NoNotaSaida <> Nothing Then
                cmd.Parameters("@No_NotaSaida").Value = .NoNotaSaida
            Else
                cmd.Parameters("@No_NotaSaida").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSequencialNotaSaida) Then
                cmd.Parameters("@No_SequencialNotaSaida").Value = .NoSequencialNotaSaida
            Else
                cmd.Parameters("@No_SequencialNotaSaida").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSequencialNotaEntrada) Then
                cmd.Parameters("@No_SequencialNotaEntrada").Value = .NoSequencialNotaEntrada
            Else
                cmd.Parameters("@No_SequencialNotaEntrada").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoNotaFiscal) Then
                cmd.Parameters("@No_TipoNotaFiscal").Value = .NoTipoNotaFiscal
            Else
                cmd.Parameters("@No_TipoNotaFiscal").Value = Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by correction key and user key; both values are always sent, including zero.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCorrecaoNotaFiscal As Int32, ByRef CdPessoaUsuaria As Int32) Implements ICorrecaoNotaFiscalDAL._excluir

        Dim cmd As DbCommand
        With BDados
            ' The builder receives the keys but only declares the parameters, so the two
            ' assignments below are what actually give them values.
            cmd = _consultarComandoExcluir(.Conexao, CdCorrecaoNotaFiscal, CdPessoaUsuaria)
        End With

        'Passagem de parâmetro. 
        cmd.Parameters("@Cd_CorrecaoNotaFiscal").Value = CdCorrecaoNotaFiscal
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a correction exists by checking whether the scalar query returns a non-empty
    ''' value; zero keys are left off the command as in _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCorrecaoNotaFiscal As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements ICorrecaoNotaFiscalDAL._existe

        Dim sql As String = CorrecaoNotaFiscalDALSQL._existeSQLSelect(CdCorrecaoNotaFiscal, CdPessoaUsuaria)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdCorrecaoNotaFiscal <> Nothing Then
            cmd.Parameters.Add("@CdCorrecaoNotaFiscal", SqlDbType.Int)
            cmd.Parameters("@CdCorrecaoNotaFiscal").Value = CdCorrecaoNotaFiscal
        End If
        If CdPessoaUsuaria <> Nothing Then
            cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If

        Try
            ' The scalar result is converted to String; with no row it is Nothing, and in Visual
            ' Basic Nothing compares equal to String.Empty, so a missing row gives False and a
            ' value such as 1 becomes "1" and gives True.
            Dim retorno As String = cmd.ExecuteScalar
            If retorno = String.Empty Then
                Return False
            Else
                Return True
            End If
        Catch ex As SqlException
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns a single integer from an unparameterized query whose text comes from
    ''' _consultarSQLSelectIdentificador.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICorrecaoNotaFiscalDAL._consultarIdentificador
        Dim sql As String = CorrecaoNotaFiscalDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Try
            ' The Object result is converted implicitly to Integer; a query that returns no row
            ' yields Nothing, which converts to 0.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            'A exceção será relançada onde iniciou a transação por meio do using.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads a checksum number for one correction, with zero keys left off the command as in the
    ''' other key lookups.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCorrecaoNotaFiscal As Int32, ByRef CdPessoaUsuaria As Int32) As Integer Implements ICorrecaoNotaFiscalDAL._obterNoCheckSum
        Dim sql As String = CorrecaoNotaFiscalDALSQL._obterNoCheckSumSQLSelect(CdCorrecaoNotaFiscal, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        'passagens dos parametros.
        If CdCorrecaoNotaFiscal <> Nothing Then
            cmd.Parameters.Add("@CdCorrecaoNotaFiscal", SqlDbType.Int)
            cmd.Parameters("@CdCorrecaoNotaFiscal").Value = CdCorrecaoNotaFiscal
        End If
        If CdPessoaUsuaria <> Nothing Then
            cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If

        Try
            Dim noCheckSum As Integer
            ' The scalar query is executed once for the DBNull test and again to read the value; a
            ' DBNull result gives 0, and no row gives Nothing, which also converts to 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                noCheckSum = 0
            Else
                noCheckSum = cmd.ExecuteScalar
            End If
            Return noCheckSum
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "CRUD"

    ''' <summary>
    ''' Builds the insert command with every column parameter declared and no values, so _incluir
    ''' can assign each one by name.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = CorrecaoNotaFiscalDALSQL._consultarSQLInsert()

        Dim cmd As New SqlCommand(sql, conexao)
        ' This Add overload takes type, size and source column; the size has no effect on
        ' fixed-length types such as Int, Bit and Date, and the source column only matters to a
        ' data adapter.
        cmd.Parameters.Add("@Cd_CorrecaoNotaFiscal", SqlDbType.Int, 10, "Cd_CorrecaoNotaFiscal")
        cmd.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoNFEntrada", SqlDbType.Int, 10, "Cd_TipoNFEntrada")
        cmd.Parameters.Add("@Cd_TipoNFSaida", SqlDbType.Int, 10, "Cd_TipoNFSaida")
        ' For the VarChar columns the size caps what is sent: 1000 characters for the correction
        ' text, 500 for the rejection reason and 40 for each protocol.
        cmd.Parameters.Add("@Ds_Correcao", SqlDbType.VarChar, 1000, "Ds_Correcao")
        cmd.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        cmd.Parameters.Add("@Ds_Protocolo", SqlDbType.VarChar, 40, "Ds_Protocolo")
        cmd.Parameters.Add("@Ds_ProtocoloCancelamento", SqlDbType.VarChar, 40, "Ds_ProtocoloCancelamento")
        cmd.Parameters.Add("@Dt_Envio", SqlDbType.Date, 10, "Dt_Envio")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_NotaEntrada", SqlDbType.Int, 10, "No_NotaEntrada")
        cmd.Parameters.Add("@No_NotaSaida", SqlDbType.Int, 10, "No_NotaSaida")
        cmd.Parameters.Add("@No_SequencialNotaSaida", SqlDbType.Int, 10, "No_SequencialNotaSaida")
        cmd.Parameters.Add("@No_SequencialNotaEntrada", SqlDbType.Int, 10, "No_SequencialNotaEntrada")
        cmd.Parameters.Add("@No_TipoNotaFiscal", SqlDbType.Int, 10, "No_TipoNotaFiscal")

        Return cmd
    End Function

    ''' <summary>
    ''' Builds the update command with the same sixteen parameters, names and sizes as the insert
    ''' builder, so _alterar can fill them the same way _incluir does.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = CorrecaoNotaFiscalDALSQL._consultarSQLUpdate()

        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_CorrecaoNotaFiscal", SqlDbType.Int, 10, "Cd_CorrecaoNotaFiscal")
        cmd.Parameters.Add("@Cd_Fornecedor", SqlDbType.Int, 10, "Cd_Fornecedor")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoNFEntrada", SqlDbType.Int, 10, "Cd_TipoNFEntrada")
        cmd.Parameters.Add("@Cd_TipoNFSaida", SqlDbType.Int, 10, "Cd_TipoNFSaida")
        cmd.Parameters.Add("@Ds_Correcao", SqlDbType.VarChar, 1000, "Ds_Correcao")
        cmd.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        cmd.Parameters.Add("@Ds_Protocolo", SqlDbType.VarChar, 40, "Ds_Protocolo")
        cmd.Parameters.Add("@Ds_ProtocoloCancelamento", SqlDbType.VarChar, 40, "Ds_ProtocoloCancelamento")
        cmd.Parameters.Add("@Dt_Envio", SqlDbType.Date, 10, "Dt_Envio")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_NotaEntrada", SqlDbType.Int, 10, "No_NotaEntrada")
        cmd.Parameters.Add("@No_NotaSaida", SqlDbType.Int, 10, "No_NotaSaida")
        cmd.Parameters.Add("@No_SequencialNotaSaida", SqlDbType.Int, 10, "No_SequencialNotaSaida")
        cmd.Parameters.Add("@No_SequencialNotaEntrada", SqlDbType.Int, 10, "No_SequencialNotaEntrada")
        cmd.Parameters.Add("@No_TipoNotaFiscal", SqlDbType.Int, 10, "No_TipoNotaFiscal")

        Return cmd
    End Function

    ''' <summary>
    ''' Builds the delete command with only the two key parameters; the key arguments are accepted
    ''' but not used here, and _excluir assigns their values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdCorrecaoNotaFiscal As Int32, ByRef CdPessoaUsuaria As Int32) As DbCommand
        Dim sql As String = CorrecaoNotaFiscalDALSQL._consultarSQLDelete()

        Dim cmd As New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_CorrecaoNotaFiscal", SqlDbType.Int, 10, "Cd_CorrecaoNotaFiscal")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd

    End Function

#End Region

End Class
