' Reads and writes ResgateFidelidadeAdministradora rows in SQL Server through a BancoDeDados
' connection that the caller has already opened. Every method asks
' ResgateFidelidadeAdministradoraDALSQL for the SQL text, builds a SqlCommand on BDados.Conexao,
' binds typed parameters, and runs it as a reader, a scalar or a non-query. Lookups add a
' parameter only when its argument is nonzero or non-empty, so zero and empty mean "no filter".
' Inserts and updates bind every column from a ResgateFidelidadeAdministradoraBO, mapping unset
' values to DBNull. Each SqlException is wrapped in ExecuteSqlException together with the command
' text and its parameters.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Implements IResgateFidelidadeAdministradoraDAL with SqlClient types and keeps no state between
''' calls. Each call works only on the connection it is given and the command it builds for itself,
''' so calls can be made in any order on an open connection.
''' </summary>
Public Class ResgateFidelidadeAdministradoraDALSqlServer
    Implements IResgateFidelidadeAdministradoraDAL

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Método que serve para consultar registros de ResgateFidelidadeAdministradora
    ''' a partir de uma conexão não fechada a um banco de dados.
    ''' </summary>
    ''' <param name="BDados">Conexão ao banco, previamente aberta, onde será consultada
    ''' a tabela correspondente ao objeto.</param>
    ''' <returns>Leitor com os registros de ResgateFidelidadeAdministradora encontrados no banco.</returns>
    '''-----------------------------------------------------------------------------
    Private Function _consultar(ByRef BDados As BancoDeDados _
                                , Optional ByVal CdContaAReceber As Integer = 0 _
                                , Optional ByVal CdPessoaUsuaria As Integer = 0 _
                                , Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0 _
                                , Optional ByVal CdResgateFidelidadeAdministradora As Integer = 0 _
                                , Optional ByVal DsCPFCliente As String = "" _
                                , Optional ByVal CdTipoNF As Integer = 0 _
                                , Optional ByVal NoNota As Integer = 0 _
                                , Optional ByVal NoRecebimento As Integer = 0 _
                                , Optional ByVal NoAndamento As Integer = 0 _
                                , Optional ByVal DsIdentificacaoVenda As String = "" _
                                , Optional ByVal DsIdentificacaoRecebimento As String = "" _
                                , Optional ByVal DtInicial As Date = Nothing _
                                , Optional ByVal DtFinal As Date = Nothing) As System.Data.Common.DbDataReader Implements IResgateFidelidadeAdministradoraDAL._consultar


        ' The SQL builder receives the same filter values that decide below which parameters get
        ' added. Its text and these checks must therefore agree: a placeholder left without a
        ' parameter makes SQL Server reject the command at execution. When editing one side,
        ' change the other to match.
        Dim strSQL As String
        strSQL = ResgateFidelidadeAdministradoraDALSQL._consultarSQLSelect(CdContaAReceber _
                                                , CdPessoaUsuaria _
                                                , CdProgramaFidelidadeAdministradora _
                                                , CdResgateFidelidadeAdministradora _
                                                , DsCPFCliente _
                                                , CdTipoNF _
                                                , NoNota _
                                                , NoRecebimento _
                                                , NoAndamento _
                                                , DsIdentificacaoVenda _
                                                , DsIdentificacaoRecebimento _
                                                , DtInicial _
                                                , DtFinal)

        ' The command runs on BDados.Conexao as given. No transaction is set and the connection is
        ' neither opened nor closed here, so it must already be open and it stays open when the
        ' method returns.
        Dim objComando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)
        ' Zero acts as "not supplied", so this filter cannot search for a key whose value is 0.
        ' The same rule holds for the other Integer filters below. For example, passing
        ' CdContaAReceber = 0 adds no @CdContaAReceber at all.
        If CdContaAReceber <> 0 Then
            With objComando
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProgramaFidelidadeAdministradora <> 0 Then
            With objComando
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If

        If CdResgateFidelidadeAdministradora <> 0 Then
            With objComando
                .Parameters.Add("@CdResgateFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdResgateFidelidadeAdministradora").Value = CdResgateFidelidadeAdministradora
            End With
        End If

        ' Trim makes a CPF made only of spaces count as empty, so no filter is added for it. An
        ' argument passed explicitly as Nothing would throw on Trim, so callers must send "" and
        ' not Nothing to skip this filter.
        If DsCPFCliente.Trim <> "" Then
            With objComando
                .Parameters.Add("@DsCPFCliente", SqlDbType.VarChar)
                .Parameters("@DsCPFCliente").Value = DsCPFCliente
            End With
        End If

        If CdTipoNF <> 0 Then
            With objComando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With objComando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If NoRecebimento <> 0 Then
            With objComando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        If NoAndamento <> 0 Then
            With objComando
                .Parameters.Add("@NoAndamento", SqlDbType.Int)
                .Parameters("@NoAndamento").Value = NoAndamento
            End With
        End If

        ' In Visual Basic string comparison Nothing equals String.Empty, so both skip this filter.
        ' Unlike DsCPFCliente there is no Trim here, so a value of "  " is still bound and
        ' searched for literally.
        If DsIdentificacaoVenda <> String.Empty Then
            With objComando
                .Parameters.Add("@DsIdentificacaoVenda", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoVenda").Value = DsIdentificacaoVenda
            End With
        End If

        If DsIdentificacaoRecebimento <> String.Empty Then
            With objComando
                .Parameters.Add("@DsIdentificacaoRecebimento", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoRecebimento").Value = DsIdentificacaoRecebimento
            End With
        End If

        ' The date range is bound only when both ends are set: an unset Date equals Nothing, which
        ' is Date.MinValue. With only DtInicial given, neither date parameter is added, so the
        ' builder must leave the range out in that case as well.
        If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
            With objComando
                ' SqlDbType.Date sends only the calendar day, so any time part of DtInicial or
                ' DtFinal is dropped before the comparison reaches the server.
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial

                .Parameters.Add("@DtFinal", SqlDbType.Date)
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If

        ' The reader is returned open and still bound to the connection. The caller owns it and
        ' must close it before running another command on the same connection, unless that
        ' connection allows several active result sets.
        Try
            _consultar = objComando.ExecuteReader
        Catch ex As SqlException
            ' SQL errors are rethrown as ExecuteSqlException, built from a text that merges the
            ' command with its parameters, and the original exception is kept as the inner one.
            ' Calls to this class surface server errors in this form.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            ' Any other exception, such as one from an invalid connection state, is passed on
            ' without wrapping.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists the ResgateFidelidadeAdministradora rows that the builder's cancel query selects. It
    ''' uses a subset of the _consultar filters with the same rules: zero or empty means no filter,
    ''' and both dates are needed for the range. The result is returned as an open reader that the
    ''' caller must close.
    ''' </summary>
    Private Function _consultarResgateFidelidadeAdministradoraParaCancelar(ByRef BDados As BancoDeDados _
                                , Optional ByVal CdPessoaUsuaria As Integer = 0 _
                                , Optional ByVal DsCPFCliente As String = "" _
                                , Optional ByVal CdTipoNF As Integer = 0 _
                                , Optional ByVal NoNota As Integer = 0 _
                                , Optional ByVal NoAndamento As Integer = 0 _
                                , Optional ByVal DsIdentificacaoVenda As String = "" _
                                , Optional ByVal DtInicial As Date = Nothing _
                                , Optional ByVal DtFinal As Date = Nothing) As System.Data.Common.DbDataReader Implements IResgateFidelidadeAdministradoraDAL._consultarResgateFidelidadeAdministradoraParaCancelar


        Dim strSQL As String
        ' Only these eight values reach the builder, and the parameter checks below cover exactly
        ' these eight. Adding a filter means changing the builder call and adding a matching
        ' parameter block here.
        strSQL = ResgateFidelidadeAdministradoraDALSQL._consultarResgateFidelidadeAdministradoraParaCancelarSQL(CdPessoaUsuaria _
                                                , DsCPFCliente _
                                                , CdTipoNF _
                                                , NoNota _
                                                , NoAndamento _
                                                , DsIdentificacaoVenda _
                                                , DtInicial _
                                                , DtFinal)

        Dim objComando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' As in _consultar, a CPF made only of spaces is skipped, and an argument of Nothing would
        ' throw on Trim.
        If DsCPFCliente.Trim <> "" Then
            With objComando
                .Parameters.Add("@DsCPFCliente", SqlDbType.VarChar)
                .Parameters("@DsCPFCliente").Value = DsCPFCliente
            End With
        End If

        If CdTipoNF <> 0 Then
            With objComando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With objComando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If NoAndamento <> 0 Then
            With objComando
                .Parameters.Add("@NoAndamento", SqlDbType.Int)
                .Parameters("@NoAndamento").Value = NoAndamento
            End With
        End If

        If DsIdentificacaoVenda <> String.Empty Then
            With objComando
                .Parameters.Add("@DsIdentificacaoVenda", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoVenda").Value = DsIdentificacaoVenda
            End With
        End If

        ' The range is applied only when both dates differ from Date.MinValue, and each is sent as
        ' SqlDbType.Date, so its time part is dropped.
        If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
            With objComando
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial

                .Parameters.Add("@DtFinal", SqlDbType.Date)
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If

        Try
            ' Hands the open reader to the caller, who must close it before reusing the
            ' connection.
            _consultarResgateFidelidadeAdministradoraParaCancelar = objComando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a single record by its two keys, CdPessoaUsuaria and
    ''' CdResgateFidelidadeAdministradora, and returns it as an open reader. A key passed as 0 gets
    ''' no parameter, so the builder has to omit that condition for the command to run.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdResgateFidelidadeAdministradora As Integer) As System.Data.Common.DbDataReader Implements IResgateFidelidadeAdministradoraDAL._obter
        Dim strSQL As String
        strSQL = ResgateFidelidadeAdministradoraDALSQL._obterSQLSelect(CdPessoaUsuaria, CdResgateFidelidadeAdministradora)
        Dim objComando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        ' A zero key is treated as absent, the same way it is in the filtered queries above.
        If CdPessoaUsuaria <> 0 Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdResgateFidelidadeAdministradora <> 0 Then
            With objComando
                .Parameters.Add("@CdResgateFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdResgateFidelidadeAdministradora").Value = CdResgateFidelidadeAdministradora
            End With
        End If

        Try
            ' Return inside Try hands back the open reader; closing it is the caller's job.
            Return objComando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from ResgateFidelidadeAdministradoraBO. It takes the fully declared insert
    ''' command from _consultarComandoIncluir and assigns every parameter a value, using the
    ''' object's value or DBNull. Parameters are looked up by name, so the names used here must
    ''' match the ones declared there exactly.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados _
                         , ByRef ResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO) Implements IResgateFidelidadeAdministradoraDAL._incluir

        ' The factory declares all the insert parameters with their types and sizes; this method
        ' only fills in their values.
        Dim objComando As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ResgateFidelidadeAdministradoraBO
            ' For key and code columns, 0 means unset and is written as NULL. For example, a
            ' CdContaAReceber of 0 stores NULL, not 0.
            If .CdContaAReceber <> 0 Then _
            objComando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber _
            Else objComando.Parameters("@Cd_ContaAReceber").Value = DBNull.Value
            If .CdPessoaUsuaria <> 0 Then _
            objComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria _
            Else objComando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            If .CdProgramaFidelidadeAdministradora <> 0 Then _
            objComando.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = .CdProgramaFidelidadeAdministradora _
            Else objComando.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = DBNull.Value
            If .CdResgateFidelidadeAdministradora <> 0 Then _
            objComando.Parameters("@Cd_ResgateFidelidadeAdministradora").Value = .CdResgateFidelidadeAdministradora _
            Else objComando.Parameters("@Cd_ResgateFidelidadeAdministradora").Value = DBNull.Value
            ' On insert a missing CPF is stored as an empty string, not NULL, while _alterar
            ' stores NULL in the same case. Rows created and later updated without a CPF can
            ' therefore hold either value.
            If .DsCPFCliente IsNot Nothing Then _
            objComando.Parameters("@Ds_CPFCliente").Value = .DsCPFCliente _
            Else objComando.Parameters("@Ds_CPFCliente").Value = String.Empty
            ' This field is compared with String.Empty, so both Nothing and "" become NULL. The
            ' string fields tested with IsNot Nothing instead store "" as an empty string.
            If .DsIdentificacaoRecebimento <> String.Empty Then _
            objComando.Parameters("@Ds_IdentificacaoRecebimento").Value = .DsIdentificacaoRecebimento _
            Else objComando.Parameters("@Ds_IdentificacaoRecebimento").Value = DBNull.Value
            ' Only Nothing becomes NULL here; an empty DsIdentificacaoVenda is written as "".
            If .DsIdentificacaoVenda IsNot Nothing Then _
            objComando.Parameters("@Ds_IdentificacaoVenda").Value = .DsIdentificacaoVenda _
            Else objComando.Parameters("@Ds_IdentificacaoVenda").Value = DBNull.Value
            If .DsMensagemRetorno IsNot Nothing Then _
            objComando.Parameters("@Ds_MensagemRetorno").Value = .DsMensagemRetorno _
            Else objComando.Parameters("@Ds_MensagemRetorno").Value = DBNull.Value
            If .DsNSU IsNot Nothing Then _
            objComando.Parameters("@Ds_NSU").Value = .DsNSU _
            Else objComando.Parameters("@Ds_NSU").Value = DBNull.Value
            If .DsStringEnviada IsNot Nothing Then _
            objComando.Parameters("@Ds_StringEnviada").Value = .DsStringEnviada _
            Else objComando.Parameters("@Ds_StringEnviada").Value = DBNull.Value
            If .DsStringRecebida IsNot Nothing Then _
            objComando.Parameters("@Ds_StringRecebida").Value = .DsStringRecebida _
            Else objComando.Parameters("@Ds_StringRecebida").Value = DBNull.Value
            ' An unset Date equals Date.MinValue and is written as NULL. This also keeps year-1
            ' values out of the DateTime column, whose range starts in 1753.
            If .DtFechamento <> Nothing Then _
            objComando.Parameters("@Dt_Fechamento").Value = ResgateFidelidadeAdministradoraBO.DtFechamento _
            Else objComando.Parameters("@Dt_Fechamento").Value = DBNull.Value
            If .DtResgateFidelidadeAdministradora <> Nothing Then _
            objComando.Parameters("@Dt_ResgateFidelidadeAdministradora").Value = ResgateFidelidadeAdministradoraBO.DtResgateFidelidadeAdministradora _
            Else objComando.Parameters("@Dt_ResgateFidelidadeAdministradora").Value = DBNull.Value
            If .DtVencimento <> Nothing Then _
            objComando.Parameters("@Dt_Vencimento").Value = ResgateFidelidadeAdministradoraBO.DtVencimento _
            Else objComando.Parameters("@Dt_Vencimento").Value = DBNull.Value
            ' IsDBNull is true only when the property holds DBNull itself, so any other value,
            ' including False or 0, is written as it is. The flag, sequence and amount fields
            ' below follow the same rule.
            If Not IsDBNull(.IcFechada) Then _
            objComando.Parameters("@Ic_Fechada").Value = .IcFechada _
            Else objComando.Parameters("@Ic_Fechada").Value = DBNull.Value
            If Not IsDBNull(.IcSincronizado) Then _
            objComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado _
            Else objComando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            ' Unlike NoRecebimento, a NoAndamento of 0 is stored as 0, because this check is
            ' IsDBNull and not a test against zero.
            If Not IsDBNull(.NoAndamento) Then _
            objComando.Parameters("@No_Andamento").Value = .NoAndamento _
            Else objComando.Parameters("@No_Andamento").Value = DBNull.Value
            If Not IsDBNull(.NoBDFezAtualizacao) Then _
            objComando.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao _
            Else objComando.Parameters("@No_BDFezAtualizacao").Value = DBNull.Value
            ' NoRecebimento follows the key rule, so 0 is stored as NULL. This is not how
            ' NoAndamento is handled above.
            If .NoRecebimento <> 0 Then _
            objComando.Parameters("@No_Recebimento").Value = .NoRecebimento _
            Else objComando.Parameters("@No_Recebimento").Value = DBNull.Value
            If Not IsDBNull(.VlCompra) Then _
            objComando.Parameters("@Vl_Compra").Value = .VlCompra _
            Else objComando.Parameters("@Vl_Compra").Value = DBNull.Value
            If Not IsDBNull(.VlCusto) Then _
            objComando.Parameters("@Vl_Custo").Value = .VlCusto _
            Else objComando.Parameters("@Vl_Custo").Value = DBNull.Value
            If Not IsDBNull(.VlPagoPeloCliente) Then _
            objComando.Parameters("@Vl_PagoPeloCliente").Value = .VlPagoPeloCliente _
            Else objComando.Parameters("@Vl_PagoPeloCliente").Value = DBNull.Value
            If Not IsDBNull(.VlResgateFidelidadeAdministradora) Then _
            objComando.Parameters("@Vl_ResgateFidelidadeAdministradora").Value = .VlResgateFidelidadeAdministradora _
            Else objComando.Parameters("@Vl_ResgateFidelidadeAdministradora").Value = DBNull.Value
            ' CdTipoNF and NoNota also map 0 to NULL, so a row inserted with NoNota = 0 cannot be
            ' found later by a NoNota filter, since that filter is skipped for 0.
            If .CdTipoNF <> 0 Then _
            objComando.Parameters("@Cd_TipoNF").Value = .CdTipoNF _
            Else objComando.Parameters("@Cd_TipoNF").Value = DBNull.Value
            If .NoNota <> 0 Then _
            objComando.Parameters("@No_Nota").Value = .NoNota _
            Else objComando.Parameters("@No_Nota").Value = DBNull.Value
            ' A missing NmUsuario is stored as NULL; an empty one is stored as "".
            If .NmUsuario IsNot Nothing Then _
            objComando.Parameters("@Nm_Usuario").Value = .NmUsuario _
            Else objComando.Parameters("@Nm_Usuario").Value = DBNull.Value
        End With

        Try
            ' The affected-row count from ExecuteNonQuery is discarded, so an insert that affects
            ' no rows raises no error here.
            objComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates one row from ResgateFidelidadeAdministradoraBO using the command from
    ''' _consultarComandoAtualizar. Values are bound with the same rules as _incluir, except for the
    ''' two string fields noted below. Which row is changed depends on the update text, which gets
    ''' its key values from the same parameters.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados _
                         , ByRef ResgateFidelidadeAdministradoraBO As ResgateFidelidadeAdministradoraBO) Implements IResgateFidelidadeAdministradoraDAL._alterar

        ' The update command declares the same parameters, with the same names, types and sizes,
        ' as the insert command.
        Dim objComando As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ResgateFidelidadeAdministradoraBO
            If .CdContaAReceber <> 0 Then _
            objComando.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber _
            Else objComando.Parameters("@Cd_ContaAReceber").Value = DBNull.Value
            If .CdPessoaUsuaria <> 0 Then _
            objComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria _
            Else objComando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            If .CdProgramaFidelidadeAdministradora <> 0 Then _
            objComando.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = .CdProgramaFidelidadeAdministradora _
            Else objComando.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = DBNull.Value
            If .CdResgateFidelidadeAdministradora <> 0 Then _
            objComando.Parameters("@Cd_ResgateFidelidadeAdministradora").Value = .CdResgateFidelidadeAdministradora _
            Else objComando.Parameters("@Cd_ResgateFidelidadeAdministradora").Value = DBNull.Value
            ' On update a missing CPF becomes NULL, whereas _incluir writes an empty string.
            If .DsCPFCliente IsNot Nothing Then _
            objComando.Parameters("@Ds_CPFCliente").Value = .DsCPFCliente _
            Else objComando.Parameters("@Ds_CPFCliente").Value = DBNull.Value
            If .DsIdentificacaoRecebimento <> String.Empty Then _
            objComando.Parameters("@Ds_IdentificacaoRecebimento").Value = .DsIdentificacaoRecebimento _
            Else objComando.Parameters("@Ds_IdentificacaoRecebimento").Value = DBNull.Value
            If .DsIdentificacaoVenda IsNot Nothing Then _
            objComando.Parameters("@Ds_IdentificacaoVenda").Value = .DsIdentificacaoVenda _
            Else objComando.Parameters("@Ds_IdentificacaoVenda").Value = DBNull.Value
            ' On update a missing DsMensagemRetorno becomes an empty string, whereas _incluir
            ' writes NULL.
            If .DsMensagemRetorno IsNot Nothing Then _
            objComando.Parameters("@Ds_MensagemRetorno").Value = .DsMensagemRetorno _
            Else objComando.Parameters("@Ds_MensagemRetorno").Value = String.Empty
            If .DsNSU IsNot Nothing Then _
            objComando.Parameters("@Ds_NSU").Value = .DsNSU _
            Else objComando.Parameters("@Ds_NSU").Value = DBNull.Value
            If .DsStringEnviada IsNot Nothing Then _
            objComando.Parameters("@Ds_StringEnviada").Value = .DsStringEnviada _
            Else objComando.Parameters("@Ds_StringEnviada").Value = DBNull.Value
            If .DsStringRecebida IsNot Nothing Then _
            objComando.Parameters("@Ds_StringRecebida").Value = .DsStringRecebida _
            Else objComando.Parameters("@Ds_StringRecebida").Value = DBNull.Value
            ' Date.MinValue stands for an unset date and is sent as NULL, as in _incluir.
            If .DtFechamento <> Nothing Then _
            objComando.Parameters("@Dt_Fechamento").Value = .DtFechamento _
            Else objComando.Parameters("@Dt_Fechamento").Value = DBNull.Value
            If .DtResgateFidelidadeAdministradora <> Nothing Then _
            objComando.Parameters("@Dt_ResgateFidelidadeAdministradora").Value = .DtResgateFidelidadeAdministradora _
            Else objComando.Parameters("@Dt_ResgateFidelidadeAdministradora").Value = DBNull.Value
            If .DtVencimento <> Nothing Then _
            objComando.Parameters("@Dt_Vencimento").Value = .DtVencimento _
            Else objComando.Parameters("@Dt_Vencimento").Value = DBNull.Value
            ' Flags, sequence numbers and amounts are sent as they are unless they hold DBNull, so
            ' a value of 0 or False overwrites the stored value.
            If Not IsDBNull(.IcFechada) Then _
            objComando.Parameters("@Ic_Fechada").Value = .IcFechada _
            Else objComando.Parameters("@Ic_Fechada").Value = DBNull.Value
            If Not IsDBNull(.IcSincronizado) Then _
            objComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado _
            Else objComando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            If Not IsDBNull(.NoAndamento) Then _
            objComando.Parameters("@No_Andamento").Value = .NoAndamento _
            Else objComando.Parameters("@No_Andamento").Value = DBNull.Value
            If Not IsDBNull(.NoBDFezAtualizacao) Then _
            objComando.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao _
            Else objComando.Parameters("@No_BDFezAtualizacao").Value = DBNull.Value
            If .NoRecebimento <> 0 Then _
            objComando.Parameters("@No_Recebimento").Value = .NoRecebimento _
            Else objComando.Parameters("@No_Recebimento").Value = DBNull.Value
            If Not IsDBNull(.VlCompra) Then _
            objComando.Parameters("@Vl_Compra").Value = .VlCompra _
            Else objComando.Parameters("@Vl_Compra").Value = DBNull.Value
            If Not IsDBNull(.VlCusto) Then _
            objComando.Parameters("@Vl_Custo").Value = .VlCusto _
            Else objComando.Parameters("@Vl_Custo").Value = DBNull.Value
            If Not IsDBNull(.VlPagoPeloCliente) Then _
            objComando.Parameters("@Vl_PagoPeloCliente").Value = .VlPagoPeloCliente _
            Else objComando.Parameters("@Vl_PagoPeloCliente").Value = DBNull.Value
            If Not IsDBNull(.VlResgateFidelidadeAdministradora) Then _
            objComando.Parameters("@Vl_ResgateFidelidadeAdministradora").Value = .VlResgateFidelidadeAdministradora _
            Else objComando.Parameters("@Vl_ResgateFidelidadeAdministradora").Value = DBNull.Value
            If .CdTipoNF <> 0 Then _
            objComando.Parameters("@Cd_TipoNF").Value = .CdTipoNF _
            Else objComando.Parameters("@Cd_TipoNF").Value = DBNull.Value
            If .NoNota <> 0 Then _
            objComando.Parameters("@No_Nota").Value = .NoNota _
            Else objComando.Parameters("@No_Nota").Value = DBNull.Value
            If .NmUsuario IsNot Nothing Then _
            objComando.Parameters("@Nm_Usuario").Value = .NmUsuario _
            Else objComando.Parameters("@Nm_Usuario").Value = DBNull.Value
        End With

        Try
            ' An update that matches no row gives no error, because the affected-row count is not
            ' checked.
            objComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the row with the given CdPessoaUsuaria and CdResgateFidelidadeAdministradora. Unlike
    ''' the lookups, both parameters are always set, even when 0, so a zero key is sent to the
    ''' server as 0 rather than left out.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados _
                         , ByRef CdPessoaUsuaria As Integer _
                         , ByRef CdResgateFidelidadeAdministradora As Integer) Implements IResgateFidelidadeAdministradoraDAL._excluir

        ' The keys are passed to the factory, but the factory only declares the parameters; their
        ' values are assigned on the next two lines.
        Dim objComando As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdResgateFidelidadeAdministradora)

        ' Both key parameters are always bound, so the delete text can rely on @Cd_PessoaUsuaria
        ' and @Cd_ResgateFidelidadeAdministradora being present.
        objComando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        objComando.Parameters("@Cd_ResgateFidelidadeAdministradora").Value = CdResgateFidelidadeAdministradora

        Try
            ' The number of rows deleted is not returned, so deleting a key that does not exist
            ' completes silently.
            objComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the builder's existence query returns a non-empty first value for the two
    ''' keys. A key passed as 0 gets no parameter, following the same rule as _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados _
                             , ByRef CdPessoaUsuaria As Integer _
                             , ByRef CdResgateFidelidadeAdministradora As Integer) As Boolean Implements IResgateFidelidadeAdministradoraDAL._existe

        Dim objComando As SqlClient.SqlCommand
        Dim strSQL As String
        strSQL = ResgateFidelidadeAdministradoraDALSQL._existeSQLSelect(CdPessoaUsuaria, CdResgateFidelidadeAdministradora)
        objComando = New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdResgateFidelidadeAdministradora <> 0 Then
            With objComando
                .Parameters.Add("@CdResgateFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdResgateFidelidadeAdministradora").Value = CdResgateFidelidadeAdministradora
            End With
        End If

        Dim strC As String
        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when there are
            ' no rows, and the result is converted implicitly to String. For example, with no
            ' matching row strC is Nothing.
            strC = objComando.ExecuteScalar
            ' In Visual Basic, Nothing compared with String.Empty counts as equal, so no row gives
            ' False. A first column whose text is empty also gives False.
            If strC <> String.Empty Then
                _existe = True
            Else
                _existe = False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the Integer that the builder's identifier query yields as its single value. It takes
    ''' no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IResgateFidelidadeAdministradoraDAL._consultarIdentificador
        Dim strSQL As String
        strSQL = ResgateFidelidadeAdministradoraDALSQL._consultarSQLSelectIdentificador()
        Dim objComando As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)

        Try
            ' The scalar is converted implicitly to Integer. If the query returns no row,
            ' ExecuteScalar yields Nothing and the method returns 0.
            _consultarIdentificador = objComando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the NoCheckSum value of one record by its two keys and returns it as an Integer. A
    ''' NULL value in the database, or no matching row, is returned as 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados _
                             , ByRef CdPessoaUsuaria As Integer _
                             , ByRef CdResgateFidelidadeAdministradora As Integer) As Integer Implements IResgateFidelidadeAdministradoraDAL._obterNoCheckSum
        Dim strSQL As String
        strSQL = ResgateFidelidadeAdministradoraDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdResgateFidelidadeAdministradora)
        Dim objComando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdResgateFidelidadeAdministradora <> 0 Then
            With objComando
                .Parameters.Add("@CdResgateFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdResgateFidelidadeAdministradora").Value = CdResgateFidelidadeAdministradora
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and once more to get the value that is
            ' returned. Each call is a separate round trip to the server.
            If Not IsDBNull(objComando.ExecuteScalar) Then
                Return objComando.ExecuteScalar
            Else
                ' Returning Nothing from an Integer function returns 0. If no row matches, the
                ' first result is Nothing rather than DBNull, so the second call also returns
                ' Nothing, and that again becomes 0.
                Return Nothing
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the builder's query for CdPessoaUsuaria, CdTipoNF and NoNota and returns its single
    ''' value as a Decimal. A missing row gives Nothing, which converts to 0.
    ''' </summary>
    Private Function _obterRecebimentoCashbackbeblueEmAndamentoSeExistir(ByRef BDados As BancoDeDados _
                                                                        , ByVal CdPessoaUsuaria As Integer _
                                                                        , ByVal CdTipoNF As Integer _
                                                                        , ByVal NoNota As Integer) As Decimal Implements IResgateFidelidadeAdministradoraDAL._obterRecebimentoCashbackbeblueEmAndamentoSeExistir

        ' This SQL text is built without the arguments, so it cannot leave out a condition when a
        ' value is 0. Any placeholder it contains must be matched by a parameter below, which in
        ' practice means passing nonzero values for the placeholders the text uses.
        Dim strSQL As String = ResgateFidelidadeAdministradoraDALSQL._obterRecebimentoCashbackbeblueEmAndamentoSeExistirSQL()
        Dim objComando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> 0 Then
            With objComando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With objComando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            ' The scalar is converted implicitly to Decimal: no row gives 0. A number comes back
            ' unchanged; for example, 12.50 from the server is returned as 12.50D.
            Return objComando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the builder's update for the item identified by CdPessoaUsuaria, CdTipoNF, NoNota,
    ''' DsIdentificacaoVenda and NoAndamento. Each parameter is bound only when its value is nonzero
    ''' or non-empty.
    ''' </summary>
    Private Sub _atualizarResgateFidelidadeAdministradora(ByRef BDados As BancoDeDados _
                                                , ByVal CdPessoaUsuaria As Integer _
                                                , ByVal CdTipoNF As Integer _
                                                , ByVal NoNota As Integer _
                                                , ByVal DsIdentificacaoVenda As String _
                                                , ByVal NoAndamento As Integer _
                                                , ByVal NoRecebimento As Integer _
                                                , ByVal DsMensagemRetorno As String) Implements IResgateFidelidadeAdministradoraDAL._atualizarResgateFidelidadeAdministradora
        ' Only NoRecebimento and DsMensagemRetorno shape the SQL text, which lets the builder
        ' leave out those assignments when they are unset. The other arguments reach the command
        ' only as parameters, so their placeholders need nonzero or non-empty values to be
        ' declared.
        Dim strSQL As String = ResgateFidelidadeAdministradoraDALSQL._atualizarResgateFidelidadeAdministradoraSQL(NoRecebimento, DsMensagemRetorno)
        Dim objComando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> 0 Then
            With objComando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With objComando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If NoAndamento <> 0 Then
            With objComando
                .Parameters.Add("@NoAndamento", SqlDbType.Int)
                .Parameters("@NoAndamento").Value = NoAndamento
            End With
        End If

        If NoRecebimento <> 0 Then
            With objComando
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        ' Nothing and "" both skip this parameter, because Visual Basic compares Nothing as equal
        ' to String.Empty.
        If DsIdentificacaoVenda <> String.Empty Then
            With objComando
                .Parameters.Add("@DsIdentificacaoVenda", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoVenda").Value = DsIdentificacaoVenda
            End With
        End If

        ' An empty DsMensagemRetorno is not bound. It must match the builder, which received the
        ' same value to decide whether the message goes into the text.
        If DsMensagemRetorno <> String.Empty Then
            With objComando
                .Parameters.Add("@DsMensagemRetorno", SqlDbType.VarChar)
                .Parameters("@DsMensagemRetorno").Value = DsMensagemRetorno
            End With
        End If

        Try
            ' The number of affected rows is ignored; an update that matches nothing completes
            ' without error.
            objComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the builder's fixed statement to mark the record for the given person, invoice and sale
    ''' identification as finished. Each argument is bound only when it is nonzero or non-empty.
    ''' </summary>
    Private Sub _finalizarResgateCashBack(ByRef BDados As BancoDeDados _
                                        , ByVal CdPessoaUsuaria As Integer _
                                        , ByVal CdTipoNF As Integer _
                                        , ByVal NoNota As Integer _
                                        , ByVal DsIdentificacaoVenda As String) Implements IResgateFidelidadeAdministradoraDAL._finalizarResgateCashBack
        ' The text does not depend on the arguments, so every placeholder in it needs the matching
        ' argument to be set. Otherwise SQL Server reports an undeclared variable, which is
        ' rethrown as ExecuteSqlException.
        Dim strSQL As String = ResgateFidelidadeAdministradoraDALSQL._finalizarResgateCashBackSQL()
        Dim objComando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> 0 Then
            With objComando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With objComando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If DsIdentificacaoVenda <> String.Empty Then
            With objComando
                .Parameters.Add("@DsIdentificacaoVenda", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoVenda").Value = DsIdentificacaoVenda
            End With
        End If

        Try
            ' No row count is checked, so running this when no row matches has no visible effect.
            objComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns an open reader over the in-progress records that the builder's fixed query selects
    ''' for the given person, program, invoice type and invoice number. The caller must close the
    ''' reader.
    ''' </summary>
    Private Function _consultarTransacaoBeBlueEmAndamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProgramaFidelidadeAdministradora As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As System.Data.Common.DbDataReader Implements IResgateFidelidadeAdministradoraDAL._consultarTransacaoBeBlueEmAndamento
        ' The query text is fixed, so the parameters bound below must cover every placeholder it
        ' uses; a value of 0 for any of these arguments leaves its placeholder unbound.
        Dim strSQL As String = ResgateFidelidadeAdministradoraDALSQL._consultarTransacaoBeBlueEmAndamentoSQL()
        Dim objComando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProgramaFidelidadeAdministradora <> 0 Then
            With objComando
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If

        If CdTipoNF <> 0 Then
            With objComando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With objComando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            ' The reader stays open on BDados.Conexao until the caller closes it.
            Return objComando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns, as an Integer, the single value from the builder's fixed query for the given
    ''' person, program, invoice type, invoice number and NoAndamento. No matching row gives 0.
    ''' </summary>
    Private Function _obterCdResgateFidelidadeAdministradoraDaNotaEmAndamentoSeExistir(ByRef BDados As BancoDeDados _
                                                                                    , ByVal CdPessoaUsuaria As Integer _
                                                                                    , ByVal CdProgramaFidelidadeAdministradora As Integer _
                                                                                    , ByVal CdTipoNF As Integer _
                                                                                    , ByVal NoNota As Integer _
                                                                                    , ByVal NoAndamento As Integer) As Integer Implements IResgateFidelidadeAdministradoraDAL._obterCdResgateFidelidadeAdministradoraDaNotaEmAndamentoSeExistir
        ' As with the other fixed queries, zero arguments are left unbound, so callers need
        ' nonzero values for each placeholder the text uses.
        Dim strSQL As String = ResgateFidelidadeAdministradoraDALSQL._obterCdResgateFidelidadeAdministradoraDaNotaEmAndamentoSeExistirSQL()
        Dim objComando As New SqlClient.SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With objComando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProgramaFidelidadeAdministradora <> 0 Then
            With objComando
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If

        If CdTipoNF <> 0 Then
            With objComando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With objComando
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If NoAndamento <> 0 Then
            With objComando
                .Parameters.Add("@NoAndamento", SqlDbType.Int)
                .Parameters("@NoAndamento").Value = NoAndamento
            End With
        End If

        Try
            ' The scalar is converted implicitly to Integer, and Nothing from an empty result
            ' becomes 0. Callers therefore cannot tell "no row" apart from a stored 0.
            Return objComando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(objComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Private Methods"

    ''' <summary>
    ''' Builds the insert command with every column parameter declared but no values set; _incluir
    ''' fills them in by name. The parameter names here, the ones used in _incluir and the
    ''' placeholders in _consultarSQLInsert must all stay identical.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim strSQL As String
        strSQL = ResgateFidelidadeAdministradoraDALSQL._consultarSQLInsert()

        Dim objComando As New SqlClient.SqlCommand(strSQL, conexao)


        ' The fourth argument only names a source column, which is used when a data adapter fills
        ' values. The code shown here assigns every Value directly.
        objComando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        objComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objComando.Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
        objComando.Parameters.Add("@Cd_ResgateFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ResgateFidelidadeAdministradora")
        ' Size sets the longest string sent for a VarChar parameter; longer values are cut to that
        ' length. For example, a 12-character DsCPFCliente goes out as its first 11 characters.
        objComando.Parameters.Add("@Ds_CPFCliente", SqlDbType.VarChar, 11, "Ds_CPFCliente")
        objComando.Parameters.Add("@Ds_IdentificacaoRecebimento", SqlDbType.VarChar, 200, "Ds_IdentificacaoRecebimento")
        objComando.Parameters.Add("@Ds_IdentificacaoVenda", SqlDbType.VarChar, 200, "Ds_IdentificacaoVenda")
        objComando.Parameters.Add("@Ds_MensagemRetorno", SqlDbType.VarChar, 100, "Ds_MensagemRetorno")
        objComando.Parameters.Add("@Ds_NSU", SqlDbType.VarChar, 40, "Ds_NSU")
        objComando.Parameters.Add("@Ds_StringEnviada", SqlDbType.VarChar, 200, "Ds_StringEnviada")
        objComando.Parameters.Add("@Ds_StringRecebida", SqlDbType.VarChar, 200, "Ds_StringRecebida")
        ' These columns are sent as DateTime, so their time of day is kept, unlike the Date-typed
        ' range filters in the queries.
        objComando.Parameters.Add("@Dt_Fechamento", SqlDbType.DateTime, 15, "Dt_Fechamento")
        objComando.Parameters.Add("@Dt_ResgateFidelidadeAdministradora", SqlDbType.DateTime, 15, "Dt_ResgateFidelidadeAdministradora")
        objComando.Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 15, "Dt_Vencimento")
        objComando.Parameters.Add("@Ic_Fechada", SqlDbType.Bit, 6, "Ic_Fechada")
        objComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        objComando.Parameters.Add("@No_Andamento", SqlDbType.Int, 10, "No_Andamento")
        ' No_BDFezAtualizacao is the only BigInt column; the other numeric codes and counters are
        ' Int.
        objComando.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.BigInt, 15, "No_BDFezAtualizacao")
        objComando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        ' The amount columns are sent as Decimal. Size gives no precision or scale here, so the
        ' value's own digits are what get sent.
        objComando.Parameters.Add("@Vl_Compra", SqlDbType.Decimal, 15, "Vl_Compra")
        objComando.Parameters.Add("@Vl_Custo", SqlDbType.Decimal, 15, "Vl_Custo")
        objComando.Parameters.Add("@Vl_PagoPeloCliente", SqlDbType.Decimal, 15, "Vl_PagoPeloCliente")
        objComando.Parameters.Add("@Vl_ResgateFidelidadeAdministradora", SqlDbType.Decimal, 15, "Vl_ResgateFidelidadeAdministradora")
        objComando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        objComando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        objComando.Parameters.Add("@Nm_Usuario", SqlDbType.VarChar, 20, "Nm_Usuario")

        Return objComando
    End Function

    ''' <summary>
    ''' Builds the update command with the same parameter set as the insert. Any column added or
    ''' removed must be changed in this method, in _consultarComandoIncluir, in the SQL builder, and
    ''' in both binding blocks.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim strSQL As String
        strSQL = ResgateFidelidadeAdministradoraDALSQL._consultarSQLUpdate()
        Dim objComando As New SqlClient.SqlCommand(strSQL, conexao)

        objComando.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        objComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objComando.Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
        objComando.Parameters.Add("@Cd_ResgateFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ResgateFidelidadeAdministradora")
        objComando.Parameters.Add("@Ds_CPFCliente", SqlDbType.VarChar, 11, "Ds_CPFCliente")
        objComando.Parameters.Add("@Ds_IdentificacaoRecebimento", SqlDbType.VarChar, 200, "Ds_IdentificacaoRecebimento")
        objComando.Parameters.Add("@Ds_IdentificacaoVenda", SqlDbType.VarChar, 200, "Ds_IdentificacaoVenda")
        objComando.Parameters.Add("@Ds_MensagemRetorno", SqlDbType.VarChar, 100, "Ds_MensagemRetorno")
        objComando.Parameters.Add("@Ds_NSU", SqlDbType.VarChar, 40, "Ds_NSU")
        objComando.Parameters.Add("@Ds_StringEnviada", SqlDbType.VarChar, 200, "Ds_StringEnviada")
        objComando.Parameters.Add("@Ds_StringRecebida", SqlDbType.VarChar, 200, "Ds_StringRecebida")
        objComando.Parameters.Add("@Dt_Fechamento", SqlDbType.DateTime, 15, "Dt_Fechamento")
        objComando.Parameters.Add("@Dt_ResgateFidelidadeAdministradora", SqlDbType.DateTime, 15, "Dt_ResgateFidelidadeAdministradora")
        objComando.Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 15, "Dt_Vencimento")
        objComando.Parameters.Add("@Ic_Fechada", SqlDbType.Bit, 6, "Ic_Fechada")
        objComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        objComando.Parameters.Add("@No_Andamento", SqlDbType.Int, 10, "No_Andamento")
        objComando.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.BigInt, 15, "No_BDFezAtualizacao")
        objComando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        objComando.Parameters.Add("@Vl_Compra", SqlDbType.Decimal, 15, "Vl_Compra")
        objComando.Parameters.Add("@Vl_Custo", SqlDbType.Decimal, 15, "Vl_Custo")
        objComando.Parameters.Add("@Vl_PagoPeloCliente", SqlDbType.Decimal, 15, "Vl_PagoPeloCliente")
        objComando.Parameters.Add("@Vl_ResgateFidelidadeAdministradora", SqlDbType.Decimal, 15, "Vl_ResgateFidelidadeAdministradora")
        objComando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        objComando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        objComando.Parameters.Add("@Nm_Usuario", SqlDbType.VarChar, 20, "Nm_Usuario")

        Return objComando
    End Function

    ''' <summary>
    ''' Builds the delete command with only the two key parameters declared. The key arguments are
    ''' not used here, and _excluir assigns their values after this method returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection _
                                              , ByRef CdPessoaUsuaria As Integer _
                                              , ByRef CdResgateFidelidadeAdministradora As Integer) As Data.Common.DbCommand

        Dim strSQL As String
        strSQL = ResgateFidelidadeAdministradoraDALSQL._consultarSQLDelete()
        Dim objComando As New SqlClient.SqlCommand(strSQL, conexao)

        ' These names carry underscores, like the insert and update parameters, unlike the
        ' @CdPessoaUsuaria-style names used by the filtered queries. Each set must match its own
        ' SQL text.
        objComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        objComando.Parameters.Add("@Cd_ResgateFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ResgateFidelidadeAdministradora")

        Return objComando
    End Function

#End Region

End Class
