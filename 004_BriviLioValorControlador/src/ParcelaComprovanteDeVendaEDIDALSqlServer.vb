' Runs the SQL text supplied by ParcelaComprovanteDeVendaEDIDALSQL against the connection held by
' a BancoDeDados, and exposes it through IParcelaComprovanteDeVendaEDIDAL as filtered and
' unfiltered reads, insert, update, delete, an existence test and two scalar lookups. Each
' operation takes its statement from that SQL builder, wraps it in a SqlCommand bound to
' BDados.Conexao, binds values where the statement needs them, and executes it. Insert and update
' share one ten-parameter layout and are filled from a ParcelaComprovanteDeVendaEDIBO. Every
' SqlException is rethrown as an ExecuteSqlException built from the failing command and the
' original error. No method here opens, closes or disposes the connection, so it must already be
' open.
Imports System
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class ParcelaComprovanteDeVendaEDIDALSqlServer
    Implements IParcelaComprovanteDeVendaEDIDAL

    Private Function IParcelaComprovanteDeVendaEDIDAL__consultar(ByRef BDados As BancoDeDados, Optional ByVal DtCreditoParcela As DateTime = Nothing, Optional ByVal IdAdministradoraCartao As Integer = Nothing, Optional ByVal IdArquivoEDI As Integer = Nothing, Optional ByVal IdComprovanteVenda As Integer = Nothing, Optional ByVal IdResumoDeVenda As Integer = Nothing, Optional ByVal NoEstabelecimento As Integer = Nothing) As System.Data.Common.DbDataReader Implements IParcelaComprovanteDeVendaEDIDAL._consultar
        Dim _sql As String = ParcelaComprovanteDeVendaEDIDALSQL._consultarSQLSelect(DtCreditoParcela, IdAdministradoraCartao, IdArquivoEDI, IdComprovanteVenda, IdResumoDeVenda, NoEstabelecimento)
        Dim _comando As New SqlCommand(_sql, BDados.Conexao)

        ' Comparing a DateTime with Nothing compares it with DateTime.MinValue. The value is sent
        ' as SqlDbType.Date, so only its date part reaches the server.
        If DtCreditoParcela <> Nothing Then
            With _comando
                .Parameters.Add("@DtCreditoParcela", SqlDbType.Date)
                .Parameters("@DtCreditoParcela").Value = DtCreditoParcela
            End With
        End If

        ' A value of 0 counts as not supplied here, so a filter on id 0 cannot be expressed.
        If IdAdministradoraCartao <> Nothing Then
            With _comando
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If IdArquivoEDI <> Nothing Then
            With _comando
                .Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
                .Parameters("@IdArquivoEDI").Value = IdArquivoEDI
            End With
        End If

        If IdComprovanteVenda <> Nothing Then
            With _comando
                .Parameters.Add("@IdComprovanteVenda", SqlDbType.Int)
                .Parameters("@IdComprovanteVenda").Value = IdComprovanteVenda
            End With
        End If

        If IdResumoDeVenda <> Nothing Then
            With _comando
                .Parameters.Add("@IdResumoDeVenda", SqlDbType.Int)
                .Parameters("@IdResumoDeVenda").Value = IdResumoDeVenda
            End With
        End If

        If NoEstabelecimento <> Nothing Then
            With _comando
                .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                .Parameters("@NoEstabelecimento").Value = NoEstabelecimento
            End With
        End If

        ' ExecuteReader runs inside Try so that SQL errors can be reported with the command text
        ' and its parameters through ParaString.MergeSqlEParametro.
        Try
            Return _comando.ExecuteReader()

        Catch _ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, _ex), _ex)
        Catch _ex As Exception
            ' Failures that are not SqlException, such as running against a closed connection,
            ' keep their exception type.
            Throw _ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the fixed statement from _obterSQLSelect with no parameters and hands back the open
    ''' reader. Whatever narrows the result lives in that SQL text alone.
    ''' </summary>
    Private Function IParcelaComprovanteDeVendaEDIDAL__obter(ByRef BDados As BancoDeDados) As System.Data.Common.DbDataReader Implements IParcelaComprovanteDeVendaEDIDAL._obter
        Dim _sql As String = ParcelaComprovanteDeVendaEDIDALSQL._obterSQLSelect()
        Dim _comando As New SqlCommand(_sql, BDados.Conexao)

        Try
            Return _comando.ExecuteReader()

        Catch _ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, _ex), _ex)
        Catch _ex As Exception
            Throw _ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the prepared insert command from the business object and executes it. The first six
    ''' fields use the default-value test, so 0 or DateTime.MinValue is written as SQL NULL. The
    ''' four fields NoParcela, VlDesconto, VlLiquido and VlParcela use IsDBNull instead, so only an
    ''' actual DBNull becomes NULL. For example, IdResumoDeVenda = 0 inserts NULL, while VlDesconto
    ''' = 0 inserts 0.
    ''' </summary>
    Private Sub IParcelaComprovanteDeVendaEDIDAL__incluir(ByRef BDados As BancoDeDados, ByRef ParcelaComprovanteDeVendaEDIBO As ParcelaComprovanteDeVendaEDIBO) Implements IParcelaComprovanteDeVendaEDIDAL._incluir
        Dim _cmd As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ParcelaComprovanteDeVendaEDIBO
            ' Every parameter name set here must already exist on the command from
            ' _consultarComandoIncluir. The collection's name indexer throws for an unknown name
            ' instead of adding the parameter.
            If .DtCreditoParcela <> Nothing Then
                _cmd.Parameters("@DtCreditoParcela").Value = .DtCreditoParcela
            Else
                _cmd.Parameters("@DtCreditoParcela").Value = Convert.DBNull
            End If

            If .IdAdministradoraCartao <> Nothing Then
                _cmd.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
            Else
                _cmd.Parameters("@IdAdministradoraCartao").Value = Convert.DBNull
            End If

            If .IdArquivoEDI <> Nothing Then
                _cmd.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI
            Else
                _cmd.Parameters("@IdArquivoEDI").Value = Convert.DBNull
            End If

            If .IdComprovanteVenda <> Nothing Then
                _cmd.Parameters("@IdComprovanteVenda").Value = .IdComprovanteVenda
            Else
                _cmd.Parameters("@IdComprovanteVenda").Value = Convert.DBNull
            End If

            If .IdResumoDeVenda <> Nothing Then
                _cmd.Parameters("@IdResumoDeVenda").Value = .IdResumoDeVenda
            Else
                _cmd.Parameters("@IdResumoDeVenda").Value = Convert.DBNull
            End If

            If .NoEstabelecimento <> Nothing Then
                _cmd.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
            Else
                _cmd.Parameters("@NoEstabelecimento").Value = Convert.DBNull
            End If

            ' The test here is IsDBNull rather than the default-value check, so a zero count or
            ' amount is stored as a real value rather than as NULL.
            If Not IsDBNull(.NoParcela) Then
                _cmd.Parameters("@NoParcela").Value = .NoParcela
            Else
                _cmd.Parameters("@NoParcela").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDesconto) Then
                _cmd.Parameters("@VlDesconto").Value = .VlDesconto
            Else
                _cmd.Parameters("@VlDesconto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlLiquido) Then
                _cmd.Parameters("@VlLiquido").Value = .VlLiquido
            Else
                _cmd.Parameters("@VlLiquido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlParcela) Then
                _cmd.Parameters("@VlParcela").Value = .VlParcela
            Else
                _cmd.Parameters("@VlParcela").Value = Convert.DBNull
            End If

        End With

        ' The affected-row count returned by ExecuteNonQuery is not used, so nothing here reacts
        ' to how many rows were written.
        Try
            _cmd.ExecuteNonQuery()

        Catch _ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, _ex), _ex)
        Catch _ex As Exception
            Throw _ex
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors incluir but uses the update command, with the same null rules and the same ten
    ''' parameters. No separate key parameter is bound, so which rows change is decided by the text
    ''' of _consultarSQLUpdate together with these values.
    ''' </summary>
    Private Sub IParcelaComprovanteDeVendaEDIDAL__alterar(ByRef BDados As BancoDeDados, ByRef ParcelaComprovanteDeVendaEDIBO As ParcelaComprovanteDeVendaEDIBO) Implements IParcelaComprovanteDeVendaEDIDAL._alterar
        Dim _cmd As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ParcelaComprovanteDeVendaEDIBO
            If .DtCreditoParcela <> Nothing Then
                _cmd.Parameters("@DtCreditoParcela").Value = .DtCreditoParcela
            Else
                _cmd.Parameters("@DtCreditoParcela").Value = Convert.DBNull
            End If

            If .IdAdministradoraCartao <> Nothing Then
                _cmd.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
            Else
                _cmd.Parameters("@IdAdministradoraCartao").Value = Convert.DBNull
            End If

            If .IdArquivoEDI <> Nothing Then
                _cmd.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI
            Else
                _cmd.Parameters("@IdArquivoEDI").Value = Convert.DBNull
            End If

            If .IdComprovanteVenda <> Nothing Then
                _cmd.Parameters("@IdComprovanteVenda").Value = .IdComprovanteVenda
            Else
                _cmd.Parameters("@IdComprovanteVenda").Value = Convert.DBNull
            End If

            If .IdResumoDeVenda <> Nothing Then
                _cmd.Parameters("@IdResumoDeVenda").Value = .IdResumoDeVenda
            Else
                _cmd.Parameters("@IdResumoDeVenda").Value = Convert.DBNull
            End If

            If .NoEstabelecimento <> Nothing Then
                _cmd.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
            Else
                _cmd.Parameters("@NoEstabelecimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoParcela) Then
                _cmd.Parameters("@NoParcela").Value = .NoParcela
            Else
                _cmd.Parameters("@NoParcela").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDesconto) Then
                _cmd.Parameters("@VlDesconto").Value = .VlDesconto
            Else
                _cmd.Parameters("@VlDesconto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlLiquido) Then
                _cmd.Parameters("@VlLiquido").Value = .VlLiquido
            Else
                _cmd.Parameters("@VlLiquido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlParcela) Then
                _cmd.Parameters("@VlParcela").Value = .VlParcela
            Else
                _cmd.Parameters("@VlParcela").Value = Convert.DBNull
            End If

        End With

        ' As with insert, the number of rows updated is discarded, so an update that matches no
        ' row completes without error.
        Try
            _cmd.ExecuteNonQuery()

        Catch _ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, _ex), _ex)
        Catch _ex As Exception
            Throw _ex
        End Try
    End Sub

    ''' <summary>
    ''' Executes the delete statement with no parameters at all. The rows removed depend only on the
    ''' SQL text from _consultarSQLDelete, and nothing from a business object narrows them.
    ''' </summary>
    Private Sub IParcelaComprovanteDeVendaEDIDAL__excluir(ByRef BDados As BancoDeDados) Implements IParcelaComprovanteDeVendaEDIDAL._excluir
        Dim _cmd As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao)

        Try
            _cmd.ExecuteNonQuery()

        Catch _ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_cmd, _ex), _ex)
        Catch _ex As Exception
            Throw _ex
        End Try
    End Sub

    ''' <summary>
    ''' Converts the scalar result to String and compares it with the empty string, so any non-empty
    ''' text means True. If the query yields no row, ExecuteScalar returns Nothing, which Visual
    ''' Basic string comparison treats as equal to String.Empty, giving False.
    ''' </summary>
    Private Function IParcelaComprovanteDeVendaEDIDAL__existe(ByRef BDados As BancoDeDados) As Boolean Implements IParcelaComprovanteDeVendaEDIDAL._existe
        Dim _sql As String = ParcelaComprovanteDeVendaEDIDALSQL._existeSQLSelect()
        Dim _comando As New SqlCommand(_sql, BDados.Conexao)

        Try
            Dim _obj As String = _comando.ExecuteScalar

            If _obj <> String.Empty Then
                Return True
            End If

            Return False

        Catch _ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, _ex), _ex)
        Catch _ex As Exception
            Throw _ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row from _consultarSQLSelectIdentificador, converted
    ''' implicitly to Integer. A result of Nothing, for example when no row comes back, converts to
    ''' 0.
    ''' </summary>
    Private Function IParcelaComprovanteDeVendaEDIDAL__consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParcelaComprovanteDeVendaEDIDAL._consultarIdentificador
        Dim _sql As String = ParcelaComprovanteDeVendaEDIDALSQL._consultarSQLSelectIdentificador()
        Dim _comando As New SqlCommand(_sql, BDados.Conexao)

        Try
            Return _comando.ExecuteScalar()

        Catch _ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, _ex), _ex)
        Catch _ex As Exception
            Throw _ex
        End Try
    End Function

    ''' <summary>
    ''' Executes the statement twice: once to check whether the scalar is DBNull and, if it is not,
    ''' again to return it. Returning Nothing from an Integer function yields 0, so a NULL result
    ''' and a result of 0 look the same to the caller.
    ''' </summary>
    Private Function IParcelaComprovanteDeVendaEDIDAL__obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer Implements IParcelaComprovanteDeVendaEDIDAL._obterNoCheckSum
        Dim _sql As String = ParcelaComprovanteDeVendaEDIDALSQL._obterNoCheckSumSQLSelect()
        Dim _comando As New SqlCommand(_sql, BDados.Conexao)

        Try
            If IsDBNull(_comando.ExecuteScalar) Then
                Return Nothing
            End If

            Return _comando.ExecuteScalar()

        Catch _ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_comando, _ex), _ex)
        Catch _ex As Exception
            Throw _ex
        End Try
    End Function

    ''' <summary>
    ''' Creates the insert command with all ten parameters declared but without values, and incluir
    ''' then assigns each value by name. The third argument is the size and the fourth the source
    ''' column name, which a DataAdapter uses. For Int, BigInt, Date and Decimal the size does not
    ''' limit the value, and the Decimal parameters get no precision or scale here.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim _sql As String = ParcelaComprovanteDeVendaEDIDALSQL._consultarSQLInsert()

        Dim _comando As SqlCommand = New SqlCommand(_sql, conexao)


        _comando.Parameters.Add("@DtCreditoParcela", SqlDbType.Date, 10, "DtCreditoParcela")
        _comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        ' IdComprovanteVenda and IdResumoDeVenda are declared as BigInt in this command, while
        ' consultar binds the same names as Int.
        _comando.Parameters.Add("@IdComprovanteVenda", SqlDbType.BigInt, 15, "IdComprovanteVenda")
        _comando.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
        _comando.Parameters.Add("@NoParcela", SqlDbType.Int, 10, "NoParcela")
        _comando.Parameters.Add("@VlDesconto", SqlDbType.Decimal, 15, "VlDesconto")
        _comando.Parameters.Add("@VlLiquido", SqlDbType.Decimal, 15, "VlLiquido")
        _comando.Parameters.Add("@VlParcela", SqlDbType.Decimal, 15, "VlParcela")
        Return _comando
    End Function

    ''' <summary>
    ''' Builds the update command with the same parameter names, types, sizes and source columns as
    ''' the insert command. A column added to one belongs in the other as well, and in the
    ''' value-filling blocks of both incluir and alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim _sql As String = ParcelaComprovanteDeVendaEDIDALSQL._consultarSQLUpdate()

        Dim _comando As SqlCommand = New SqlCommand(_sql, conexao)


        _comando.Parameters.Add("@DtCreditoParcela", SqlDbType.Date, 10, "DtCreditoParcela")
        _comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        _comando.Parameters.Add("@IdComprovanteVenda", SqlDbType.BigInt, 15, "IdComprovanteVenda")
        _comando.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
        _comando.Parameters.Add("@NoParcela", SqlDbType.Int, 10, "NoParcela")
        _comando.Parameters.Add("@VlDesconto", SqlDbType.Decimal, 15, "VlDesconto")
        _comando.Parameters.Add("@VlLiquido", SqlDbType.Decimal, 15, "VlLiquido")
        _comando.Parameters.Add("@VlParcela", SqlDbType.Decimal, 15, "VlParcela")
        Return _comando
    End Function

    ''' <summary>
    ''' Returns a bare command with no parameters, which matches excluir assigning none.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim _sql As String = ParcelaComprovanteDeVendaEDIDALSQL._consultarSQLDelete()

        Return New SqlCommand(_sql, conexao)
    End Function
End Class
