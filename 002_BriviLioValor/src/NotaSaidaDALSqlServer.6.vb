' Data-access methods for a partial class implementing INotaSaidaDAL that run SQL Server commands
' on the connection held by the BancoDeDados argument. Most methods get their SQL text from
' NotaSaidaDALSQL, build a SqlCommand on BDados.Conexao, bind typed parameters and then run it as
' a non-query, a scalar or a reader. One method calls a stored procedure by name and reads output
' parameters instead. Each SqlException is wrapped in ExecuteSqlException with a message from
' ParaString.MergeSqlEParametro, and other exceptions are rethrown. The connection must already be
' open, since SqlCommand runs on it directly and no method here opens, closes or enlists it.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class NotaSaidaDALSqlServer
    Implements INotaSaidaDAL

#Region "LerNota"

    ''' <summary>
    ''' Runs an update whose values are all passed to the SQL builder, so the returned text has to
    ''' carry them itself; no parameters are bound on this command.
    ''' </summary>
    Private Sub _ratearDescontaNoItemNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, VlDesconto As Decimal) Implements INotaSaidaDAL._ratearDescontaNoItemNotaSaida
        Dim Sqlstr As String = NotaSaidaDALSQL._ratearDescontaNoItemNotaSaidaSQL(CdPessoaUsuaria, CdTipoNF, NoNota, VlDesconto)

        ' The command only borrows BDados.Conexao and is never disposed here, so the connection's
        ' lifetime stays with the caller.
        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch e As SqlException
            ' The original SqlException becomes the inner exception, and the message is rebuilt
            ' from the command and the error so the failing statement can be found.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _atualizaAndamentoEntregaNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, NoAndamentoEntrega As Comum.Enumerador.NoAndamentoEntrega) Implements INotaSaidaDAL._atualizaAndamentoEntregaNotaSaida
        Dim Sqlstr As String = NotaSaidaDALSQL._atualizaAndamentoEntregaNotaSaidaSQL(CdPessoaUsuaria, CdTipoNF, NoNota, NoAndamentoEntrega)

        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        With cmd
            .Parameters.Add("@NoAndamentoEntrega", SqlDbType.Int)
            ' The enum value is stored as an integer parameter, so its numeric member value
            ' reaches the database.
            .Parameters("@NoAndamentoEntrega").Value = NoAndamentoEntrega
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException( _
                    ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row as a String. A database null or an empty result
    ''' both end with the function returning Nothing.
    ''' </summary>
    Private Function _obterNomeDoEntragadorNoPedido(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As String Implements INotaSaidaDAL._obterNomeDoEntragadorNoPedido
        Dim Sqlstr As String = NotaSaidaDALSQL._obterNomeDoEntragadorNoPedidoSQL(CdPessoaUsuaria, CdTipoNF, NoNota)

        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        Try
            ' When IsDBNull is true the If is skipped, and the function falls off its end with the
            ' String default, Nothing.
            If Not IsDBNull(cmd.ExecuteScalar) Then
                Return CType(cmd.ExecuteScalar, String)
            End If

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Stores an XML document for one note, identified by user, note type and number, as UTF-8
    ''' bytes in a binary parameter.
    ''' </summary>
    Private Sub _salvarXML(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, DsArquivoXML As String) Implements INotaSaidaDAL._salvarXML
        Dim Sqlstr As String = NotaSaidaDALSQL._salvarXMLSQL

        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        Dim oXML As New Xml.XmlDocument
        ' With no resolver set, loading does not fetch external resources such as DTDs or external
        ' entities referenced by the document.
        oXML.XmlResolver = Nothing
        ' XmlDocument.Load with a string argument takes it as a file path or URI to read from, not
        ' as XML content, and a malformed document throws before any SQL runs.
        oXML.Load(DsArquivoXML)
        With cmd
            .Parameters.Add("@DsXML", SqlDbType.Binary)
            ' OuterXml serializes the loaded document again, so insignificant whitespace may be
            ' lost, because XmlDocument does not keep it by default. The text is then encoded as
            ' UTF-8 bytes before it goes into the binary column.
            .Parameters("@DsXML").Value = System.Text.Encoding.UTF8.GetBytes(oXML.OuterXml)
        End With

        Try
            cmd.ExecuteNonQuery()

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Returns an open reader of rows filtered by the arguments. The SQL builder receives every
    ''' filter, including IcVendaAcredito and DsListNotaSaida, and this method binds parameters only
    ''' for those that are non-zero or set.
    ''' </summary>
    Private Function _consultarNfceSemEmissaoDeNfe(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer,
                                                   CdProduto As Integer,
                                                   DtEmissaoInicial As Date, DtEmissaoFinal As Date,
                                                   CdCliente As Integer, NoNota As Integer, IcVendaAcredito As Boolean, DsListNotaSaida As String) _
        As System.Data.Common.DbDataReader Implements INotaSaidaDAL._consultarNfceSemEmissaoDeNfe


        Dim Sqlstr As String = NotaSaidaDALSQL._consultarNfceSemEmissaoDeNfeSQL(CdPessoaUsuaria, CdProduto, DtEmissaoInicial, DtEmissaoFinal, CdCliente, NoNota, IcVendaAcredito, DsListNotaSaida)

        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)
        ' A zero value means that filter is not used, so no parameter is added. Any placeholder
        ' left in the SQL text without a matching parameter makes execution fail.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        'Parametros DtEmissao
        If DtEmissaoInicial <> DtEmissaoInicial AndAlso DtEmissaoFinal <> Date.MinValue Then
            With cmd
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.Date)
                .Parameters("@DtEmissaoInicial").Value = New DateTime(DtEmissaoInicial.Year, DtEmissaoInicial.Month, DtEmissaoInicial.Day, 0, 0, 0)
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.Date)
                .Parameters("@DtEmissaoFinal").Value = New DateTime(DtEmissaoFinal.Year, DtEmissaoFinal.Month, DtEmissaoFinal.Day, 0, 0, 0)
            End With
        End If
        ' Both bounds must be set, or neither date parameter is added. Each one is cut back to
        ' midnight, so a value at 14:35 becomes 00:00:00 of the same day, which makes the range
        ' compare whole days.
        If DtEmissaoInicial <> Date.MinValue And DtEmissaoFinal <> Date.MinValue Then
            With cmd
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.DateTime)
                .Parameters("@DtEmissaoInicial").Value = New DateTime(DtEmissaoInicial.Year, DtEmissaoInicial.Month, DtEmissaoInicial.Day, 0, 0, 0)
                .Parameters("@DtEmissaoFinal").Value = New DateTime(DtEmissaoFinal.Year, DtEmissaoFinal.Month, DtEmissaoFinal.Day, 0, 0, 0)
            End With
        End If

        ' As with the other filters, a zero customer code leaves @CdCliente unbound.
        If CdCliente <> 0 Then
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If NoNota <> 0 Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            ' The reader stays open on BDados.Conexao. The caller must close it, and until then
            ' that connection cannot run another command unless multiple active result sets are
            ' enabled.
            Return cmd.ExecuteReader()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The SQL text takes no arguments, so each filter depends only on the parameters bound below.
    ''' A zero argument leaves its parameter unbound.
    ''' </summary>
    Private Function _consultarNotaDeContaAReceber(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, CdContaAReceber As Integer) As System.Data.Common.DbDataReader Implements INotaSaidaDAL._consultarNotaDeContaAReceber

        Dim Sqlstr As String = NotaSaidaDALSQL._consultarNotaDeContaAReceberSQL()

        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If CdContaAReceber <> 0 Then
            With cmd
                .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                .Parameters("@CdContaAReceber").Value = CdContaAReceber
            End With
        End If

        Try
            ' The open reader is handed to the caller, which must close it before using the
            ' connection again.
            Return cmd.ExecuteReader()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' DtFaturamento, CdCliente and NoNota are passed only to the SQL builder, while
    ''' CdPessoaUsuaria and the two emission dates are bound as parameters here.
    ''' </summary>
    Private Function _consultarNfceAFaturar(ByRef BDados As BancoDeDados,
                                        CdPessoaUsuaria As Integer,
                                        DtEmissaoInicial As Date,
                                        DtEmissaoFinal As Date,
                                        DtFaturamento As Date,
                                        CdCliente As Integer,
                                        NoNota As Integer) _
                             As System.Data.Common.DbDataReader Implements INotaSaidaDAL._consultarNfceAFaturar

        Dim Sqlstr As String = NotaSaidaDALSQL._consultarNfceAFaturarSQL(DtEmissaoInicial, DtEmissaoFinal, DtFaturamento, CdCliente, NoNota)

        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Each date bound is added on its own, unlike the paired check in
        ' _consultarNfceSemEmissaoDeNfe, so one bound can be set without the other. SqlDbType.Date
        ' sends only the date part.
        If DtEmissaoInicial <> Date.MinValue Then
            With cmd
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.Date)
                .Parameters("@DtEmissaoInicial").Value = DtEmissaoInicial
            End With
        End If
        If DtEmissaoFinal <> Date.MinValue Then
            With cmd
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.Date)
                .Parameters("@DtEmissaoFinal").Value = DtEmissaoFinal
            End With
        End If


        Try
            Return cmd.ExecuteReader()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The billing date and customer group go into the SQL text through the builder, and only the
    ''' user code is bound as a parameter.
    ''' </summary>
    Private Function _consultarNFCeParaFaturamentoAutomatico(ByRef BDados As BancoDeDados,
                                                             CdPessoaUsuaria As Integer,
                                                             DtFaturamento As Date,
                                                             CdGrupoCliente As Integer) _
                                               As System.Data.Common.DbDataReader Implements INotaSaidaDAL._consultarNFCeParaFaturamentoAutomatico

        Dim Sqlstr As String = NotaSaidaDALSQL._consultarNFCeParaFaturamentoAutomaticoSQL(DtFaturamento, CdGrupoCliente)

        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "RegraPersistencia"
    ''' <summary>
    ''' The list of NFC-e numbers is put into the SQL text by the builder, not bound as a parameter.
    ''' The user, note type and note number are bound only when non-zero.
    ''' </summary>
    Private Sub _associarNfANFCe(ByRef BDados As BancoDeDados,
                                       CdPessoaUsuaria As Integer,
                                       CdTipoNF As Integer,
                                       NoNota As Integer,
                                       ListNoNotaNfce As String) Implements INotaSaidaDAL._associarNfANFCe
        Dim Sqlstr As String = NotaSaidaDALSQL._associarNfANFCeSQL(ListNoNotaNfce)

        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If


        Try
            cmd.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Links an NF-e number to one item of an NFC-e. Each identifier is bound only when it is
    ''' non-zero, so the SQL text must not need a parameter that was skipped.
    ''' </summary>
    Private Sub _associarNFeDaFaturaNaNFCe(ByRef BDados As BancoDeDados,
                                           CdPessoaUsuaria As Integer,
                                           NoNFe As Integer,
                                           NoNFCe As Integer,
                                           NoItemNFCe As Integer) Implements INotaSaidaDAL._associarNFeDaFaturaNaNFCe
        Dim Sqlstr As String = NotaSaidaDALSQL._associarNFeDaFaturaNaNFCeSQL()

        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoNFe <> 0 Then
            With cmd
                .Parameters.Add("@NoNFe", SqlDbType.Int)
                .Parameters("@NoNFe").Value = NoNFe
            End With
        End If

        If NoNFCe <> 0 Then
            With cmd
                .Parameters.Add("@NoNFCe", SqlDbType.Int)
                .Parameters("@NoNFCe").Value = NoNFCe
            End With
        End If

        If NoItemNFCe <> 0 Then
            With cmd
                .Parameters.Add("@NoItemNFCe", SqlDbType.Int)
                .Parameters("@NoItemNFCe").Value = NoItemNFCe
            End With
        End If


        Try
            cmd.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads one decimal aggregate for the note. With no row ExecuteScalar gives Nothing and CDec
    ''' turns it into 0, while a database null makes CDec throw InvalidCastException, which the
    ''' general Catch rethrows.
    ''' </summary>
    Private Function _obterDiferencaPrecoTabelaNoItemNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Decimal Implements INotaSaidaDAL._obterDiferencaPrecoTabelaNoItemNotaSaida
        Dim Sqlstr As String = NotaSaidaDALSQL._obterDiferencaPrecoTabelaNoItemNotaSaidaSQL()

        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        Try
            Return CDec(cmd.ExecuteScalar)

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same scalar-to-Decimal pattern, so an empty result gives 0 and a database null
    ''' raises a cast error.
    ''' </summary>
    Private Function _obterQuantidadePontosFidelidade(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Decimal Implements INotaSaidaDAL._obterQuantidadePontosFidelidade
        Dim Sqlstr As String = NotaSaidaDALSQL._obterQuantidadePontosFidelidadeSQL()

        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        Try
            Return CDec(cmd.ExecuteScalar)

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts a loyalty-point entry and returns the first column of the first row from the
    ''' statement as an Integer.
    ''' </summary>
    Private Function _incluirPontoProgramaFidelidadePorPlaca(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, CdFuncionario As Integer, CdVeiculo As String, QtPontos As Decimal) As Integer Implements INotaSaidaDAL._incluirPontoProgramaFidelidadePorPlaca
        Dim Sqlstr As String = NotaSaidaDALSQL._incluirPontoProgramaFidelidadePorPlacaSQL()

        Dim cmd As New SqlClient.SqlCommand(Sqlstr, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        With cmd
            .Parameters.Add("@CdFuncionario", SqlDbType.Int)
            .Parameters("@CdFuncionario").Value = CdFuncionario
        End With

        With cmd
            ' VarChar is added without a size, so the provider infers the size from the string
            ' value. A Nothing value leaves the parameter without a value, and SqlClient then
            ' reports it as not supplied.
            .Parameters.Add("@CdVeiculo", SqlDbType.VarChar)
            .Parameters("@CdVeiculo").Value = CdVeiculo
        End With

        With cmd
            ' Decimal is added without precision or scale, so these come from the value being
            ' sent.
            .Parameters.Add("@QtPontos", SqlDbType.Decimal)
            .Parameters("@QtPontos").Value = QtPontos
        End With

        Try
            ' CInt rounds a fractional result to the nearest even integer, so 2.5 gives 2. A null
            ' result raises a cast error.
            Return CInt(cmd.ExecuteScalar)
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Calls a stored procedure with input and output parameters instead of text from
    ''' NotaSaidaDALSQL. The result code comes from the output parameter, not from a result set.
    ''' </summary>
    Private Function _atualizaSaldoLancamentoPontoProgramaFidelidade(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdContaFidelidade As Integer) As Integer Implements INotaSaidaDAL._atualizaSaldoLancamentoPontoProgramaFidelidade
        ' CommandType.StoredProcedure makes the command text a procedure name, and the parameters
        ' are matched to the procedure's parameters by name.
        Dim cmd As New SqlClient.SqlCommand("Estoque_AtualizarEstoque", BDados.Conexao)
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        cmd.Parameters.Add("@Cd_ContaFidelidade", SqlDbType.Int).Direction = ParameterDirection.Input
        cmd.Parameters("@Cd_ContaFidelidade").Value = CdContaFidelidade

        'Saida
        cmd.Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
        ' The size of 300 caps the error text the procedure can return through @Ds_Erro.
        cmd.Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output

        Try
            ' The scalar result is discarded. The call only runs the procedure so that the output
            ' parameters are filled when it finishes.
            cmd.ExecuteScalar()
            ' The comparison is late-bound on the Object value. Any positive return code is raised
            ' as a plain Exception carrying @Ds_Erro, and the general Catch rethrows it.
            If cmd.Parameters("@No_Retorno").Value > 0 Then
                Throw New Exception(cmd.Parameters("@Ds_Erro").Value.ToString)
            End If
            ' Only zero or negative codes get here and are returned, for example 0 when the
            ' procedure reports no error.
            Return CInt(cmd.Parameters("@No_Retorno").Value)

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

End Class
