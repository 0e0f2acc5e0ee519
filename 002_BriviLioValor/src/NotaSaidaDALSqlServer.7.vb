' Data-access methods for outgoing notes on SQL Server. Each one takes its SQL text from
' NotaSaidaDALSQL, builds a SqlCommand on the caller's BDados.Conexao, binds typed parameters by
' name, and then executes a non-query, a scalar or a reader. None of them opens, closes or
' disposes the connection, so the caller must hand in an open connection, and the order of related
' calls is up to the caller. Every execution is wrapped the same way: a SqlException becomes an
' ExecuteSqlException carrying the SQL merged with its parameter values, and any other exception
' is rethrown. Several methods add a parameter only when its key is nonzero or non-empty, so the
' SQL text and those conditions have to agree.
#Region " Imports "
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

#End Region 'Imports

Partial Public Class NotaSaidaDALSqlServer
    Implements INotaSaidaDAL

    ''' <summary>
    ''' Runs the unlinking statement for one note, identified by user, note type and number. The
    ''' affected-row count from ExecuteNonQuery is discarded, so a key that matches no row finishes
    ''' without any signal.
    ''' </summary>
    Private Sub _desvincularNotaFaturadas(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) Implements INotaSaidaDAL._desvincularNotaFaturadas
        Dim sql As String = NotaSaidaDALSQL._desvincularNotaFaturadasSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters.Add("@NoNota", SqlDbType.Int)

            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@CdTipoNF").Value = CdTipoNF
            .Parameters("@NoNota").Value = NoNota
        End With

        ' The SqlException branch keeps the original exception as the inner one and adds the text
        ' from MergeSqlEParametro, so the log shows the statement together with the values
        ' actually bound. Only errors raised inside this Try are wrapped.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds all four keys unconditionally, so a zero CdContaAReceber is sent as the integer 0, not
    ''' as NULL, and is stored in whatever way the update statement decides.
    ''' </summary>
    Private Sub _alterarNotaParaFaturada(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdContaAReceber As Integer) Implements INotaSaidaDAL._alterarNotaParaFaturada
        Dim sql As String = NotaSaidaDALSQL._alterarNotaParaFaturadaSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters.Add("@CdContaAReceber", SqlDbType.Int)

            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@CdTipoNF").Value = CdTipoNF
            .Parameters("@NoNota").Value = NoNota
            .Parameters("@CdContaAReceber").Value = CdContaAReceber
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _alterarNFCeParaNaoFaturada(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal DsListNoNotas As String) Implements INotaSaidaDAL._alterarNFCeParaNaoFaturada
        ' DsListNoNotas is passed to the SQL builder and becomes part of the command text instead
        ' of being bound, so only user and note type appear as parameters. The list must be in the
        ' form _alterarNFCeParaNaoFaturadaSQL expects.
        Dim sql As String = NotaSaidaDALSQL._alterarNFCeParaNaoFaturadaSQL(DsListNoNotas)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)

            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@CdTipoNF").Value = CdTipoNF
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
    ''' Returns the first column of the first row through CInt. When the query yields no row,
    ''' ExecuteScalar returns Nothing and CInt turns that into 0. A DBNull cell makes CInt throw
    ''' InvalidCastException, which goes through the generic Catch.
    ''' </summary>
    Private Function _obterSituacaoDoCaixaDaNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer Implements INotaSaidaDAL._obterSituacaoDoCaixaDaNotaSaida
        Dim sql As String = NotaSaidaDALSQL._obterSituacaoDoCaixaDaNotaSaidaSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF

            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        Try
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same scalar pattern as the status lookup above. The meaning of the returned integer, whether
    ''' a count or a flag, is set by the SQL text, and an empty result comes back as 0.
    ''' </summary>
    Private Function _verificaSeExisteCombustivelNaNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer Implements INotaSaidaDAL._verificaSeExisteCombustivelNaNotaSaida
        Dim sql As String = NotaSaidaDALSQL._verificaSeExisteCombustivelNaNotaSaidaSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF

            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        Try
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Updates the seller and related fields of one note. Every optional field is sent as DBNull
    ''' when it carries no usable value, so the statement can store NULL. Parameters are matched by
    ''' name, so the Add order here need not follow the signature.
    ''' </summary>
    Private Sub _atualizarVendedorNaNotaSaida(ByRef BDados As BancoDeDados,
                                              ByVal CdPessoaUsuaria As Integer,
                                              ByVal CdTipoNF As Integer,
                                              ByVal NoNota As Integer,
                                              ByVal CdVeiculo As String,
                                              ByVal CdCliente As String,
                                              ByVal CdVendedor As Integer,
                                              ByVal NoKm As Integer,
                                              ByVal NmObservacao As String) Implements INotaSaidaDAL._atualizarVendedorNaNotaSaida
        Dim sql As String = NotaSaidaDALSQL._atualizarVendedorNaNotaSaidaSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF

            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota

            .Parameters.Add("@CdVeiculo", SqlDbType.VarChar)
            ' The empty test runs on the value after RetirarMarcadores, but the unstripped
            ' CdVeiculo is what gets bound. A value that RetirarMarcadores reduces to an empty
            ' string goes as NULL; anything else is stored exactly as received.
            If ValidarCampo.RetirarMarcadores(CdVeiculo) <> String.Empty Then .Parameters("@CdVeiculo").Value = CdVeiculo Else .Parameters("@CdVeiculo").Value = Convert.DBNull

            .Parameters.Add("@NoKm", SqlDbType.Int)
            ' Zero or a negative mileage counts as not informed: NoKm = 0 binds NULL, and NoKm =
            ' 12500 binds 12500.
            If NoKm > 0 Then .Parameters("@NoKm").Value = NoKm Else .Parameters("@NoKm").Value = Convert.DBNull

            .Parameters.Add("@CdCliente", SqlDbType.Int)
            ' CdCliente is a String compared with the Integer 0, so Visual Basic converts it to a
            ' number first. AndAlso stops at the empty check, so an empty string becomes NULL
            ' without any conversion. For example, "15" binds the string "15" to the Int
            ' parameter, and "0" binds NULL. A non-numeric string fails here, before the Try, so
            ' it surfaces as a plain cast exception rather than ExecuteSqlException.
            If CdCliente <> String.Empty AndAlso CdCliente > 0 Then .Parameters("@CdCliente").Value = CdCliente Else .Parameters("@CdCliente").Value = Convert.DBNull

            .Parameters.Add("@CdVendedor", SqlDbType.Int)
            ' A seller code of zero or below is stored as NULL, so 0 means no seller is set.
            If CdVendedor > 0 Then .Parameters("@CdVendedor").Value = CdVendedor Else .Parameters("@CdVendedor").Value = Convert.DBNull

            .Parameters.Add("@NmObservacao", SqlDbType.VarChar)
            ' In Visual Basic, a Nothing string compares equal to String.Empty, so both Nothing
            ' and "" bind NULL here.
            If NmObservacao <> String.Empty Then .Parameters("@NmObservacao").Value = NmObservacao Else .Parameters("@NmObservacao").Value = Convert.DBNull

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _existeAcumuloDePontaoParaEsseVeiculoOuClienteNessaData(ByRef BDados As BancoDeDados,
                                                                             ByVal CdPessoaUsuaria As Integer,
                                                                             ByVal DtEmissao As Date,
                                                                             ByVal CdCliente As Integer,
                                                                             ByVal CdVeiculo As String) As Integer Implements INotaSaidaDAL._existeAcumuloDePontaoParaEsseVeiculoOuClienteNessaData

        Dim sql As String = NotaSaidaDALSQL._existeAcumuloDePontaoParaEsseVeiculoOuClienteNessaDataSQL(CdCliente, CdVeiculo)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            ' SqlDbType.Date carries only the calendar date, so any time part of DtEmissao is
            ' dropped and the comparison covers the whole day.
            .Parameters.Add("@DtEmissao", SqlDbType.Date)
            .Parameters("@DtEmissao").Value = DtEmissao

            If CdCliente <> 0 Then
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End If

            ' Because Nothing equals String.Empty in a Visual Basic string comparison, a Nothing
            ' vehicle is treated as absent and no @CdVeiculo parameter is added.
            If CdVeiculo <> String.Empty Then
                .Parameters.Add("@CdVeiculo", SqlDbType.VarChar)
                .Parameters("@CdVeiculo").Value = CdVeiculo
            End If
        End With

        Try
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _existeBrindeParaEsseVeiculoNessaData(ByRef BDados As BancoDeDados,
                                                           ByVal CdPessoaUsuaria As Integer,
                                                           ByVal DtEmissao As Date,
                                                           ByVal NoNota As Integer,
                                                           ByVal CdVeiculo As String) As Integer Implements INotaSaidaDAL._existeBrindeParaEsseVeiculoNessaData

        Dim sql As String = NotaSaidaDALSQL._existeBrindeParaEsseVeiculoNessaDataSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@DtEmissao", SqlDbType.Date)
            .Parameters("@DtEmissao").Value = DtEmissao

            If NoNota <> 0 Then
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End If

            If CdVeiculo <> String.Empty Then
                .Parameters.Add("@CdVeiculo", SqlDbType.VarChar)
                .Parameters("@CdVeiculo").Value = CdVeiculo
            End If
        End With

        Try
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluirBrindeConcedido(ByRef BDados As BancoDeDados,
                                        ByVal CdPessoaUsuaria As Integer,
                                        ByVal CdTipoNF As Integer,
                                        ByVal NoNota As Integer) Implements INotaSaidaDAL._incluirBrindeConcedido

        Dim sql As String = NotaSaidaDALSQL._incluirBrindeConcedidoSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF

            If NoNota <> 0 Then
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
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
    ''' Returns the open DbDataReader to the caller, who must read it and close it. While it stays
    ''' open, the same connection cannot run another command unless multiple active result sets are
    ''' enabled. Errors raised later, while the caller reads rows, happen outside this Try and are
    ''' not wrapped. Keys equal to zero are omitted.
    ''' </summary>
    Private Function _obterHaverEmitidoParaImpressao(ByRef BDados As BancoDeDados,
                                                     ByVal CdPessoaUsuaria As Integer,
                                                     ByVal CdTipoNF As Integer,
                                                     ByVal NoNota As Integer) As System.Data.Common.DbDataReader Implements INotaSaidaDAL._obterHaverEmitidoParaImpressao
        Dim sql As String = NotaSaidaDALSQL._obterHaverEmitidoParaImpressaoQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If

        If CdTipoNF <> 0 Then
            cmd.Parameters.Add("@CdTipoNF", SqlDbType.Int)
            cmd.Parameters("@CdTipoNF").Value = CdTipoNF
        End If

        If NoNota <> 0 Then
            cmd.Parameters.Add("@NoNota", SqlDbType.Int)
            cmd.Parameters("@NoNota").Value = NoNota
        End If

        Try
            Return cmd.ExecuteReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Consultar Valor Permitido Por Nota (Cashback Beblue)"
    ''' <summary>
    ''' Returns the scalar through CDec. No row gives Nothing, which becomes 0D, while a DBNull cell
    ''' throws InvalidCastException. Zero-valued keys are left out of the parameter list, the same
    ''' way as in the reader method above.
    ''' </summary>
    Private Function _obterVlPermitidoPorNota(ByRef BDados As BancoDeDados,
                                                       ByVal CdPessoaUsuaria As Integer,
                                                       ByVal CdTipoNF As Integer,
                                                       ByVal NoNota As Integer) As Decimal Implements INotaSaidaDAL._obterVlPermitidoPorNota
        Dim sql As String = NotaSaidaDALSQL._obterVlPermitidoPorNotaSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If

        If CdTipoNF <> 0 Then
            cmd.Parameters.Add("@CdTipoNF", SqlDbType.Int)
            cmd.Parameters("@CdTipoNF").Value = CdTipoNF
        End If

        If NoNota <> 0 Then
            cmd.Parameters.Add("@NoNota", SqlDbType.Int)
            cmd.Parameters("@NoNota").Value = NoNota
        End If

        Try
            Return CDec(cmd.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region 'Consultar Valor Permitido Por Nota (Cashback Beblue)

#Region "Indicador de acumulação de Cashback Beblue"
    ''' <summary>
    ''' Turns the scalar result into a Boolean indicator for the given note, adding only the keys
    ''' that are nonzero.
    ''' </summary>
    Private Function _houveAcumuloCashbackBeblue(ByRef BDados As BancoDeDados,
                                                       ByVal CdPessoaUsuaria As Integer,
                                                       ByVal CdTipoNF As Integer,
                                                       ByVal NoNota As Integer) As Boolean Implements INotaSaidaDAL._houveAcumuloCashbackBeblue
        Dim sql As String = NotaSaidaDALSQL._houveAcumuloCashbackBeblueSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If

        If CdTipoNF <> 0 Then
            cmd.Parameters.Add("@CdTipoNF", SqlDbType.Int)
            cmd.Parameters("@CdTipoNF").Value = CdTipoNF
        End If

        If NoNota <> 0 Then
            cmd.Parameters.Add("@NoNota", SqlDbType.Int)
            cmd.Parameters("@NoNota").Value = NoNota
        End If

        Try
            ' The Object result is compared with 0 through late binding. A missing row (Nothing)
            ' counts as 0 and gives False, and any nonzero value, for example 3, gives True.
            If cmd.ExecuteScalar = 0 Then
                Return False
            End If

            Return True

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region 'Indicador de acumulação de Cashback Beblue

#Region "Obter código sequencial da nota"
    ''' <summary>
    ''' The keys are declared ByRef but are never assigned here, so the caller's variables come back
    ''' unchanged. CdTipoNF arrives as a Byte and is widened into an Int parameter. No matching row
    ''' returns 0 through CInt(Nothing).
    ''' </summary>
    Private Function _obterCdSequencialNota(ByRef BDados As BancoDeDados,
                                                 ByRef CdPessoaUsuaria As Integer,
                                                 ByRef CdTipoNF As Byte,
                                                 ByRef NoNota As Integer) As Integer Implements INotaSaidaDAL._obterCdSequencialNota
        Dim sql As String = NotaSaidaDALSQL._obterCdSequencialNotaSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If

        If CdTipoNF <> 0 Then
            cmd.Parameters.Add("@CdTipoNF", SqlDbType.Int)
            cmd.Parameters("@CdTipoNF").Value = CdTipoNF
        End If

        If NoNota <> 0 Then
            cmd.Parameters.Add("@NoNota", SqlDbType.Int)
            cmd.Parameters("@NoNota").Value = NoNota
        End If

        Try
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region 'Obter código sequencial da nota

#Region "Obter caixa vinculado à nota"
    ''' <summary>
    ''' Same shape as the sequential-code lookup above: ByRef keys that are left untouched, a Byte
    ''' note type bound as Int, and parameters skipped when zero. The note's register code comes
    ''' back from the scalar, and an empty result yields 0.
    ''' </summary>
    Private Function _obterCaixaDaNota(ByRef BDados As BancoDeDados,
                                            ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdTipoNF As Byte,
                                            ByRef NoNota As Integer) As Integer Implements INotaSaidaDAL._obterCaixaDaNota
        Dim sql As String = NotaSaidaDALSQL._obterCaixaDaNotaSQL()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            cmd.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            cmd.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End If

        If CdTipoNF <> 0 Then
            cmd.Parameters.Add("@CdTipoNF", SqlDbType.Int)
            cmd.Parameters("@CdTipoNF").Value = CdTipoNF
        End If

        If NoNota <> 0 Then
            cmd.Parameters.Add("@NoNota", SqlDbType.Int)
            cmd.Parameters("@NoNota").Value = NoNota
        End If

        Try
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region 'Obter caixa vinculado à nota

End Class
