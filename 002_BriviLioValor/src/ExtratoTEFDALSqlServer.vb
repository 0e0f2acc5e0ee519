' Reads and writes ExtratoTEF rows in SQL Server by pairing SQL text from ExtratoTEFDALSQL with
' SqlCommand parameters bound on the caller's BancoDeDados connection. Query methods pass the key
' values both to the SQL builder and to conditional parameter binding, so a zero key leaves its
' placeholder unbound. Write methods start from a command whose full parameter list is declared by
' a private factory, then fill each value from an ExtratoTEFBO. Every execution wraps SqlException
' in ExecuteSqlException and rethrows anything else. No state is kept between calls; the
' connection and any returned reader belong to the caller.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' DAL da entidade ExtratoTEF do banco SQL Server
''' </summary>
Public Class ExtratoTEFDALSqlServer
    Implements IExtratoTEFDAL

#Region "Campos"

#End Region

#Region "Construtores e Destruidores"

#End Region

#Region "Métodos"
    ''' <summary>
    ''' Returns an open SqlDataReader on BDados.Conexao, which the caller must read and close; the
    ''' connection stays in use by the reader until then. Both keys default to Nothing, which for
    ''' Integer is 0, so leaving out an argument and passing 0 behave the same.
    ''' </summary>
    Private Function Consultar(ByRef BDados As BancoDeDados, Optional ByVal CdExtratoTef As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing) As DbDataReader Implements IExtratoTEFDAL._consultar
        ' The SQL text is built from the same two values that decide the parameter binding below;
        ' if the text references a placeholder that was not added, execution fails with a
        ' SqlException, which is then wrapped.
        Dim sql As String = ExtratoTEFDALSQL._consultarSQLSelect(CdExtratoTef, CdPessoaUsuaria)
        Dim command As SqlClient.SqlCommand = New SqlCommand(sql, BDados.Conexao)

        ' For an Integer, <> Nothing means nonzero: CdExtratoTef = 0 adds no @CdExtratoTef
        ' parameter, while CdExtratoTef = 42 adds it with the value 42.
        If CdExtratoTef <> Nothing Then
            With command
                .Parameters.Add("@CdExtratoTef", SqlDbType.Int)
                .Parameters("@CdExtratoTef").Value = CdExtratoTef
            End With
        End If

        ' Same rule for the user key: a zero CdPessoaUsuaria binds no parameter.
        If CdPessoaUsuaria <> Nothing Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim DaDr As SqlClient.SqlDataReader = Nothing

            ' ExecuteReader is called without a CommandBehavior, so closing the reader later does
            ' not close BDados.Conexao.
            DaDr = command.ExecuteReader()

            Return DaDr
        Catch excecao As SqlClient.SqlException
            ' The new exception carries a message built by ParaString.MergeSqlEParametro from the
            ' command and the original error, and keeps the SqlException as its inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, excecao), excecao)
        Catch excecao As Exception
            ' Errors other than SqlException, such as an InvalidOperationException for a closed
            ' connection, propagate with their own type.
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Same binding and error handling as Consultar, but with SQL from _obterSQLSelect and both
    ''' keys required. The keys are passed ByRef yet never assigned, so the caller's variables are
    ''' left unchanged; a zero key still leaves its parameter unbound.
    ''' </summary>
    Private Function Obter(ByRef BDados As BancoDeDados, ByRef CdExtratoTef As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IExtratoTEFDAL._obter
        Dim sql As String = ExtratoTEFDALSQL._obterSQLSelect(CdExtratoTef, CdPessoaUsuaria)
        Dim command As SqlClient.SqlCommand = New SqlCommand(sql, BDados.Conexao)

        If CdExtratoTef <> Nothing Then
            With command
                .Parameters.Add("@CdExtratoTef", SqlDbType.Int)
                .Parameters("@CdExtratoTef").Value = CdExtratoTef
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim DaDr As SqlClient.SqlDataReader = Nothing

            DaDr = command.ExecuteReader()

            Return DaDr
        Catch excecao As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row. The factory declares all 23 parameters with their types; this method only
    ''' sets their values, addressing each by name. Every name used here must exactly match one
    ''' declared in _consultarComandoIncluir, or the named indexer of the parameter collection
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Private Sub Incluir(ByRef BDados As BancoDeDados, ByRef ExtratoTEFBO As ExtratoTEFBO) Implements IExtratoTEFDAL._incluir
        Dim command As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ExtratoTEFBO
            ' Keys are tested with <> Nothing, so a zero or default key is written as NULL rather
            ' than 0.
            If .CdExtratoTef <> Nothing Then
                command.Parameters("@Cd_ExtratoTef").Value = .CdExtratoTef
            Else
                command.Parameters("@Cd_ExtratoTef").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' IsDBNull is true only when the property holds DBNull.Value itself; any other value,
            ' including 0, is sent as it is.
            If Not IsDBNull(.CdTefHouse) Then
                command.Parameters("@Cd_TefHouse").Value = .CdTefHouse
            Else
                command.Parameters("@Cd_TefHouse").Value = Convert.DBNull
            End If

            ' Text fields follow a different rule from the numeric ones: a Nothing string becomes
            ' an empty string, so these columns get '' instead of NULL.
            If .DsAutorizacao Is Nothing = False Then
                command.Parameters("@Ds_Autorizacao").Value = .DsAutorizacao
            Else
                command.Parameters("@Ds_Autorizacao").Value = String.Empty
            End If

            If .DsEstadoTransacao Is Nothing = False Then
                command.Parameters("@Ds_EstadoTransacao").Value = .DsEstadoTransacao
            Else
                command.Parameters("@Ds_EstadoTransacao").Value = String.Empty
            End If

            If .DsLoja Is Nothing = False Then
                command.Parameters("@Ds_Loja").Value = .DsLoja
            Else
                command.Parameters("@Ds_Loja").Value = String.Empty
            End If

            If .DsModoEntrada Is Nothing = False Then
                command.Parameters("@Ds_ModoEntrada").Value = .DsModoEntrada
            Else
                command.Parameters("@Ds_ModoEntrada").Value = String.Empty
            End If

            If .DsNumeroCartao Is Nothing = False Then
                command.Parameters("@Ds_NumeroCartao").Value = .DsNumeroCartao
            Else
                command.Parameters("@Ds_NumeroCartao").Value = String.Empty
            End If

            If .DsPDV Is Nothing = False Then
                command.Parameters("@Ds_PDV").Value = .DsPDV
            Else
                command.Parameters("@Ds_PDV").Value = String.Empty
            End If

            If .DsTipoCartao Is Nothing = False Then
                command.Parameters("@Ds_TipoCartao").Value = .DsTipoCartao
            Else
                command.Parameters("@Ds_TipoCartao").Value = String.Empty
            End If

            If .DsTipoProduto Is Nothing = False Then
                command.Parameters("@Ds_TipoProduto").Value = .DsTipoProduto
            Else
                command.Parameters("@Ds_TipoProduto").Value = String.Empty
            End If

            ' The default Date value lies before the earliest value accepted by the SQL Server
            ' datetime type, so it is written as NULL; sending it as is would make the execution
            ' fail.
            If .DtDocumentoFiscal <> Nothing Then
                command.Parameters("@Dt_DocumentoFiscal").Value = .DtDocumentoFiscal
            Else
                command.Parameters("@Dt_DocumentoFiscal").Value = Convert.DBNull
            End If

            If .DtTransacao <> Nothing Then
                command.Parameters("@Dt_Transacao").Value = .DtTransacao
            Else
                command.Parameters("@Dt_Transacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDuplicado) Then
                command.Parameters("@Ic_Duplicado").Value = .IcDuplicado
            Else
                command.Parameters("@Ic_Duplicado").Value = Convert.DBNull
            End If

            If .NmBandeira Is Nothing = False Then
                command.Parameters("@Nm_Bandeira").Value = .NmBandeira
            Else
                command.Parameters("@Nm_Bandeira").Value = String.Empty
            End If

            If .NmRede Is Nothing = False Then
                command.Parameters("@Nm_Rede").Value = .NmRede
            Else
                command.Parameters("@Nm_Rede").Value = String.Empty
            End If

            If Not IsDBNull(.NoDocumentoFiscal) Then
                command.Parameters("@No_DocumentoFiscal").Value = .NoDocumentoFiscal
            Else
                command.Parameters("@No_DocumentoFiscal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoEstabelecimento) Then
                command.Parameters("@No_Estabelecimento").Value = .NoEstabelecimento
            Else
                command.Parameters("@No_Estabelecimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoParcela) Then
                command.Parameters("@No_Parcela").Value = .NoParcela
            Else
                command.Parameters("@No_Parcela").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTransacaoAdquirente) Then
                command.Parameters("@No_TransacaoAdquirente").Value = .NoTransacaoAdquirente
            Else
                command.Parameters("@No_TransacaoAdquirente").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTransacaoTefHouse) Then
                command.Parameters("@No_TransacaoTefHouse").Value = .NoTransacaoTefHouse
            Else
                command.Parameters("@No_TransacaoTefHouse").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSaque) Then
                command.Parameters("@Vl_Saque").Value = .VlSaque
            Else
                command.Parameters("@Vl_Saque").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTransacao) Then
                command.Parameters("@Vl_Transacao").Value = .VlTransacao
            Else
                command.Parameters("@Vl_Transacao").Value = Convert.DBNull
            End If

        End With
        ' The affected-row count from ExecuteNonQuery is discarded, so the method does not report
        ' how many rows the INSERT touched.
        Try
            command.ExecuteNonQuery()
        Catch excecao As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Updates one row with the same field-to-parameter mapping as Incluir, including the rules for
    ''' zero keys, Nothing strings and default dates. Which row changes is decided by the UPDATE
    ''' text from ExtratoTEFDALSQL. A field added to the entity needs a matching block here, in
    ''' Incluir and in both command factories.
    ''' </summary>
    Private Sub Alterar(ByRef BDados As BancoDeDados, ByRef ExtratoTEFBO As ExtratoTEFBO) Implements IExtratoTEFDAL._alterar
        Dim command As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ExtratoTEFBO
            If .CdExtratoTef <> Nothing Then
                command.Parameters("@Cd_ExtratoTef").Value = .CdExtratoTef
            Else
                command.Parameters("@Cd_ExtratoTef").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdTefHouse) Then
                command.Parameters("@Cd_TefHouse").Value = .CdTefHouse
            Else
                command.Parameters("@Cd_TefHouse").Value = Convert.DBNull
            End If

            If .DsAutorizacao Is Nothing = False Then
                command.Parameters("@Ds_Autorizacao").Value = .DsAutorizacao
            Else
                command.Parameters("@Ds_Autorizacao").Value = String.Empty
            End If

            If .DsEstadoTransacao Is Nothing = False Then
                command.Parameters("@Ds_EstadoTransacao").Value = .DsEstadoTransacao
            Else
                command.Parameters("@Ds_EstadoTransacao").Value = String.Empty
            End If

            If .DsLoja Is Nothing = False Then
                command.Parameters("@Ds_Loja").Value = .DsLoja
            Else
                command.Parameters("@Ds_Loja").Value = String.Empty
            End If

            If .DsModoEntrada Is Nothing = False Then
                command.Parameters("@Ds_ModoEntrada").Value = .DsModoEntrada
            Else
                command.Parameters("@Ds_ModoEntrada").Value = String.Empty
            End If

            If .DsNumeroCartao Is Nothing = False Then
                command.Parameters("@Ds_NumeroCartao").Value = .DsNumeroCartao
            Else
                command.Parameters("@Ds_NumeroCartao").Value = String.Empty
            End If

            If .DsPDV Is Nothing = False Then
                command.Parameters("@Ds_PDV").Value = .DsPDV
            Else
                command.Parameters("@Ds_PDV").Value = String.Empty
            End If

            If .DsTipoCartao Is Nothing = False Then
                command.Parameters("@Ds_TipoCartao").Value = .DsTipoCartao
            Else
                command.Parameters("@Ds_TipoCartao").Value = String.Empty
            End If

            If .DsTipoProduto Is Nothing = False Then
                command.Parameters("@Ds_TipoProduto").Value = .DsTipoProduto
            Else
                command.Parameters("@Ds_TipoProduto").Value = String.Empty
            End If

            If .DtDocumentoFiscal <> Nothing Then
                command.Parameters("@Dt_DocumentoFiscal").Value = .DtDocumentoFiscal
            Else
                command.Parameters("@Dt_DocumentoFiscal").Value = Convert.DBNull
            End If

            If .DtTransacao <> Nothing Then
                command.Parameters("@Dt_Transacao").Value = .DtTransacao
            Else
                command.Parameters("@Dt_Transacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDuplicado) Then
                command.Parameters("@Ic_Duplicado").Value = .IcDuplicado
            Else
                command.Parameters("@Ic_Duplicado").Value = Convert.DBNull
            End If

            If .NmBandeira Is Nothing = False Then
                command.Parameters("@Nm_Bandeira").Value = .NmBandeira
            Else
                command.Parameters("@Nm_Bandeira").Value = String.Empty
            End If

            If .NmRede Is Nothing = False Then
                command.Parameters("@Nm_Rede").Value = .NmRede
            Else
                command.Parameters("@Nm_Rede").Value = String.Empty
            End If

            If Not IsDBNull(.NoDocumentoFiscal) Then
                command.Parameters("@No_DocumentoFiscal").Value = .NoDocumentoFiscal
            Else
                command.Parameters("@No_DocumentoFiscal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoEstabelecimento) Then
                command.Parameters("@No_Estabelecimento").Value = .NoEstabelecimento
            Else
                command.Parameters("@No_Estabelecimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoParcela) Then
                command.Parameters("@No_Parcela").Value = .NoParcela
            Else
                command.Parameters("@No_Parcela").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTransacaoAdquirente) Then
                command.Parameters("@No_TransacaoAdquirente").Value = .NoTransacaoAdquirente
            Else
                command.Parameters("@No_TransacaoAdquirente").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTransacaoTefHouse) Then
                command.Parameters("@No_TransacaoTefHouse").Value = .NoTransacaoTefHouse
            Else
                command.Parameters("@No_TransacaoTefHouse").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSaque) Then
                command.Parameters("@Vl_Saque").Value = .VlSaque
            Else
                command.Parameters("@Vl_Saque").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTransacao) Then
                command.Parameters("@Vl_Transacao").Value = .VlTransacao
            Else
                command.Parameters("@Vl_Transacao").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is ignored, so an update that matches no row completes
            ' without an error.
            command.ExecuteNonQuery()
        Catch excecao As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the two keys. Unlike Incluir and Alterar, the keys are assigned without a zero
    ''' check, so 0 is sent as the value 0 rather than as NULL.
    ''' </summary>
    Private Sub Excluir(ByRef BDados As BancoDeDados, ByRef CdExtratoTef As Integer, ByRef CdPessoaUsuaria As Integer) Implements IExtratoTEFDAL._excluir
        ' The factory declares the two key parameters; their values are set on the following
        ' lines.
        Dim command As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdExtratoTef, CdPessoaUsuaria)

        ' The Integer key goes into a BigInt parameter, which widens it, so any Integer value
        ' fits.
        command.Parameters("@Cd_ExtratoTef").Value = CdExtratoTef
        command.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            command.ExecuteNonQuery()
        Catch excecao As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value, with the keys bound by
    ''' the same nonzero rule as Consultar.
    ''' </summary>
    Private Function Existe(ByRef BDados As BancoDeDados, ByRef CdExtratoTef As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IExtratoTEFDAL._existe
        Dim sql As String = ExtratoTEFDALSQL._existeSQLSelect(CdExtratoTef, CdPessoaUsuaria)
        Dim command As SqlClient.SqlCommand = New SqlCommand(sql, BDados.Conexao)

        If CdExtratoTef <> Nothing Then
            With command
                .Parameters.Add("@CdExtratoTef", SqlDbType.Int)
                .Parameters("@CdExtratoTef").Value = CdExtratoTef
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' ExecuteScalar returns Nothing when the query yields no rows, and CStr(Nothing) is an
            ' empty string, so no rows gives False. A first column of 1 becomes "1" and gives
            ' True; a first value that converts to an empty string also gives False.
            Dim ret As String = CStr(command.ExecuteScalar())
            If Not (ret = String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch excecao As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value of the identifier query as a Long.
    ''' </summary>
    Private Function ConsultarIdentificador(ByRef BDados As BancoDeDados) As Long Implements IExtratoTEFDAL._consultarIdentificador
        Dim sql As String = ExtratoTEFDALSQL._consultarSQLSelectIdentificador()
        Dim command As SqlClient.SqlCommand = New SqlCommand(sql, BDados.Conexao)

        Try
            ' With no rows, ExecuteScalar returns Nothing and CLng(Nothing) is 0, so an empty
            ' result comes back as 0 rather than as an error.
            Return CLng(command.ExecuteScalar())
        Catch excecao As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Returns the checksum query's first value as an Integer, with keys bound by the nonzero rule.
    ''' </summary>
    Private Function ObterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdExtratoTef As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IExtratoTEFDAL._obterNoCheckSum
        Dim sql As String = ExtratoTEFDALSQL._obterNoCheckSumSQLSelect(CdExtratoTef, CdPessoaUsuaria)
        Dim command As SqlClient.SqlCommand = New SqlCommand(sql, BDados.Conexao)

        If CdExtratoTef <> Nothing Then
            With command
                .Parameters.Add("@CdExtratoTef", SqlDbType.Int)
                .Parameters("@CdExtratoTef").Value = CdExtratoTef
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs twice: once to test for a NULL result, which returns 0, and again to
            ' fetch the value that is returned. With no rows, ExecuteScalar gives Nothing,
            ' IsDBNull is false and CInt(Nothing) is 0, so 0 stands for both a NULL and a missing
            ' row.
            If IsDBNull(command.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(command.ExecuteScalar())
            End If
        Catch excecao As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Same shape as ConsultarIdentificador, with SQL from _obterUltimoCdExtratoTefSQL; an empty
    ''' result also comes back as 0.
    ''' </summary>
    Private Function ObterUltimoCdExtratoTef(ByRef BDados As BancoDeDados) As Long Implements IExtratoTEFDAL._obterUltimoCdExtratoTef
        Dim sql As String = ExtratoTEFDALSQL._obterUltimoCdExtratoTefSQL()
        Dim command As SqlClient.SqlCommand = New SqlCommand(sql, BDados.Conexao)

        Try
            Return CLng(command.ExecuteScalar())
        Catch excecao As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Runs one non-query statement from _ajustarTransacaoTEFAPartirDoExtratoTEFSQL, scoped by user
    ''' and start date. The SQL builder takes no arguments, so the text is the same for any input
    ''' and only the parameter binding varies.
    ''' </summary>
    Private Sub AjustarTransacaoTEFAPartirDoExtratoTEF(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date) Implements IExtratoTEFDAL._ajustarTransacaoTEFAPartirDoExtratoTEF
        Dim sql As String = ExtratoTEFDALSQL._ajustarTransacaoTEFAPartirDoExtratoTEFSQL()
        Dim command As SqlClient.SqlCommand = New SqlCommand(sql, BDados.Conexao)

        ' A zero user or a default Date leaves its parameter unbound; a statement that references
        ' it then fails with a SqlException that is wrapped below.
        If CdPessoaUsuaria <> Nothing Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtInicial <> Nothing Then
            With command
                ' SqlDbType.Date carries only the calendar day, so any time of day in DtInicial is
                ' not sent.
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial
            End With
        End If

        Try
            ' The count of affected rows is discarded; the caller learns only whether the
            ' statement failed.
            command.ExecuteNonQuery()
        Catch excecao As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Builds the INSERT command with every parameter declared up front: name, SQL type, size and
    ''' source column name, the last used only by a DataAdapter. Values stay unset here; Incluir
    ''' fills them.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ExtratoTEFDALSQL._consultarSQLInsert()
        Dim command As SqlClient.SqlCommand = New SqlCommand(sql, conexao)

        ' Names here use underscores, such as @Cd_ExtratoTef, while the query methods bind
        ' @CdExtratoTef; each set must match its own SQL text from ExtratoTEFDALSQL.
        command.Parameters.Add("@Cd_ExtratoTef", SqlDbType.BigInt, 18, "Cd_ExtratoTef")
        command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        command.Parameters.Add("@Cd_TefHouse", SqlDbType.Int, 10, "Cd_TefHouse")
        ' For VarChar, Size caps how much of each string is sent: a 25-character authorization
        ' text with size 20 goes out as its first 20 characters. For fixed-size types such as Int,
        ' BigInt, DateTime and Bit, the size has no effect.
        command.Parameters.Add("@Ds_Autorizacao", SqlDbType.VarChar, 20, "Ds_Autorizacao")
        command.Parameters.Add("@Ds_EstadoTransacao", SqlDbType.VarChar, 50, "Ds_EstadoTransacao")
        command.Parameters.Add("@Ds_Loja", SqlDbType.VarChar, 20, "Ds_Loja")
        command.Parameters.Add("@Ds_ModoEntrada", SqlDbType.VarChar, 20, "Ds_ModoEntrada")
        command.Parameters.Add("@Ds_NumeroCartao", SqlDbType.VarChar, 20, "Ds_NumeroCartao")
        command.Parameters.Add("@Ds_PDV", SqlDbType.VarChar, 20, "Ds_PDV")
        command.Parameters.Add("@Ds_TipoCartao", SqlDbType.VarChar, 20, "Ds_TipoCartao")
        command.Parameters.Add("@Ds_TipoProduto", SqlDbType.VarChar, 20, "Ds_TipoProduto")
        command.Parameters.Add("@Dt_DocumentoFiscal", SqlDbType.DateTime, 10, "Dt_DocumentoFiscal")
        command.Parameters.Add("@Dt_Transacao", SqlDbType.DateTime, 10, "Dt_Transacao")
        command.Parameters.Add("@Ic_Duplicado", SqlDbType.Bit, 6, "Ic_Duplicado")
        command.Parameters.Add("@Nm_Bandeira", SqlDbType.VarChar, 25, "Nm_Bandeira")
        command.Parameters.Add("@Nm_Rede", SqlDbType.VarChar, 30, "Nm_Rede")
        command.Parameters.Add("@No_DocumentoFiscal", SqlDbType.BigInt, 18, "No_DocumentoFiscal")
        command.Parameters.Add("@No_Estabelecimento", SqlDbType.BigInt, 18, "No_Estabelecimento")
        command.Parameters.Add("@No_Parcela", SqlDbType.Int, 10, "No_Parcela")
        command.Parameters.Add("@No_TransacaoAdquirente", SqlDbType.BigInt, 18, "No_TransacaoAdquirente")
        command.Parameters.Add("@No_TransacaoTefHouse", SqlDbType.BigInt, 18, "No_TransacaoTefHouse")
        ' No precision or scale is set on the Decimal parameters, so SqlClient takes them from
        ' each value being sent.
        command.Parameters.Add("@Vl_Saque", SqlDbType.Decimal, 15, "Vl_Saque")
        command.Parameters.Add("@Vl_Transacao", SqlDbType.Decimal, 15, "Vl_Transacao")

        Return command
    End Function

    ''' <summary>
    ''' Declares the same 23 parameters as _consultarComandoIncluir, but for the UPDATE text. The
    ''' two lists must stay identical because Alterar and Incluir set the same names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = ExtratoTEFDALSQL._consultarSQLUpdate()
        Dim command As SqlClient.SqlCommand = New SqlCommand(sql, conexao)

        command.Parameters.Add("@Cd_ExtratoTef", SqlDbType.BigInt, 18, "Cd_ExtratoTef")
        command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        command.Parameters.Add("@Cd_TefHouse", SqlDbType.Int, 10, "Cd_TefHouse")
        command.Parameters.Add("@Ds_Autorizacao", SqlDbType.VarChar, 20, "Ds_Autorizacao")
        command.Parameters.Add("@Ds_EstadoTransacao", SqlDbType.VarChar, 50, "Ds_EstadoTransacao")
        command.Parameters.Add("@Ds_Loja", SqlDbType.VarChar, 20, "Ds_Loja")
        command.Parameters.Add("@Ds_ModoEntrada", SqlDbType.VarChar, 20, "Ds_ModoEntrada")
        command.Parameters.Add("@Ds_NumeroCartao", SqlDbType.VarChar, 20, "Ds_NumeroCartao")
        command.Parameters.Add("@Ds_PDV", SqlDbType.VarChar, 20, "Ds_PDV")
        command.Parameters.Add("@Ds_TipoCartao", SqlDbType.VarChar, 20, "Ds_TipoCartao")
        command.Parameters.Add("@Ds_TipoProduto", SqlDbType.VarChar, 20, "Ds_TipoProduto")
        command.Parameters.Add("@Dt_DocumentoFiscal", SqlDbType.DateTime, 10, "Dt_DocumentoFiscal")
        command.Parameters.Add("@Dt_Transacao", SqlDbType.DateTime, 10, "Dt_Transacao")
        command.Parameters.Add("@Ic_Duplicado", SqlDbType.Bit, 6, "Ic_Duplicado")
        command.Parameters.Add("@Nm_Bandeira", SqlDbType.VarChar, 25, "Nm_Bandeira")
        command.Parameters.Add("@Nm_Rede", SqlDbType.VarChar, 30, "Nm_Rede")
        command.Parameters.Add("@No_DocumentoFiscal", SqlDbType.BigInt, 18, "No_DocumentoFiscal")
        command.Parameters.Add("@No_Estabelecimento", SqlDbType.BigInt, 18, "No_Estabelecimento")
        command.Parameters.Add("@No_Parcela", SqlDbType.Int, 10, "No_Parcela")
        command.Parameters.Add("@No_TransacaoAdquirente", SqlDbType.BigInt, 18, "No_TransacaoAdquirente")
        command.Parameters.Add("@No_TransacaoTefHouse", SqlDbType.BigInt, 18, "No_TransacaoTefHouse")
        command.Parameters.Add("@Vl_Saque", SqlDbType.Decimal, 15, "Vl_Saque")
        command.Parameters.Add("@Vl_Transacao", SqlDbType.Decimal, 15, "Vl_Transacao")

        Return command
    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the DELETE text, typed like their counterparts in
    ''' the insert and update commands; Excluir sets their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdExtratoTef As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand
        Dim sql As String = ExtratoTEFDALSQL._consultarSQLDelete()
        Dim command As SqlClient.SqlCommand = New SqlCommand(sql, conexao)

        command.Parameters.Add("@Cd_ExtratoTef", SqlDbType.BigInt, 18, "Cd_ExtratoTef")
        command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return command
    End Function

#End Region

End Class
