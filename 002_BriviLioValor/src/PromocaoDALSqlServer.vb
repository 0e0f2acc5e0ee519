' Reads and writes promotion rows in SQL Server for the IPromocaoDAL contract. Every command runs
' on the connection held by the BancoDeDados passed in, and nothing here opens or closes that
' connection. The query methods take their SQL text from builder functions such as
' _consultarSQLSelect and bind only the filters that carry a value. Insert, update and delete use
' commands whose parameter sets are declared by the private _consultarComando and _obterComando
' factories and then filled from a PromocaoBO or from key codes. The PAF checksum methods either
' update or check a stored checksum for one record or for the whole table, and every SqlException
' is rethrown as an ExecuteSqlException.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.PromocaoDALSQL

Public Class PromocaoDALSqlServer
    Implements IPromocaoDAL

    ''' <summary>
    ''' Builds a filtered select and returns an open reader on it. The integer filters default to
    ''' Nothing, which is 0 for Integer, so a code of 0 means no filter and cannot itself be
    ''' searched for. The flag filters use -1 as their no-filter value instead, because 0 is a real
    ''' bit value.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdProduto As Integer = Nothing, Optional ByVal CdPromocao As Integer = Nothing, Optional ByVal DsTextoCupomPromocao As String = "", Optional ByVal IcImprimirUmaUnidadePorRelatorio As Integer = -1, Optional ByVal IcPagarMultiplosBrindes As Integer = -1) As System.Data.Common.DbDataReader Implements IPromocaoDAL._consultar

        Dim query As String
        Dim cmd As SqlClient.SqlCommand
        Dim dr As SqlDataReader
        ' The builder receives the same arguments as the checks below, so the placeholders in its
        ' text and the parameters added here must stay in step. A parameter the text does not use,
        ' or a placeholder with no parameter, fails at execution.
        query = _consultarSQLSelect(CdPessoaUsuaria, CdProduto, CdPromocao, DsTextoCupomPromocao, IcImprimirUmaUnidadePorRelatorio, IcPagarMultiplosBrindes)
        cmd = New SqlCommand(query, BDados.Conexao)

        ' A code of 0 adds no parameter: CdPessoaUsuaria = 0 leaves @CdPessoaUsuaria out, while
        ' CdPessoaUsuaria = 15 binds it as Int 15.
        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> Nothing Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If CdPromocao <> Nothing Then
            With cmd
                .Parameters.Add("@CdPromocao", SqlDbType.Int)
                .Parameters("@CdPromocao").Value = CdPromocao
            End With
        End If


        ' Trim makes whitespace-only text count as absent. A Nothing argument would raise on Trim,
        ' so callers skip this filter by passing "". No size is given, so the VarChar size is
        ' taken from the value.
        If DsTextoCupomPromocao.Trim() <> "" Then
            With cmd
                .Parameters.Add("@DsTextoCupomPromocao", SqlDbType.VarChar)
                .Parameters("@DsTextoCupomPromocao").Value = DsTextoCupomPromocao
            End With
        End If
        ' Any value other than -1 is bound as a bit, so 0 binds false and 1 binds true.
        If IcImprimirUmaUnidadePorRelatorio <> -1 Then
            With cmd
                .Parameters.Add("@IcImprimirUmaUnidadePorRelatorio", SqlDbType.Bit)
                .Parameters("@IcImprimirUmaUnidadePorRelatorio").Value = IcImprimirUmaUnidadePorRelatorio
            End With
        End If
        If IcPagarMultiplosBrindes <> -1 Then
            With cmd
                .Parameters.Add("@IcPagarMultiplosBrindes", SqlDbType.Bit)
                .Parameters("@IcPagarMultiplosBrindes").Value = IcPagarMultiplosBrindes
            End With
        End If
        Try
            ' The reader is returned open and belongs to the caller, who must close it. While it
            ' is open, the same connection cannot run another command unless multiple active
            ' result sets are enabled.
            dr = cmd.ExecuteReader
            Return dr
        Catch ex As SqlException
            ' The wrapper's message comes from MergeSqlEParametro applied to the command and the
            ' error, and the SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as _consultar, but it filters only by the two key codes, and again a 0 code
    ''' adds no parameter.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdPromocao As Integer) As System.Data.Common.DbDataReader Implements IPromocaoDAL._obter
        Dim query As String
        Dim cmd As SqlClient.SqlCommand
        Dim dr As SqlDataReader
        query = _obterSQLSelect(CdPessoaUsuaria, CdPromocao)
        cmd = New SqlCommand(query, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdPromocao <> Nothing Then
            With cmd
                .Parameters.Add("@CdPromocao", SqlDbType.Int)
                .Parameters("@CdPromocao").Value = CdPromocao
            End With
        End If

        Try
            dr = cmd.ExecuteReader
            Return dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the insert command's sixteen pre-declared parameters from the BO and runs it. Each
    ''' parameter gets either the BO value or DBNull, because a declared parameter left with no
    ''' value would make the execution fail.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef PromocaoBO As PromocaoBO) Implements IPromocaoDAL._incluir
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With PromocaoBO

            ' Code fields equal to Nothing, which is 0 for a numeric code, are stored as NULL:
            ' CdBrinde = 0 writes NULL, while CdBrinde = 4 writes 4.
            If .CdBrinde <> Nothing Then
                cmd.Parameters("@Cd_Brinde").Value = .CdBrinde
            Else
                cmd.Parameters("@Cd_Brinde").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdProduto <> Nothing Then
                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If .CdPromocao <> Nothing Then
                cmd.Parameters("@Cd_Promocao").Value = .CdPromocao
            Else
                cmd.Parameters("@Cd_Promocao").Value = Convert.DBNull
            End If

            ' Only a Nothing text becomes NULL; an empty string is stored as empty text.
            If .DsTextoCupomPromocao IsNot Nothing Then
                cmd.Parameters("@Ds_TextoCupomPromocao").Value = .DsTextoCupomPromocao
            Else
                cmd.Parameters("@Ds_TextoCupomPromocao").Value = Convert.DBNull
            End If

            ' IsDBNull is true only when the property holds DBNull.Value. The remaining fields are
            ' therefore written as they are, so a 0 or False is stored as that value and not as
            ' NULL, unlike the code fields above.
            If Not IsDBNull(.IcImprimirUmaUnidadePorRelatorio) Then
                cmd.Parameters("@Ic_ImprimirUmaUnidadePorRelatorio").Value = .IcImprimirUmaUnidadePorRelatorio
            Else
                cmd.Parameters("@Ic_ImprimirUmaUnidadePorRelatorio").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcPagarMultiplosBrindes) Then
                cmd.Parameters("@Ic_PagarMultiplosBrindes").Value = .IcPagarMultiplosBrindes
            Else
                cmd.Parameters("@Ic_PagarMultiplosBrindes").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If


            If Not IsDBNull(.NoTipoPromocao) Then
                cmd.Parameters("@No_TipoPromocao").Value = .NoTipoPromocao
            Else
                cmd.Parameters("@No_TipoPromocao").Value = Convert.DBNull
            End If


            If Not IsDBNull(.QtBrinde) Then
                cmd.Parameters("@Qt_Brinde").Value = .QtBrinde
            Else
                cmd.Parameters("@Qt_Brinde").Value = Convert.DBNull
            End If


            If Not IsDBNull(.QtDiasLimiteResgate) Then
                cmd.Parameters("@Qt_DiasLimiteResgate").Value = .QtDiasLimiteResgate
            Else
                cmd.Parameters("@Qt_DiasLimiteResgate").Value = Convert.DBNull
            End If


            If Not IsDBNull(.QtMinima) Then
                cmd.Parameters("@Qt_Minima").Value = .QtMinima
            Else
                cmd.Parameters("@Qt_Minima").Value = Convert.DBNull
            End If


            If Not IsDBNull(.QtProduto) Then
                cmd.Parameters("@Qt_Produto").Value = .QtProduto
            Else
                cmd.Parameters("@Qt_Produto").Value = Convert.DBNull
            End If


            If Not IsDBNull(.VlConversaoEmReais) Then
                cmd.Parameters("@Vl_ConversaoEmReais").Value = .VlConversaoEmReais
            Else
                cmd.Parameters("@Vl_ConversaoEmReais").Value = Convert.DBNull
            End If


            If Not IsDBNull(.VlTotal) Then
                cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If


            If Not IsDBNull(.TxCashBack) Then
                cmd.Parameters("@Tx_CashBack").Value = .TxCashBack
            Else
                cmd.Parameters("@Tx_CashBack").Value = Convert.DBNull
            End If

        End With
        Try
            ' The affected-row count from ExecuteNonQuery is discarded, so a statement that writes
            ' no row raises nothing here.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef PromocaoBO As PromocaoBO) Implements IPromocaoDAL._alterar
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With PromocaoBO


            If .CdBrinde <> Nothing Then
                cmd.Parameters("@Cd_Brinde").Value = .CdBrinde
            Else
                cmd.Parameters("@Cd_Brinde").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdProduto <> Nothing Then
                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If .CdPromocao <> Nothing Then
                cmd.Parameters("@Cd_Promocao").Value = .CdPromocao
            Else
                cmd.Parameters("@Cd_Promocao").Value = Convert.DBNull
            End If

            If .DsTextoCupomPromocao IsNot Nothing Then
                cmd.Parameters("@Ds_TextoCupomPromocao").Value = .DsTextoCupomPromocao
            Else
                cmd.Parameters("@Ds_TextoCupomPromocao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcImprimirUmaUnidadePorRelatorio) Then
                cmd.Parameters("@Ic_ImprimirUmaUnidadePorRelatorio").Value = .IcImprimirUmaUnidadePorRelatorio
            Else
                cmd.Parameters("@Ic_ImprimirUmaUnidadePorRelatorio").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcPagarMultiplosBrindes) Then
                cmd.Parameters("@Ic_PagarMultiplosBrindes").Value = .IcPagarMultiplosBrindes
            Else
                cmd.Parameters("@Ic_PagarMultiplosBrindes").Value = Convert.DBNull
            End If


            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If


            If Not IsDBNull(.NoTipoPromocao) Then
                cmd.Parameters("@No_TipoPromocao").Value = .NoTipoPromocao
            Else
                cmd.Parameters("@No_TipoPromocao").Value = Convert.DBNull
            End If


            If Not IsDBNull(.QtBrinde) Then
                cmd.Parameters("@Qt_Brinde").Value = .QtBrinde
            Else
                cmd.Parameters("@Qt_Brinde").Value = Convert.DBNull
            End If


            If Not IsDBNull(.QtDiasLimiteResgate) Then
                cmd.Parameters("@Qt_DiasLimiteResgate").Value = .QtDiasLimiteResgate
            Else
                cmd.Parameters("@Qt_DiasLimiteResgate").Value = Convert.DBNull
            End If


            If Not IsDBNull(.QtMinima) Then
                cmd.Parameters("@Qt_Minima").Value = .QtMinima
            Else
                cmd.Parameters("@Qt_Minima").Value = Convert.DBNull
            End If


            If Not IsDBNull(.QtProduto) Then
                cmd.Parameters("@Qt_Produto").Value = .QtProduto
            Else
                cmd.Parameters("@Qt_Produto").Value = Convert.DBNull
            End If


            If Not IsDBNull(.VlConversaoEmReais) Then
                cmd.Parameters("@Vl_ConversaoEmReais").Value = .VlConversaoEmReais
            Else
                cmd.Parameters("@Vl_ConversaoEmReais").Value = Convert.DBNull
            End If


            If Not IsDBNull(.VlTotal) Then
                cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If


            If Not IsDBNull(.TxCashBack) Then
                cmd.Parameters("@Tx_CashBack").Value = .TxCashBack
            Else
                cmd.Parameters("@Tx_CashBack").Value = Convert.DBNull
            End If

        End With
        Try
            ' The row count is ignored here as well, so if the statement affects no row, nothing
            ' reports it.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the insert and update paths, both codes are assigned as they are, so 0 is sent as 0
    ''' rather than NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdPromocao As Integer) Implements IPromocaoDAL._excluir
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdPromocao)

        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@Cd_Promocao").Value = CdPromocao
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Converts the first column of the first row to a String. With no row, ExecuteScalar returns
    ''' Nothing, and in Visual Basic Nothing compares equal to String.Empty, so the result is False.
    ''' A first value such as 7 becomes "7" and gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdPromocao As Integer) As Boolean Implements IPromocaoDAL._existe
        Dim query As String
        Dim cmd As SqlClient.SqlCommand
        Dim str As String
        query = _existeSQLSelect(CdPessoaUsuaria, CdPromocao)
        cmd = New SqlCommand(query, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdPromocao <> Nothing Then
            With cmd
                .Parameters.Add("@CdPromocao", SqlDbType.Int)
                .Parameters("@CdPromocao").Value = CdPromocao
            End With
        End If
        Try
            str = cmd.ExecuteScalar
            If str <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value from _consultarSQLSelectIdentificador converted to Integer. A query
    ''' that yields no row gives Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IPromocaoDAL._consultarIdentificador
        Dim query As String
        Dim cmd As SqlClient.SqlCommand
        query = _consultarSQLSelectIdentificador()
        cmd = New SqlCommand(query, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdPromocao As Integer) As Integer Implements IPromocaoDAL._obterNoCheckSum
        Dim query As String
        Dim cmd As SqlClient.SqlCommand
        query = _obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdPromocao)
        cmd = New SqlCommand(query, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdPromocao <> Nothing Then
            With cmd
                .Parameters.Add("@CdPromocao", SqlDbType.Int)
                .Parameters("@CdPromocao").Value = CdPromocao
            End With
        End If

        Try
            ' ExecuteScalar runs twice here, so the query reaches the server twice and the value
            ' returned comes from the second run. A NULL on the first run returns Nothing, which
            ' is 0 for this Integer result.
            If IsDBNull(cmd.ExecuteScalar) Then : Return Nothing
            Else : Return cmd.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the checksum of the single record identified by the BO's two codes. A 0 code is
    ''' sent as NULL, so both parameters always carry a value.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PromocaoBO As PromocaoBO) Implements IPromocaoDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With PromocaoBO

            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdPromocao <> Nothing Then
                cmd.Parameters("@Cd_Promocao").Value = .CdPromocao
            Else
                cmd.Parameters("@Cd_Promocao").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Table-wide checksum update; the command carries no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IPromocaoDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IPromocaoDAL._validarCheckSumDeTabelaPAF
        Dim cmd As SqlClient.SqlCommand
        Dim query As String
        Dim validarChecklist As Boolean = False
        query = _selectValidarCheckSumDeTabelaPAFSQL()
        cmd = New SqlCommand(query, BDados.Conexao)

        Try
            ' The check passes only when the scalar equals 0: 0 gives True and 3 gives False. The
            ' comparison relies on late binding of the Object result to a number.
            If cmd.ExecuteScalar = 0 Then
                validarChecklist = True
            End If

            Return validarChecklist
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Builds and fills its own two parameters instead of using a factory, and a 0 code is sent as
    ''' NULL. As with the table check, a scalar of 0 means valid.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PromocaoBO As PromocaoBO) As Boolean Implements IPromocaoDAL._validarCheckSumDeRegistroPAF
        Dim cmd As SqlClient.SqlCommand
        Dim query As String
        Dim validarChecklist As Boolean
        query = _selectValidarCheckSumDeRegistroPAFSQL()
        cmd = New SqlCommand(query, BDados.Conexao)
        ' The fourth argument only names a source column for data adapters; the values are
        ' assigned directly below.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Promocao", SqlDbType.Int, 10, "Cd_Promocao")

        With PromocaoBO

            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdPromocao <> Nothing Then
                cmd.Parameters("@Cd_Promocao").Value = .CdPromocao
            Else
                cmd.Parameters("@Cd_Promocao").Value = Convert.DBNull
            End If
        End With
        Try
            If cmd.ExecuteScalar = 0 Then
                validarChecklist = True
            End If

            Return validarChecklist
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Creates the insert command with all sixteen parameters declared but no values, so _incluir
    ''' must set every one before executing. The names must match the placeholders in the
    ''' _consultarSQLInsert text.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim query As String = _consultarSQLInsert()
        Dim cmd As SqlClient.SqlCommand = New SqlCommand(query, conexao)


        cmd.Parameters.Add("@Cd_Brinde", SqlDbType.Int, 10, "Cd_Brinde")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Cd_Promocao", SqlDbType.Int, 10, "Cd_Promocao")
        ' For this VarChar, the size 240 caps what is sent, so a longer text is cut to 240
        ' characters rather than rejected.
        cmd.Parameters.Add("@Ds_TextoCupomPromocao", SqlDbType.VarChar, 240, "Ds_TextoCupomPromocao")
        cmd.Parameters.Add("@Ic_ImprimirUmaUnidadePorRelatorio", SqlDbType.Bit, 6, "Ic_ImprimirUmaUnidadePorRelatorio")
        cmd.Parameters.Add("@Ic_PagarMultiplosBrindes", SqlDbType.Bit, 6, "Ic_PagarMultiplosBrindes")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_TipoPromocao", SqlDbType.Int, 10, "No_TipoPromocao")
        cmd.Parameters.Add("@Qt_Brinde", SqlDbType.Decimal, 15, "Qt_Brinde")
        cmd.Parameters.Add("@Qt_DiasLimiteResgate", SqlDbType.Decimal, 15, "Qt_DiasLimiteResgate")
        cmd.Parameters.Add("@Qt_Minima", SqlDbType.Decimal, 15, "Qt_Minima")
        cmd.Parameters.Add("@Qt_Produto", SqlDbType.Decimal, 15, "Qt_Produto")
        cmd.Parameters.Add("@Vl_ConversaoEmReais", SqlDbType.Decimal, 15, "Vl_ConversaoEmReais")
        cmd.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        cmd.Parameters.Add("@Tx_CashBack", SqlDbType.Decimal, 5, "Tx_CashBack")


        Return cmd

    End Function
    ''' <summary>
    ''' Declares the same parameter list as the insert factory, here for _consultarSQLUpdate. Adding
    ''' or renaming a column usually means changing both lists and both of _incluir and _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim query As String = _consultarSQLUpdate()
        Dim cmd As SqlClient.SqlCommand = New SqlCommand(query, conexao)

        cmd.Parameters.Add("@Cd_Brinde", SqlDbType.Int, 10, "Cd_Brinde")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Cd_Promocao", SqlDbType.Int, 10, "Cd_Promocao")
        cmd.Parameters.Add("@Ds_TextoCupomPromocao", SqlDbType.VarChar, 240, "Ds_TextoCupomPromocao")
        cmd.Parameters.Add("@Ic_ImprimirUmaUnidadePorRelatorio", SqlDbType.Bit, 6, "Ic_ImprimirUmaUnidadePorRelatorio")
        cmd.Parameters.Add("@Ic_PagarMultiplosBrindes", SqlDbType.Bit, 6, "Ic_PagarMultiplosBrindes")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_TipoPromocao", SqlDbType.Int, 10, "No_TipoPromocao")
        cmd.Parameters.Add("@Qt_Brinde", SqlDbType.Decimal, 15, "Qt_Brinde")
        cmd.Parameters.Add("@Qt_DiasLimiteResgate", SqlDbType.Decimal, 15, "Qt_DiasLimiteResgate")
        cmd.Parameters.Add("@Qt_Minima", SqlDbType.Decimal, 15, "Qt_Minima")
        cmd.Parameters.Add("@Qt_Produto", SqlDbType.Decimal, 15, "Qt_Produto")
        cmd.Parameters.Add("@Vl_ConversaoEmReais", SqlDbType.Decimal, 15, "Vl_ConversaoEmReais")
        cmd.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        cmd.Parameters.Add("@Tx_CashBack", SqlDbType.Decimal, 5, "Tx_CashBack")

        Return cmd

    End Function
    ''' <summary>
    ''' Declares only the two key parameters; _excluir assigns their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdPromocao As Integer) As System.Data.Common.DbCommand
        Dim query As String = _consultarSQLDelete()
        Dim cmd As SqlClient.SqlCommand = New SqlCommand(query, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Promocao", SqlDbType.Int, 10, "Cd_Promocao")

        Return cmd

    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim query As String = _selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As SqlClient.SqlCommand = New SqlCommand(query, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Promocao", SqlDbType.Int, 10, "Cd_Promocao")
        Return cmd

    End Function

    ''' <summary>
    ''' Returns a command with no parameters for the table-wide checksum update.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim query As String = _selectUpDateCheckSumDeTabelaPAFSQL()

        Return New SqlCommand(query, conexao)

    End Function

End Class
