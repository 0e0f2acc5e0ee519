' Implements part of the SQL Server data access for outgoing notes (INotaSaidaDAL), with every
' method following one pattern: take the SQL text from NotaSaidaDALSQL, build a SqlCommand on the
' caller's open BDados.Conexao, bind typed parameters, then execute it as a scalar, a reader or a
' non-query. The methods share no state beyond that connection, so callers decide order and
' transaction scope. A SqlException is rewrapped as ExecuteSqlException, carrying the text from
' ParaString.MergeSqlEParametro built from the command and the error, with the original kept as
' inner exception. Any other exception is thrown again as is.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Partial Public Class NotaSaidaDALSqlServer
    Implements INotaSaidaDAL

    ''' <summary>
    ''' Takes no parameters, so the SQL text alone decides the row; ExecuteScalar yields the first
    ''' column of the first row, converted to Integer on return.
    ''' </summary>
    Private Function _consultarIdentificadorDaCartao(ByRef BDados As BancoDeDados) As Integer Implements INotaSaidaDAL._consultarIdentificadorDaCartao

        Dim SQL As String = NotaSaidaDALSQL._consultarIdentificadorDaCartao
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            ' The Object-to-Integer conversion runs inside the Try: no row gives Nothing, which
            ' becomes 0, while a DBNull or non-numeric value raises InvalidCastException, which
            ' the general Catch passes on.
            Return Comando.ExecuteScalar
        Catch ex As SqlException
            ' Only SQL Server errors are wrapped, so callers can tell database failures from
            ' conversion or connection-state errors by exception type.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same scalar pattern as the method above, reading the SQL constant named
    ''' _consultarIdentificadorDaReceberEnvia.
    ''' </summary>
    Private Function _consultarIdentificadorDaReceverAEnviar(ByRef BDados As BancoDeDados) As Integer Implements INotaSaidaDAL._consultarIdentificadorDaReceverAEnviar

        Dim SQL As String = NotaSaidaDALSQL._consultarIdentificadorDaReceberEnvia
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Return Comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same parameterless scalar pattern; an empty result reaches the caller as 0, not as an error.
    ''' </summary>
    Private Function _consultarIdentificadorDaRemessa(ByRef BDados As BancoDeDados) As Integer Implements INotaSaidaDAL._consultarIdentificadorDaRemessa

        Dim SQL As String = NotaSaidaDALSQL._consultarIdentificadorDaRemessa
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Try
            Return Comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar the recreation SQL selects, converted to Integer, so 0 can mean either no
    ''' row or a selected zero.
    ''' </summary>
    Private Function _recriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Integer Implements INotaSaidaDAL._recriarUmaNovaNotaSaidaQuandoEntrarEmOffLine

        Dim SQL As String = NotaSaidaDALSQL._recriarUmaNovaNotaSaidaQuandoEntrarEmOffLineSQL
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        ' A VB Integer compared with Nothing is compared with 0, so a zero argument leaves the
        ' parameter out; if the SQL text uses that name, execution fails and surfaces as
        ' ExecuteSqlException.
        If CdPessoaUsuaria <> Nothing Then Comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If CdTipoNF <> Nothing Then Comando.Parameters.Add("@CdTipoNF", SqlDbType.Int).Value = CdTipoNF
        If NoNota <> Nothing Then Comando.Parameters.Add("@NoNota", SqlDbType.Int).Value = NoNota
        Try
            Return Comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other methods, binds both parameters unconditionally, so a CdPessoaUsuaria of 0
    ''' is sent as 0 rather than omitted.
    ''' </summary>
    Private Function _consultarVendaCartao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtEmissao As Date) As DbDataReader Implements INotaSaidaDAL._consultarVendaCartao

        Dim SQL As String = NotaSaidaDALSQL._consultarVendaCartaoSQL
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        Comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        ' SqlDbType.Date carries no time of day, so a DtEmissao with a time part is matched on its
        ' calendar date only.
        Comando.Parameters.Add("@DtEmissao", SqlDbType.Date).Value = DtEmissao
        Try
            ' The open reader is handed to the caller, who must read and close it; until then the
            ' connection cannot run another command unless multiple active result sets are
            ' enabled.
            Return Comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the update for the note identified by user, note type and number; the affected-row
    ''' count from ExecuteNonQuery is discarded, so zero matching rows is not reported.
    ''' </summary>
    Private Sub _atualizarDestinatarioComValorQueEstaEmCdPessoa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) Implements INotaSaidaDAL._atualizarDestinatarioComValorQueEstaEmCdPessoa

        Dim SQL As String = NotaSaidaDALSQL._atualizarDestinatarioComValorQueEstaEmCdPessoaSQL
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then Comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If CdTipoNF <> Nothing Then Comando.Parameters.Add("@CdTipoNF", SqlDbType.Int).Value = CdTipoNF
        If NoNota <> Nothing Then Comando.Parameters.Add("@NoNota", SqlDbType.Int).Value = NoNota
        Try

            Comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _consultaSeExisteVendaPentende(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, DsSerieComputador As String, NmComputador As String) As Integer Implements INotaSaidaDAL._consultaSeExisteVendaPentende

        Dim SQL As String = NotaSaidaDALSQL._consultaSeExisteVendaPentendeSQL
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        ' SqlClient binds parameters by name, so adding NoNota before CdTipoNF, unlike the
        ' signature order, has no effect on the query.
        If CdPessoaUsuaria <> Nothing Then Comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If NoNota <> Nothing Then Comando.Parameters.Add("@NoNota", SqlDbType.Int).Value = NoNota
        If CdTipoNF <> Nothing Then Comando.Parameters.Add("@CdTipoNF", SqlDbType.Int).Value = CdTipoNF
        ' VB string comparison treats Nothing as equal to String.Empty, so both a null and an
        ' empty text leave this parameter out; VarChar without a size takes its length from the
        ' value.
        If DsSerieComputador <> String.Empty Then Comando.Parameters.Add("@DsSerieComputador", SqlDbType.VarChar).Value = DsSerieComputador
        If NmComputador <> String.Empty Then Comando.Parameters.Add("@NmComputador", SqlDbType.VarChar).Value = NmComputador
        Try

            Return Comando.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The scalar is converted to Decimal on return: no row gives 0D, and a DBNull, such as SUM
    ''' over no rows, raises InvalidCastException.
    ''' </summary>
    Private Function _verificaSeExisteValorRecebimentoTEF(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Decimal Implements INotaSaidaDAL._verificaSeExisteValorRecebimentoTEF

        Dim SQL As String = NotaSaidaDALSQL._verificaSeExisteValorRecebimentoTEFSQL
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then Comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If NoNota <> Nothing Then Comando.Parameters.Add("@NoNota", SqlDbType.Int).Value = NoNota
        If CdTipoNF <> Nothing Then Comando.Parameters.Add("@CdTipoNF", SqlDbType.Int).Value = CdTipoNF
        Try

            Return Comando.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the delete with the zero-skipping parameters; the number of rows removed is not
    ''' returned.
    ''' </summary>
    Private Sub _excluirRecebimentos(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) Implements INotaSaidaDAL._excluirRecebimentos

        Dim SQL As String = NotaSaidaDALSQL._excluirRecebimentosSQL
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then Comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If NoNota <> Nothing Then Comando.Parameters.Add("@NoNota", SqlDbType.Int).Value = NoNota
        If CdTipoNF <> Nothing Then Comando.Parameters.Add("@CdTipoNF", SqlDbType.Int).Value = CdTipoNF
        Try

            Comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Keyed by cash register rather than note type and number; like the card-sale query, it
    ''' returns an open reader that the caller owns.
    ''' </summary>
    Private Function _recebimentosETrocoNfce(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) As DbDataReader Implements INotaSaidaDAL._recebimentosETrocoNfce

        Dim SQL As String = NotaSaidaDALSQL._recebimentosETrocoNfceSQL
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then Comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If CdCaixa <> Nothing Then Comando.Parameters.Add("@CdCaixa", SqlDbType.Int).Value = CdCaixa
        Try
            ' Errors raised while the caller later reads rows happen outside this Try, so they
            ' reach the caller as plain SqlException, not ExecuteSqlException.
            Return Comando.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Non-query keyed by user and register; with either argument 0, that parameter is omitted and
    ''' the SQL decides the outcome.
    ''' </summary>
    Private Sub _corrigirUltimoItemComoDuplicacaoDoPenultimo(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) Implements INotaSaidaDAL._corrigirUltimoItemComoDuplicacaoDoPenultimo

        Dim SQL As String = NotaSaidaDALSQL._corrigirUltimoItemComoDuplicacaoDoPenultimoSQL
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then Comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If CdCaixa <> Nothing Then Comando.Parameters.Add("@CdCaixa", SqlDbType.Int).Value = CdCaixa
        Try

            Comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same keying and zero-skipping as _excluirRecebimentos; nothing is returned, so callers
    ''' cannot tell whether any row was changed.
    ''' </summary>
    Private Sub _corrigirErroRecebimentoTEFQueEstaComo197(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) Implements INotaSaidaDAL._corrigirErroRecebimentoTEFQueEstaComo197

        Dim SQL As String = NotaSaidaDALSQL._corrigirErroRecebimentoTEFQueEstaComo197SQL
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then Comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        If NoNota <> Nothing Then Comando.Parameters.Add("@NoNota", SqlDbType.Int).Value = NoNota
        If CdTipoNF <> Nothing Then Comando.Parameters.Add("@CdTipoNF", SqlDbType.Int).Value = CdTipoNF
        Try

            Comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the scalar converted to Date; when the query finds no row, the Nothing result
    ''' becomes Date.MinValue rather than an error.
    ''' </summary>
    Private Function _consultarDataUltimaNotaEmitida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) As Date Implements INotaSaidaDAL._consultarDataUltimaNotaEmitida

        Dim SQL As String = NotaSaidaDALSQL._consultarDataUltimaNotaEmitidaSQL()
        Dim Comando As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> Nothing Then Comando.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int).Value = CdPessoaUsuaria
        Try

            ' A DBNull result, for example MAX over no rows, cannot convert to Date and leaves
            ' through the general Catch as InvalidCastException.
            Return Comando.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
