' Gives data access to card-sale records on SQL Server, turning calls from the IVendaCartaoDAL
' contract into SqlCommand executions on the connection held by the BancoDeDados argument. SQL
' text comes from VendaCartaoDALSQL, and the private factories at the end build the insert,
' update, delete and checksum commands with their parameters declared. Key fields equal to 0 and
' dates equal to Nothing mean "no value": they are either left out of select filters or sent as
' DBNull on writes. Each SqlException is wrapped in ExecuteSqlException together with the
' command's text and parameters, while other exceptions are rethrown as they are.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

Public Class VendaCartaoDALSqlServer
    Implements IVendaCartaoDAL

#Region "MÉTODOS PROTEGIDOS OBRIGATÓRIOS"

    ''' <summary>
    ''' Opens a reader over the card sales the builder selects, optionally narrowed by user and sale
    ''' codes. A zero argument means "no filter", so passing 0 for both leaves it to the builder's
    ''' SQL to decide which rows come back. The caller owns the returned reader and must close it.
    ''' </summary>
    Protected Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Int32 = 0, Optional CdVendaCartao As Int32 = 0) As Common.DbDataReader Implements IVendaCartaoDAL._consultar
        Dim query = VendaCartaoDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdVendaCartao)
        Dim comando = New SqlCommand(query, BDados.Conexao)

        ' Each parameter is added under the same nonzero test whose values are also passed to the
        ' SQL builder, so the placeholders in the text and the parameters here must agree. For
        ' example, CdPessoaUsuaria = 5 and CdVendaCartao = 0 bind only @CdPessoaUsuaria.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdVendaCartao <> 0 Then
            With comando
                .Parameters.Add("@CdVendaCartao", SqlDbType.Int)
                .Parameters.Item("@CdVendaCartao").Value = CdVendaCartao
            End With
        End If

        ' The reader is returned still open, so the connection stays busy until the caller closes
        ' it.
        Try
            Dim _Dr As SqlDataReader
            _Dr = comando.ExecuteReader
            Return _Dr
        Catch ex As SqlException
            ' The wrapper message merges the command and the SQL error, so a failure report shows
            ' the parameter values that were sent.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Opens a reader for a single record selected by the builder's obtain query, using the same
    ''' zero-means-absent filtering as _consultar. The keys are ByRef, but nothing here changes
    ''' them.
    ''' </summary>
    Protected Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdVendaCartao As Int32) As Common.DbDataReader Implements IVendaCartaoDAL._obter
        Dim query As String
        query = VendaCartaoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdVendaCartao)

        Dim comando As New SqlCommand(query, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdVendaCartao <> 0 Then
            With comando
                .Parameters.Add("@CdVendaCartao", SqlDbType.Int)
                .Parameters.Item("@CdVendaCartao").Value = CdVendaCartao
            End With
        End If

        Try
            Dim _Dr As SqlDataReader
            _Dr = comando.ExecuteReader
            Return _Dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one card sale from the business object. It fills the eleven parameters that
    ''' _consultarComandoIncluir declared, then runs the insert.
    ''' </summary>
    Protected Sub _incluir(ByRef BDados As BancoDeDados, ByRef VendaCartaoBO As VendaCartaoBO) Implements IVendaCartaoDAL._incluir

        Dim comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With comando
            With VendaCartaoBO
                ' Integer codes use 0 as "unset", so a zero brand, receivable, user, sale or
                ' receipt number is stored as NULL and not as the number 0.
                If .CdBandeiraCartao <> 0 Then
                    comando.Parameters.Item("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
                Else
                    comando.Parameters.Item("@Cd_BandeiraCartao").Value = DBNull.Value
                End If
                If .CdContaAReceber <> 0 Then
                    comando.Parameters.Item("@Cd_ContaAReceber").Value = .CdContaAReceber
                Else
                    comando.Parameters.Item("@Cd_ContaAReceber").Value = DBNull.Value
                End If
                If .CdPessoaUsuaria <> 0 Then
                    comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    comando.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If
                If .CdVendaCartao <> 0 Then
                    comando.Parameters.Item("@Cd_VendaCartao").Value = .CdVendaCartao
                Else
                    comando.Parameters.Item("@Cd_VendaCartao").Value = DBNull.Value
                End If
                ' A Date equal to Nothing is DateTime.MinValue (year 1, January 1), which is
                ' treated as "no date" and sent as NULL.
                If .DtFechamento <> Nothing Then
                    comando.Parameters.Item("@Dt_Fechamento").Value = .DtFechamento
                Else
                    comando.Parameters.Item("@Dt_Fechamento").Value = DBNull.Value
                End If
                If .DtVencimento <> Nothing Then
                    comando.Parameters.Item("@Dt_Vencimento").Value = .DtVencimento
                Else
                    comando.Parameters.Item("@Dt_Vencimento").Value = DBNull.Value
                End If
                ' These fields are tested with IsDBNull, not against zero, so a value of 0 or
                ' False is written as it is. Only a value that is already DBNull turns into NULL.
                If Not IsDBNull(.IcFechada) Then
                    comando.Parameters.Item("@Ic_Fechada").Value = .IcFechada
                Else
                    comando.Parameters.Item("@Ic_Fechada").Value = DBNull.Value
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    comando.Parameters.Item("@Ic_Sincronizado").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoParcela) Then
                    comando.Parameters.Item("@No_Parcela").Value = .NoParcela
                Else
                    comando.Parameters.Item("@No_Parcela").Value = DBNull.Value
                End If
                ' Receipt number follows the zero-means-NULL rule, unlike the installation number
                ' just above, which keeps zero.
                If .NoRecebimento <> 0 Then
                    comando.Parameters.Item("@No_Recebimento").Value = .NoRecebimento
                Else
                    comando.Parameters.Item("@No_Recebimento").Value = DBNull.Value
                End If
                If Not IsDBNull(.VlVendaCartao) Then
                    comando.Parameters.Item("@Vl_VendaCartao").Value = .VlVendaCartao
                Else
                    comando.Parameters.Item("@Vl_VendaCartao").Value = DBNull.Value
                End If
            End With
            ' The outer With still refers to the command, so this runs the insert after the inner
            ' With on the business object has closed.
            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    Protected Sub _alterar(ByRef BDados As BancoDeDados, ByRef VendaCartaoBO As VendaCartaoBO) Implements IVendaCartaoDAL._alterar
        Dim comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With comando
            With VendaCartaoBO
                ' This mapping must stay in step with _incluir and with the parameters declared in
                ' _consultarComandoAtualizar. A parameter name missing from the command makes
                ' Parameters.Item fail before any SQL runs.
                If .CdBandeiraCartao <> 0 Then
                    comando.Parameters.Item("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
                Else
                    comando.Parameters.Item("@Cd_BandeiraCartao").Value = DBNull.Value
                End If
                If .CdContaAReceber <> 0 Then
                    comando.Parameters.Item("@Cd_ContaAReceber").Value = .CdContaAReceber
                Else
                    comando.Parameters.Item("@Cd_ContaAReceber").Value = DBNull.Value
                End If
                If .CdPessoaUsuaria <> 0 Then
                    comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    comando.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If
                If .CdVendaCartao <> 0 Then
                    comando.Parameters.Item("@Cd_VendaCartao").Value = .CdVendaCartao
                Else
                    comando.Parameters.Item("@Cd_VendaCartao").Value = DBNull.Value
                End If
                If .DtFechamento <> Nothing Then
                    comando.Parameters.Item("@Dt_Fechamento").Value = .DtFechamento
                Else
                    comando.Parameters.Item("@Dt_Fechamento").Value = DBNull.Value
                End If
                If .DtVencimento <> Nothing Then
                    comando.Parameters.Item("@Dt_Vencimento").Value = .DtVencimento
                Else
                    comando.Parameters.Item("@Dt_Vencimento").Value = DBNull.Value
                End If
                If Not IsDBNull(.IcFechada) Then
                    comando.Parameters.Item("@Ic_Fechada").Value = .IcFechada
                Else
                    comando.Parameters.Item("@Ic_Fechada").Value = DBNull.Value
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    comando.Parameters.Item("@Ic_Sincronizado").Value = DBNull.Value
                End If
                If Not IsDBNull(.NoParcela) Then
                    comando.Parameters.Item("@No_Parcela").Value = .NoParcela
                Else
                    comando.Parameters.Item("@No_Parcela").Value = DBNull.Value
                End If
                If .NoRecebimento <> 0 Then
                    comando.Parameters.Item("@No_Recebimento").Value = .NoRecebimento
                Else
                    comando.Parameters.Item("@No_Recebimento").Value = DBNull.Value
                End If
                If Not IsDBNull(.VlVendaCartao) Then
                    comando.Parameters.Item("@Vl_VendaCartao").Value = .VlVendaCartao
                Else
                    comando.Parameters.Item("@Vl_VendaCartao").Value = DBNull.Value
                End If
            End With
            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Deletes the record identified by the user and sale codes, using the delete text from the
    ''' builder.
    ''' </summary>
    Protected Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdVendaCartao As Int32) Implements IVendaCartaoDAL._excluir
        Dim comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdVendaCartao)
        With comando
            ' Unlike the insert and update, the keys are bound as they are, with no zero-to-NULL
            ' mapping, so a 0 is sent as the number 0.
            .Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Item("@Cd_VendaCartao").Value = CdVendaCartao
            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports whether the builder's existence query yields a value for the given keys, using the
    ''' same optional-filter rule as the selects.
    ''' </summary>
    Protected Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdVendaCartao As Int32) As Boolean Implements IVendaCartaoDAL._existe
        Dim Contador As String

        Dim query As String
        query = VendaCartaoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdVendaCartao)
        Dim comando As New SqlCommand(query, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdVendaCartao <> 0 Then
            With comando
                .Parameters.Add("@CdVendaCartao", SqlDbType.Int)
                .Parameters.Item("@CdVendaCartao").Value = CdVendaCartao
            End With
        End If

        Try
            ' ExecuteScalar returns Nothing when the query yields no rows. Assigned to a String it
            ' stays Nothing, and in Visual Basic Nothing compares equal to String.Empty.
            Contador = comando.ExecuteScalar
            ' No row, or an empty string result, gives False. Any other value, such as "1", gives
            ' True.
            If Contador = String.Empty Then
                Return False
            End If
            Return True
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the builder's identifier query with no parameters and returns its scalar result,
    ''' converted implicitly to Int32, for use as a sale code.
    ''' </summary>
    Protected Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IVendaCartaoDAL._consultarIdentificador

        Dim query As String
        query = VendaCartaoDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(query, BDados.Conexao)

        Try
            ' The conversion happens on return, so a result that cannot become an integer fails
            ' here and not in the caller.
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "MÉTODOS PROTEGIDOS OPCIONAIS"

    ''' <summary>
    ''' Reads the stored checksum for a record and returns 0 when the column is NULL. Filters follow
    ''' the same zero-means-absent rule as the other selects.
    ''' </summary>
    Protected Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdVendaCartao As Int32) As Int32 Implements IVendaCartaoDAL._obterNoCheckSum
        Dim query As String
        query = VendaCartaoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdVendaCartao)
        Dim comando As New SqlCommand(query, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdVendaCartao <> 0 Then
            With comando
                .Parameters.Add("@CdVendaCartao", SqlDbType.Int)
                .Parameters.Item("@CdVendaCartao").Value = CdVendaCartao
            End With
        End If

        Try
            ' The query is executed once to test for DBNull and again to convert the value. Each
            ' call goes to the database, so both calls must see the same row for the result to be
            ' consistent.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(comando.ExecuteScalar)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds the record's user and sale codes, with 0 sent as NULL, to the command from
    ''' _obterComandoCheckSumDeRegistroPAF and executes it. The command text is set only inside that
    ''' factory.
    ''' </summary>
    Protected Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef VendaCartaoBO As VendaCartaoBO) Implements IVendaCartaoDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With comando
            With VendaCartaoBO
                If .CdPessoaUsuaria <> 0 Then
                    comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    comando.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
                End If
                If .CdVendaCartao <> 0 Then
                    comando.Parameters.Item("@Cd_VendaCartao").Value = .CdVendaCartao
                Else
                    comando.Parameters.Item("@Cd_VendaCartao").Value = DBNull.Value
                End If
            End With
            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Executes the table-level checksum command that _obterComandoAtualizarCheckSumDeTabelaPAF
    ''' builds. It has no parameters, and what it changes depends entirely on that factory's command
    ''' text.
    ''' </summary>
    Protected Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IVendaCartaoDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        With comando
            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns vlEstado, which starts as False (the 0 converts to False), and the command created
    ''' on the previous line is never executed. The result therefore does not depend on the
    ''' database.
    ''' </summary>
    Protected Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IVendaCartaoDAL._validarCheckSumDeTabelaPAF
        Dim comando As New SqlCommand("", BDados.Conexao)

        Dim vlEstado As Boolean = 0

        Try
            Return vlEstado
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds the record's keys and compares the scalar result with 0. A result of 0 sets vlEstado
    ''' to True, and any other value leaves it False.
    ''' </summary>
    Protected Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef VendaCartaoBO As VendaCartaoBO) As Boolean Implements IVendaCartaoDAL._validarCheckSumDeRegistroPAF
        Dim comando As New SqlCommand("", BDados.Conexao)
        Dim vlEstado As Boolean
        With VendaCartaoBO
            If .CdPessoaUsuaria <> 0 Then
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If
            If .CdVendaCartao <> 0 Then
                comando.Parameters.Item("@Cd_VendaCartao").Value = .CdVendaCartao
            Else
                comando.Parameters.Item("@Cd_VendaCartao").Value = DBNull.Value
            End If
        End With

        Try
            ' The scalar is compared with 0 through late binding. For example, 0 gives True and 7
            ' gives False.
            If comando.ExecuteScalar = 0 Then vlEstado = True
            Return vlEstado
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Calls the stored procedure pGerarVendaCartaoEmpresaUsuaria to generate card-sale records for
    ''' a user's fiscal coupon, identified by printer, coupon number and issue date. The procedure
    ''' signals failure through output parameters, and such a failure is turned into an exception.
    ''' No Return statement is present, so the Integer result is always its default of 0.
    ''' </summary>
    Public Function _atualizaVendaCartao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtEmissao As Date, ByVal NoCupomFiscal As Integer, ByVal NoImpressora As Byte) As Integer Implements IVendaCartaoDAL._atualizaVendaCartao
        Dim comando As New SqlCommand("pGerarVendaCartaoEmpresaUsuaria", BDados.Conexao)
        ' With StoredProcedure, the command text is the procedure name rather than a SQL
        ' statement, and parameters are matched to the procedure's by name.
        comando.CommandType = CommandType.StoredProcedure

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
        comando.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        ' The printer number is a Byte and the column is TinyInt, so it must lie between 0 and
        ' 255.
        comando.Parameters.Add("@No_Impressora", SqlDbType.TinyInt).Direction = ParameterDirection.Input
        comando.Parameters.Item("@No_Impressora").Value = NoImpressora

        comando.Parameters.Add("@No_CupomFiscal", SqlDbType.Int).Direction = ParameterDirection.Input
        comando.Parameters.Item("@No_CupomFiscal").Value = NoCupomFiscal

        comando.Parameters.Add("@Dt_Emissao", SqlDbType.Date).Direction = ParameterDirection.Input
        comando.Parameters.Item("@Dt_Emissao").Value = DtEmissao

        ' Both output parameters are declared before execution, so the procedure can fill them.
        ' @Ds_Erro holds at most 300 characters of error text.
        comando.Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
        comando.Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output

        Try
            ' Output parameter values can be read once the execution has finished. ExecuteScalar
            ' completes and closes its reader before the check below.
            comando.ExecuteScalar()
            ' Any return code above 0 is treated as failure. For example, @No_Retorno = 2 raises
            ' an Exception whose message is @Ds_Erro, and the outer Catch rethrows it. A code of 0
            ' or below lets the call finish normally.
            If comando.Parameters.Item("@No_Retorno").Value > 0 Then
                Throw New Exception(comando.Parameters.Item("@Ds_Erro").Value.ToString)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


   ''' <summary>
   ''' Calls pGerarVendaCartaoNotaSaidaEmpresaUsuaria to generate card-sale records for an outgoing
   ''' invoice, identified by invoice type and number. It follows the same output-code rule as
   ''' _atualizaVendaCartao and also returns the Integer default of 0.
   ''' </summary>
   Public Function _atualizaVendaCartaoNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer Implements IVendaCartaoDAL._atualizaVendaCartaoNotaSaida
        Dim comando As New SqlCommand("pGerarVendaCartaoNotaSaidaEmpresaUsuaria", BDados.Conexao)
        comando.CommandType = CommandType.StoredProcedure

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
        comando.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        ' CdTipoNF is declared as Integer but bound as TinyInt, so only values from 0 to 255 fit.
        ' A larger value fails when the command executes.
        comando.Parameters.Add("@Cd_TipoNF", SqlDbType.TinyInt).Direction = ParameterDirection.Input
        comando.Parameters.Item("@Cd_TipoNF").Value = CdTipoNF

        comando.Parameters.Add("@No_Nota", SqlDbType.Int).Direction = ParameterDirection.Input
        comando.Parameters.Item("@No_Nota").Value = NoNota

        comando.Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
        comando.Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output

        Try
            comando.ExecuteScalar()
            If comando.Parameters.Item("@No_Retorno").Value > 0 Then
                Throw New Exception(comando.Parameters.Item("@Ds_Erro").Value.ToString)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Opens a reader over the reconciliation query for a user and date range. Zero codes and
    ''' Nothing dates leave their parameters unbound, and the caller must close the reader.
    ''' </summary>
    Protected Function _conciliacaoVendaCartao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements IVendaCartaoDAL._conciliacaoVendaCartao
        Dim query = VendaCartaoDALSQL._conciliacaoVendaCartaoSQL
        Dim comando = New SqlCommand(query, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' A Nothing date is DateTime.MinValue, so an unset start or end date means no @DtInicial
        ' or @DtFinal parameter is added. The SQL text here is fixed and does not vary with these
        ' values.
        If DtInicial <> Nothing Then
            With comando
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters.Item("@DtInicial").Value = DtInicial
            End With
        End If
        If DtFinal <> Nothing Then
            With comando
                .Parameters.Add("@DtFinal", SqlDbType.Date)
                .Parameters.Item("@DtFinal").Value = DtFinal
            End With
        End If

        Try
            Dim _Dr As SqlDataReader
            _Dr = comando.ExecuteReader
            Return _Dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Builds the insert command with all eleven parameters declared and no values. The caller must
    ''' fill every one before execution, as _incluir does.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim query = VendaCartaoDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(query, conexao)

        ' The fourth argument is a source column name, used only when a data adapter fills values
        ' from a DataRow. Here the values are assigned directly instead.
        comando.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
        comando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_VendaCartao", SqlDbType.Int, 10, "Cd_VendaCartao")
        ' For DateTime and Bit parameters, the size argument has no effect on the value sent.
        comando.Parameters.Add("@Dt_Fechamento", SqlDbType.DateTime, 10, "Dt_Fechamento")
        comando.Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
        comando.Parameters.Add("@Ic_Fechada", SqlDbType.Bit, 6, "Ic_Fechada")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_Parcela", SqlDbType.Int, 10, "No_Parcela")
        comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        ' For Decimal, the size argument does not set precision or scale, so the value keeps the
        ' precision of the decimal assigned to it.
        comando.Parameters.Add("@Vl_VendaCartao", SqlDbType.Decimal, 15, "Vl_VendaCartao")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the update command with the same eleven parameters as the insert, so _alterar can use
    ''' the same mapping as _incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim query = VendaCartaoDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(query, conexao)

        comando.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
        comando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_VendaCartao", SqlDbType.Int, 10, "Cd_VendaCartao")
        comando.Parameters.Add("@Dt_Fechamento", SqlDbType.DateTime, 10, "Dt_Fechamento")
        comando.Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
        comando.Parameters.Add("@Ic_Fechada", SqlDbType.Bit, 6, "Ic_Fechada")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_Parcela", SqlDbType.Int, 10, "No_Parcela")
        comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        comando.Parameters.Add("@Vl_VendaCartao", SqlDbType.Decimal, 15, "Vl_VendaCartao")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the delete command with only the two key parameters declared. The key arguments are
    ''' not read here, and _excluir assigns the values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef CdVendaCartao As Int32) As Common.DbCommand
        Dim query = VendaCartaoDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(query, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_VendaCartao", SqlDbType.Int, 10, "Cd_VendaCartao")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the two key parameters on a command whose text is empty, and returns it for
    ''' _atualizarCheckSumDeRegistroPAF to fill and execute.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim comando As New SqlCommand("", conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_VendaCartao", SqlDbType.Int, 10, "Cd_VendaCartao")

        Return comando
    End Function

    ''' <summary>
    ''' Returns a command on the given connection with empty text and no parameters, which
    ''' _atualizarCheckSumDeTabelaPAF executes as it is.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim comando As New SqlCommand("", conexao)

        Return comando
    End Function

#End Region

End Class
