' Reads and writes adjustment records on SQL Server for the IAjusteEDIDAL contract. Each method
' takes SQL text from AjusteEDIDALSQL, builds a SqlCommand on the connection held by the
' BancoDeDados argument, binds parameters and runs it. The read methods (_consultar, _obter,
' _existe, _obterNoCheckSum) bind a key parameter only when its value is nonzero, and they pass
' the same values to the SQL builder. The write methods get a command from a factory that declares
' every typed parameter, then fill those values from an AjusteEDIBO or from the keys. The class
' holds no fields, so the connection and its lifetime belong to the caller, and each SqlException
' is rethrown as an ExecuteSqlException.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Its members are Private but implement the interface, so callers reach them only through an
''' IAjusteEDIDAL reference.
''' </summary>
Public Class AjusteEDIDALSqlServer
    Implements IAjusteEDIDAL

    ''' <summary>
    ''' Returns an open reader over the rows matched by the optional keys. Each key defaults to 0,
    ''' which here means "no filter on this column".
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdAdministradoraCartao As Int32 = 0, Optional ByVal IdAjusteEDI As Int32 = 0, Optional ByVal IdArquivoEDI As Int32 = 0, Optional ByVal IdResumoDeVenda As Int32 = 0, Optional ByVal IdTipoAjusteEDI As Int32 = 0, Optional ByVal NoEstabelecimento As Int32 = 0) As System.Data.Common.DbDataReader Implements IAjusteEDIDAL._consultar

        ' The SQL text is built from the same six values that decide below which parameters are
        ' bound. The placeholders in the text and the bound parameters must therefore agree, or
        ' execution fails with a SqlException.
        Dim sql As String = AjusteEDIDALSQL._consultarSQLSelect(IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento)
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        ' A zero key binds no parameter. For example, IdArquivoEDI = 0 adds no @IdArquivoEDI, so a
        ' search for the literal value 0 cannot be expressed.
        If IdAdministradoraCartao <> 0 Then
            With comando
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If IdAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@IdAjusteEDI", SqlDbType.Int)
                .Parameters("@IdAjusteEDI").Value = IdAjusteEDI
            End With
        End If

        If IdArquivoEDI <> 0 Then
            With comando
                .Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
                .Parameters("@IdArquivoEDI").Value = IdArquivoEDI
            End With
        End If

        If IdResumoDeVenda <> 0 Then
            With comando
                .Parameters.Add("@IdResumoDeVenda", SqlDbType.Int)
                .Parameters("@IdResumoDeVenda").Value = IdResumoDeVenda
            End With
        End If

        If IdTipoAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int)
                .Parameters("@IdTipoAjusteEDI").Value = IdTipoAjusteEDI
            End With
        End If

        If NoEstabelecimento <> 0 Then
            With comando
                .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                .Parameters("@NoEstabelecimento").Value = NoEstabelecimento
            End With
        End If

        Try
            ' The reader is returned unread and the connection stays open. The caller owns the
            ' reader and must close it before running another command on the same connection,
            ' unless that connection allows multiple active result sets.
            Return comando.ExecuteReader
        Catch e As System.Data.SqlClient.SqlException
            ' MergeSqlEParametro builds the message from the command and the SQL error. The
            ' original SqlException is kept as the inner exception, so its error number and server
            ' details stay available.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As System.Exception
            ' Any other failure, such as a closed connection, propagates with its own exception
            ' type instead of being wrapped.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the same flow as _consultar, but with text from _obterSQLSelect and with all six keys
    ''' required. The keys are ByRef but never reassigned here, and zero keys are still skipped when
    ''' parameters are bound.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef IdAdministradoraCartao As Int32, ByRef IdAjusteEDI As Int32, ByRef IdArquivoEDI As Int32, ByRef IdResumoDeVenda As Int32, ByRef IdTipoAjusteEDI As Int32, ByRef NoEstabelecimento As Int32) As System.Data.Common.DbDataReader Implements IAjusteEDIDAL._obter

        ' As in _consultar, the builder and the parameter checks below must stay in step on which
        ' keys count as present.
        Dim sql As String = AjusteEDIDALSQL._obterSQLSelect(IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento)
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If IdAdministradoraCartao <> 0 Then
            With comando
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If IdAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@IdAjusteEDI", SqlDbType.Int)
                .Parameters("@IdAjusteEDI").Value = IdAjusteEDI
            End With
        End If

        If IdArquivoEDI <> 0 Then
            With comando
                .Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
                .Parameters("@IdArquivoEDI").Value = IdArquivoEDI
            End With
        End If

        If IdResumoDeVenda <> 0 Then
            With comando
                .Parameters.Add("@IdResumoDeVenda", SqlDbType.Int)
                .Parameters("@IdResumoDeVenda").Value = IdResumoDeVenda
            End With
        End If

        If IdTipoAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int)
                .Parameters("@IdTipoAjusteEDI").Value = IdTipoAjusteEDI
            End With
        End If

        If NoEstabelecimento <> 0 Then
            With comando
                .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                .Parameters("@NoEstabelecimento").Value = NoEstabelecimento
            End With
        End If

        Try
            ' This reader is also handed back open, and closing it is the caller's job.
            Return comando.ExecuteReader
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Writes one AjusteEDIBO through the insert command, mapping each property to its named
    ''' parameter with a per-type rule for empty values.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef AjusteEDIBO As AjusteEDIBO) Implements IAjusteEDIDAL._incluir

        ' The factory has already declared all sixteen parameters, so every assignment below looks
        ' them up by name. A name that is missing from the factory would throw at this lookup,
        ' before anything is sent.
        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With AjusteEDIBO
            ' A Nothing string is sent as String.Empty, not DBNull, so the text columns receive ''
            ' and never NULL from this path.
            If (Not (.DsComprovanteVendaOriginal Is Nothing)) Then
                comando.Parameters("@DsComprovanteVendaOriginal").Value = .DsComprovanteVendaOriginal
            Else
                comando.Parameters("@DsComprovanteVendaOriginal").Value = String.Empty
            End If
            If (Not (.DsNumeroCartao Is Nothing)) Then
                comando.Parameters("@DsNumeroCartao").Value = .DsNumeroCartao
            Else
                comando.Parameters("@DsNumeroCartao").Value = String.Empty
            End If
            If (Not (.DsNumeroDocumento Is Nothing)) Then
                comando.Parameters("@DsNumeroDocumento").Value = .DsNumeroDocumento
            Else
                comando.Parameters("@DsNumeroDocumento").Value = String.Empty
            End If
            If (Not (.DsTerminal Is Nothing)) Then
                comando.Parameters("@DsTerminal").Value = .DsTerminal
            Else
                comando.Parameters("@DsTerminal").Value = String.Empty
            End If
            ' For a Date, Nothing is its default value, midnight of 01/01/0001. An unset date is
            ' therefore sent as DBNull, while any real date is sent as it is.
            If (Not (.DtPagamentoOriginal = Nothing)) Then
                comando.Parameters("@DtPagamentoOriginal").Value = .DtPagamentoOriginal
            Else
                comando.Parameters("@DtPagamentoOriginal").Value = System.Convert.DBNull
            End If
            If (Not (.DtSolicitacaoCancelamento = Nothing)) Then
                comando.Parameters("@DtSolicitacaoCancelamento").Value = .DtSolicitacaoCancelamento
            Else
                comando.Parameters("@DtSolicitacaoCancelamento").Value = System.Convert.DBNull
            End If
            If (Not (.DtTransacaoOriginal = Nothing)) Then
                comando.Parameters("@DtTransacaoOriginal").Value = .DtTransacaoOriginal
            Else
                comando.Parameters("@DtTransacaoOriginal").Value = System.Convert.DBNull
            End If
            ' For Int32, Nothing is 0, so a zero id is written as NULL. For example, IdArquivoEDI
            ' = 0 sends DBNull and IdArquivoEDI = 42 sends 42.
            If (Not (.IdAdministradoraCartao = Nothing)) Then
                comando.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
            Else
                comando.Parameters("@IdAdministradoraCartao").Value = System.Convert.DBNull
            End If
            If (Not (.IdAjusteEDI = Nothing)) Then
                comando.Parameters("@IdAjusteEDI").Value = .IdAjusteEDI
            Else
                comando.Parameters("@IdAjusteEDI").Value = System.Convert.DBNull
            End If
            If (Not (.IdArquivoEDI = Nothing)) Then
                comando.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI
            Else
                comando.Parameters("@IdArquivoEDI").Value = System.Convert.DBNull
            End If
            If (Not (.IdResumoDeVenda = Nothing)) Then
                comando.Parameters("@IdResumoDeVenda").Value = .IdResumoDeVenda
            Else
                comando.Parameters("@IdResumoDeVenda").Value = System.Convert.DBNull
            End If
            If (Not (.IdTipoAjusteEDI = Nothing)) Then
                comando.Parameters("@IdTipoAjusteEDI").Value = .IdTipoAjusteEDI
            Else
                comando.Parameters("@IdTipoAjusteEDI").Value = System.Convert.DBNull
            End If
            If (Not (.NoEstabelecimento = Nothing)) Then
                comando.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
            Else
                comando.Parameters("@NoEstabelecimento").Value = System.Convert.DBNull
            End If
            ' These three fields are tested with IsDBNull instead of against Nothing. A zero value
            ' is not DBNull, so it is sent as 0, unlike the id fields above.
            If (Not IsDBNull(.NoResumoDeVendaOriginal)) Then
                comando.Parameters("@NoResumoDeVendaOriginal").Value = .NoResumoDeVendaOriginal
            Else
                comando.Parameters("@NoResumoDeVendaOriginal").Value = System.Convert.DBNull
            End If
            If (Not IsDBNull(.NoTipoAjusteEDI)) Then
                comando.Parameters("@NoTipoAjusteEDI").Value = .NoTipoAjusteEDI
            Else
                comando.Parameters("@NoTipoAjusteEDI").Value = System.Convert.DBNull
            End If
            If (Not IsDBNull(.VlAjusteEDI)) Then
                comando.Parameters("@VlAjusteEDI").Value = .VlAjusteEDI
            Else
                comando.Parameters("@VlAjusteEDI").Value = System.Convert.DBNull
            End If

        End With
        Try
            ' The affected-row count is discarded, so an insert that touched no row raises nothing
            ' here.
            comando.ExecuteNonQuery()
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Applies the same property-to-parameter mapping as _incluir to the update command. Every
    ''' parameter gets a value, so the SQL receives no "leave unchanged" marker, and an empty field
    ''' arrives as '' or DBNull.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef AjusteEDIBO As AjusteEDIBO) Implements IAjusteEDIDAL._alterar

        ' The update factory declares the same sixteen names as the insert factory. Keep the two
        ' lists and these two mappings in step when adding a column.
        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With AjusteEDIBO
            If (Not (.DsComprovanteVendaOriginal Is Nothing)) Then
                comando.Parameters("@DsComprovanteVendaOriginal").Value = .DsComprovanteVendaOriginal
            Else
                comando.Parameters("@DsComprovanteVendaOriginal").Value = String.Empty
            End If

            If (Not (.DsNumeroCartao Is Nothing)) Then
                comando.Parameters("@DsNumeroCartao").Value = .DsNumeroCartao
            Else
                comando.Parameters("@DsNumeroCartao").Value = String.Empty
            End If

            If (Not (.DsNumeroDocumento Is Nothing)) Then
                comando.Parameters("@DsNumeroDocumento").Value = .DsNumeroDocumento
            Else
                comando.Parameters("@DsNumeroDocumento").Value = String.Empty
            End If

            If (Not (.DsTerminal Is Nothing)) Then
                comando.Parameters("@DsTerminal").Value = .DsTerminal
            Else
                comando.Parameters("@DsTerminal").Value = String.Empty
            End If

            If (Not (.DtPagamentoOriginal = Nothing)) Then
                comando.Parameters("@DtPagamentoOriginal").Value = .DtPagamentoOriginal
            Else
                comando.Parameters("@DtPagamentoOriginal").Value = System.Convert.DBNull
            End If

            If (Not (.DtSolicitacaoCancelamento = Nothing)) Then
                comando.Parameters("@DtSolicitacaoCancelamento").Value = .DtSolicitacaoCancelamento
            Else
                comando.Parameters("@DtSolicitacaoCancelamento").Value = System.Convert.DBNull
            End If

            If (Not (.DtTransacaoOriginal = Nothing)) Then
                comando.Parameters("@DtTransacaoOriginal").Value = .DtTransacaoOriginal
            Else
                comando.Parameters("@DtTransacaoOriginal").Value = System.Convert.DBNull
            End If

            ' As in _incluir, a zero id becomes DBNull, so an object whose key fields are 0 sends
            ' NULL keys.
            If (Not (.IdAdministradoraCartao = Nothing)) Then
                comando.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
            Else
                comando.Parameters("@IdAdministradoraCartao").Value = System.Convert.DBNull
            End If

            If (Not (.IdAjusteEDI = Nothing)) Then
                comando.Parameters("@IdAjusteEDI").Value = .IdAjusteEDI
            Else
                comando.Parameters("@IdAjusteEDI").Value = System.Convert.DBNull
            End If

            If (Not (.IdArquivoEDI = Nothing)) Then
                comando.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI
            Else
                comando.Parameters("@IdArquivoEDI").Value = System.Convert.DBNull
            End If

            If (Not (.IdResumoDeVenda = Nothing)) Then
                comando.Parameters("@IdResumoDeVenda").Value = .IdResumoDeVenda
            Else
                comando.Parameters("@IdResumoDeVenda").Value = System.Convert.DBNull
            End If

            If (Not (.IdTipoAjusteEDI = Nothing)) Then
                comando.Parameters("@IdTipoAjusteEDI").Value = .IdTipoAjusteEDI
            Else
                comando.Parameters("@IdTipoAjusteEDI").Value = System.Convert.DBNull
            End If

            If (Not (.NoEstabelecimento = Nothing)) Then
                comando.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
            Else
                comando.Parameters("@NoEstabelecimento").Value = System.Convert.DBNull
            End If

            ' A zero here is sent as 0, because only DBNull is replaced.
            If (Not IsDBNull(.NoResumoDeVendaOriginal)) Then
                comando.Parameters("@NoResumoDeVendaOriginal").Value = .NoResumoDeVendaOriginal
            Else
                comando.Parameters("@NoResumoDeVendaOriginal").Value = System.Convert.DBNull
            End If

            If (Not IsDBNull(.NoTipoAjusteEDI)) Then
                comando.Parameters("@NoTipoAjusteEDI").Value = .NoTipoAjusteEDI
            Else
                comando.Parameters("@NoTipoAjusteEDI").Value = System.Convert.DBNull
            End If

            If (Not IsDBNull(.VlAjusteEDI)) Then
                comando.Parameters("@VlAjusteEDI").Value = .VlAjusteEDI
            Else
                comando.Parameters("@VlAjusteEDI").Value = System.Convert.DBNull
            End If

        End With
        Try
            ' As with the insert, the row count is not checked, so an update that matched no row
            ' ends silently.
            comando.ExecuteNonQuery()
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes by the six keys, setting every key parameter unconditionally.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdAdministradoraCartao As Int32, ByRef IdAjusteEDI As Int32, ByRef IdArquivoEDI As Int32, ByRef IdResumoDeVenda As Int32, ByRef IdTipoAjusteEDI As Int32, ByRef NoEstabelecimento As Int32) Implements IAjusteEDIDAL._excluir

        ' The factory declares the six key parameters. Their values are set here, not inside the
        ' factory.
        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento)

        ' Unlike the read methods, a zero key is neither skipped nor turned into DBNull. It is
        ' sent as 0 and compared as 0 by whatever the delete SQL does.
        comando.Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
        comando.Parameters("@IdAjusteEDI").Value = IdAjusteEDI
        comando.Parameters("@IdArquivoEDI").Value = IdArquivoEDI
        ' An Int32 value goes into a parameter declared as BigInt, which widens it without loss.
        comando.Parameters("@IdResumoDeVenda").Value = IdResumoDeVenda
        comando.Parameters("@IdTipoAjusteEDI").Value = IdTipoAjusteEDI
        comando.Parameters("@NoEstabelecimento").Value = NoEstabelecimento
        Try
            ' A delete that matches no row is not reported, because the row count is ignored.
            comando.ExecuteNonQuery()
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the filtered query yields a value. It binds keys the same way as _consultar,
    ''' with zero keys left unbound.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef IdAdministradoraCartao As Int32, ByRef IdAjusteEDI As Int32, ByRef IdArquivoEDI As Int32, ByRef IdResumoDeVenda As Int32, ByRef IdTipoAjusteEDI As Int32, ByRef NoEstabelecimento As Int32) As Boolean Implements IAjusteEDIDAL._existe

        Dim sql As String = AjusteEDIDALSql._existeSQLSelect(IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento)
        Dim comando As New SqlCommand(sql, BDados.Conexao)
        ' valor is a String, so the scalar result is converted implicitly before it is compared.
        Dim valor As String

        If IdAdministradoraCartao <> 0 Then
            With comando
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If IdAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@IdAjusteEDI", SqlDbType.Int)
                .Parameters("@IdAjusteEDI").Value = IdAjusteEDI
            End With
        End If

        If IdArquivoEDI <> 0 Then
            With comando
                .Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
                .Parameters("@IdArquivoEDI").Value = IdArquivoEDI
            End With
        End If

        If IdResumoDeVenda <> 0 Then
            With comando
                .Parameters.Add("@IdResumoDeVenda", SqlDbType.Int)
                .Parameters("@IdResumoDeVenda").Value = IdResumoDeVenda
            End With
        End If

        If IdTipoAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int)
                .Parameters("@IdTipoAjusteEDI").Value = IdTipoAjusteEDI
            End With
        End If

        If NoEstabelecimento <> 0 Then
            With comando
                .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                .Parameters("@NoEstabelecimento").Value = NoEstabelecimento
            End With
        End If

        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when there is no
            ' row. A Nothing string counts as equal to String.Empty under VB's <>, so no row gives
            ' False. A scalar of 7 becomes "7" and gives True.
            valor = comando.ExecuteScalar
            ' A row whose first column holds an empty string also gives False here.
            If (valor <> String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the fixed identifier query with no parameters and returns its scalar as an Int32.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IAjusteEDIDAL._consultarIdentificador

        Dim sql As String = AjusteEDIDALSQL._consultarSQLSelectIdentificador

        Dim comando As New SqlCommand(sql, BDados.Conexao)
        Dim valor As Int32

        Try
            ' The result is converted to Int32 implicitly. A Nothing result, meaning no row,
            ' becomes 0.
            valor = comando.ExecuteScalar
            Return valor
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar of the checksum query for the given keys, or 0 when that scalar is
    ''' DBNull. Parameter binding is the same as in _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdAdministradoraCartao As Int32, ByRef IdAjusteEDI As Int32, ByRef IdArquivoEDI As Int32, ByRef IdResumoDeVenda As Int32, ByRef IdTipoAjusteEDI As Int32, ByRef NoEstabelecimento As Int32) As Integer Implements IAjusteEDIDAL._obterNoCheckSum

        Dim sql As String = AjusteEDIDALSql._obterNoCheckSumSQLSelect(IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento)
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If IdAdministradoraCartao <> 0 Then
            With comando
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If IdAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@IdAjusteEDI", SqlDbType.Int)
                .Parameters("@IdAjusteEDI").Value = IdAjusteEDI
            End With
        End If

        If IdArquivoEDI <> 0 Then
            With comando
                .Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
                .Parameters("@IdArquivoEDI").Value = IdArquivoEDI
            End With
        End If

        If IdResumoDeVenda <> 0 Then
            With comando
                .Parameters.Add("@IdResumoDeVenda", SqlDbType.Int)
                .Parameters("@IdResumoDeVenda").Value = IdResumoDeVenda
            End With
        End If

        If IdTipoAjusteEDI <> 0 Then
            With comando
                .Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int)
                .Parameters("@IdTipoAjusteEDI").Value = IdTipoAjusteEDI
            End With
        End If

        If NoEstabelecimento <> 0 Then
            With comando
                .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                .Parameters("@NoEstabelecimento").Value = NoEstabelecimento
            End With
        End If

        Try
            ' The query is executed twice: once to test for DBNull, then again to produce the
            ' returned value, so the answer comes from the second round trip. With no row the
            ' first call yields Nothing, which is not DBNull, and the second Nothing converts to
            ' 0.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            End If
            ' The Object result is converted implicitly to Integer.
            Return comando.ExecuteScalar
        Catch e As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Creates the insert command with all sixteen parameters typed and sized but without values.
    ''' _incluir fills every one of them before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = AjusteEDIDALSQL._consultarSQLInsert
        Dim comando As New SqlClient.SqlCommand(sql, conexao)
        ' For VarChar the size sets the maximum length sent: 20 characters here and 8 for
        ' DsTerminal. For fixed-length types such as Int, BigInt and DateTime the size argument
        ' has no effect.
        comando.Parameters.Add("@DsComprovanteVendaOriginal", SqlDbType.VarChar, 20, "DsComprovanteVendaOriginal")
        comando.Parameters.Add("@DsNumeroCartao", SqlDbType.VarChar, 20, "DsNumeroCartao")
        comando.Parameters.Add("@DsNumeroDocumento", SqlDbType.VarChar, 20, "DsNumeroDocumento")
        comando.Parameters.Add("@DsTerminal", SqlDbType.VarChar, 8, "DsTerminal")
        comando.Parameters.Add("@DtPagamentoOriginal", SqlDbType.DateTime, 10, "DtPagamentoOriginal")
        comando.Parameters.Add("@DtSolicitacaoCancelamento", SqlDbType.DateTime, 10, "DtSolicitacaoCancelamento")
        comando.Parameters.Add("@DtTransacaoOriginal", SqlDbType.DateTime, 10, "DtTransacaoOriginal")
        comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        comando.Parameters.Add("@IdAjusteEDI", SqlDbType.Int, 10, "IdAjusteEDI")
        comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        ' IdResumoDeVenda is declared BigInt even though the key arguments in this class are
        ' Int32.
        comando.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
        comando.Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int, 10, "IdTipoAjusteEDI")
        comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
        comando.Parameters.Add("@NoResumoDeVendaOriginal", SqlDbType.Int, 10, "NoResumoDeVendaOriginal")
        comando.Parameters.Add("@NoTipoAjusteEDI", SqlDbType.Int, 10, "NoTipoAjusteEDI")
        ' The Decimal parameter is given a size but no precision or scale, so those come from the
        ' assigned value.
        comando.Parameters.Add("@VlAjusteEDI", SqlDbType.Decimal, 15, "VlAjusteEDI")

        Return comando

    End Function

    ''' <summary>
    ''' Mirrors _consultarComandoIncluir exactly, but uses the update text. Its parameter names must
    ''' match the placeholders in _consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim sql As String = AjusteEDIDALSQL._consultarSQLUpdate
        Dim comando As New SqlClient.SqlCommand(sql, conexao)
        comando.Parameters.Add("@DsComprovanteVendaOriginal", SqlDbType.VarChar, 20, "DsComprovanteVendaOriginal")
        comando.Parameters.Add("@DsNumeroCartao", SqlDbType.VarChar, 20, "DsNumeroCartao")
        comando.Parameters.Add("@DsNumeroDocumento", SqlDbType.VarChar, 20, "DsNumeroDocumento")
        comando.Parameters.Add("@DsTerminal", SqlDbType.VarChar, 8, "DsTerminal")
        comando.Parameters.Add("@DtPagamentoOriginal", SqlDbType.DateTime, 10, "DtPagamentoOriginal")
        comando.Parameters.Add("@DtSolicitacaoCancelamento", SqlDbType.DateTime, 10, "DtSolicitacaoCancelamento")
        comando.Parameters.Add("@DtTransacaoOriginal", SqlDbType.DateTime, 10, "DtTransacaoOriginal")
        comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        comando.Parameters.Add("@IdAjusteEDI", SqlDbType.Int, 10, "IdAjusteEDI")
        comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        comando.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
        comando.Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int, 10, "IdTipoAjusteEDI")
        comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
        comando.Parameters.Add("@NoResumoDeVendaOriginal", SqlDbType.Int, 10, "NoResumoDeVendaOriginal")
        comando.Parameters.Add("@NoTipoAjusteEDI", SqlDbType.Int, 10, "NoTipoAjusteEDI")
        comando.Parameters.Add("@VlAjusteEDI", SqlDbType.Decimal, 15, "VlAjusteEDI")

        Return comando

    End Function

    ''' <summary>
    ''' Creates the delete command with the six key parameters declared. The SQL text from
    ''' _consultarSQLDelete takes no arguments, so it does not vary with the keys passed in.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef IdAdministradoraCartao As Int32, ByRef IdAjusteEDI As Int32, ByRef IdArquivoEDI As Int32, ByRef IdResumoDeVenda As Int32, ByRef IdTipoAjusteEDI As Int32, ByRef NoEstabelecimento As Int32) As DbCommand

        Dim sql As String = AjusteEDIDALSql._consultarSQLDelete
        Dim comando As New SqlClient.SqlCommand(sql, conexao)
        comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        comando.Parameters.Add("@IdAjusteEDI", SqlDbType.Int, 10, "IdAjusteEDI")
        comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        ' BigInt here matches the insert and update factories, so the same column is typed alike
        ' in all three commands.
        comando.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
        comando.Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int, 10, "IdTipoAjusteEDI")
        comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")

        Return comando

    End Function

End Class
