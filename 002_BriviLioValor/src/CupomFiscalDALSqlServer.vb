' Reads and writes fiscal coupon rows on SQL Server through SqlClient commands bound to the
' connection carried by a BancoDeDados argument. Each method that implements ICupomFiscalDAL works
' the same way. It takes its SQL text from CupomFiscalDALSQL, directly or through one of the
' private command builders at the end of the class, binds typed parameters, and executes. It also
' turns a SqlException into an ExecuteSqlException whose message is built from the command and the
' error. The filtered queries bind a filter only when its argument differs from the type's default
' and hand back an open reader, while the insert and update paths fill a fixed parameter set
' declared by the builders. The class declares no fields, so opening, sharing and closing the
' connection are left to the caller.
Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
''' <summary>
''' Every member is Private and the interface members are reached only through ICupomFiscalDAL,
''' since Visual Basic lets a private method implement an interface member. Having no fields, the
''' class carries nothing from one call to the next; all state arrives in the arguments.
''' </summary>
Public Class CupomFiscalDALSqlServer
    Implements ICupomFiscalDAL


#Region " Consultas "

    ''' <summary>
    ''' Runs the coupon search built by _consultarSQLSelect and returns an open reader on it. Each
    ''' optional filter left at its default (0, Date.MinValue, or an empty string) adds no
    ''' parameter. The same values are handed to the SQL builder, so the parameters added here have
    ''' to match the placeholders it writes. SQL Server rejects a statement that refers to an
    ''' undeclared parameter but accepts an extra one it never uses. The caller owns the reader and
    ''' must close it before running another command on this connection, unless multiple active
    ''' result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoCupomFiscal As Integer = 0, Optional ByVal NoImpressora As Byte = 0, Optional ByVal CdCaixa As Integer = 0, Optional ByVal NmCliente As String = "") As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultar
        ' The builder receives every filter value, including the defaults, so it sees exactly the
        ' same conditions as the binding code below.
        Dim sql As String = CupomFiscalDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtEmissaoInicial, DtEmissaoFinal, NoCupomFiscal, NoImpressora, CdCaixa, NmCliente)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        ' A user code of 0 means no user filter, so rows cannot be selected for a user whose code
        ' is actually 0.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' The emission range is bound only when both ends are set. With DtEmissaoInicial = 1 March
        ' and DtEmissaoFinal left at Date.MinValue, neither parameter is added. And evaluates both
        ' comparisons, which is harmless here because neither has side effects.
        If (DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing) Then
            With cmd
                ' Both ends are DateTime parameters, so any time of day in the arguments is sent
                ' along with the date.
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.DateTime)
                .Parameters("@DtEmissaoInicial").Value = DtEmissaoInicial
                .Parameters("@DtEmissaoFinal").Value = DtEmissaoFinal
            End With
        End If

        ' A coupon number of 0 is the no-filter marker.
        If NoCupomFiscal <> 0 Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If

        ' NoImpressora is a Byte, so only 0 to 255 can arrive, but it travels as an Int parameter:
        ' NoImpressora = 3 becomes @NoImpressora = 3, and 0 means no printer filter.
        If NoImpressora <> 0 Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        ' On an Integer, <> Nothing is the same test as <> 0, so this matches the style of the
        ' other numeric filters even though it is spelled differently.
        If CdCaixa <> Nothing Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        ' In Visual Basic a Nothing string compares equal to String.Empty, so both Nothing and ""
        ' skip the client-name filter. No size is given, so SqlClient takes the length from the
        ' value itself.
        If NmCliente <> String.empty Then
            With cmd
                .Parameters.Add("@NmCliente", SqlDbType.VarChar)
                .Parameters("@NmCliente").Value = NmCliente
            End With
        End If

        ' The connection must already be open: ExecuteReader on a closed connection raises an
        ' InvalidOperationException, which the second catch passes on unwrapped.
        Try
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            ' Only SqlException is wrapped. The new ExecuteSqlException keeps the original as its
            ' inner exception and takes the text MergeSqlEParametro builds from the command and
            ' the error, so the failing statement and its values show in the message.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            ' Any other failure, such as another reader still open on the same connection, leaves
            ' without the command text attached.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader for the coupon addressed by user, emission date, coupon number and
    ''' printer number, using the statement from _obterSQLSelect. The arguments are ByRef but none
    ''' is assigned, so the caller's variables come back unchanged. A key part left at 0 or
    ''' Date.MinValue is not bound, the same rule _consultar uses. With fewer parts given, the
    ''' statement may therefore match more than one coupon.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._obter

        ' The four key values go to the builder unchanged, in the same order as the interface
        ' signature.
        Dim sql As String = CupomFiscalDALSQL._obterSQLSelect(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Date.MinValue is the default of an unset Date and is the only value treated as no date;
        ' any real date, even one with only a time part changed, is bound.
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        ' Because <> Nothing equals <> 0 for Integer, coupon number 0 can never be asked for
        ' explicitly.
        If NoCupomFiscal <> Nothing Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        ' For the Byte printer number, the default Nothing is 0, so printer 0 behaves like no
        ' filter.
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' The reader returned here stays tied to the connection until the caller closes it.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader for the statement from _consultarVendaSQL, filtered by the coupon key
    ''' used by _obter plus a kardex type code. Every argument goes to the builder, and the same
    ''' zero-or-MinValue rule decides which parameters are bound.
    ''' </summary>
    Private Function _consultarVenda(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarVenda
        ' CdTipoKardex is the only argument this method has beyond the coupon key, and it reaches
        ' the builder like the others.
        Dim sql As String = CupomFiscalDALSQL._consultarVendaSQL(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, CdTipoKardex)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        ' User 0 means unfiltered here as in every query method of this class.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' DtEmissao is bound with its full date and time, as DateTime.
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> Nothing Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        ' The Byte printer number widens to Int without loss, since 255 fits easily.
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        ' Kardex type 0 adds no @CdTipoKardex parameter, so a caller cannot select rows whose type
        ' really is 0.
        If CdTipoKardex <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoKardex", SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If

        Try
            ' Returning from inside Try hands the live reader to the caller. Nothing in this
            ' method closes it, so an exception later in the caller must still close it.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same five-argument binding as _consultarVenda, but the statement comes from
    ''' _consultarVendaCanceladaSQL. The two binding blocks are identical, so a filter added to one
    ''' builder needs the matching block added in both methods.
    ''' </summary>
    Private Function _consultarVendaCancelada(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarVendaCancelada
        ' The builder gets the same arguments in the same order as in _consultarVenda.
        Dim sql As String = CupomFiscalDALSQL._consultarVendaCanceladaSQL(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, CdTipoKardex)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Date filter bound only for a real date, as in the sibling queries.
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> Nothing Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        ' Zero kardex type means the parameter is left out entirely rather than sent as 0 or NULL.
        If CdTipoKardex <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoKardex", SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If

        Try
            ' SqlException is wrapped below; anything else propagates as raised.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader for the statement from _consultarRemesaSQL, filtered by the coupon
    ''' key and kardex type plus two names, Nmtabela and NmCampoChave. Both names are ByVal strings
    ''' passed to the builder and bound as VarChar values when non-empty. A SQL parameter carries
    ''' data only: it can fill a comparison in the statement but cannot stand for a table or column
    ''' name.
    ''' </summary>
    Private Function _consultarRemesa(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer, ByVal Nmtabela As String, ByVal NmCampoChave As String) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarRemesa
        ' This is the only builder in the class that also receives the two name strings.
        Dim sql As String = CupomFiscalDALSQL._consultarRemesaSQL(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, CdTipoKardex, Nmtabela, NmCampoChave)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        ' User 0 adds no filter parameter.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> Nothing Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        ' The kardex rule is the same as in _consultarVenda: 0 binds nothing.
        If CdTipoKardex <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoKardex", SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If
        ' By the Visual Basic string rule, both Nothing and "" leave @Nmtabela out. No size is
        ' set, so its length follows the value.
        If Nmtabela <> String.Empty Then
            With cmd
                .Parameters.Add("@Nmtabela", SqlDbType.VarChar)
                .Parameters("@Nmtabela").Value = Nmtabela
            End With
        End If


        ' The key-field name follows the same empty-means-absent rule as Nmtabela.
        If NmCampoChave <> String.Empty Then
            With cmd
                .Parameters.Add("@NmCampoChave", SqlDbType.VarChar)
                .Parameters("@NmCampoChave").Value = NmCampoChave
            End With
        End If

        Try
            ' The caller must close this reader before issuing further commands on the same
            ' connection.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader for the statement from _consultarCaixaVendaSQL, with the coupon key
    ''' and kardex type bound under the usual zero-means-unset rule. Its argument list and binding
    ''' match _consultarVenda; only the SQL source differs.
    ''' </summary>
    Private Function _consultarCaixaVenda(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef CdTipoKardex As Integer) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarCaixaVenda

        ' All five filter values, defaults included, reach the builder.
        Dim sql As String = CupomFiscalDALSQL._consultarCaixaVendaSQL(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, CdTipoKardex)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' A default DtEmissao adds no @DtEmissao, so the statement is then not limited to one day.
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> Nothing Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        ' A kardex type of 0 is treated as absent.
        If CdTipoKardex <> Nothing Then
            With cmd
                .Parameters.Add("@CdTipoKardex", SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If

        Try
            ' The reader is returned open; closing it is the caller's job.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs the statement from _consultarCaixaSangriaSQL filtered by user and CdSangria and returns
    ''' an open reader. Unlike its neighbours, it takes no date, coupon or printer. With CdSangria =
    ''' 0 only the user filter is bound, and with both at 0 the command carries no parameters at
    ''' all.
    ''' </summary>
    Private Function _consultarCaixaSangria(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdSangria As Integer) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarCaixaSangria

        ' Only two values reach this builder.
        Dim sql As String = CupomFiscalDALSQL._consultarCaixaSangriaSQL(CdPessoaUsuaria, CdSangria)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' CdSangria <> Nothing on an Integer means CdSangria <> 0.
        If CdSangria <> Nothing Then
            With cmd
                .Parameters.Add("@CdSangria", SqlDbType.Int)
                .Parameters("@CdSangria").Value = CdSangria
            End With
        End If


        Try
            ' As elsewhere, the reader keeps the connection busy until closed.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader for the statement from _consultarCaixaSuprimentoSQL, filtered by the
    ''' four-part coupon key with no kardex type. Binding follows _obter exactly: each key part is
    ''' bound only when it differs from its default.
    ''' </summary>
    Private Function _consultarCaixaSuprimento(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarCaixaSuprimento

        ' The builder receives the same four key values that are bound below.
        Dim sql As String = CupomFiscalDALSQL._consultarCaixaSuprimentoSQL(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' The date is bound as DateTime, keeping any time of day.
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> Nothing Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        ' Printer 0 is unset and adds no parameter.
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' A SqlException from running the statement is wrapped with the command text; other
            ' errors pass through.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader for the statement from _consultarCaixaVendaACreditoSQL, using the
    ''' four-part coupon key under the default-means-unset rule. Its binding is a copy of
    ''' _consultarCaixaSuprimento's, so the two must be kept in step if the key changes.
    ''' </summary>
    Private Function _consultarCaixaVendaACredito(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarCaixaVendaACredito

        ' Four key values go to the builder.
        Dim sql As String = CupomFiscalDALSQL._consultarCaixaVendaACreditoSQL(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Date.MinValue leaves the emission date unfiltered.
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        ' A zero coupon number is treated as absent, not as coupon 0.
        If NoCupomFiscal <> Nothing Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' The open reader goes back to the caller, who must close it.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader for the statement from _consultarCartaoSQL, filtered by the coupon
    ''' key in the same way as _obter.
    ''' </summary>
    Private Function _consultarCartao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarCartao

        ' The same four key values feed the builder and the parameter list.
        Dim sql As String = CupomFiscalDALSQL._consultarCartaoSQL(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' The date filter is added only for a real date.
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> Nothing Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        ' The Byte printer number goes out as an Int.
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' The caller owns the returned reader.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader for the statement from _consultarAReceberEnviaSQL, filtered by the
    ''' coupon key with the default-means-unset rule shared by the other key-based queries.
    ''' </summary>
    Private Function _consultarAReceberEnvia(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarAReceberEnvia

        ' All four values go to the builder even when they are defaults.
        Dim sql As String = CupomFiscalDALSQL._consultarAReceberEnviaSQL(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' No date parameter is bound for Date.MinValue.
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> Nothing Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        ' Printer 0 binds nothing.
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' The reader stays open for the caller to read and close.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _consultarReducaoZ(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarReducaoZ
        ' The builder takes three values; no coupon number is involved.
        Dim sql As String = CupomFiscalDALSQL._consultarReducaoZSQL(CdPessoaUsuaria, DtMovimento, NoImpressora)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' DtMovimento is bound as DateTime with its time part, unlike the Date type used for the
        ' movement range in the summary query.
        If DtMovimento <> Nothing Then
            With cmd
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If

        ' A zero printer number leaves the printer filter out.
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' The returned reader must be closed by the caller.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same three filters and binding as _consultarReducaoZ, over the statement from
    ''' _consultarReducaoZAliqSQL; only the SQL source differs.
    ''' </summary>
    Private Function _consultarReducaozAliq(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarReducaozAliq
        ' The builder method is spelled _consultarReducaoZAliqSQL, while this method is
        ' _consultarReducaozAliq; Visual Basic names are case-insensitive, so both spellings refer
        ' to their own members without conflict.
        Dim sql As String = CupomFiscalDALSQL._consultarReducaoZAliqSQL(CdPessoaUsuaria, DtMovimento, NoImpressora)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Movement date is bound only when set.
        If DtMovimento <> Nothing Then
            With cmd
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If

        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' The caller closes the reader.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Third query in the same family, over the statement from _consultarReducaoZPgtosSQL, with
    ''' user, movement date and printer bound under the default-means-unset rule.
    ''' </summary>
    Private Function _consultarReducaoZPgtos(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarReducaoZPgtos
        ' Three values go to the builder, in the same order as the other two methods of this
        ' family.
        Dim sql As String = CupomFiscalDALSQL._consultarReducaoZPgtosSQL(CdPessoaUsuaria, DtMovimento, NoImpressora)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)


        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Date.MinValue means no movement-date filter.
        If DtMovimento <> Nothing Then
            With cmd
                .Parameters.Add("@DtMovimento", SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If

        ' Printer 0 is treated as absent.
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' The reader is returned open.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " Manutenções "
    ''' <summary>
    ''' Inserts one coupon by filling every parameter of the command from _consultarComandoIncluir
    ''' and running it once. Each property goes through one of four tests. Value properties compared
    ''' with Nothing become NULL at their default, so CdCliente = 0 is stored as NULL. Properties
    ''' compared with String.Empty become NULL for both Nothing and "". Properties tested with IsNot
    ''' Nothing become NULL only when unset. Properties tested with IsDBNull become NULL only when
    ''' they hold DBNull.Value, so NoKm = 0 is stored as 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CupomFiscalBO As CupomFiscalBO) Implements BriviLio.Valor.ICupomFiscalDAL._incluir

        ' The With block makes every leading dot below refer to the CupomFiscalBO argument, while
        ' cmd remains a local.
        With CupomFiscalBO
            ' The command arrives with all 61 parameters declared but no values. Every one is
            ' assigned below, because a parameter whose value is left as Nothing is reported by
            ' SQL Server as not supplied.
            Dim cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
            ' A register code of 0 becomes NULL, so 0 cannot be stored as a real code in this
            ' column.
            If .CdCaixa <> Nothing Then
                cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmd.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If

            If .CdCartaoFidelidade <> Nothing Then
                cmd.Parameters("@Cd_CartaoFidelidade").Value = .CdCartaoFidelidade
            Else
                cmd.Parameters("@Cd_CartaoFidelidade").Value = Convert.DBNull
            End If

            ' IsNot Nothing is a reference test: only an unset CdCfop becomes NULL, and CdCfop =
            ' "" is sent as an empty string.
            If .CdCfop IsNot Nothing Then
                cmd.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                cmd.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If

            ' Client code 0 is stored as NULL, keeping coupons without a client distinct from any
            ' numbered client.
            If .CdCliente <> Nothing Then
                cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If

            If .CdContaAReceber <> Nothing Then
                cmd.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If

            ' IsDBNull is true only for DBNull.Value, so this field becomes NULL only when the
            ' object holds DBNull explicitly; a value of 0 is written as 0.
            If Not IsDBNull(.CdFuncionarioEfeFechamento) Then
                cmd.Parameters("@Cd_FuncionarioEfeFechamento").Value = .CdFuncionarioEfeFechamento
            Else
                cmd.Parameters("@Cd_FuncionarioEfeFechamento").Value = Convert.DBNull
            End If

            ' The user code is part of the coupon key; at its default it is inserted as NULL like
            ' any other nullable column.
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdSequenciaNotaCupom <> Nothing Then
                cmd.Parameters("@Cd_SequenciaNotaCupom").Value = .CdSequenciaNotaCupom
            Else
                cmd.Parameters("@Cd_SequenciaNotaCupom").Value = Convert.DBNull
            End If

            If .CdSequenciaNotaServico <> Nothing Then
                cmd.Parameters("@Cd_SequenciaNotaServico").Value = .CdSequenciaNotaServico
            Else
                cmd.Parameters("@Cd_SequenciaNotaServico").Value = Convert.DBNull
            End If

            ' Same IsDBNull rule: only DBNull.Value yields NULL here.
            If Not IsDBNull(.CdTipoNF) Then
                cmd.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                cmd.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If

            If .CdTipoVenda <> Nothing Then
                cmd.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda
            Else
                cmd.Parameters("@Cd_TipoVenda").Value = Convert.DBNull
            End If

            ' Comparing with String.Empty treats Nothing and "" alike, so both become NULL. The
            ' IsNot Nothing strings such as DsFrota differ, sending "" as an empty string.
            If .CdVeiculo <> String.empty Then
                cmd.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                cmd.Parameters("@Cd_Veiculo").Value = Convert.DBNull
            End If

            If .CdVendedor <> Nothing Then
                cmd.Parameters("@Cd_Vendedor").Value = .CdVendedor
            Else
                cmd.Parameters("@Cd_Vendedor").Value = Convert.DBNull
            End If

            ' An empty DsFrota string is stored as "", not NULL.
            If .DsFrota IsNot Nothing Then
                cmd.Parameters("@Ds_Frota").Value = .DsFrota
            Else
                cmd.Parameters("@Ds_Frota").Value = Convert.DBNull
            End If

            ' Date.MinValue, the default of an unset Date, becomes NULL. A SqlDbType.DateTime
            ' parameter could not carry it anyway, as that type starts in 1753.
            If .DtConclusao <> Nothing Then
                cmd.Parameters("@Dt_Conclusao").Value = .DtConclusao
            Else
                cmd.Parameters("@Dt_Conclusao").Value = Convert.DBNull
            End If

            If .DtEfeFechamento <> Nothing Then
                cmd.Parameters("@Dt_EfeFechamento").Value = .DtEfeFechamento
            Else
                cmd.Parameters("@Dt_EfeFechamento").Value = Convert.DBNull
            End If

            ' An unset emission date becomes NULL, even though this date is part of the key used
            ' by _obter and _excluir.
            If .DtEmissao <> Nothing Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If

            If .DtFechamento <> Nothing Then
                cmd.Parameters("@Dt_Fechamento").Value = .DtFechamento
            Else
                cmd.Parameters("@Dt_Fechamento").Value = Convert.DBNull
            End If

            If .DtMovimento <> Nothing Then
                cmd.Parameters("@Dt_Movimento").Value = .DtMovimento
            Else
                cmd.Parameters("@Dt_Movimento").Value = Convert.DBNull
            End If

            If .DtVencimento <> Nothing Then
                cmd.Parameters("@Dt_Vencimento").Value = .DtVencimento
            Else
                cmd.Parameters("@Dt_Vencimento").Value = Convert.DBNull
            End If

            ' FLFechada is declared as a one-character VarChar; only an unset value becomes NULL.
            If .FLFechada IsNot Nothing Then
                cmd.Parameters("@FL_Fechada").Value = .FLFechada
            Else
                cmd.Parameters("@FL_Fechada").Value = Convert.DBNull
            End If

            ' Bit flags tested with IsDBNull keep False as False, and only DBNull.Value becomes
            ' NULL.
            If Not IsDBNull(.FlIssRetido) Then
                cmd.Parameters("@Fl_IssRetido").Value = .FlIssRetido
            Else
                cmd.Parameters("@Fl_IssRetido").Value = Convert.DBNull
            End If

            ' HrEmissao is bound to an eight-character VarChar, so longer text is cut when sent.
            If .HrEmissao IsNot Nothing Then
                cmd.Parameters("@Hr_Emissao").Value = .HrEmissao
            Else
                cmd.Parameters("@Hr_Emissao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcBaixaAutomatica) Then
                cmd.Parameters("@Ic_BaixaAutomatica").Value = .IcBaixaAutomatica
            Else
                cmd.Parameters("@Ic_BaixaAutomatica").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcCancelamentoAntesConcluir) Then
                cmd.Parameters("@Ic_CancelamentoAntesConcluir").Value = .IcCancelamentoAntesConcluir
            Else
                cmd.Parameters("@Ic_CancelamentoAntesConcluir").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcCupomConcluido) Then
                cmd.Parameters("@Ic_CupomConcluido").Value = .IcCupomConcluido
            Else
                cmd.Parameters("@Ic_CupomConcluido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcExcluido) Then
                cmd.Parameters("@Ic_Excluido").Value = .IcExcluido
            Else
                cmd.Parameters("@Ic_Excluido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcRemanescentePAF) Then
                cmd.Parameters("@Ic_RemanescentePAF").Value = .IcRemanescentePAF
            Else
                cmd.Parameters("@Ic_RemanescentePAF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .IdCampoExtraCF IsNot Nothing Then
                cmd.Parameters("@Id_CampoExtraCF").Value = .IdCampoExtraCF
            Else
                cmd.Parameters("@Id_CampoExtraCF").Value = Convert.DBNull
            End If

            ' IdEmpenho uses the empty-string test, so "" and Nothing both become NULL.
            If .IdEmpenho <> String.empty Then
                cmd.Parameters("@Id_Empenho").Value = .IdEmpenho
            Else
                cmd.Parameters("@Id_Empenho").Value = Convert.DBNull
            End If

            If .NmIdCliente IsNot Nothing Then
                cmd.Parameters("@Nm_IdCliente").Value = .NmIdCliente
            Else
                cmd.Parameters("@Nm_IdCliente").Value = Convert.DBNull
            End If

            ' The checksum is stored as given here. The separate checksum methods further down
            ' recompute or verify it through their own statements.
            If Not IsDBNull(.NoChecksumPAF) Then
                cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmd.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoContadorCupomFiscal) Then
                cmd.Parameters("@No_ContadorCupomFiscal").Value = .NoContadorCupomFiscal
            Else
                cmd.Parameters("@No_ContadorCupomFiscal").Value = Convert.DBNull
            End If

            ' The coupon and printer numbers use the default test, so an unset key part is
            ' inserted as NULL.
            If .NoCupomFiscal <> Nothing Then
                cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
            Else
                cmd.Parameters("@No_CupomFiscal").Value = Convert.DBNull
            End If

            ' A Byte printer number of 0 is the default and becomes NULL.
            If .NoImpressora <> Nothing Then
                cmd.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                cmd.Parameters("@No_Impressora").Value = Convert.DBNull
            End If

            ' Kilometre readings use IsDBNull, so a reading of 0 is kept as 0.
            If Not IsDBNull(.NoKm) Then
                cmd.Parameters("@No_Km").Value = .NoKm
            Else
                cmd.Parameters("@No_Km").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoNF) Then
                cmd.Parameters("@No_NF").Value = .NoNF
            Else
                cmd.Parameters("@No_NF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoRequisicao) Then
                cmd.Parameters("@No_Requisicao").Value = .NoRequisicao
            Else
                cmd.Parameters("@No_Requisicao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtContReducoes) Then
                cmd.Parameters("@Qt_ContReducoes").Value = .QtContReducoes
            Else
                cmd.Parameters("@Qt_ContReducoes").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TpImpNf) Then
                cmd.Parameters("@Tp_ImpNf").Value = .TpImpNf
            Else
                cmd.Parameters("@Tp_ImpNf").Value = Convert.DBNull
            End If

            ' Decimal values tested with IsDBNull are written with whatever precision the value
            ' has, since the builder sets none.
            If Not IsDBNull(.TxIss) Then
                cmd.Parameters("@Tx_Iss").Value = .TxIss
            Else
                cmd.Parameters("@Tx_Iss").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBasCalIcms) Then
                cmd.Parameters("@Vl_BasCalIcms").Value = .VlBasCalIcms
            Else
                cmd.Parameters("@Vl_BasCalIcms").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBasCalIss) Then
                cmd.Parameters("@Vl_BasCalIss").Value = .VlBasCalIss
            Else
                cmd.Parameters("@Vl_BasCalIss").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlCancelamentos) Then
                cmd.Parameters("@Vl_Cancelamentos").Value = .VlCancelamentos
            Else
                cmd.Parameters("@Vl_Cancelamentos").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDesAcr) Then
                cmd.Parameters("@Vl_DesAcr").Value = .VlDesAcr
            Else
                cmd.Parameters("@Vl_DesAcr").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDescontoCF) Then
                cmd.Parameters("@Vl_DescontoCF").Value = .VlDescontoCF
            Else
                cmd.Parameters("@Vl_DescontoCF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlGTotal) Then
                cmd.Parameters("@Vl_GTotal").Value = .VlGTotal
            Else
                cmd.Parameters("@Vl_GTotal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcms) Then
                cmd.Parameters("@Vl_Icms").Value = .VlIcms
            Else
                cmd.Parameters("@Vl_Icms").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIsentas) Then
                cmd.Parameters("@Vl_Isentas").Value = .VlIsentas
            Else
                cmd.Parameters("@Vl_Isentas").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIss) Then
                cmd.Parameters("@Vl_Iss").Value = .VlIss
            Else
                cmd.Parameters("@Vl_Iss").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIssRetido) Then
                cmd.Parameters("@Vl_IssRetido").Value = .VlIssRetido
            Else
                cmd.Parameters("@Vl_IssRetido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlNaoTributadoICMS) Then
                cmd.Parameters("@Vl_NaoTributadoICMS").Value = .VlNaoTributadoICMS
            Else
                cmd.Parameters("@Vl_NaoTributadoICMS").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSubTrib) Then
                cmd.Parameters("@Vl_SubTrib").Value = .VlSubTrib
            Else
                cmd.Parameters("@Vl_SubTrib").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotal) Then
                cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotalLiquido) Then
                cmd.Parameters("@Vl_TotalLiquido").Value = .VlTotalLiquido
            Else
                cmd.Parameters("@Vl_TotalLiquido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotProd) Then
                cmd.Parameters("@Vl_TotProd").Value = .VlTotProd
            Else
                cmd.Parameters("@Vl_TotProd").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotSer) Then
                cmd.Parameters("@Vl_TotSer").Value = .VlTotSer
            Else
                cmd.Parameters("@Vl_TotSer").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoKmAnterior) Then
                cmd.Parameters("@No_KmAnterior").Value = .NoKmAnterior
            Else
                cmd.Parameters("@No_KmAnterior").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtMediaKmPorLitro) Then
                cmd.Parameters("@Qt_MediaKmPorLitro").Value = .QtMediaKmPorLitro
            Else
                cmd.Parameters("@Qt_MediaKmPorLitro").Value = Convert.DBNull
            End If
            ' CdCaixaOrigem uses the default test: 0 is written as NULL.
            If .CdCaixaOrigem <> Nothing Then
                cmd.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                cmd.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If
            ' The affected-row count from ExecuteNonQuery is not checked; only exceptions reach
            ' the caller.
            Try
                cmd.ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                ' Wrapping the SqlException keeps the full 61-value parameter list available to
                ' MergeSqlEParametro for the message.
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Updates a coupon with the same 61 parameters and the same value-or-NULL tests as _incluir,
    ''' over the command from _consultarComandoAtualizar. The two bodies are copies, so a test
    ''' changed in one must be changed in the other, or inserts and updates will store the same
    ''' object differently. The key fields CdPessoaUsuaria, DtEmissao, NoCupomFiscal and
    ''' NoImpressora are bound like any other column.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CupomFiscalBO As CupomFiscalBO) Implements BriviLio.Valor.ICupomFiscalDAL._alterar
        With CupomFiscalBO
            ' Every parameter of this command is assigned below, for the same not-supplied reason
            ' as in _incluir.
            Dim cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
            ' Register code 0 becomes NULL, so an update can clear this column by passing 0.
            If .CdCaixa <> Nothing Then
                cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmd.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If

            If .CdCartaoFidelidade <> Nothing Then
                cmd.Parameters("@Cd_CartaoFidelidade").Value = .CdCartaoFidelidade
            Else
                cmd.Parameters("@Cd_CartaoFidelidade").Value = Convert.DBNull
            End If

            If .CdCfop IsNot Nothing Then
                cmd.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                cmd.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If

            If .CdCliente <> Nothing Then
                cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If

            If .CdContaAReceber <> Nothing Then
                cmd.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
            Else
                cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdFuncionarioEfeFechamento) Then
                cmd.Parameters("@Cd_FuncionarioEfeFechamento").Value = .CdFuncionarioEfeFechamento
            Else
                cmd.Parameters("@Cd_FuncionarioEfeFechamento").Value = Convert.DBNull
            End If

            ' A default user code is sent as NULL here too; the effect on which row is touched
            ' depends on the statement text.
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdSequenciaNotaCupom <> Nothing Then
                cmd.Parameters("@Cd_SequenciaNotaCupom").Value = .CdSequenciaNotaCupom
            Else
                cmd.Parameters("@Cd_SequenciaNotaCupom").Value = Convert.DBNull
            End If

            If .CdSequenciaNotaServico <> Nothing Then
                cmd.Parameters("@Cd_SequenciaNotaServico").Value = .CdSequenciaNotaServico
            Else
                cmd.Parameters("@Cd_SequenciaNotaServico").Value = Convert.DBNull
            End If

            ' Only DBNull.Value clears this column; 0 is written as 0.
            If Not IsDBNull(.CdTipoNF) Then
                cmd.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                cmd.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If

            If .CdTipoVenda <> Nothing Then
                cmd.Parameters("@Cd_TipoVenda").Value = .CdTipoVenda
            Else
                cmd.Parameters("@Cd_TipoVenda").Value = Convert.DBNull
            End If

            ' Empty and Nothing vehicle codes both clear the column.
            If .CdVeiculo <> String.empty Then
                cmd.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                cmd.Parameters("@Cd_Veiculo").Value = Convert.DBNull
            End If

            If .CdVendedor <> Nothing Then
                cmd.Parameters("@Cd_Vendedor").Value = .CdVendedor
            Else
                cmd.Parameters("@Cd_Vendedor").Value = Convert.DBNull
            End If

            If .DsFrota IsNot Nothing Then
                cmd.Parameters("@Ds_Frota").Value = .DsFrota
            Else
                cmd.Parameters("@Ds_Frota").Value = Convert.DBNull
            End If

            ' An unset completion date writes NULL, so an update with a partly filled object
            ' clears the dates it lacks.
            If .DtConclusao <> Nothing Then
                cmd.Parameters("@Dt_Conclusao").Value = .DtConclusao
            Else
                cmd.Parameters("@Dt_Conclusao").Value = Convert.DBNull
            End If

            If .DtEfeFechamento <> Nothing Then
                cmd.Parameters("@Dt_EfeFechamento").Value = .DtEfeFechamento
            Else
                cmd.Parameters("@Dt_EfeFechamento").Value = Convert.DBNull
            End If

            ' The emission date is bound even when it becomes NULL, which matters if the statement
            ' uses it to find the row.
            If .DtEmissao <> Nothing Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If

            If .DtFechamento <> Nothing Then
                cmd.Parameters("@Dt_Fechamento").Value = .DtFechamento
            Else
                cmd.Parameters("@Dt_Fechamento").Value = Convert.DBNull
            End If

            If .DtMovimento <> Nothing Then
                cmd.Parameters("@Dt_Movimento").Value = .DtMovimento
            Else
                cmd.Parameters("@Dt_Movimento").Value = Convert.DBNull
            End If

            If .DtVencimento <> Nothing Then
                cmd.Parameters("@Dt_Vencimento").Value = .DtVencimento
            Else
                cmd.Parameters("@Dt_Vencimento").Value = Convert.DBNull
            End If

            If .FLFechada IsNot Nothing Then
                cmd.Parameters("@FL_Fechada").Value = .FLFechada
            Else
                cmd.Parameters("@FL_Fechada").Value = Convert.DBNull
            End If

            If Not IsDBNull(.FlIssRetido) Then
                cmd.Parameters("@Fl_IssRetido").Value = .FlIssRetido
            Else
                cmd.Parameters("@Fl_IssRetido").Value = Convert.DBNull
            End If

            If .HrEmissao IsNot Nothing Then
                cmd.Parameters("@Hr_Emissao").Value = .HrEmissao
            Else
                cmd.Parameters("@Hr_Emissao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcBaixaAutomatica) Then
                cmd.Parameters("@Ic_BaixaAutomatica").Value = .IcBaixaAutomatica
            Else
                cmd.Parameters("@Ic_BaixaAutomatica").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcCancelamentoAntesConcluir) Then
                cmd.Parameters("@Ic_CancelamentoAntesConcluir").Value = .IcCancelamentoAntesConcluir
            Else
                cmd.Parameters("@Ic_CancelamentoAntesConcluir").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcCupomConcluido) Then
                cmd.Parameters("@Ic_CupomConcluido").Value = .IcCupomConcluido
            Else
                cmd.Parameters("@Ic_CupomConcluido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcExcluido) Then
                cmd.Parameters("@Ic_Excluido").Value = .IcExcluido
            Else
                cmd.Parameters("@Ic_Excluido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcRemanescentePAF) Then
                cmd.Parameters("@Ic_RemanescentePAF").Value = .IcRemanescentePAF
            Else
                cmd.Parameters("@Ic_RemanescentePAF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .IdCampoExtraCF IsNot Nothing Then
                cmd.Parameters("@Id_CampoExtraCF").Value = .IdCampoExtraCF
            Else
                cmd.Parameters("@Id_CampoExtraCF").Value = Convert.DBNull
            End If

            If .IdEmpenho <> String.empty Then
                cmd.Parameters("@Id_Empenho").Value = .IdEmpenho
            Else
                cmd.Parameters("@Id_Empenho").Value = Convert.DBNull
            End If

            If .NmIdCliente IsNot Nothing Then
                cmd.Parameters("@Nm_IdCliente").Value = .NmIdCliente
            Else
                cmd.Parameters("@Nm_IdCliente").Value = Convert.DBNull
            End If

            ' As in _incluir, the checksum is written exactly as the object holds it.
            If Not IsDBNull(.NoChecksumPAF) Then
                cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                cmd.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoContadorCupomFiscal) Then
                cmd.Parameters("@No_ContadorCupomFiscal").Value = .NoContadorCupomFiscal
            Else
                cmd.Parameters("@No_ContadorCupomFiscal").Value = Convert.DBNull
            End If

            If .NoCupomFiscal <> Nothing Then
                cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
            Else
                cmd.Parameters("@No_CupomFiscal").Value = Convert.DBNull
            End If

            ' Printer 0 is sent as NULL, matching the insert path.
            If .NoImpressora <> Nothing Then
                cmd.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                cmd.Parameters("@No_Impressora").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoKm) Then
                cmd.Parameters("@No_Km").Value = .NoKm
            Else
                cmd.Parameters("@No_Km").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoNF) Then
                cmd.Parameters("@No_NF").Value = .NoNF
            Else
                cmd.Parameters("@No_NF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoRequisicao) Then
                cmd.Parameters("@No_Requisicao").Value = .NoRequisicao
            Else
                cmd.Parameters("@No_Requisicao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtContReducoes) Then
                cmd.Parameters("@Qt_ContReducoes").Value = .QtContReducoes
            Else
                cmd.Parameters("@Qt_ContReducoes").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TpImpNf) Then
                cmd.Parameters("@Tp_ImpNf").Value = .TpImpNf
            Else
                cmd.Parameters("@Tp_ImpNf").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TxIss) Then
                cmd.Parameters("@Tx_Iss").Value = .TxIss
            Else
                cmd.Parameters("@Tx_Iss").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBasCalIcms) Then
                cmd.Parameters("@Vl_BasCalIcms").Value = .VlBasCalIcms
            Else
                cmd.Parameters("@Vl_BasCalIcms").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBasCalIss) Then
                cmd.Parameters("@Vl_BasCalIss").Value = .VlBasCalIss
            Else
                cmd.Parameters("@Vl_BasCalIss").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlCancelamentos) Then
                cmd.Parameters("@Vl_Cancelamentos").Value = .VlCancelamentos
            Else
                cmd.Parameters("@Vl_Cancelamentos").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDesAcr) Then
                cmd.Parameters("@Vl_DesAcr").Value = .VlDesAcr
            Else
                cmd.Parameters("@Vl_DesAcr").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDescontoCF) Then
                cmd.Parameters("@Vl_DescontoCF").Value = .VlDescontoCF
            Else
                cmd.Parameters("@Vl_DescontoCF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlGTotal) Then
                cmd.Parameters("@Vl_GTotal").Value = .VlGTotal
            Else
                cmd.Parameters("@Vl_GTotal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcms) Then
                cmd.Parameters("@Vl_Icms").Value = .VlIcms
            Else
                cmd.Parameters("@Vl_Icms").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIsentas) Then
                cmd.Parameters("@Vl_Isentas").Value = .VlIsentas
            Else
                cmd.Parameters("@Vl_Isentas").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIss) Then
                cmd.Parameters("@Vl_Iss").Value = .VlIss
            Else
                cmd.Parameters("@Vl_Iss").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIssRetido) Then
                cmd.Parameters("@Vl_IssRetido").Value = .VlIssRetido
            Else
                cmd.Parameters("@Vl_IssRetido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlNaoTributadoICMS) Then
                cmd.Parameters("@Vl_NaoTributadoICMS").Value = .VlNaoTributadoICMS
            Else
                cmd.Parameters("@Vl_NaoTributadoICMS").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSubTrib) Then
                cmd.Parameters("@Vl_SubTrib").Value = .VlSubTrib
            Else
                cmd.Parameters("@Vl_SubTrib").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotal) Then
                cmd.Parameters("@Vl_Total").Value = .VlTotal
            Else
                cmd.Parameters("@Vl_Total").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotalLiquido) Then
                cmd.Parameters("@Vl_TotalLiquido").Value = .VlTotalLiquido
            Else
                cmd.Parameters("@Vl_TotalLiquido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotProd) Then
                cmd.Parameters("@Vl_TotProd").Value = .VlTotProd
            Else
                cmd.Parameters("@Vl_TotProd").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTotSer) Then
                cmd.Parameters("@Vl_TotSer").Value = .VlTotSer
            Else
                cmd.Parameters("@Vl_TotSer").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoKmAnterior) Then
                cmd.Parameters("@No_KmAnterior").Value = .NoKmAnterior
            Else
                cmd.Parameters("@No_KmAnterior").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtMediaKmPorLitro) Then
                cmd.Parameters("@Qt_MediaKmPorLitro").Value = .QtMediaKmPorLitro
            Else
                cmd.Parameters("@Qt_MediaKmPorLitro").Value = Convert.DBNull
            End If
            ' Same default-to-NULL rule as the insert for the origin register.
            If .CdCaixaOrigem <> Nothing Then
                cmd.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                cmd.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If
            ' As with the insert, zero affected rows goes unnoticed; only a raised error stops the
            ' caller.
            Try
                cmd.ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes by the four-part key using the command from _consultarComandoExcluir. Unlike the
    ''' query methods, every key part is bound even at its default, so coupon or printer 0 is sent
    ''' as 0 rather than left out. DtEmissao must be a real date, because the DateTime parameter
    ''' type starts in 1753.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) Implements BriviLio.Valor.ICupomFiscalDAL._excluir
        ' The builder receives the key values as well; they are assigned to the parameters here
        ' after it returns.
        Dim cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@Dt_Emissao").Value = DtEmissao
        cmd.Parameters("@No_CupomFiscal").Value = NoCupomFiscal
        ' The Byte printer number is stored into an Int parameter with no loss.
        cmd.Parameters("@No_Impressora").Value = NoImpressora
        Try
            ' The delete's row count is not checked, so deleting a key that does not exist
            ' completes without an error.
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the statement from _existeSQLSelect returns a non-empty first value.
    ''' ExecuteScalar gives the first column of the first row, or Nothing when there is no row.
    ''' Nothing converted to String equals String.Empty in Visual Basic, so no row gives False, as
    ''' does a first value that is an empty string. Filters follow the default-means-unset rule of
    ''' the other query methods.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As Boolean Implements BriviLio.Valor.ICupomFiscalDAL._existe
        ' The builder receives the four key values, and they are bound below under the usual rule.
        Dim sql As String = CupomFiscalDALSQL._existeSQLSelect(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> Nothing Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' The Object result is converted to String implicitly, so a number such as 1 becomes
            ' "1" and counts as found.
            Dim temp As String = cmd.ExecuteScalar
            ' Any non-empty text, including "0", counts as existing.
            If temp <> String.empty Then Return True
            Return False
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the integer scalar of the statement from _obterNoCheckSumSQLSelect for the coupon
    ''' key, or 0 when that value is NULL. The statement runs twice, once for the DBNull test and
    ''' once for the value, so both runs must see the same row. When no row matches, ExecuteScalar
    ''' returns Nothing, which is not DBNull, and the second run's Nothing converts to 0 on return.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As Integer Implements BriviLio.Valor.ICupomFiscalDAL._obterNoCheckSum

        ' The key values reach the builder and are then bound under the default-means-unset rule.
        Dim sql As String = CupomFiscalDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> Nothing Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        If NoImpressora <> Nothing Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' IsDBNull is true only for a NULL column value, not for the Nothing returned when
            ' there are no rows.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                ' The Object result converts to Integer on return; a value outside the Integer
                ' range would raise an OverflowException.
                Return cmd.ExecuteScalar
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Sub _desvincularCupomFiscal(ByRef BDados As BancoDeDados, ByVal NoNota As Integer) Implements BriviLio.Valor.ICupomFiscalDAL._desvincularCupomFiscal

        ' The note number is also passed to the builder.
        Dim sql As String = CupomFiscalDALSQL.SelectUpDateDesvincularCupomFiscalSQL(NoNota)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With


        Try
            ' The number of rows changed is not returned, so the caller cannot tell whether any
            ' coupon matched the note.
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the checksum update for one coupon, taking the four key values from the business
    ''' object. A key part at its default is sent as NULL. DBNull.Value and Convert.DBNull are the
    ''' same object, so this mapping matches _incluir's.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CupomFiscalBO As CupomFiscalBO) Implements BriviLio.Valor.ICupomFiscalDAL._atualizarCheckSumDeRegistroPAF

        With CupomFiscalBO
            ' The builder declares the four key parameters without values; all four are assigned
            ' below.
            Dim cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .DtEmissao <> Nothing Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = DBNull.Value
            End If

            If .NoCupomFiscal <> Nothing Then
                cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
            Else
                cmd.Parameters("@No_CupomFiscal").Value = DBNull.Value
            End If

            ' Printer 0 becomes NULL, as in the insert path.
            If .NoImpressora <> Nothing Then
                cmd.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                cmd.Parameters("@No_Impressora").Value = DBNull.Value
            End If
            Try
                ' Only exceptions are reported; a key that matches no row completes silently.
                cmd.ExecuteNonQuery()
            Catch ex As System.Data.SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum statement, which takes no parameters; a new command is built on
    ''' each call.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements BriviLio.Valor.ICupomFiscalDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            ' Any SqlException is wrapped with the statement text, though there are no parameter
            ' values to show.
            cmd.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the scalar from _selectValidarCheckSumDeTabelaPAFSQL equals 0 and False
    ''' for any other value, so 0 is the only result accepted as valid. No parameters are bound.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements BriviLio.Valor.ICupomFiscalDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = CupomFiscalDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)

        ' The False initial value is always overwritten inside the Try before being returned.
        Dim resultado As Boolean = False

        Try
            ' The Object result is compared with 0 through late binding; a result that cannot be
            ' read as a number throws and leaves through the second catch.
            If cmd.ExecuteScalar = 0 Then
                resultado = True
            Else
                resultado = False
            End If

            Return resultado

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CupomFiscalBO As CupomFiscalBO) As Boolean Implements BriviLio.Valor.ICupomFiscalDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = CupomFiscalDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim resultado As Boolean
        With CupomFiscalBO

            ' Key parts at their default are left out rather than sent as NULL, the opposite of
            ' _atualizarCheckSumDeRegistroPAF's handling of the same fields.
            If .CdPessoaUsuaria <> Nothing Then
                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            If .DtEmissao <> Nothing Then
                cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime)
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            End If
            If .NoCupomFiscal <> Nothing Then
                ' BigInt widens the Integer coupon number with no loss.
                cmd.Parameters.Add("@No_CupomFiscal", SqlDbType.BigInt)
                cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
            End If
            If .NoImpressora <> Nothing Then
                ' The Byte printer number is sent as BigInt here but as Int in every other method.
                cmd.Parameters.Add("@No_Impressora", SqlDbType.BigInt)
                cmd.Parameters("@No_Impressora").Value = .NoImpressora
            End If

        End With
        Try
            ' 0 means valid, and any other number means invalid.
            If cmd.ExecuteScalar = 0 Then
                resultado = True
            Else
                resultado = False
            End If
            Return resultado
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single integer produced by the statement from
    ''' CupomFiscalDALSQL._consultarIdentificadorDaVenda. CInt turns a missing row (Nothing) into 0.
    ''' A NULL value (DBNull) cannot be converted and raises an InvalidCastException, which the
    ''' second catch rethrows.
    ''' </summary>
    Private Function _consultarIdentificadorDaVenda(ByRef BDados As BancoDeDados) As Integer Implements BriviLio.Valor.ICupomFiscalDAL._consultarIdentificadorDaVenda
        Dim sql As String = CupomFiscalDALSQL._consultarIdentificadorDaVenda()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            ' ExecuteScalar reads only the first column of the first row; any further rows or
            ' columns are ignored.
            Return CInt(cmd.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same scalar-to-Integer pattern over the statement from _consultarIdentificadorDaCaixaVenda:
    ''' no row gives 0, and a NULL result raises an InvalidCastException.
    ''' </summary>
    Private Function _consultarIdentificadorDaCaixaVenda(ByRef BDados As BancoDeDados) As Integer Implements BriviLio.Valor.ICupomFiscalDAL._consultarIdentificadorDaCaixaVenda
        Dim sql As String = CupomFiscalDALSQL._consultarIdentificadorDaCaixaVenda()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            ' CInt also rounds a decimal result to the nearest integer, rounding halves to even.
            Return CInt(cmd.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Scalar-to-Integer read over the statement from _consultarIdentificadorDaCartao, with the
    ''' same 0-for-no-row and cast-error-for-NULL outcomes.
    ''' </summary>
    Private Function _consultarIdentificadorDaCartao(ByRef BDados As BancoDeDados) As Integer Implements BriviLio.Valor.ICupomFiscalDAL._consultarIdentificadorDaCartao
        Dim sql As String = CupomFiscalDALSQL._consultarIdentificadorDaCartao()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return CInt(cmd.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the integer scalar of the statement from _consultarIdentificadorDaReceberEnvia. The
    ''' method and builder names differ in spelling, so a search for one will not find the other.
    ''' </summary>
    Private Function _consultarIdentificadorDaReceverAEnviar(ByRef BDados As BancoDeDados) As Integer Implements BriviLio.Valor.ICupomFiscalDAL._consultarIdentificadorDaReceverAEnviar
        Dim sql As String = CupomFiscalDALSQL._consultarIdentificadorDaReceberEnvia()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            ' No parameters are bound; the statement is run exactly as the builder returns it.
            Return CInt(cmd.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Integer scalar from the statement of _consultarIdentificadorDaRedecaoZ, under the same
    ''' conversion rules as the other identifier reads.
    ''' </summary>
    Private Function _consultarIdentificadorDaReducaoZ(ByRef BDados As BancoDeDados) As Integer Implements BriviLio.Valor.ICupomFiscalDAL._consultarIdentificadorDaReducaoZ
        Dim sql As String = CupomFiscalDALSQL._consultarIdentificadorDaRedecaoZ()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return CInt(cmd.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Integer scalar from the statement of _consultarIdentificadorDaRedecaoZALiq; no row gives 0.
    ''' </summary>
    Private Function _consultarIdentificadorDaReducaoZAliq(ByRef BDados As BancoDeDados) As Integer Implements BriviLio.Valor.ICupomFiscalDAL._consultarIdentificadorDaReducaoZAliq
        Dim sql As String = CupomFiscalDALSQL._consultarIdentificadorDaRedecaoZALiq()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return CInt(cmd.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Integer scalar from the statement of _consultarIdentificadorDaRedecaoZPgtos; a NULL result
    ''' raises an InvalidCastException.
    ''' </summary>
    Private Function _consultarIdentificadorDaReducaoZPgto(ByRef BDados As BancoDeDados) As Integer Implements BriviLio.Valor.ICupomFiscalDAL._consultarIdentificadorDaReducaoZPgto
        Dim sql As String = CupomFiscalDALSQL._consultarIdentificadorDaRedecaoZPgtos()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return CInt(cmd.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Integer scalar from the statement of _consultarIdentificadorDaRemessa, read the same way as
    ''' the others.
    ''' </summary>
    Private Function _consultarIdentificadorDaRemessa(ByRef BDados As BancoDeDados) As Integer Implements BriviLio.Valor.ICupomFiscalDAL._consultarIdentificadorDaRemessa
        Dim sql As String = CupomFiscalDALSQL._consultarIdentificadorDaRemessa()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return CInt(cmd.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Integer scalar from the statement of _consultarSQLSelectIdentificador, with no parameters;
    ''' no row gives 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements BriviLio.Valor.ICupomFiscalDAL._consultarIdentificador
        Dim sql As String = CupomFiscalDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            Return CInt(cmd.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region

#Region " Gerador de Consulta "
    ''' <summary>
    ''' Returns an open reader over the summary statement from
    ''' _consultarResumoDeVendasCooperadosEMensalistaSQL for a user and a movement date range.
    ''' NoTipoCooperado reaches only the SQL builder, and no parameter is added for it. The range is
    ''' bound only when both ends are set, as with the emission range in _consultar.
    ''' </summary>
    Private Function _consultarResumoDeVendasCooperadosEMensalista(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtMovimentoInicial As Date, ByVal DtMovimentoFinal As Date, ByVal NoTipoCooperado As Integer) As System.Data.Common.DbDataReader Implements BriviLio.Valor.ICupomFiscalDAL._consultarResumoDeVendasCooperadosEMensalista
        Dim sql As String = CupomFiscalDALSQL._consultarResumoDeVendasCooperadosEMensalistaSQL(CdPessoaUsuaria, DtMovimentoInicial, DtMovimentoFinal, NoTipoCooperado)
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, BDados.Conexao)

        ' User 0 adds no filter.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' With DtMovimentoInicial set and DtMovimentoFinal left at Date.MinValue, neither end is
        ' bound.
        If (DtMovimentoInicial <> Nothing And DtMovimentoFinal <> Nothing) Then
            With cmd
                ' SqlDbType.Date sends only the date part, so a DtMovimentoFinal of 18:30 on a
                ' given day is bound as that day with no time.
                .Parameters.Add("@DtMovimentoInicial", SqlDbType.Date)
                .Parameters.Add("@DtMovimentoFinal", SqlDbType.Date)
                .Parameters("@DtMovimentoInicial").Value = DtMovimentoInicial
                .Parameters("@DtMovimentoFinal").Value = DtMovimentoFinal
            End With
        End If

        Try
            ' The caller owns and closes the reader.
            Return cmd.ExecuteReader
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " Comandos "

    ''' <summary>
    ''' Creates the insert command with all 61 parameters declared and no values; _incluir then
    ''' fills each by name. The fourth argument of each Add is a source column, read only by a data
    ''' adapter, so it has no effect where values are set by hand. An unknown name in _incluir makes
    ''' the parameter collection throw IndexOutOfRangeException, so a new column needs matching
    ''' edits in the SQL text, here and in _incluir.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sqlS As String = CupomFiscalDALSQL._consultarSQLInsert()


        ' The SqlCommand is returned as a DbCommand, but the parameters are typed with SqlDbType,
        ' so this builder only serves SQL Server.
        Dim cmd As New System.Data.SqlClient.SqlCommand(sqlS, conexao)

        ' For fixed-size types such as Int, Bit, DateTime and Decimal the type determines the
        ' size, so the size numbers on those lines are ignored.
        cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmd.Parameters.Add("@Cd_CartaoFidelidade", SqlDbType.Int, 10, "Cd_CartaoFidelidade")
        ' Cd_Cfop is limited to 7 characters, so a longer value is cut to its first 7 when sent.
        cmd.Parameters.Add("@Cd_Cfop", SqlDbType.VarChar, 7, "Cd_Cfop")
        cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        cmd.Parameters.Add("@Cd_FuncionarioEfeFechamento", SqlDbType.Int, 10, "Cd_FuncionarioEfeFechamento")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_SequenciaNotaCupom", SqlDbType.Int, 10, "Cd_SequenciaNotaCupom")
        cmd.Parameters.Add("@Cd_SequenciaNotaServico", SqlDbType.Int, 10, "Cd_SequenciaNotaServico")
        cmd.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        cmd.Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")
        ' Vehicle codes are cut to 8 characters when sent.
        cmd.Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
        cmd.Parameters.Add("@Cd_Vendedor", SqlDbType.Int, 10, "Cd_Vendedor")
        cmd.Parameters.Add("@Ds_Frota", SqlDbType.VarChar, 20, "Ds_Frota")
        cmd.Parameters.Add("@Dt_Conclusao", SqlDbType.DateTime, 10, "Dt_Conclusao")
        cmd.Parameters.Add("@Dt_EfeFechamento", SqlDbType.DateTime, 10, "Dt_EfeFechamento")
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@Dt_Fechamento", SqlDbType.DateTime, 10, "Dt_Fechamento")
        cmd.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        cmd.Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
        ' FL_Fechada carries one character.
        cmd.Parameters.Add("@FL_Fechada", SqlDbType.VarChar, 1, "FL_Fechada")
        ' Bit parameters take Boolean values.
        cmd.Parameters.Add("@Fl_IssRetido", SqlDbType.Bit, 6, "Fl_IssRetido")
        cmd.Parameters.Add("@Hr_Emissao", SqlDbType.VarChar, 8, "Hr_Emissao")
        cmd.Parameters.Add("@Ic_BaixaAutomatica", SqlDbType.Bit, 6, "Ic_BaixaAutomatica")
        cmd.Parameters.Add("@Ic_CancelamentoAntesConcluir", SqlDbType.Bit, 6, "Ic_CancelamentoAntesConcluir")
        cmd.Parameters.Add("@Ic_CupomConcluido", SqlDbType.Bit, 6, "Ic_CupomConcluido")
        cmd.Parameters.Add("@Ic_Excluido", SqlDbType.Bit, 6, "Ic_Excluido")
        cmd.Parameters.Add("@Ic_RemanescentePAF", SqlDbType.Bit, 6, "Ic_RemanescentePAF")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' Id_CampoExtraCF is the widest text parameter, at 50 characters.
        cmd.Parameters.Add("@Id_CampoExtraCF", SqlDbType.VarChar, 50, "Id_CampoExtraCF")
        cmd.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")
        cmd.Parameters.Add("@Nm_IdCliente", SqlDbType.VarChar, 30, "Nm_IdCliente")
        cmd.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        cmd.Parameters.Add("@No_ContadorCupomFiscal", SqlDbType.Int, 10, "No_ContadorCupomFiscal")
        cmd.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        cmd.Parameters.Add("@No_Km", SqlDbType.Int, 10, "No_Km")
        cmd.Parameters.Add("@No_NF", SqlDbType.Int, 10, "No_NF")
        cmd.Parameters.Add("@No_Requisicao", SqlDbType.Int, 10, "No_Requisicao")
        cmd.Parameters.Add("@Qt_ContReducoes", SqlDbType.Int, 10, "Qt_ContReducoes")
        cmd.Parameters.Add("@Tp_ImpNf", SqlDbType.Int, 10, "Tp_ImpNf")
        ' Decimal parameters get no precision or scale here, so SqlClient takes them from each
        ' value sent.
        cmd.Parameters.Add("@Tx_Iss", SqlDbType.Decimal, 15, "Tx_Iss")
        cmd.Parameters.Add("@Vl_BasCalIcms", SqlDbType.Decimal, 15, "Vl_BasCalIcms")
        cmd.Parameters.Add("@Vl_BasCalIss", SqlDbType.Decimal, 15, "Vl_BasCalIss")
        cmd.Parameters.Add("@Vl_Cancelamentos", SqlDbType.Decimal, 15, "Vl_Cancelamentos")
        cmd.Parameters.Add("@Vl_DesAcr", SqlDbType.Decimal, 15, "Vl_DesAcr")
        cmd.Parameters.Add("@Vl_DescontoCF", SqlDbType.Decimal, 15, "Vl_DescontoCF")
        cmd.Parameters.Add("@Vl_GTotal", SqlDbType.Decimal, 15, "Vl_GTotal")
        cmd.Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
        cmd.Parameters.Add("@Vl_Isentas", SqlDbType.Decimal, 15, "Vl_Isentas")
        cmd.Parameters.Add("@Vl_Iss", SqlDbType.Decimal, 15, "Vl_Iss")
        cmd.Parameters.Add("@Vl_IssRetido", SqlDbType.Decimal, 15, "Vl_IssRetido")
        cmd.Parameters.Add("@Vl_NaoTributadoICMS", SqlDbType.Decimal, 15, "Vl_NaoTributadoICMS")
        cmd.Parameters.Add("@Vl_SubTrib", SqlDbType.Decimal, 15, "Vl_SubTrib")
        cmd.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        cmd.Parameters.Add("@Vl_TotalLiquido", SqlDbType.Decimal, 15, "Vl_TotalLiquido")
        cmd.Parameters.Add("@Vl_TotProd", SqlDbType.Decimal, 15, "Vl_TotProd")
        cmd.Parameters.Add("@Vl_TotSer", SqlDbType.Decimal, 15, "Vl_TotSer")
        cmd.Parameters.Add("@No_KmAnterior", SqlDbType.Int, 10, "No_KmAnterior")
        cmd.Parameters.Add("@Qt_MediaKmPorLitro", SqlDbType.Decimal, 15, "Qt_MediaKmPorLitro")
        ' Cd_CaixaOrigem is the last of the 61 declarations and must also be the last assignment
        ' kept in step in _incluir.
        cmd.Parameters.Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")


        Return cmd

    End Function

    ''' <summary>
    ''' Builds the update command with the same 61 declarations as the insert builder, over the text
    ''' from _consultarSQLUpdate. The two lists are copies and must stay in step with _alterar,
    ''' which assigns every one of them by name.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sqlS As String = CupomFiscalDALSQL._consultarSQLUpdate()
        ' As with the insert, the command is built fresh on each call, so nothing from an earlier
        ' update carries over.
        Dim cmd As New System.Data.SqlClient.SqlCommand(sqlS, conexao)

        cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmd.Parameters.Add("@Cd_CartaoFidelidade", SqlDbType.Int, 10, "Cd_CartaoFidelidade")
        ' Same 7-character limit for the CFOP code as the insert.
        cmd.Parameters.Add("@Cd_Cfop", SqlDbType.VarChar, 7, "Cd_Cfop")
        cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
        cmd.Parameters.Add("@Cd_FuncionarioEfeFechamento", SqlDbType.Int, 10, "Cd_FuncionarioEfeFechamento")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_SequenciaNotaCupom", SqlDbType.Int, 10, "Cd_SequenciaNotaCupom")
        cmd.Parameters.Add("@Cd_SequenciaNotaServico", SqlDbType.Int, 10, "Cd_SequenciaNotaServico")
        cmd.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        cmd.Parameters.Add("@Cd_TipoVenda", SqlDbType.Int, 10, "Cd_TipoVenda")
        cmd.Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
        cmd.Parameters.Add("@Cd_Vendedor", SqlDbType.Int, 10, "Cd_Vendedor")
        cmd.Parameters.Add("@Ds_Frota", SqlDbType.VarChar, 20, "Ds_Frota")
        cmd.Parameters.Add("@Dt_Conclusao", SqlDbType.DateTime, 10, "Dt_Conclusao")
        cmd.Parameters.Add("@Dt_EfeFechamento", SqlDbType.DateTime, 10, "Dt_EfeFechamento")
        ' The emission date is declared here like any other column, with no separate key
        ' parameter.
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@Dt_Fechamento", SqlDbType.DateTime, 10, "Dt_Fechamento")
        cmd.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
        cmd.Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
        cmd.Parameters.Add("@FL_Fechada", SqlDbType.VarChar, 1, "FL_Fechada")
        cmd.Parameters.Add("@Fl_IssRetido", SqlDbType.Bit, 6, "Fl_IssRetido")
        cmd.Parameters.Add("@Hr_Emissao", SqlDbType.VarChar, 8, "Hr_Emissao")
        cmd.Parameters.Add("@Ic_BaixaAutomatica", SqlDbType.Bit, 6, "Ic_BaixaAutomatica")
        cmd.Parameters.Add("@Ic_CancelamentoAntesConcluir", SqlDbType.Bit, 6, "Ic_CancelamentoAntesConcluir")
        cmd.Parameters.Add("@Ic_CupomConcluido", SqlDbType.Bit, 6, "Ic_CupomConcluido")
        cmd.Parameters.Add("@Ic_Excluido", SqlDbType.Bit, 6, "Ic_Excluido")
        cmd.Parameters.Add("@Ic_RemanescentePAF", SqlDbType.Bit, 6, "Ic_RemanescentePAF")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Id_CampoExtraCF", SqlDbType.VarChar, 50, "Id_CampoExtraCF")
        cmd.Parameters.Add("@Id_Empenho", SqlDbType.VarChar, 18, "Id_Empenho")
        cmd.Parameters.Add("@Nm_IdCliente", SqlDbType.VarChar, 30, "Nm_IdCliente")
        cmd.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        cmd.Parameters.Add("@No_ContadorCupomFiscal", SqlDbType.Int, 10, "No_ContadorCupomFiscal")
        cmd.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        cmd.Parameters.Add("@No_Km", SqlDbType.Int, 10, "No_Km")
        cmd.Parameters.Add("@No_NF", SqlDbType.Int, 10, "No_NF")
        cmd.Parameters.Add("@No_Requisicao", SqlDbType.Int, 10, "No_Requisicao")
        cmd.Parameters.Add("@Qt_ContReducoes", SqlDbType.Int, 10, "Qt_ContReducoes")
        cmd.Parameters.Add("@Tp_ImpNf", SqlDbType.Int, 10, "Tp_ImpNf")
        cmd.Parameters.Add("@Tx_Iss", SqlDbType.Decimal, 15, "Tx_Iss")
        cmd.Parameters.Add("@Vl_BasCalIcms", SqlDbType.Decimal, 15, "Vl_BasCalIcms")
        cmd.Parameters.Add("@Vl_BasCalIss", SqlDbType.Decimal, 15, "Vl_BasCalIss")
        cmd.Parameters.Add("@Vl_Cancelamentos", SqlDbType.Decimal, 15, "Vl_Cancelamentos")
        cmd.Parameters.Add("@Vl_DesAcr", SqlDbType.Decimal, 15, "Vl_DesAcr")
        cmd.Parameters.Add("@Vl_DescontoCF", SqlDbType.Decimal, 15, "Vl_DescontoCF")
        cmd.Parameters.Add("@Vl_GTotal", SqlDbType.Decimal, 15, "Vl_GTotal")
        cmd.Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
        cmd.Parameters.Add("@Vl_Isentas", SqlDbType.Decimal, 15, "Vl_Isentas")
        cmd.Parameters.Add("@Vl_Iss", SqlDbType.Decimal, 15, "Vl_Iss")
        cmd.Parameters.Add("@Vl_IssRetido", SqlDbType.Decimal, 15, "Vl_IssRetido")
        cmd.Parameters.Add("@Vl_NaoTributadoICMS", SqlDbType.Decimal, 15, "Vl_NaoTributadoICMS")
        cmd.Parameters.Add("@Vl_SubTrib", SqlDbType.Decimal, 15, "Vl_SubTrib")
        cmd.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        cmd.Parameters.Add("@Vl_TotalLiquido", SqlDbType.Decimal, 15, "Vl_TotalLiquido")
        cmd.Parameters.Add("@Vl_TotProd", SqlDbType.Decimal, 15, "Vl_TotProd")
        cmd.Parameters.Add("@Vl_TotSer", SqlDbType.Decimal, 15, "Vl_TotSer")
        cmd.Parameters.Add("@No_KmAnterior", SqlDbType.Int, 10, "No_KmAnterior")
        cmd.Parameters.Add("@Qt_MediaKmPorLitro", SqlDbType.Decimal, 15, "Qt_MediaKmPorLitro")
        ' This is the last declaration; _alterar assigns it last.
        cmd.Parameters.Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")


        Return cmd

    End Function

    ''' <summary>
    ''' Declares the four key parameters for the text from _consultarSQLDelete and returns the
    ''' command without values; _excluir assigns them after the call.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As System.Data.Common.DbCommand

        Dim sqlS As String = CupomFiscalDALSQL._consultarSQLDelete()


        Dim cmd As New System.Data.SqlClient.SqlCommand(sqlS, conexao)

        ' The underscored names here must match the delete text, not the @CdPessoaUsuaria style
        ' used by the query methods.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the four key parameters for the checksum update text from
    ''' _selectUpDateCheckSumDeRegistroPAFSQL; _atualizarCheckSumDeRegistroPAF fills them, using
    ''' NULL for defaults.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = CupomFiscalDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        ' Coupon and printer numbers are declared as Int here, while the validation query binds
        ' them as BigInt.
        cmd.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        Return cmd
    End Function

    ''' <summary>
    ''' Wraps the table-wide checksum statement from _selectUpDateCheckSumDeTabelaPAFSQL in a
    ''' command with no parameters, ready for ExecuteNonQuery in _atualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String = CupomFiscalDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New System.Data.SqlClient.SqlCommand(sql, conexao)
        Return cmd

    End Function

#End Region
End Class
