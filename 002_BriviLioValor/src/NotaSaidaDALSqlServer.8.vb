' Reads sale-note data from SQL Server for the INotaSaidaDAL contract. Each method gets its
' statement text from NotaSaidaDALSQL, binds it to the connection held by BDados, and runs it with
' only those integer or string filters that carry a value. Methods that return rows hand back an
' open DbDataReader, which stays tied to that connection until the caller closes it; the others
' return one scalar, converted to Boolean, Decimal or Integer. Every SqlException is re-raised as
' ExecuteSqlException with a message built from the command and the original error, and any other
' exception is rethrown. The connection must be open before any call, because ExecuteReader and
' ExecuteScalar both require it.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Partial Public Class NotaSaidaDALSqlServer
    Implements INotaSaidaDAL

#Region "Consultar"

    Private Function _validacaoCaixa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer, DsSerieComputado As String, NmComputador As String) As DbDataReader Implements INotaSaidaDAL._validacaoCaixa

        ' The parameter names added below must match the names this statement text uses. A name
        ' skipped because its value was zero or empty is simply absent from the command.
        Dim sql As String = NotaSaidaDALSQL._validacaoCaixaSQL()

        ' Only the Conexao member of BDados is read, and the ByRef parameter is not reassigned, so
        ' the caller's reference is left as it was.
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        ' Here a CdPessoaUsuaria of 0 cannot be told apart from "no user", because
        ' @CdPessoaUsuaria is added only for nonzero values. The same test opens every method in
        ' this region except the two that take no parameters.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Negative codes pass this test and are sent as they are; only an exact zero is filtered
        ' out.
        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        ' In Visual Basic a Nothing string compares equal to String.Empty, so both Nothing and ""
        ' skip this parameter rather than sending a null.
        If DsSerieComputado <> String.Empty Then
            With cmd
                ' No size is given for the VarChar parameter, so the provider takes its size from
                ' the length of the value assigned.
                .Parameters.Add("@DsSerieComputado", SqlDbType.VarChar)
                .Parameters("@DsSerieComputado").Value = DsSerieComputado
            End With
        End If

        If NmComputador <> String.Empty Then
            With cmd
                .Parameters.Add("@NmComputador", SqlDbType.VarChar)
                .Parameters("@NmComputador").Value = NmComputador
            End With
        End If

        Try
            ' The reader is returned still open, and closing it is the caller's job; the command
            ' object is not kept anywhere after this return.
            Return cmd.ExecuteReader()

        Catch exSql As SqlException
            ' The original SqlException is kept as the inner exception. The message comes from
            ' ParaString.MergeSqlEParametro, which gets the command while its text and parameter
            ' collection are still intact.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            ' Errors other than SqlException pass through this branch with their type unchanged,
            ' for example an InvalidOperationException when the connection is closed.
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Says whether an item may be added to the note given by user, note type and note number. It
    ''' reads the first column of the first row the query returns and treats zero as no.
    ''' </summary>
    Private Function _verificaSePodeIncluirItemNaNota(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Boolean Implements INotaSaidaDAL._verificaSePodeIncluirItemNaNota

        Dim sql As String = NotaSaidaDALSQL._verificaSePodeIncluirItemNaNotaSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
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

        ' With NoNota = 0 the command carries only the user and note-type parameters. If the
        ' statement text refers to @NoNota, SQL Server rejects it as an undeclared variable, and
        ' the error comes back as ExecuteSqlException.
        If NoNota <> 0 Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        Try
            ' ExecuteScalar returns Object, so this comparison is late-bound: a result of 0 gives
            ' False, and any other number, say 3, gives True. When the query returns no rows the
            ' result is Nothing, which Visual Basic compares as 0, so the method also returns
            ' False then.
            If cmd.ExecuteScalar() = 0 Then
                Return False
            Else
                Return True
            End If
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns the quantity of a product sold to a customer's cost center. It filters by user,
    ''' customer, cost center and product, and leaves out any of them that is zero.
    ''' </summary>
    Private Function _consultarQtVendidaPorCentroDeCusto(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCliente As Integer, CdCentroDeCustoCliente As Integer, CdProduto As Integer) As Decimal Implements INotaSaidaDAL._consultarQtVendidaPorCentroDeCusto

        Dim sql As String = NotaSaidaDALSQL._consultarQtVendidaPorCentroDeCustoSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCliente <> 0 Then
            With cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdCentroDeCustoCliente <> 0 Then
            With cmd
                .Parameters.Add("@CdCentroDeCustoCliente", SqlDbType.Int)
                .Parameters("@CdCentroDeCustoCliente").Value = CdCentroDeCustoCliente
            End With
        End If

        If CdProduto <> 0 Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            ' The scalar Object is converted to Decimal on return. A Nothing result from an empty
            ' set becomes 0, while a DBNull value cannot be converted and raises
            ' InvalidCastException, which leaves through the general catch below.
            Return cmd.ExecuteScalar()
        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Fetches a sale's rows by user, note type and note number. Every three-key lookup below
    ''' repeats this same pattern, with zero meaning "do not send", and differs only in the
    ''' statement it takes from NotaSaidaDALSQL.
    ''' </summary>
    Private Function _consultarVenda(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader Implements INotaSaidaDAL._consultarVenda

        Dim sql As String = NotaSaidaDALSQL._consultarVendaSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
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
            Return cmd.ExecuteReader()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns a reader over the note for the given keys. As in the sale lookup, no parameter is
    ''' sent for a key passed as 0, so a caller cannot filter on a key whose real value is zero.
    ''' </summary>
    Private Function _consultarNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader Implements INotaSaidaDAL._consultarNotaSaida

        Dim sql As String = NotaSaidaDALSQL._consultarNotaSaidaSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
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
            Return cmd.ExecuteReader()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same keys and parameter rules as _consultarNotaSaida, but takes its statement from
    ''' _consultarNotaSaidaCanceladaSQL, so any difference in the rows lies entirely in that text.
    ''' </summary>
    Private Function _consultarNotaSaidaCancelada(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader Implements INotaSaidaDAL._consultarNotaSaidaCancelada

        Dim sql As String = NotaSaidaDALSQL._consultarNotaSaidaCanceladaSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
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
            Return cmd.ExecuteReader()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Same shape again, with the statement taken from _consultarNotaSaidaInutilizadaSQL; the
    ''' caller gets an open reader and must close it.
    ''' </summary>
    Private Function _consultarNotaSaidaInutilizada(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader Implements INotaSaidaDAL._consultarNotaSaidaInutilizada

        Dim sql As String = NotaSaidaDALSQL._consultarNotaSaidaInutilizadaSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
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
            Return cmd.ExecuteReader()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Reads register entries linked to a note by user, note type and note number. It runs on
    ''' BDados.Conexao like the other readers, so a reader from an earlier call must be closed first
    ''' unless the connection permits several open readers.
    ''' </summary>
    Private Function _consultarCaixaVenda(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader Implements INotaSaidaDAL._consultarCaixaVenda

        Dim sql As String = NotaSaidaDALSQL._consultarCaixaVendaSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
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
            Return cmd.ExecuteReader()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Looks up register data by user and one CdSangria key rather than by note. Both are integers,
    ''' and each is left out when zero.
    ''' </summary>
    Private Function _consultarCaixaSangria(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdSangria As Integer) As DbDataReader Implements INotaSaidaDAL._consultarCaixaSangria

        Dim sql As String = NotaSaidaDALSQL._consultarCaixaSangriaSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdSangria <> 0 Then
            With cmd
                .Parameters.Add("@CdSangria", SqlDbType.Int)
                .Parameters("@CdSangria").Value = CdSangria
            End With
        End If

        Try
            Return cmd.ExecuteReader()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Looks up register data by user and NoRecebimento, with the same rule as CdSangria above: a
    ''' zero value is not sent.
    ''' </summary>
    Private Function _consultarCaixaSuprimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer) As DbDataReader Implements INotaSaidaDAL._consultarCaixaSuprimento

        Dim sql As String = NotaSaidaDALSQL._consultarCaixaSuprimentoSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            Return cmd.ExecuteReader()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Same three-key lookup as _consultarCaixaVenda, with the text from
    ''' _consultarCaixaVendaACreditoSQL.
    ''' </summary>
    Private Function _consultarCaixaVendaACredito(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader Implements INotaSaidaDAL._consultarCaixaVendaACredito

        Dim sql As String = NotaSaidaDALSQL._consultarCaixaVendaACreditoSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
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
            Return cmd.ExecuteReader()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Reads card rows for a note using the same three integer keys and the same rule for leaving
    ''' out zeros.
    ''' </summary>
    Private Function _consultarCartao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader Implements INotaSaidaDAL._consultarCartao

        Dim sql As String = NotaSaidaDALSQL._consultarCartaoSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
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
            Return cmd.ExecuteReader()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Reads rows for a note with the same binding as the card lookup; only the statement differs.
    ''' </summary>
    Private Function _consultarAReceberEnvia(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader Implements INotaSaidaDAL._consultarAReceberEnvia

        Dim sql As String = NotaSaidaDALSQL._consultarAReceberEnviaSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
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
            Return cmd.ExecuteReader()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Adds two strings, Nmtabela and NmCampoChave, to the three-key lookup. They are bound as
    ''' VarChar parameter values and not spliced into the statement text, so the statement receives
    ''' them only as data values.
    ''' </summary>
    Private Function _consultarRemesa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, Nmtabela As String, NmCampoChave As String) As DbDataReader Implements INotaSaidaDAL._consultarRemesa

        Dim sql As String = NotaSaidaDALSQL._consultarRemesaSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)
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

        ' Nothing and "" are both treated as empty here, so neither one reaches the command.
        If Nmtabela <> String.Empty Then
            With cmd
                .Parameters.Add("@Nmtabela", SqlDbType.VarChar)
                .Parameters("@Nmtabela").Value = Nmtabela
            End With
        End If

        If NmCampoChave <> String.Empty Then
            With cmd
                .Parameters.Add("@NmCampoChave", SqlDbType.VarChar)
                .Parameters("@NmCampoChave").Value = NmCampoChave
            End With
        End If

        Try
            Return cmd.ExecuteReader()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Runs a statement that takes no parameters and returns its single value as Integer. The SQL
    ''' comes from _consultarIdentificadorDaVenda, which has no SQL suffix, unlike the other
    ''' builders.
    ''' </summary>
    Private Function _consultarIdentificadorDaVenda(ByRef BDados As BancoDeDados) As Integer Implements INotaSaidaDAL._consultarIdentificadorDaVenda

        Dim sql As String = NotaSaidaDALSQL._consultarIdentificadorDaVenda()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Try
            ' The Object from ExecuteScalar is converted to Integer on return. Nothing from an
            ' empty result becomes 0, and a decimal such as 7.5 would be rounded to the nearest
            ' even integer, 8, by Visual Basic's conversion.
            Return cmd.ExecuteScalar()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as the previous method, with no parameters, using the statement from
    ''' _consultarIdentificadorDaCaixaVenda.
    ''' </summary>
    Private Function _consultarIdentificadorDaCaixaVenda(ByRef BDados As BancoDeDados) As Integer Implements INotaSaidaDAL._consultarIdentificadorDaCaixaVenda

        Dim sql As String = NotaSaidaDALSQL._consultarIdentificadorDaCaixaVenda()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Try
            ' The conversion rules match the previous method: no row gives 0, and DBNull raises
            ' InvalidCastException, which the general catch rethrows.
            Return cmd.ExecuteScalar()

        Catch exSql As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, exSql), exSql)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

#End Region

End Class
