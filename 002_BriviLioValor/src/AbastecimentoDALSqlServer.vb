''' <summary>
''' Reads and writes Abastecimento rows in SQL Server as the SQL Server implementation of
''' IAbastecimentoDAL. Each method follows the same path: cast BDados.Conexao to SqlConnection, take
''' SQL text from a shared AbastecimentoDALSQL builder (or a stored procedure name), bind
''' parameters, then run the command as a reader, a scalar or a non-query. Filter arguments of 0,
''' empty string, Nothing or -1 usually mean "not given" and produce no parameter, so the builder,
''' which often receives the same values, has to leave out the matching placeholder under the same
''' rule. The insert and update paths copy every AbastecimentoBO property into parameters
''' pre-declared by the factories in the last region, turning "empty" values into DBNull. Readers
''' are handed back open for the caller to close, and every SqlException is rethrown as
''' ExecuteSqlException with a message built from the failing command.
''' </summary>
Public Class AbastecimentoDALSqlServer
    Implements IAbastecimentoDAL

#Region "SELECT"


    Private Function IAbastecimentoDAL_consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtTerminoInicial As DateTime = Nothing, Optional ByVal DtTerminoFinal As DateTime = Nothing, Optional ByVal NmFuncionarioAbasteceu As String = "", Optional ByVal NmFuncionarioFezAfericao As String = "", Optional ByVal NmProduto As String = "", Optional ByVal NoContador As Integer = Nothing, Optional ByVal IcBaixado As Integer = -1, Optional ByVal IcAcertado As Integer = -1, Optional ByVal CdBico As Integer = 0, Optional ByVal CdFuncionarioAbasteceu As Integer = 0, Optional ByVal CdFuncionarioCaixa As Integer = 0, Optional ByVal CdCaixa As Integer = Nothing, Optional ByVal VlAbastecimento As Decimal = Nothing, Optional ByVal IcAbastecimentoParaVendaPOS As Boolean = Nothing, Optional ByVal DsIdentificadorTerminalTEF As String = "", Optional ByVal NmComputadorMarcou As String = "", Optional ByVal IcAbastecimentoQuePodemSerBaixadoComoAfericao As Boolean = False, Optional ByVal IcOrdenarDescrescente As Boolean = False) As Data.Common.DbDataReader Implements IAbastecimentoDAL._consultar
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim dr As System.Data.SqlClient.SqlDataReader

        ' The same filter values go to the builder so it can emit a condition and placeholder for
        ' each set filter. IcAbastecimentoParaVendaPOS,
        ' IcAbastecimentoQuePodemSerBaixadoComoAfericao and IcOrdenarDescrescente never get a
        ' parameter below, so they can only change the SQL text itself; any new filter must be
        ' handled in both places with the same "unset" rule.
        psSQL = AbastecimentoDALSQL._consultarSQLSelect(CdAbastecimento, CdPessoaUsuaria, DtTerminoInicial, DtTerminoFinal, NmFuncionarioAbasteceu, NmFuncionarioFezAfericao, NmProduto, NoContador, IcBaixado, IcAcertado, CdBico, CdFuncionarioAbasteceu, CdFuncionarioCaixa, CdCaixa, VlAbastecimento, IcAbastecimentoParaVendaPOS, DsIdentificadorTerminalTEF, NmComputadorMarcou, IcAbastecimentoQuePodemSerBaixadoComoAfericao, IcOrdenarDescrescente)
        ' DirectCast throws InvalidCastException if BDados.Conexao is not a SqlConnection. The
        ' connection must already be open by the time the command runs, because nothing in this
        ' class opens or closes it.
        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        ' Each block binds one parameter only when its filter is set. The condition must match the
        ' one the builder uses: if the SQL mentions @CdAbastecimento but the parameter is not
        ' bound, SQL Server fails with a "must declare the scalar variable" error, which reaches
        ' the caller as ExecuteSqlException. An extra bound parameter that the SQL never mentions
        ' is harmless.
        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The date range is bound only when both ends are given; passing just one end leaves both
        ' unbound, so a half-open range cannot be asked for here. The DateTime default (1 January
        ' of year 1) is the "unset" marker, a value the SQL datetime type could not hold anyway
        ' because its range starts in 1753. VB's And evaluates both comparisons, which has no side
        ' effect here.
        If DtTerminoInicial <> Nothing And DtTerminoFinal <> Nothing Then
            With obCommand
                .Parameters.Add("@DtTerminoInicial", System.Data.SqlDbType.DateTime)
                .Parameters.Add("@DtTerminoFinal", System.Data.SqlDbType.DateTime)
                .Parameters("@DtTerminoInicial").Value = DtTerminoInicial
                .Parameters("@DtTerminoFinal").Value = DtTerminoFinal
            End With
        End If

        ' In VB's string comparison Nothing equals String.Empty, so a text filter passed as
        ' Nothing is skipped just like "". A value of spaces, however, is not empty and gets
        ' bound.
        If NmFuncionarioAbasteceu <> String.Empty Then
            With obCommand
                .Parameters.Add("@NmFuncionarioAbasteceu", System.Data.SqlDbType.VarChar)
                .Parameters("@NmFuncionarioAbasteceu").Value = NmFuncionarioAbasteceu
            End With
        End If

        If NmFuncionarioFezAfericao <> String.Empty Then
            With obCommand
                .Parameters.Add("@NmFuncionarioFezAfericao", System.Data.SqlDbType.VarChar)
                .Parameters("@NmFuncionarioFezAfericao").Value = NmFuncionarioFezAfericao
            End With
        End If

        If NmProduto <> String.Empty Then
            With obCommand
                .Parameters.Add("@NmProduto", System.Data.SqlDbType.VarChar)
                .Parameters("@NmProduto").Value = NmProduto
            End With
        End If

        ' NoContador defaults to Nothing, which for Integer is 0, so 0 is the unset value and a
        ' counter of exactly 0 cannot be used as a filter.
        If NoContador <> 0 Then
            With obCommand
                .Parameters.Add("@NoContador", System.Data.SqlDbType.Int)
                .Parameters("@NoContador").Value = NoContador
            End With
        End If

        ' -1 is the unset marker here rather than 0, so both 0 and 1 are real filters:
        ' IcBaixado:=0 binds @IcBaixado=0 and asks for the opposite state from IcBaixado:=1, while
        ' the default -1 leaves the flag out entirely.
        If IcBaixado <> -1 Then
            With obCommand
                .Parameters.Add("@IcBaixado", System.Data.SqlDbType.Int)
                .Parameters("@IcBaixado").Value = IcBaixado
            End With
        End If

        If IcAcertado <> -1 Then
            With obCommand
                .Parameters.Add("@IcAcertado", System.Data.SqlDbType.Int)
                .Parameters("@IcAcertado").Value = IcAcertado
            End With
        End If

        If CdBico <> 0 Then
            With obCommand
                .Parameters.Add("@CdBico", System.Data.SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If CdFuncionarioAbasteceu <> 0 Then
            With obCommand
                .Parameters.Add("@CdFuncionarioAbasteceu", System.Data.SqlDbType.Int)
                .Parameters("@CdFuncionarioAbasteceu").Value = CdFuncionarioAbasteceu
            End With
        End If

        If CdFuncionarioCaixa <> 0 Then
            With obCommand
                .Parameters.Add("@CdFuncionarioCaixa", System.Data.SqlDbType.Int)
                .Parameters("@CdFuncionarioCaixa").Value = CdFuncionarioCaixa
            End With
        End If

        ' CdCaixa defaults to Nothing, which for Integer is 0, matching the 0 test used here.
        If CdCaixa <> 0 Then
            With obCommand
                .Parameters.Add("@CdCaixa", System.Data.SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        ' For Decimal, Nothing is 0D, so a value filter of exactly zero is treated as no filter at
        ' all rather than a search for zero-value records.
        If VlAbastecimento <> Nothing Then
            With obCommand
                .Parameters.Add("@VlAbastecimento", System.Data.SqlDbType.Decimal)
                .Parameters("@VlAbastecimento").Value = VlAbastecimento
            End With
        End If

        If DsIdentificadorTerminalTEF <> String.Empty Then
            With obCommand
                .Parameters.Add("@DsIdentificadorTerminalTEF", System.Data.SqlDbType.VarChar)
                .Parameters("@DsIdentificadorTerminalTEF").Value = DsIdentificadorTerminalTEF
            End With
        End If

        If NmComputadorMarcou <> String.Empty Then
            With obCommand
                .Parameters.Add("@NmComputadorMarcou", System.Data.SqlDbType.VarChar)
                .Parameters("@NmComputadorMarcou").Value = NmComputadorMarcou
            End With
        End If

        Try
            ' ExecuteReader with the default behaviour leaves the connection open when the reader
            ' is later closed, so the connection's lifetime stays with BancoDeDados and not with
            ' the reader.
            dr = obCommand.ExecuteReader()
            Return dr
        Catch ex As System.Data.SqlClient.SqlException
            ' SqlException is caught before the general Exception branch; swapping the two Catch
            ' blocks would send SQL errors down the generic path. The wrapper keeps the original
            ' as inner exception and takes its message from MergeSqlEParametro, built from the
            ' command and the error. Any other exception is rethrown as is.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function IAbastecimentoDAL_consultarAbastecimentoAgrupadoPorFuncionario(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, Optional ByVal CdFuncionarioCaixa As Integer = 0) As Data.Common.DbDataReader Implements IAbastecimentoDAL._consultarAbastecimentoAgrupadoPorFuncionario
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim dr As System.Data.SqlClient.SqlDataReader

        ' Only CdFuncionarioCaixa shapes the SQL text; @CdFuncionarioCaixa below is bound under
        ' the same nonzero rule the builder can apply to it.
        psSQL = AbastecimentoDALSQL._consultarAbastecimentoAgrupadoPorFuncionarioSQL(CdFuncionarioCaixa)
        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdFuncionarioCaixa <> 0 Then
            With obCommand
                .Parameters.Add("@CdFuncionarioCaixa", System.Data.SqlDbType.Int)
                .Parameters("@CdFuncionarioCaixa").Value = CdFuncionarioCaixa
            End With
        End If
        Try
            dr = obCommand.ExecuteReader()
            Return dr
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one record by its key pair and returns an open reader. A key that matches nothing
    ''' yields a reader with no rows rather than an error, so callers must test Read(). Both keys
    ''' are ByRef but only read, and a 0 in either skips its parameter, in step with the values
    ''' _obterSQLSelect receives.
    ''' </summary>
    Private Function IAbastecimentoDAL_obter(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader Implements IAbastecimentoDAL._obter
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim dr As System.Data.SqlClient.SqlDataReader

        psSQL = AbastecimentoDALSQL._obterSQLSelect(CdAbastecimento, CdPessoaUsuaria)
        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            dr = obCommand.ExecuteReader()
            Return dr
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region

#Region "INSERT,UPDATE,DELETE"

    ''' <summary>
    ''' Inserts one AbastecimentoBO as a new row. The command comes from _consultarComandoIncluir
    ''' with every parameter already declared, so each name set here must exist there, or the named
    ''' indexer of the parameter collection throws IndexOutOfRangeException. Three different
    ''' emptiness tests are used, chosen per field below, and they decide which values are written
    ''' as SQL NULL. No key is generated here: CdAbastecimento is sent as given.
    ''' </summary>
    Private Sub IAbastecimentoDAL_incluir(ByRef BDados As BancoDeDados, ByRef AbastecimentoBO As AbastecimentoBO) Implements IAbastecimentoDAL._incluir
        Dim obCommand As System.Data.Common.DbCommand
        obCommand = _consultarComandoIncluir(BDados.Conexao)

        With AbastecimentoBO
            ' Fields tested with <> Nothing store their type's default as NULL: an Integer 0 is
            ' written as NULL, so a real zero cannot be stored in these columns through this
            ' method. A CdAbastecimento of 0 therefore becomes a NULL key value.
            If .CdAbastecimento <> Nothing Then
                obCommand.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                obCommand.Parameters("@Cd_Abastecimento").Value = Convert.DBNull
            End If
            If .CdAgencia <> Nothing Then
                obCommand.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                obCommand.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If
            If .CdBanco <> Nothing Then
                obCommand.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                obCommand.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            If .CdBico <> Nothing Then
                obCommand.Parameters("@Cd_Bico").Value = .CdBico
            Else
                obCommand.Parameters("@Cd_Bico").Value = Convert.DBNull
            End If
            If .CdCaixa <> Nothing Then
                obCommand.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                obCommand.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If
            ' Fields tested with IsNot Nothing only turn a null reference into NULL; an empty
            ' string is sent as an empty value, unlike CdConta just below, which uses the
            ' String.Empty test.
            If .CdCmc7 IsNot Nothing Then
                obCommand.Parameters("@Cd_Cmc7").Value = .CdCmc7
            Else
                obCommand.Parameters("@Cd_Cmc7").Value = Convert.DBNull
            End If
            ' VB treats Nothing and "" as equal in <> String.Empty, so both a missing and an empty
            ' CdConta are written as NULL; the same applies to CdVeiculo, DsIdentificadorCartao
            ' and NmIdDocumento.
            If .CdConta <> String.Empty Then
                obCommand.Parameters("@Cd_Conta").Value = .CdConta
            Else
                obCommand.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If
            If .CdFuncionarioAbasteceu <> Nothing Then
                obCommand.Parameters("@Cd_FuncionarioAbasteceu").Value = .CdFuncionarioAbasteceu
            Else
                obCommand.Parameters("@Cd_FuncionarioAbasteceu").Value = Convert.DBNull
            End If
            If .CdFuncionarioFezAfericao <> Nothing Then
                obCommand.Parameters("@Cd_FuncionarioFezAfericao").Value = .CdFuncionarioFezAfericao
            Else
                obCommand.Parameters("@Cd_FuncionarioFezAfericao").Value = Convert.DBNull
            End If
            If .CdKardex <> Nothing Then
                obCommand.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                obCommand.Parameters("@Cd_Kardex").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                obCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                obCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                obCommand.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                obCommand.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If .CdSisTubulacao <> Nothing Then
                obCommand.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                obCommand.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If
            If .CdVeiculo <> String.Empty Then
                obCommand.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                obCommand.Parameters("@Cd_Veiculo").Value = Convert.DBNull
            End If
            If .DeEnderecoLogicoBico IsNot Nothing Then
                obCommand.Parameters("@De_EnderecoLogicoBico").Value = .DeEnderecoLogicoBico
            Else
                obCommand.Parameters("@De_EnderecoLogicoBico").Value = Convert.DBNull
            End If
            If .DsIdentificadorCartao <> String.Empty Then
                obCommand.Parameters("@Ds_IdentificadorCartao").Value = .DsIdentificadorCartao
            Else
                obCommand.Parameters("@Ds_IdentificadorCartao").Value = Convert.DBNull
            End If
            If .DsPosicaoDosDadosDeIdentificacao IsNot Nothing Then
                obCommand.Parameters("@Ds_PosicaoDosDadosDeIdentificacao").Value = .DsPosicaoDosDadosDeIdentificacao
            Else
                obCommand.Parameters("@Ds_PosicaoDosDadosDeIdentificacao").Value = Convert.DBNull
            End If
            ' The DateTime default (year 1) is written as NULL, which also keeps out a date
            ' outside the SQL datetime range that would otherwise make the insert fail with a
            ' SqlException.
            If .DtTermino <> Nothing Then
                obCommand.Parameters("@Dt_Termino").Value = .DtTermino
            Else
                obCommand.Parameters("@Dt_Termino").Value = Convert.DBNull
            End If
            ' IsDBNull is True only when the property holds DBNull.Value, so these fields become
            ' NULL only in that case; 0, False or an empty string is sent through unchanged. To
            ' store NULL in any field tested this way, the business object must carry DBNull
            ' explicitly.
            If Not IsDBNull(.FlTipoPedidoFeitoAutomacao) Then
                obCommand.Parameters("@Fl_TipoPedidoFeitoAutomacao").Value = .FlTipoPedidoFeitoAutomacao
            Else
                obCommand.Parameters("@Fl_TipoPedidoFeitoAutomacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAfericao) Then
                obCommand.Parameters("@Ic_Afericao").Value = .IcAfericao
            Else
                obCommand.Parameters("@Ic_Afericao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcBaixaAutomatica) Then
                obCommand.Parameters("@Ic_BaixaAutomatica").Value = .IcBaixaAutomatica
            Else
                obCommand.Parameters("@Ic_BaixaAutomatica").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcBaixado) Then
                obCommand.Parameters("@Ic_Baixado").Value = .IcBaixado
            Else
                obCommand.Parameters("@Ic_Baixado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcMarcado) Then
                obCommand.Parameters("@Ic_Marcado").Value = .IcMarcado
            Else
                obCommand.Parameters("@Ic_Marcado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAcertado) Then
                obCommand.Parameters("@Ic_Acertado").Value = .IcAcertado
            Else
                obCommand.Parameters("@Ic_Acertado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                obCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                obCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmIdDocumento <> String.Empty Then
                obCommand.Parameters("@Nm_IdDocumento").Value = .NmIdDocumento
            Else
                obCommand.Parameters("@Nm_IdDocumento").Value = Convert.DBNull
            End If
            ' NoAcertoAbastecimento uses the Nothing test, so 0 is stored as NULL, while NoBomba,
            ' NoContador and the other No fields below use the DBNull test and store 0 as 0.
            If .NoAcertoAbastecimento <> Nothing Then
                obCommand.Parameters("@No_AcertoAbastecimento").Value = .NoAcertoAbastecimento
            Else
                obCommand.Parameters("@No_AcertoAbastecimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBomba) Then
                obCommand.Parameters("@No_Bomba").Value = .NoBomba
            Else
                obCommand.Parameters("@No_Bomba").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoChecksumPAF) Then
                obCommand.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                obCommand.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoContador) Then
                obCommand.Parameters("@No_Contador").Value = .NoContador
            Else
                obCommand.Parameters("@No_Contador").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteFechamento) Then
                obCommand.Parameters("@No_EncerranteFechamento").Value = .NoEncerranteFechamento
            Else
                obCommand.Parameters("@No_EncerranteFechamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteInicial) Then
                obCommand.Parameters("@No_EncerranteInicial").Value = .NoEncerranteInicial
            Else
                obCommand.Parameters("@No_EncerranteInicial").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoHodometro) Then
                obCommand.Parameters("@No_Hodometro").Value = .NoHodometro
            Else
                obCommand.Parameters("@No_Hodometro").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoMangueira) Then
                obCommand.Parameters("@No_Mangueira").Value = .NoMangueira
            Else
                obCommand.Parameters("@No_Mangueira").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSequenciaDeEncerrante) Then
                obCommand.Parameters("@No_SequenciaDeEncerrante").Value = .NoSequenciaDeEncerrante
            Else
                obCommand.Parameters("@No_SequenciaDeEncerrante").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTanque) Then
                obCommand.Parameters("@No_Tanque").Value = .NoTanque
            Else
                obCommand.Parameters("@No_Tanque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoPagamento) Then
                obCommand.Parameters("@No_TipoPagamento").Value = .NoTipoPagamento
            Else
                obCommand.Parameters("@No_TipoPagamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoVencimento) Then
                obCommand.Parameters("@No_TipoVencimento").Value = .NoTipoVencimento
            Else
                obCommand.Parameters("@No_TipoVencimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtLitros) Then
                obCommand.Parameters("@Qt_Litros").Value = .QtLitros
            Else
                obCommand.Parameters("@Qt_Litros").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtLitrosAutomacao) Then
                obCommand.Parameters("@Qt_LitrosAutomacao").Value = .QtLitrosAutomacao
            Else
                obCommand.Parameters("@Qt_LitrosAutomacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtTempoSegundos) Then
                obCommand.Parameters("@Qt_TempoSegundos").Value = .QtTempoSegundos
            Else
                obCommand.Parameters("@Qt_TempoSegundos").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TpOrigemRegistro) Then
                obCommand.Parameters("@Tp_OrigemRegistro").Value = .TpOrigemRegistro
            Else
                obCommand.Parameters("@Tp_OrigemRegistro").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxDescontoAbastecimento) Then
                obCommand.Parameters("@Tx_DescontoAbastecimento").Value = .TxDescontoAbastecimento
            Else
                obCommand.Parameters("@Tx_DescontoAbastecimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlPreco) Then
                obCommand.Parameters("@Vl_Preco").Value = .VlPreco
            Else
                obCommand.Parameters("@Vl_Preco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlTotal) Then
                obCommand.Parameters("@Vl_Total").Value = .VlTotal
            Else
                obCommand.Parameters("@Vl_Total").Value = Convert.DBNull
            End If
            If .CdCaixaOrigem <> Nothing Then
                obCommand.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                obCommand.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If
            ' CInt converts the property to Integer before the Nothing (0) test: a value that
            ' converts to 0, such as False, is written as NULL, while True converts to -1 and the
            ' original value is sent to the Bit parameter as 1. A False flag therefore reaches the
            ' column as NULL, not 0.
            If CInt(.IcMarcadoPOS) <> Nothing Then
                obCommand.Parameters("@Ic_MarcadoPOS").Value = .IcMarcadoPOS
            Else
                obCommand.Parameters("@Ic_MarcadoPOS").Value = Convert.DBNull
            End If
            If .DtTimeOutMarcadoPOS <> Nothing Then
                obCommand.Parameters("@Dt_TimeOutMarcadoPOS").Value = .DtTimeOutMarcadoPOS
            Else
                obCommand.Parameters("@Dt_TimeOutMarcadoPOS").Value = Convert.DBNull
            End If
            If .CdFuncionarioRecebeu <> Nothing Then
                obCommand.Parameters("@Cd_FuncionarioRecebeu").Value = .CdFuncionarioRecebeu
            Else
                obCommand.Parameters("@Cd_FuncionarioRecebeu").Value = Convert.DBNull
            End If
            ' The TEF terminal identifier uses IsNot Nothing, so "" is stored as an empty string;
            ' the consultar filter treats "" as "no filter", so such a row cannot be picked out by
            ' an empty identifier.
            If .DsIdentificadorTerminalTEF IsNot Nothing Then
                obCommand.Parameters("@Ds_IdentificadorTerminalTEF").Value = .DsIdentificadorTerminalTEF
            Else
                obCommand.Parameters("@Ds_IdentificadorTerminalTEF").Value = Convert.DBNull
            End If
            If .NoRecebimento <> Nothing Then
                obCommand.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                obCommand.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
            ' Here an empty computer name is stored as "", whereas
            ' marcarOuDesmarcarAbastecimentoComNmComputador stores NULL for an empty name; queries
            ' on this column may meet both forms.
            If .NmComputadorMarcou IsNot Nothing Then
                obCommand.Parameters("@Nm_ComputadorMarcou").Value = .NmComputadorMarcou
            Else
                obCommand.Parameters("@Nm_ComputadorMarcou").Value = Convert.DBNull
            End If
            If .DtAfericao <> Nothing Then
                obCommand.Parameters("@Dt_Afericao").Value = .DtAfericao
            Else
                obCommand.Parameters("@Dt_Afericao").Value = Convert.DBNull
            End If
            If .CdDesbloqueioBico <> Nothing Then
                obCommand.Parameters("@Cd_DesbloqueioBico").Value = .CdDesbloqueioBico
            Else
                obCommand.Parameters("@Cd_DesbloqueioBico").Value = Convert.DBNull
            End If
            If .DsIdentificadorRfidCliente IsNot Nothing Then
                obCommand.Parameters("@Ds_IdentificadorRfidCliente").Value = .DsIdentificadorRfidCliente
            Else
                obCommand.Parameters("@Ds_IdentificadorRfidCliente").Value = Convert.DBNull
            End If
            If .CdClienteFidelidade <> Nothing Then
                obCommand.Parameters("@Cd_ClienteFidelidade").Value = .CdClienteFidelidade
            Else
                obCommand.Parameters("@Cd_ClienteFidelidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlUnitTabela) Then
                obCommand.Parameters("@Vl_UnitTabela").Value = .VlUnitTabela
            Else
                obCommand.Parameters("@Vl_UnitTabela").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is not checked; only an exception signals a failed insert,
            ' such as a key or constraint violation raised by SQL Server.
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates a record from the same AbastecimentoBO mapping used by incluir, against the command
    ''' from _consultarComandoAtualizar. Every parameter is filled each time, so if the update SQL
    ''' sets a column from its parameter, a field the object leaves empty overwrites the stored
    ''' value with NULL. A caller changing one field should start from a fully loaded object.
    ''' </summary>
    Private Sub IAbastecimentoDAL_alterar(ByRef BDados As BancoDeDados, ByRef AbastecimentoBO As AbastecimentoBO) Implements IAbastecimentoDAL._alterar
        Dim obCommand As System.Data.Common.DbCommand
        obCommand = _consultarComandoAtualizar(BDados.Conexao)

        With AbastecimentoBO
            ' If the update SQL picks its row by @Cd_Abastecimento, a 0 here becomes NULL, and an
            ' equality test against NULL matches no row, so nothing changes and no error is raised
            ' because the row count is ignored.
            If .CdAbastecimento <> Nothing Then
                obCommand.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                obCommand.Parameters("@Cd_Abastecimento").Value = Convert.DBNull
            End If
            If .CdAgencia <> Nothing Then
                obCommand.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                obCommand.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If
            If .CdBanco <> Nothing Then
                obCommand.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                obCommand.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            If .CdBico <> Nothing Then
                obCommand.Parameters("@Cd_Bico").Value = .CdBico
            Else
                obCommand.Parameters("@Cd_Bico").Value = Convert.DBNull
            End If
            If .CdCaixa <> Nothing Then
                obCommand.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                obCommand.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If
            If .CdCmc7 IsNot Nothing Then
                obCommand.Parameters("@Cd_Cmc7").Value = .CdCmc7
            Else
                obCommand.Parameters("@Cd_Cmc7").Value = Convert.DBNull
            End If
            If .CdConta <> String.Empty Then
                obCommand.Parameters("@Cd_Conta").Value = .CdConta
            Else
                obCommand.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If
            If .CdFuncionarioAbasteceu <> Nothing Then
                obCommand.Parameters("@Cd_FuncionarioAbasteceu").Value = .CdFuncionarioAbasteceu
            Else
                obCommand.Parameters("@Cd_FuncionarioAbasteceu").Value = Convert.DBNull
            End If
            If .CdFuncionarioFezAfericao <> Nothing Then
                obCommand.Parameters("@Cd_FuncionarioFezAfericao").Value = .CdFuncionarioFezAfericao
            Else
                obCommand.Parameters("@Cd_FuncionarioFezAfericao").Value = Convert.DBNull
            End If
            If .CdKardex <> Nothing Then
                obCommand.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                obCommand.Parameters("@Cd_Kardex").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                obCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                obCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                obCommand.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                obCommand.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If .CdSisTubulacao <> Nothing Then
                obCommand.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                obCommand.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If
            If .CdVeiculo <> String.Empty Then
                obCommand.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                obCommand.Parameters("@Cd_Veiculo").Value = Convert.DBNull
            End If
            If .DeEnderecoLogicoBico IsNot Nothing Then
                obCommand.Parameters("@De_EnderecoLogicoBico").Value = .DeEnderecoLogicoBico
            Else
                obCommand.Parameters("@De_EnderecoLogicoBico").Value = Convert.DBNull
            End If
            If .DsIdentificadorCartao <> String.Empty Then
                obCommand.Parameters("@Ds_IdentificadorCartao").Value = .DsIdentificadorCartao
            Else
                obCommand.Parameters("@Ds_IdentificadorCartao").Value = Convert.DBNull
            End If
            If .DsPosicaoDosDadosDeIdentificacao IsNot Nothing Then
                obCommand.Parameters("@Ds_PosicaoDosDadosDeIdentificacao").Value = .DsPosicaoDosDadosDeIdentificacao
            Else
                obCommand.Parameters("@Ds_PosicaoDosDadosDeIdentificacao").Value = Convert.DBNull
            End If
            If .DtTermino <> Nothing Then
                obCommand.Parameters("@Dt_Termino").Value = .DtTermino
            Else
                obCommand.Parameters("@Dt_Termino").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlTipoPedidoFeitoAutomacao) Then
                obCommand.Parameters("@Fl_TipoPedidoFeitoAutomacao").Value = .FlTipoPedidoFeitoAutomacao
            Else
                obCommand.Parameters("@Fl_TipoPedidoFeitoAutomacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAfericao) Then
                obCommand.Parameters("@Ic_Afericao").Value = .IcAfericao
            Else
                obCommand.Parameters("@Ic_Afericao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcBaixaAutomatica) Then
                obCommand.Parameters("@Ic_BaixaAutomatica").Value = .IcBaixaAutomatica
            Else
                obCommand.Parameters("@Ic_BaixaAutomatica").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcBaixado) Then
                obCommand.Parameters("@Ic_Baixado").Value = .IcBaixado
            Else
                obCommand.Parameters("@Ic_Baixado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcMarcado) Then
                obCommand.Parameters("@Ic_Marcado").Value = .IcMarcado
            Else
                obCommand.Parameters("@Ic_Marcado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcAcertado) Then
                obCommand.Parameters("@Ic_Acertado").Value = .IcAcertado
            Else
                obCommand.Parameters("@Ic_Acertado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                obCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                obCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmIdDocumento <> String.Empty Then
                obCommand.Parameters("@Nm_IdDocumento").Value = .NmIdDocumento
            Else
                obCommand.Parameters("@Nm_IdDocumento").Value = Convert.DBNull
            End If
            If .NoAcertoAbastecimento <> Nothing Then
                obCommand.Parameters("@No_AcertoAbastecimento").Value = .NoAcertoAbastecimento
            Else
                obCommand.Parameters("@No_AcertoAbastecimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBomba) Then
                obCommand.Parameters("@No_Bomba").Value = .NoBomba
            Else
                obCommand.Parameters("@No_Bomba").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoChecksumPAF) Then
                obCommand.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                obCommand.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoContador) Then
                obCommand.Parameters("@No_Contador").Value = .NoContador
            Else
                obCommand.Parameters("@No_Contador").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteFechamento) Then
                obCommand.Parameters("@No_EncerranteFechamento").Value = .NoEncerranteFechamento
            Else
                obCommand.Parameters("@No_EncerranteFechamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteInicial) Then
                obCommand.Parameters("@No_EncerranteInicial").Value = .NoEncerranteInicial
            Else
                obCommand.Parameters("@No_EncerranteInicial").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoHodometro) Then
                obCommand.Parameters("@No_Hodometro").Value = .NoHodometro
            Else
                obCommand.Parameters("@No_Hodometro").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoMangueira) Then
                obCommand.Parameters("@No_Mangueira").Value = .NoMangueira
            Else
                obCommand.Parameters("@No_Mangueira").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSequenciaDeEncerrante) Then
                obCommand.Parameters("@No_SequenciaDeEncerrante").Value = .NoSequenciaDeEncerrante
            Else
                obCommand.Parameters("@No_SequenciaDeEncerrante").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTanque) Then
                obCommand.Parameters("@No_Tanque").Value = .NoTanque
            Else
                obCommand.Parameters("@No_Tanque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoPagamento) Then
                obCommand.Parameters("@No_TipoPagamento").Value = .NoTipoPagamento
            Else
                obCommand.Parameters("@No_TipoPagamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoVencimento) Then
                obCommand.Parameters("@No_TipoVencimento").Value = .NoTipoVencimento
            Else
                obCommand.Parameters("@No_TipoVencimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtLitros) Then
                obCommand.Parameters("@Qt_Litros").Value = .QtLitros
            Else
                obCommand.Parameters("@Qt_Litros").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtLitrosAutomacao) Then
                obCommand.Parameters("@Qt_LitrosAutomacao").Value = .QtLitrosAutomacao
            Else
                obCommand.Parameters("@Qt_LitrosAutomacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtTempoSegundos) Then
                obCommand.Parameters("@Qt_TempoSegundos").Value = .QtTempoSegundos
            Else
                obCommand.Parameters("@Qt_TempoSegundos").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TpOrigemRegistro) Then
                obCommand.Parameters("@Tp_OrigemRegistro").Value = .TpOrigemRegistro
            Else
                obCommand.Parameters("@Tp_OrigemRegistro").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TxDescontoAbastecimento) Then
                obCommand.Parameters("@Tx_DescontoAbastecimento").Value = .TxDescontoAbastecimento
            Else
                obCommand.Parameters("@Tx_DescontoAbastecimento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlPreco) Then
                obCommand.Parameters("@Vl_Preco").Value = .VlPreco
            Else
                obCommand.Parameters("@Vl_Preco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlTotal) Then
                obCommand.Parameters("@Vl_Total").Value = .VlTotal
            Else
                obCommand.Parameters("@Vl_Total").Value = Convert.DBNull
            End If
            If .CdCaixaOrigem <> Nothing Then
                obCommand.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                obCommand.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If
            ' Same CInt rule as in incluir: a value converting to 0 is stored as NULL, so updating
            ' the flag to False writes NULL into the column.
            If CInt(.IcMarcadoPOS) <> Nothing Then
                obCommand.Parameters("@Ic_MarcadoPOS").Value = .IcMarcadoPOS
            Else
                obCommand.Parameters("@Ic_MarcadoPOS").Value = Convert.DBNull
            End If

            If .DtTimeOutMarcadoPOS <> Nothing Then
                obCommand.Parameters("@Dt_TimeOutMarcadoPOS").Value = .DtTimeOutMarcadoPOS
            Else
                obCommand.Parameters("@Dt_TimeOutMarcadoPOS").Value = Convert.DBNull
            End If
            If .CdFuncionarioRecebeu <> Nothing Then
                obCommand.Parameters("@Cd_FuncionarioRecebeu").Value = .CdFuncionarioRecebeu
            Else
                obCommand.Parameters("@Cd_FuncionarioRecebeu").Value = Convert.DBNull
            End If
            If .DsIdentificadorTerminalTEF IsNot Nothing Then
                obCommand.Parameters("@Ds_IdentificadorTerminalTEF").Value = .DsIdentificadorTerminalTEF
            Else
                obCommand.Parameters("@Ds_IdentificadorTerminalTEF").Value = Convert.DBNull
            End If
            If .NoRecebimento <> Nothing Then
                obCommand.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                obCommand.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
            If .NmComputadorMarcou IsNot Nothing Then
                obCommand.Parameters("@Nm_ComputadorMarcou").Value = .NmComputadorMarcou
            Else
                obCommand.Parameters("@Nm_ComputadorMarcou").Value = Convert.DBNull
            End If
            If .DtAfericao <> Nothing Then
                obCommand.Parameters("@Dt_Afericao").Value = .DtAfericao
            Else
                obCommand.Parameters("@Dt_Afericao").Value = Convert.DBNull
            End If
            If .CdDesbloqueioBico <> Nothing Then
                obCommand.Parameters("@Cd_DesbloqueioBico").Value = .CdDesbloqueioBico
            Else
                obCommand.Parameters("@Cd_DesbloqueioBico").Value = Convert.DBNull
            End If
            If .DsIdentificadorRfidCliente IsNot Nothing Then
                obCommand.Parameters("@Ds_IdentificadorRfidCliente").Value = .DsIdentificadorRfidCliente
            Else
                obCommand.Parameters("@Ds_IdentificadorRfidCliente").Value = Convert.DBNull
            End If
            If .CdClienteFidelidade <> Nothing Then
                obCommand.Parameters("@Cd_ClienteFidelidade").Value = .CdClienteFidelidade
            Else
                obCommand.Parameters("@Cd_ClienteFidelidade").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlUnitTabela) Then
                obCommand.Parameters("@Vl_UnitTabela").Value = .VlUnitTabela
            Else
                obCommand.Parameters("@Vl_UnitTabela").Value = Convert.DBNull
            End If
        End With

        Try
            ' As with the insert, only an exception reports failure; updating a key that does not
            ' exist completes silently.
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub IAbastecimentoDAL_excluir(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) Implements IAbastecimentoDAL._excluir
        Dim obCommand As System.Data.Common.DbCommand
        obCommand = _consultarComandoExcluir(BDados.Conexao, CdAbastecimento, CdPessoaUsuaria)
        obCommand.Parameters("@Cd_Abastecimento").Value = CdAbastecimento
        obCommand.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "SELECT RETURN BOOLEAN"

    ''' <summary>
    ''' Reports whether the lookup query returns a non-empty first value. ExecuteScalar gives
    ''' Nothing when there is no row; stored in a String it stays Nothing, and VB's &lt;&gt; treats
    ''' Nothing as equal to String.Empty, so a missing row returns False. A row whose first column
    ''' is 42 becomes "42" and returns True.
    ''' </summary>
    Private Function IAbastecimentoDAL_existe(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IAbastecimentoDAL._existe
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim retorno As String

        ' The builder receives both keys, and each placeholder below is bound only for a nonzero
        ' key, the same rule it can apply to the SQL text.
        psSQL = AbastecimentoDALSQL._existeSQLSelect(CdAbastecimento, CdPessoaUsuaria)

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The Object-to-String conversion is implicit, which works only with Option Strict
            ' Off; a NULL first column comes back as DBNull, which does not convert to String and
            ' surfaces as an InvalidCastException through the generic Catch.
            retorno = obCommand.ExecuteScalar()

            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar of the identifier query, converted implicitly to Integer. No row gives
    ''' Nothing, which VB converts to 0, so callers cannot tell "no row" from a stored 0.
    ''' </summary>
    Private Function IAbastecimentoDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAbastecimentoDAL._consultarIdentificador
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._consultarSQLSelectIdentificador()
        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        Try
            Return obCommand.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for one record, or 0 when the database value is NULL. The query
    ''' is executed once for the NULL test and again for the value, so two round trips are made and
    ''' the returned number comes from the second run. A missing row gives Nothing on both runs,
    ''' which converts to 0 as well.
    ''' </summary>
    Private Function IAbastecimentoDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IAbastecimentoDAL._obterNoCheckSum
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        psSQL = AbastecimentoDALSQL._obterNoCheckSumSQLSelect(CdAbastecimento, CdPessoaUsuaria)
        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            If IsDBNull(obCommand.ExecuteScalar) Then
                Return 0
            Else
                Return obCommand.ExecuteScalar()
            End If

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar of SelectEncerranteAbastecimentoAnteriorSql for a user and nozzle as a
    ''' Double through implicit conversion. No row gives Nothing and so 0.0, which callers cannot
    ''' tell apart from a real zero; a NULL value fails the conversion instead.
    ''' </summary>
    Private Function IAbastecimentoDAL_obterEncerranteAbastecimentoAnterior(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdBico As Integer) As Double Implements IAbastecimentoDAL._obterEncerranteAbastecimentoAnterior
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim psSQL As String

        ' This query uses the underscore spellings @Cd_PessoaUsuaria and @Cd_Bico, unlike the
        ' @CdPessoaUsuaria style of most methods here, so its SQL text must use exactly these
        ' names.
        psSQL = AbastecimentoDALSQL.SelectEncerranteAbastecimentoAnteriorSql()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdBico <> 0 Then
            With obCommand
                .Parameters.Add("@Cd_Bico", System.Data.SqlDbType.Int)
                .Parameters("@Cd_Bico").Value = CdBico
            End With
        End If

        Try
            Return obCommand.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum statement built by _obterComandoCheckSumDeRegistroPAF for the
    ''' record named by the business object's key pair. Either key field equal to 0 is sent as NULL,
    ''' which an equality test in the SQL would match to no row.
    ''' </summary>
    Private Sub IAbastecimentoDAL_atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AbastecimentoBO As AbastecimentoBO) Implements IAbastecimentoDAL._atualizarCheckSumDeRegistroPAF
        Dim obCommand As System.Data.Common.DbCommand
        obCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With AbastecimentoBO
            If .CdAbastecimento <> Nothing Then
                obCommand.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                obCommand.Parameters("@Cd_Abastecimento").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                obCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                obCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum statement. It has no parameters, so what it touches is fixed by
    ''' the SQL text alone, and no row count is returned to the caller.
    ''' </summary>
    Private Sub IAbastecimentoDAL_atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IAbastecimentoDAL._atualizarCheckSumDeTabelaPAF
        Dim obCommand As System.Data.Common.DbCommand
        obCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0; any other value, for example
    ''' 3, gives False. SQL errors still propagate as ExecuteSqlException, so a False result always
    ''' means the query ran and returned a nonzero value.
    ''' </summary>
    Private Function IAbastecimentoDAL_validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IAbastecimentoDAL._validarCheckSumDeTabelaPAF
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim bRetorno As Boolean

        psSQL = AbastecimentoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        bRetorno = False
        Try
            ' The scalar is compared to 0 through late-bound Object comparison, which relies on
            ' Option Strict Off.
            If obCommand.ExecuteScalar = 0 Then
                bRetorno = True
            End If
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return bRetorno
    End Function

    ''' <summary>
    ''' Applies the same zero-means-valid rule as validarCheckSumDeTabelaPAF to the single record
    ''' named by the business object's key pair, using SQL from
    ''' _selectValidarCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Function IAbastecimentoDAL_validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AbastecimentoBO As AbastecimentoBO) As Boolean Implements IAbastecimentoDAL._validarCheckSumDeRegistroPAF
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim bRetorno As Boolean

        psSQL = AbastecimentoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        bRetorno = False

        With AbastecimentoBO

            If .CdAbastecimento <> Nothing Then
                obCommand.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                obCommand.Parameters("@Cd_Abastecimento").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                obCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                obCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With


        Try
            ' Only a scalar equal to 0 sets the result to True; every other value leaves the
            ' initial False.
            If obCommand.ExecuteScalar = 0 Then
                bRetorno = True
            End If
            Return bRetorno


        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the statement that puts one record back to its pending state. The arguments are ByVal
    ''' here, unlike most methods, and a 0 in either key leaves its parameter unbound, which fails
    ''' the call if the SQL always mentions it.
    ''' </summary>
    Private Sub IAbastecimentoDAL_voltarAbastecimentoParaPendente(BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer) Implements IAbastecimentoDAL._voltarAbastecimentoParaPendente
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._voltarAbastecimentoParaPendenteSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs _baixarAbastecimentoSQL for one record; binding follows the same nonzero rule for both
    ''' keys, and the affected-row count is discarded, so calling it on an unknown key does nothing
    ''' without error.
    ''' </summary>
    Private Sub IAbastecimentoDAL_baixarAbastecimento(BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer) Implements IAbastecimentoDAL._baixarAbastecimento
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._baixarAbastecimentoSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the scalar as Boolean through implicit conversion: a bit 1 or any nonzero number
    ''' gives True, 0 gives False, and no row (Nothing) also gives False, so an unknown record reads
    ''' as "not settled".
    ''' </summary>
    Private Function IAbastecimentoDAL_verificarSeAbastecimentoFoiBaixado(BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer) As Boolean Implements IAbastecimentoDAL._verificarSeAbastecimentoFoiBaixado
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._verificarSeAbastecimentoFoiBaixadoSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        Try
            Return obCommand.ExecuteScalar
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub IAbastecimentoDAL_calcularConsumo(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCliente As Integer) Implements IAbastecimentoDAL._calcularConsumo

        Dim command As System.Data.SqlClient.SqlCommand
        command = New System.Data.SqlClient.SqlCommand("Abastecimento_CalcularConsumo", DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        ' With CommandType.StoredProcedure the command text is the procedure name, and the
        ' parameters below must match the procedure's declared parameter names.
        command.CommandType = System.Data.CommandType.StoredProcedure

        command.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int).Direction = ParameterDirection.Input
        command.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        command.Parameters.Add("@Cd_Cliente", System.Data.SqlDbType.Int).Direction = ParameterDirection.Input
        command.Parameters("@Cd_Cliente").Value = CdCliente

        ' Output parameters: @Ds_Erro needs its explicit size of 300 because SqlClient cannot size
        ' a variable-length output parameter without one; a longer message from the procedure is
        ' cut to 300 characters.
        command.Parameters.Add("@No_Retorno", System.Data.SqlDbType.Int).Direction = ParameterDirection.Output
        command.Parameters.Add("@Ds_Erro", System.Data.SqlDbType.VarChar, 300).Direction = ParameterDirection.Output

        Try
            ' Raises the timeout from SqlClient's 30-second default to 180 seconds; a procedure
            ' running longer is cancelled and surfaces as a SqlException, wrapped below.
            command.CommandTimeout = 180
            ' The scalar result is ignored; output parameter values are readable right after the
            ' call because no reader is left open.
            command.ExecuteScalar()

            If command.Parameters("@No_Retorno").Value > 0 Then
                ' This Exception is raised inside the Try, so the generic Catch rethrows it
                ' unchanged; it is not wrapped as ExecuteSqlException because it is not a
                ' SqlException.
                Throw New Exception(command.Parameters("@Ds_Erro").Value.ToString)
            End If

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns an open reader for the given employee's pending records. Both values are bound
    ''' unconditionally, even when 0, and are also passed to the builder, so any change to how the
    ''' SQL uses them must keep both parameters declared.
    ''' </summary>
    Private Function IAbastecimentoDAL_funcionarioCaixaComAbastecimentoPendente(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFuncionario As Integer) As Data.Common.DbDataReader Implements IAbastecimentoDAL._funcionarioCaixaComAbastecimentoPendente
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._funcionarioCaixaComAbastecimentoPendenteSQL(CdPessoaUsuaria, CdFuncionario)

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With obCommand
            .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With obCommand
            .Parameters.Add("@CdFuncionario", System.Data.SqlDbType.Int)
            .Parameters("@CdFuncionario").Value = CdFuncionario
        End With

        Try
            Return obCommand.ExecuteReader()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Moves one record to the given cash register. All three values are bound unconditionally, so
    ''' 0 is sent as the number 0 rather than left out, and the statement then changes no row if no
    ''' such key exists.
    ''' </summary>
    Private Sub IAbastecimentoDAL_transfererirAbasteimentoParaEsseCaixa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer, CdAbastecimento As Integer) Implements IAbastecimentoDAL._transfererirAbasteimentoParaEsseCaixa
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._transfererirAbasteimentoParaEsseCaixaSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With obCommand
            .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With obCommand
            .Parameters.Add("@CdCaixa", System.Data.SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        With obCommand
            .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
            .Parameters("@CdAbastecimento").Value = CdAbastecimento
        End With

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Date produced by _obterHorarioAbastecimentoSQL for a user, nozzle, reference day
    ''' and counter value, and throws a plain Exception when the query returns no row.
    ''' </summary>
    Private Function IAbastecimentoDAL_obterHorarioAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBico As Integer, DtReferencia As Date, NoEncerranteAntesDescontinuidade As Decimal) As Date Implements IAbastecimentoDAL._obterHorarioAbastecimento
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand


        psSQL = AbastecimentoDALSQL._obterHorarioAbastecimentoSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdBico <> 0 Then
            With obCommand
                .Parameters.Add("@CdBico", System.Data.SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        ' -1 is the unset marker for the counter, so 0 is a real counter value and gets bound.
        If NoEncerranteAntesDescontinuidade <> -1 Then
            With obCommand
                .Parameters.Add("@NoEncerranteAntesDescontinuidade", System.Data.SqlDbType.Decimal)
                .Parameters("@NoEncerranteAntesDescontinuidade").Value = NoEncerranteAntesDescontinuidade
            End With
        End If

        If DtReferencia <> Nothing Then
            With obCommand
                ' SqlDbType.Date sends only the calendar day, so the time of DtReferencia is
                ' dropped, unlike the DateTime parameter in
                ' conferirEncerranteAbastecimentoAposDescontinuidade.
                .Parameters.Add("@DtReferencia", System.Data.SqlDbType.Date)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If

        Try
            ' ExecuteScalar gives Nothing only when there is no row; a row with a NULL first
            ' column passes this test. The check executes the query, and the Return line executes
            ' it again for the value.
            If obCommand.ExecuteScalar() Is Nothing Then
                ' The counter is formatted with the current culture and any "." is replaced by
                ' ",", so 1523.75 appears as "1523,75" in the message whichever separator the
                ' culture uses. This Exception is rethrown unchanged by the generic Catch.
                Throw New Exception("Não encontrado registro do abastecimento com encerrante de conclusão " & NoEncerranteAntesDescontinuidade.ToString.Replace(".", ","))
            End If
            ' The scalar is converted to Date implicitly; a NULL value would not convert and ends
            ' in the generic Catch.
            Return obCommand.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns, as Decimal, the counter value found by the check query for a user, nozzle and
    ''' reference moment, and throws a plain Exception when no row comes back. The message embeds
    ''' DtReferencia formatted by the current culture.
    ''' </summary>
    Private Function IAbastecimentoDAL_conferirEncerranteAbastecimentoAposDescontinuidade(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBico As Integer, DtReferencia As Date) As Decimal Implements IAbastecimentoDAL._conferirEncerranteAbastecimentoAposDescontinuidade
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand


        psSQL = AbastecimentoDALSQL._conferirEncerranteAbastecimentoAposDescontinuidadeSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdBico <> 0 Then
            With obCommand
                .Parameters.Add("@CdBico", System.Data.SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If DtReferencia <> Nothing Then
            With obCommand
                ' DateTime keeps the time of day, so the lookup point here is a moment rather than
                ' a whole day as in obterHorarioAbastecimento.
                .Parameters.Add("@DtReferencia", System.Data.SqlDbType.DateTime)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If

        Try
            If obCommand.ExecuteScalar() Is Nothing Then
                Throw New Exception("Não encontrado encerrante do abastecimento apos Descontinuidade com a data : " & DtReferencia.ToString)
            End If
            Return obCommand.ExecuteScalar()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Runs the correction statement for a nozzle from a reference moment. NoSequenciaDeEncerrante
    ''' uses 0 as its unset value, so sequence number 0 cannot be passed; DtReferencia is sent with
    ''' its time of day.
    ''' </summary>
    Private Sub IAbastecimentoDAL_corrigirQtLitrosESequenciaDeEncerrante(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBico As Integer, NoSequenciaDeEncerrante As Integer, DtReferencia As Date) Implements IAbastecimentoDAL._corrigirQtLitrosESequenciaDeEncerrante
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand


        psSQL = AbastecimentoDALSQL._corrigirQtLitrosESequenciaDeEncerranteSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdBico <> 0 Then
            With obCommand
                .Parameters.Add("@CdBico", System.Data.SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If NoSequenciaDeEncerrante <> 0 Then
            With obCommand
                .Parameters.Add("@NoSequenciaDeEncerrante", System.Data.SqlDbType.Int)
                .Parameters("@NoSequenciaDeEncerrante").Value = NoSequenciaDeEncerrante
            End With
        End If

        If DtReferencia <> Nothing Then
            With obCommand
                .Parameters.Add("@DtReferencia", System.Data.SqlDbType.DateTime)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs _baixarAbastecimentoComoAfericaoSQL for one record and the employee given. Each of the
    ''' three values is bound only when nonzero, so the employee must be a real code if the SQL
    ''' always records it.
    ''' </summary>
    Private Sub IAbastecimentoDAL_baixarAbastecimentoComoAfericao(BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer, CdFuncionario As Integer) Implements IAbastecimentoDAL._baixarAbastecimentoComoAfericao
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._baixarAbastecimentoComoAfericaoSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        If CdFuncionario <> 0 Then
            With obCommand
                .Parameters.Add("@CdFuncionario", System.Data.SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns whether the pending check finds a row. Any row counts as True, even one whose first
    ''' column is NULL, because only Nothing leads to False.
    ''' </summary>
    Private Function IAbastecimentoDAL_verificaSeAbastecimentoEstaPendente(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer) As Boolean Implements IAbastecimentoDAL._verificaSeAbastecimentoEstaPendente
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._verificaSeAbastecimentoEstaPendenteSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        Try

            ' No matching row (ExecuteScalar gives Nothing) means the record is not pending.
            If obCommand.ExecuteScalar() Is Nothing Then
                Return False
            Else
                Return True
            End If

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Each of the four values is bound only when set: 0 for the two codes, Nothing or "" for the
    ''' TEF terminal identifier, and the DateTime default for DtVendaPOS, which is sent with its
    ''' time of day.
    ''' </summary>
    Private Sub IAbastecimentoDAL_atualizarAndamentoAbastecimentoParaVendaPOSAtual(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DsIdentificadorTerminalTEF As String, CdAbastecimento As Integer, DtVendaPOS As Date) Implements IAbastecimentoDAL._atualizarAndamentoAbastecimentoParaVendaPOSAtual
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._atualizarAndamentoAbastecimentoParaVendaPOSAtualSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DsIdentificadorTerminalTEF <> String.Empty Then
            With obCommand
                .Parameters.Add("@DsIdentificadorTerminalTEF", System.Data.SqlDbType.VarChar)
                .Parameters("@DsIdentificadorTerminalTEF").Value = DsIdentificadorTerminalTEF
            End With
        End If

        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        If DtVendaPOS <> Nothing Then
            With obCommand
                .Parameters.Add("@DtVendaPOS", System.Data.SqlDbType.DateTime)
                .Parameters("@DtVendaPOS").Value = DtVendaPOS
            End With
        End If

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns the scalar as Decimal through implicit conversion; no row gives Nothing and so 0D,
    ''' indistinguishable from a record whose total is zero.
    ''' </summary>
    Private Function IAbastecimentoDAL_obterValorTotalDoAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer) As Decimal Implements IAbastecimentoDAL._obterValorTotalDoAbastecimento
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand


        psSQL = AbastecimentoDALSQL._obterValorTotalDoAbastecimentoSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        Try


            Return obCommand.ExecuteScalar()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the statement for records whose POS handling was not completed, relative to DtAtual;
    ''' DtAtual is sent as DateTime with its time, and the DateTime default leaves it unbound.
    ''' </summary>
    Private Sub IAbastecimentoDAL_atualizarAndamentoAbastecimentoQueNaoForamCocluidoPOS(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtAtual As Date) Implements IAbastecimentoDAL._atualizarAndamentoAbastecimentoQueNaoForamCocluidoPOS
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._atualizarAndamentoAbastecimentoQueNaoForamCocluidoPOSSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtAtual <> Nothing Then
            With obCommand
                .Parameters.Add("@DtAtual", System.Data.SqlDbType.DateTime)
                .Parameters("@DtAtual").Value = DtAtual
            End With
        End If

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the employee code of one record as Integer. No row gives 0; a NULL value does not
    ''' convert to Integer and raises InvalidCastException through the generic Catch.
    ''' </summary>
    Private Function IAbastecimentoDAL_obterCdFuncionarioDoAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer) As Integer Implements IAbastecimentoDAL._obterCdFuncionarioDoAbastecimento
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand


        psSQL = AbastecimentoDALSQL._obterCdFuncionarioDoAbastecimentoSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        Try


            Return obCommand.ExecuteScalar()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the Kardex code stored on one record, with the same conversion rules as
    ''' obterCdFuncionarioDoAbastecimento: 0 for no row, an exception for NULL.
    ''' </summary>
    Private Function IAbastecimentoDAL_obterKardexDoAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer) As Integer Implements IAbastecimentoDAL._obterKardexDoAbastecimento
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand


        psSQL = AbastecimentoDALSQL._obterKardexDoAbastecimentoSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        Try


            Return obCommand.ExecuteScalar()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes the receipt number and receiving employee onto one record identified by the key pair.
    ''' Parameters are bound under nonzero tests, and the row count is not checked, so an unknown
    ''' key changes nothing silently.
    ''' </summary>
    Private Sub IAbastecimentoDAL_atualizarAbastecimentoComRecebimentoEFuncionarioRecebeu(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer, NoRecebimento As Integer, CdFuncionarioRecebeu As Integer) Implements IAbastecimentoDAL._atualizarAbastecimentoComRecebimentoEFuncionarioRecebeu
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._atualizarAbastecimentoComRecebimentoEFuncionarioRecebeuSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@NoRecebimento", System.Data.SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If
        If CdFuncionarioRecebeu <> 0 Then
            With obCommand
                .Parameters.Add("@CdFuncionarioRecebeu", System.Data.SqlDbType.Int)
                .Parameters("@CdFuncionarioRecebeu").Value = CdFuncionarioRecebeu
            End With
        End If
        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Looks up a record code on a nozzle by its start and end counter values. The counters are
    ''' passed as VarChar text rather than numbers, so they reach SQL Server in whatever format the
    ''' caller wrote them. No row gives Nothing, which CInt turns into 0.
    ''' </summary>
    Private Function IAbastecimentoDAL_obterCodigoAbastecimentoPeloEncerrante(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBico As Integer, NoEncerranteInicial As String, NoEncerranteFinal As String) As Integer Implements IAbastecimentoDAL._obterCodigoAbastecimentoPeloEncerrante
        Dim psSql As String
        Dim obCommand As System.Data.SqlClient.SqlCommand


        psSql = AbastecimentoDALSQL._obterCodigoAbastecimentoPeloEncerranteSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))


        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdBico <> 0 Then
            With obCommand
                .Parameters.Add("@CdBico", System.Data.SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        ' A VarChar parameter added without a size has its length inferred by SqlClient from the
        ' value.
        If NoEncerranteInicial <> String.Empty Then
            With obCommand
                .Parameters.Add("@NoEncerranteInicial", System.Data.SqlDbType.VarChar)
                .Parameters("@NoEncerranteInicial").Value = NoEncerranteInicial
            End With
        End If

        If NoEncerranteFinal <> String.Empty Then
            With obCommand
                .Parameters.Add("@NoEncerranteFinal", System.Data.SqlDbType.VarChar)
                .Parameters("@NoEncerranteFinal").Value = NoEncerranteFinal
            End With
        End If

        Try
            Return CInt(obCommand.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' No parameters are bound here: CdPessoaUsuaria and DsListaAbastecimento reach the database
    ''' only inside the SQL text that the builder returns. The reader is returned open for the
    ''' caller to close.
    ''' </summary>
    Private Function IAbastecimentoDAL_obterAbatecimentoQueForamBaixadoComoAfericao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DsListaAbastecimento As String) As Data.Common.DbDataReader Implements IAbastecimentoDAL._obterAbatecimentoQueForamBaixadoComoAfericao
        Dim psSql As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim dr As System.Data.SqlClient.SqlDataReader


        psSql = AbastecimentoDALSQL._obterAbatecimentoQueForamBaixadoComoAfericaoSQL(CdPessoaUsuaria, DsListaAbastecimento)

        obCommand = New System.Data.SqlClient.SqlCommand(psSql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))


        Try
            dr = obCommand.ExecuteReader()
            Return dr
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sets or clears the mark of one record. All three values are always bound; IcMarcar goes as a
    ''' Bit, so True is sent as 1 and False as 0.
    ''' </summary>
    Private Sub IAbastecimentoDAL_marcarOuDesmarcarAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer, IcMarcar As Boolean) Implements IAbastecimentoDAL._marcarOuDesmarcarAbastecimento
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._marcarOuDesmarcarAbastecimentoSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With obCommand
            .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With obCommand
            .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
            .Parameters("@CdAbastecimento").Value = CdAbastecimento
        End With

        With obCommand
            .Parameters.Add("@IcMarcar", System.Data.SqlDbType.Bit)
            .Parameters("@IcMarcar").Value = IcMarcar
        End With

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs _desmarcarTodosAbastecimentoDoNmComputadorSQL for one user and computer name. Both
    ''' values are bound as given with no empty check, so the name is sent exactly as passed.
    ''' </summary>
    Private Sub IAbastecimentoDAL_desmarcarTodosAbastecimentoDoNmComputador(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NmComputadorMarcou As String) Implements IAbastecimentoDAL._desmarcarTodosAbastecimentoDoNmComputador
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._desmarcarTodosAbastecimentoDoNmComputadorSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With obCommand
            .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With obCommand
            .Parameters.Add("@NmComputadorMarcou", System.Data.SqlDbType.VarChar)
            .Parameters("@NmComputadorMarcou").Value = NmComputadorMarcou
        End With

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds the computer name as NULL when it is Nothing or "" (VB treats both as equal here), so
    ''' passing an empty name stores NULL if the SQL assigns the column from this parameter.
    ''' </summary>
    Private Sub IAbastecimentoDAL_marcarOuDesmarcarAbastecimentoComNmComputador(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer, NmComputadorMarcou As String) Implements IAbastecimentoDAL._marcarOuDesmarcarAbastecimentoComNmComputador
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._marcarOuDesmarcarAbastecimentoComNmComputadorSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With obCommand
            .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With obCommand
            .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
            .Parameters("@CdAbastecimento").Value = CdAbastecimento
        End With

        With obCommand
            .Parameters.Add("@NmComputadorMarcou", System.Data.SqlDbType.VarChar)
            If NmComputadorMarcou <> String.Empty Then
                .Parameters("@NmComputadorMarcou").Value = NmComputadorMarcou
            Else
                .Parameters("@NmComputadorMarcou").Value = Convert.DBNull
            End If
        End With

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    Private Function IAbastecimentoDAL_consultarChecksumDaTabelaDeAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NmComputadorMarcou As String, CdFuncionarioCaixa As Integer, CdFuncionarioAbasteceu As Integer, CdBico As Integer) As Long Implements IAbastecimentoDAL._consultarChecksumDaTabelaDeAbastecimento
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand


        psSQL = AbastecimentoDALSQL._consultarChecksumDaTabelaDeAbastecimento(CdFuncionarioCaixa, CdFuncionarioAbasteceu, CdBico)

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))


        With obCommand
            .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With obCommand
            .Parameters.Add("@NmComputadorMarcou", System.Data.SqlDbType.VarChar)
            .Parameters("@NmComputadorMarcou").Value = NmComputadorMarcou
        End With


        If CdFuncionarioCaixa <> 0 Then
            With obCommand
                .Parameters.Add("@CdFuncionarioCaixa", System.Data.SqlDbType.Int)
                .Parameters("@CdFuncionarioCaixa").Value = CdFuncionarioCaixa

            End With
        End If

        If CdFuncionarioAbasteceu <> 0 Then
            With obCommand
                .Parameters.Add("@CdFuncionarioAbasteceu", System.Data.SqlDbType.Int)
                .Parameters("@CdFuncionarioAbasteceu").Value = CdFuncionarioAbasteceu

            End With
        End If

        If CdBico <> 0 Then
            With obCommand
                .Parameters.Add("@CdBico", System.Data.SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico

            End With
        End If

        Try
            Return obCommand.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs a repair statement for one user; the user code is always bound, even when 0, and the
    ''' number of rows changed is not reported.
    ''' </summary>
    Private Sub IAbastecimentoDAL_corrigirAbastecimentoBaixadoQueContinuarPendente(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) Implements IAbastecimentoDAL._corrigirAbastecimentoBaixadoQueContinuarPendente
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._corrigirAbastecimentoBaixadoQueContinuarPendenteSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With obCommand
            .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs _corrigeAbastecimentoBaixadoQueNaoEstaNemEmNotaENemEmCupomSQL for one user and cash
    ''' register; both values are always bound, so 0 is sent as 0.
    ''' </summary>
    Private Sub IAbastecimentoDAL_corrigeAbastecimentoBaixadoQueNaoEstaNemEmNotaENemEmCupom(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) Implements IAbastecimentoDAL._corrigeAbastecimentoBaixadoQueNaoEstaNemEmNotaENemEmCupom
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._corrigeAbastecimentoBaixadoQueNaoEstaNemEmNotaENemEmCupomSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With obCommand
            .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With obCommand
            .Parameters.Add("@CdCaixa", System.Data.SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as the previous repair: user and cash register always bound, statement text from
    ''' _corrigeAbastecimentoBaixadoComoPendente.
    ''' </summary>
    Private Sub IAbastecimentoDAL_corrigeAbastecimentoBaixadoComoPendente(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) Implements IAbastecimentoDAL._corrigeAbastecimentoBaixadoComoPendente
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._corrigeAbastecimentoBaixadoComoPendente()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With obCommand
            .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With obCommand
            .Parameters.Add("@CdCaixa", System.Data.SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Returns the pending value for a user and cash register as Decimal. Both codes are always
    ''' bound; no row gives 0D.
    ''' </summary>
    Private Function IAbastecimentoDAL_valorAbastecimentoPendente(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) As Decimal Implements IAbastecimentoDAL._valorAbastecimentoPendente
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._valorAbastecimentoPendenteSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With obCommand
            .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With obCommand
            .Parameters.Add("@CdCaixa", System.Data.SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            Return obCommand.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the Integer code the query finds for an RFID identifier. The identifier is always
    ''' bound, even when empty, and no row gives 0.
    ''' </summary>
    Private Function IAbastecimentoDAL_obterClienteFidelidadeNoAbastecimento(ByRef BDados As BancoDeDados, DsIdentificadorRfidCliente As String) As Integer Implements IAbastecimentoDAL._obterClienteFidelidadeNoAbastecimento
        Dim psSql As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSql = AbastecimentoDALSQL._obterClienteFidelidadeNoAbastecimentoSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        With obCommand
            .Parameters.Add("@DsIdentificadorRfidCliente", System.Data.SqlDbType.VarChar)
            .Parameters("@DsIdentificadorRfidCliente").Value = DsIdentificadorRfidCliente
        End With

        Try
            Return obCommand.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns a Double for a user, nozzle and day. DtVerificacao is sent as Date, so any time part
    ''' is ignored; no row gives 0.0.
    ''' </summary>
    Private Function IAbastecimentoDAL_encerranteAnteriorAoDia(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBico As Integer, DtVerificacao As Date) As Double Implements IAbastecimentoDAL._encerranteAnteriorAoDia
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand


        psSQL = AbastecimentoDALSQL._encerranteAnteriorAoDiaSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdBico <> 0 Then
            With obCommand
                .Parameters.Add("@CdBico", System.Data.SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If DtVerificacao <> Nothing Then
            With obCommand
                .Parameters.Add("@DtVerificacao", SqlDbType.Date)
                .Parameters("@DtVerificacao").Value = DtVerificacao
            End With
        End If

        Try
            Return obCommand.ExecuteScalar
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader for one nozzle's records on a day. The nozzle is identified by the
    ''' DeEnderecoLogicoBico text rather than CdBico, and the date is sent as DateTime with its
    ''' time, unlike encerranteAnteriorAoDia which sends a Date.
    ''' </summary>
    Private Function IAbastecimentoDAL_abastecimentosDoBicoNoDia(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DeEnderecoLogicoBico As String, DtVerificacao As Date) As Data.Common.DbDataReader Implements IAbastecimentoDAL._abastecimentosDoBicoNoDia
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader


        psSQL = AbastecimentoDALSQL._abastecimentosDoBicoNoDiaSQL

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))


        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DeEnderecoLogicoBico <> String.Empty Then
            With obCommand
                .Parameters.Add("@DeEnderecoLogicoBico", System.Data.SqlDbType.VarChar)
                .Parameters("@DeEnderecoLogicoBico").Value = DeEnderecoLogicoBico
            End With
        End If
        If DtVerificacao <> Nothing Then
            With obCommand
                .Parameters.Add("@DtVerificacao", System.Data.SqlDbType.DateTime)
                .Parameters("@DtVerificacao").Value = DtVerificacao
            End With
        End If

        Try
            dr = obCommand.ExecuteReader()

            Return dr

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader from _baixaAbastecimentoDuplicidadeSQL for a user and closing day.
    ''' DtFechamento is sent as Date, so its time is dropped, and the caller must read and close the
    ''' reader.
    ''' </summary>
    Private Function IAbastecimentoDAL_baixaAbastecimentoDuplicidade(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtFechamento As Date) As Data.Common.DbDataReader Implements IAbastecimentoDAL._baixaAbastecimentoDuplicidade
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim dr As System.Data.SqlClient.SqlDataReader

        psSQL = AbastecimentoDALSQL._baixaAbastecimentoDuplicidadeSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtFechamento <> Nothing Then
            With obCommand
                .Parameters.Add("@DtFechamento", System.Data.SqlDbType.Date)
                .Parameters("@DtFechamento").Value = DtFechamento
            End With
        End If

        Try
            dr = obCommand.ExecuteReader()
            Return dr
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub IAbastecimentoDAL_seExistirAbastecimentoPendenteQueFoiEmitidoCupomMudaParaBaixado(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) Implements IAbastecimentoDAL._seExistirAbastecimentoPendenteQueFoiEmitidoCupomMudaParaBaixado
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._seExistirAbastecimentoPendenteQueFoiEmitidoCupomMudaParaBaixadoSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            obCommand.ExecuteNonQuery()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns a Decimal scalar for a user and DtLmc day; DtLmc is sent as Date and no row converts
    ''' to 0D.
    ''' </summary>
    Private Function IAbastecimentoDAL_quantidadeAbastecimentoPendente(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtLmc As Date) As Decimal Implements IAbastecimentoDAL._quantidadeAbastecimentoPendente
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand


        psSQL = AbastecimentoDALSQL.QuantidadeAbastecimentoPendenteSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtLmc <> Nothing Then
            With obCommand
                .Parameters.Add("@DtLmc", System.Data.SqlDbType.Date)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If

        Try
            Return obCommand.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader for a nozzle, product and DtLmc day; each filter is bound only when
    ''' set, and the date goes as Date without its time.
    ''' </summary>
    Private Function IAbastecimentoDAL_vendaDoBicoNoDia(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBico As Integer, CdProduto As Integer, DtLmc As Date) As Data.Common.DbDataReader Implements IAbastecimentoDAL._vendaDoBicoNoDia
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader

        psSQL = AbastecimentoDALSQL._vendaDoBicoNoDiaSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdBico <> 0 Then
            With obCommand
                .Parameters.Add("@CdBico", System.Data.SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If CdProduto <> 0 Then
            With obCommand
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If DtLmc <> Nothing Then
            With obCommand
                .Parameters.Add("@DtLmc", System.Data.SqlDbType.Date)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If

        Try
            dr = obCommand.ExecuteReader()

            Return dr

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a Decimal scalar for a nozzle and DtLmc day; no row converts to 0D, while a NULL
    ''' value fails the conversion.
    ''' </summary>
    Private Function IAbastecimentoDAL_somaDasAfericoesDoBicoNoDia(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBico As Integer, DtLmc As Date) As Decimal Implements IAbastecimentoDAL._somaDasAfericoesDoBicoNoDia
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand


        psSQL = AbastecimentoDALSQL._somaDasAfericoesDoBicoNoDiaSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdBico <> 0 Then
            With obCommand
                .Parameters.Add("@CdBico", System.Data.SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If DtLmc <> Nothing Then
            With obCommand
                .Parameters.Add("@DtLmc", System.Data.SqlDbType.Date)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If

        Try
            Return obCommand.ExecuteScalar()
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a Decimal scalar for a nozzle, product and day. Parameters are added product before
    ''' nozzle, which does not matter because SqlClient matches text-command parameters by name.
    ''' </summary>
    Private Function IAbastecimentoDAL_somaDasVendasDoBicoNoDia(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBico As Integer, CdProduto As Integer, DtLmc As Date) As Decimal Implements IAbastecimentoDAL._somaDasVendasDoBicoNoDia
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._somaDasVendasDoBicoNoDiaSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With obCommand
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If CdBico <> 0 Then
            With obCommand
                .Parameters.Add("@CdBico", System.Data.SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If DtLmc <> Nothing Then
            With obCommand
                .Parameters.Add("@DtLmc", System.Data.SqlDbType.Date)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If

        Try
            Dim decRetorno As Decimal
            ' The scalar is converted implicitly to Decimal; Nothing becomes 0D.
            decRetorno = obCommand.ExecuteScalar

            Return decRetorno
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader of price rows for a product on the DtLmc day; the product is bound
    ''' only when nonzero.
    ''' </summary>
    Private Function IAbastecimentoDAL_precosCombustivel(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer, DtLmc As Date) As Data.Common.DbDataReader Implements IAbastecimentoDAL._precosCombustivel
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader

        psSQL = AbastecimentoDALSQL._precosCombustivelSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With obCommand
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        If DtLmc <> Nothing Then
            With obCommand
                .Parameters.Add("@DtLmc", System.Data.SqlDbType.Date)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If

        Try
            dr = obCommand.ExecuteReader

            Return dr

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader for a product's amounts on the DtLmc day, sent as Date without its
    ''' time.
    ''' </summary>
    Private Function IAbastecimentoDAL_somaDosValoresVendidosDoProdutoNoDiaEmMoeda(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer, DtLmc As Date) As Data.Common.DbDataReader Implements IAbastecimentoDAL._somaDosValoresVendidosDoProdutoNoDiaEmMoeda
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader

        psSQL = AbastecimentoDALSQL._somaDosValoresVendidosDoProdutoNoDiaEmMoedaSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With obCommand
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        If DtLmc <> Nothing Then
            With obCommand
                .Parameters.Add("@DtLmc", System.Data.SqlDbType.Date)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If
        Try
            dr = obCommand.ExecuteReader

            Return dr

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over a month-to-date range ending at DtLmc. Both bounds are skipped
    ''' when DtLmc is unset.
    ''' </summary>
    Private Function IAbastecimentoDAL_somaDosValoresVendidosDoProdutoNoMesEmMoeda(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer, DtLmc As Date) As Data.Common.DbDataReader Implements IAbastecimentoDAL._somaDosValoresVendidosDoProdutoNoMesEmMoeda
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader

        psSQL = AbastecimentoDALSQL._somaDosValoresVendidosDoProdutoNoMesEmMoedaSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With obCommand
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        If DtLmc <> Nothing Then
            With obCommand
                .Parameters.Add("@DtInicial", System.Data.SqlDbType.Date)
                ' @DtInicial is the first day of DtLmc's month and @DtFinal is DtLmc itself, so
                ' DtLmc 17 March gives 1 March to 17 March, and DtLmc on the 1st gives a one-day
                ' range; both go as Date.
                obCommand.Parameters("@DtInicial").Value = New DateTime(DtLmc.Year, DtLmc.Month, 1)

            End With
        End If
        If DtLmc <> Nothing Then
            With obCommand
                .Parameters.Add("@DtFinal", System.Data.SqlDbType.Date)
                .Parameters("@DtFinal").Value = DtLmc
            End With
        End If

        Try
            dr = obCommand.ExecuteReader

            Return dr

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the VlUnitTabela of one record as Decimal; no row gives 0D, and a NULL value fails
    ''' the conversion.
    ''' </summary>
    Private Function IAbastecimentoDAL_obterVlUnitTabelaNoAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer) As Decimal Implements IAbastecimentoDAL._obterVlUnitTabelaNoAbastecimento
        Dim psSql As String
        Dim obCommand As System.Data.SqlClient.SqlCommand


        psSql = AbastecimentoDALSQL._obterVlUnitTabelaNoAbastecimentoSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With obCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdAbastecimento <> 0 Then
            With obCommand
                .Parameters.Add("@CdAbastecimento", System.Data.SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If
        Try


            Return obCommand.ExecuteScalar()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(obCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region

#Region "Comandos Auxiliares"

    ''' <summary>
    ''' Builds the insert command with every column parameter declared but no value; incluir fills
    ''' all of them, and a name used there but missing here makes the indexer throw. For VarChar the
    ''' declared size matters, because SqlClient cuts longer strings to it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._consultarSQLInsert()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(conexao, SqlClient.SqlConnection))

        ' The size argument is ignored for fixed-size types such as Int, Bit, Float and DateTime;
        ' the last argument names a source column, which only a data adapter uses.
        obCommand.Parameters.Add("@Cd_Abastecimento", System.Data.SqlDbType.Int, 10, "Cd_Abastecimento")
        obCommand.Parameters.Add("@Cd_Agencia", System.Data.SqlDbType.Int, 10, "Cd_Agencia")
        obCommand.Parameters.Add("@Cd_Banco", System.Data.SqlDbType.Int, 10, "Cd_Banco")
        obCommand.Parameters.Add("@Cd_Bico", System.Data.SqlDbType.Int, 10, "Cd_Bico")
        obCommand.Parameters.Add("@Cd_Caixa", System.Data.SqlDbType.Int, 10, "Cd_Caixa")
        obCommand.Parameters.Add("@Cd_Cmc7", System.Data.SqlDbType.VarChar, 30, "Cd_Cmc7")
        obCommand.Parameters.Add("@Cd_Conta", System.Data.SqlDbType.VarChar, 20, "Cd_Conta")
        obCommand.Parameters.Add("@Cd_FuncionarioAbasteceu", System.Data.SqlDbType.Int, 10, "Cd_FuncionarioAbasteceu")
        obCommand.Parameters.Add("@Cd_FuncionarioFezAfericao", System.Data.SqlDbType.Int, 10, "Cd_FuncionarioFezAfericao")
        obCommand.Parameters.Add("@Cd_Kardex", System.Data.SqlDbType.Int, 10, "Cd_Kardex")
        obCommand.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        obCommand.Parameters.Add("@Cd_Produto", System.Data.SqlDbType.Int, 10, "Cd_Produto")
        obCommand.Parameters.Add("@Cd_SisTubulacao", System.Data.SqlDbType.Int, 10, "Cd_SisTubulacao")
        obCommand.Parameters.Add("@Cd_Veiculo", System.Data.SqlDbType.VarChar, 8, "Cd_Veiculo")
        ' A 2-character limit: a 3-character value is sent as its first 2 characters rather than
        ' raising an error.
        obCommand.Parameters.Add("@De_EnderecoLogicoBico", System.Data.SqlDbType.VarChar, 2, "De_EnderecoLogicoBico")
        obCommand.Parameters.Add("@Ds_IdentificadorCartao", System.Data.SqlDbType.VarChar, 16, "Ds_IdentificadorCartao")
        obCommand.Parameters.Add("@Ds_PosicaoDosDadosDeIdentificacao", System.Data.SqlDbType.VarChar, 4, "Ds_PosicaoDosDadosDeIdentificacao")
        obCommand.Parameters.Add("@Dt_Termino", System.Data.SqlDbType.DateTime, 10, "Dt_Termino")
        obCommand.Parameters.Add("@Fl_TipoPedidoFeitoAutomacao", System.Data.SqlDbType.Int, 10, "Fl_TipoPedidoFeitoAutomacao")
        obCommand.Parameters.Add("@Ic_Afericao", System.Data.SqlDbType.Bit, 6, "Ic_Afericao")
        obCommand.Parameters.Add("@Ic_BaixaAutomatica", System.Data.SqlDbType.Bit, 6, "Ic_BaixaAutomatica")
        obCommand.Parameters.Add("@Ic_Baixado", System.Data.SqlDbType.Bit, 6, "Ic_Baixado")
        obCommand.Parameters.Add("@Ic_Marcado", System.Data.SqlDbType.Bit, 6, "Ic_Marcado")
        obCommand.Parameters.Add("@Ic_Acertado", System.Data.SqlDbType.Bit, 6, "Ic_Acertado")
        obCommand.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        obCommand.Parameters.Add("@Nm_IdDocumento", System.Data.SqlDbType.VarChar, 20, "Nm_IdDocumento")
        obCommand.Parameters.Add("@No_AcertoAbastecimento", System.Data.SqlDbType.Int, 10, "No_AcertoAbastecimento")
        obCommand.Parameters.Add("@No_Bomba", System.Data.SqlDbType.Int, 10, "No_Bomba")
        obCommand.Parameters.Add("@No_ChecksumPAF", System.Data.SqlDbType.Int, 10, "No_ChecksumPAF")
        obCommand.Parameters.Add("@No_Contador", System.Data.SqlDbType.Int, 10, "No_Contador")
        obCommand.Parameters.Add("@No_EncerranteFechamento", System.Data.SqlDbType.Float, 15, "No_EncerranteFechamento")
        obCommand.Parameters.Add("@No_EncerranteInicial", System.Data.SqlDbType.Float, 15, "No_EncerranteInicial")
        obCommand.Parameters.Add("@No_Hodometro", System.Data.SqlDbType.Int, 10, "No_Hodometro")
        obCommand.Parameters.Add("@No_Mangueira", System.Data.SqlDbType.Int, 10, "No_Mangueira")
        obCommand.Parameters.Add("@No_SequenciaDeEncerrante", System.Data.SqlDbType.Int, 10, "No_SequenciaDeEncerrante")
        obCommand.Parameters.Add("@No_Tanque", System.Data.SqlDbType.Int, 10, "No_Tanque")
        obCommand.Parameters.Add("@No_TipoPagamento", System.Data.SqlDbType.Int, 10, "No_TipoPagamento")
        obCommand.Parameters.Add("@No_TipoVencimento", System.Data.SqlDbType.Int, 10, "No_TipoVencimento")
        obCommand.Parameters.Add("@Qt_Litros", System.Data.SqlDbType.Float, 15, "Qt_Litros")
        obCommand.Parameters.Add("@Qt_LitrosAutomacao", System.Data.SqlDbType.Float, 15, "Qt_LitrosAutomacao")
        obCommand.Parameters.Add("@Qt_TempoSegundos", System.Data.SqlDbType.Int, 10, "Qt_TempoSegundos")
        obCommand.Parameters.Add("@Tp_OrigemRegistro", System.Data.SqlDbType.Int, 10, "Tp_OrigemRegistro")
        obCommand.Parameters.Add("@Tx_DescontoAbastecimento", System.Data.SqlDbType.Decimal, 15, "Tx_DescontoAbastecimento")
        obCommand.Parameters.Add("@Vl_Preco", System.Data.SqlDbType.Decimal, 15, "Vl_Preco")
        obCommand.Parameters.Add("@Vl_Total", System.Data.SqlDbType.Decimal, 15, "Vl_Total")
        obCommand.Parameters.Add("@Cd_CaixaOrigem", System.Data.SqlDbType.Int, 10, "Cd_CaixaOrigem")
        obCommand.Parameters.Add("@Ic_MarcadoPOS", System.Data.SqlDbType.Bit, 5, "Ic_MarcadoPOS")
        obCommand.Parameters.Add("@Dt_TimeOutMarcadoPOS", System.Data.SqlDbType.DateTime, 15, "Dt_TimeOutMarcadoPOS")
        obCommand.Parameters.Add("@Cd_FuncionarioRecebeu", System.Data.SqlDbType.Int, 10, "Cd_FuncionarioRecebeu")
        obCommand.Parameters.Add("@Ds_IdentificadorTerminalTEF", System.Data.SqlDbType.VarChar, 20, "Ds_IdentificadorTerminalTEF")
        obCommand.Parameters.Add("@No_Recebimento", System.Data.SqlDbType.Int, 10, "No_Recebimento")
        obCommand.Parameters.Add("@Nm_ComputadorMarcou", System.Data.SqlDbType.VarChar, 50, "Nm_ComputadorMarcou")
        obCommand.Parameters.Add("@Dt_Afericao", System.Data.SqlDbType.DateTime, 15, "Dt_Afericao")
        obCommand.Parameters.Add("@Cd_DesbloqueioBico", System.Data.SqlDbType.Int, 10, "Cd_DesbloqueioBico")
        obCommand.Parameters.Add("@Ds_IdentificadorRfidCliente", System.Data.SqlDbType.VarChar, 16, "Ds_IdentificadorRfidCliente")
        obCommand.Parameters.Add("@Cd_ClienteFidelidade", System.Data.SqlDbType.Int, 10, "Cd_ClienteFidelidade")
        obCommand.Parameters.Add("@Vl_UnitTabela", System.Data.SqlDbType.Decimal, 15, "Vl_UnitTabela")
        Return obCommand
    End Function

    ''' <summary>
    ''' Declares the same parameter list as the insert factory; both lists must stay in step with
    ''' the names incluir and alterar fill, and any column added to one needs adding to the other.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._consultarSQLUpdate()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(conexao, SqlClient.SqlConnection))

        obCommand.Parameters.Add("@Cd_Abastecimento", System.Data.SqlDbType.Int, 10, "Cd_Abastecimento")
        obCommand.Parameters.Add("@Cd_Agencia", System.Data.SqlDbType.Int, 10, "Cd_Agencia")
        obCommand.Parameters.Add("@Cd_Banco", System.Data.SqlDbType.Int, 10, "Cd_Banco")
        obCommand.Parameters.Add("@Cd_Bico", System.Data.SqlDbType.Int, 10, "Cd_Bico")
        obCommand.Parameters.Add("@Cd_Caixa", System.Data.SqlDbType.Int, 10, "Cd_Caixa")
        obCommand.Parameters.Add("@Cd_Cmc7", System.Data.SqlDbType.VarChar, 30, "Cd_Cmc7")
        obCommand.Parameters.Add("@Cd_Conta", System.Data.SqlDbType.VarChar, 20, "Cd_Conta")
        obCommand.Parameters.Add("@Cd_FuncionarioAbasteceu", System.Data.SqlDbType.Int, 10, "Cd_FuncionarioAbasteceu")
        obCommand.Parameters.Add("@Cd_FuncionarioFezAfericao", System.Data.SqlDbType.Int, 10, "Cd_FuncionarioFezAfericao")
        obCommand.Parameters.Add("@Cd_Kardex", System.Data.SqlDbType.Int, 10, "Cd_Kardex")
        obCommand.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        obCommand.Parameters.Add("@Cd_Produto", System.Data.SqlDbType.Int, 10, "Cd_Produto")
        obCommand.Parameters.Add("@Cd_SisTubulacao", System.Data.SqlDbType.Int, 10, "Cd_SisTubulacao")
        obCommand.Parameters.Add("@Cd_Veiculo", System.Data.SqlDbType.VarChar, 8, "Cd_Veiculo")
        obCommand.Parameters.Add("@De_EnderecoLogicoBico", System.Data.SqlDbType.VarChar, 2, "De_EnderecoLogicoBico")
        obCommand.Parameters.Add("@Ds_IdentificadorCartao", System.Data.SqlDbType.VarChar, 16, "Ds_IdentificadorCartao")
        obCommand.Parameters.Add("@Ds_PosicaoDosDadosDeIdentificacao", System.Data.SqlDbType.VarChar, 4, "Ds_PosicaoDosDadosDeIdentificacao")
        obCommand.Parameters.Add("@Dt_Termino", System.Data.SqlDbType.DateTime, 10, "Dt_Termino")
        obCommand.Parameters.Add("@Fl_TipoPedidoFeitoAutomacao", System.Data.SqlDbType.Int, 10, "Fl_TipoPedidoFeitoAutomacao")
        obCommand.Parameters.Add("@Ic_Afericao", System.Data.SqlDbType.Bit, 6, "Ic_Afericao")
        obCommand.Parameters.Add("@Ic_BaixaAutomatica", System.Data.SqlDbType.Bit, 6, "Ic_BaixaAutomatica")
        obCommand.Parameters.Add("@Ic_Baixado", System.Data.SqlDbType.Bit, 6, "Ic_Baixado")
        obCommand.Parameters.Add("@Ic_Marcado", System.Data.SqlDbType.Bit, 6, "Ic_Marcado")
        obCommand.Parameters.Add("@Ic_Acertado", System.Data.SqlDbType.Bit, 6, "Ic_Acertado")
        obCommand.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        obCommand.Parameters.Add("@Nm_IdDocumento", System.Data.SqlDbType.VarChar, 20, "Nm_IdDocumento")
        obCommand.Parameters.Add("@No_AcertoAbastecimento", System.Data.SqlDbType.Int, 10, "No_AcertoAbastecimento")
        obCommand.Parameters.Add("@No_Bomba", System.Data.SqlDbType.Int, 10, "No_Bomba")
        obCommand.Parameters.Add("@No_ChecksumPAF", System.Data.SqlDbType.Int, 10, "No_ChecksumPAF")
        obCommand.Parameters.Add("@No_Contador", System.Data.SqlDbType.Int, 10, "No_Contador")
        obCommand.Parameters.Add("@No_EncerranteFechamento", System.Data.SqlDbType.Float, 15, "No_EncerranteFechamento")
        obCommand.Parameters.Add("@No_EncerranteInicial", System.Data.SqlDbType.Float, 15, "No_EncerranteInicial")
        obCommand.Parameters.Add("@No_Hodometro", System.Data.SqlDbType.Int, 10, "No_Hodometro")
        obCommand.Parameters.Add("@No_Mangueira", System.Data.SqlDbType.Int, 10, "No_Mangueira")
        obCommand.Parameters.Add("@No_SequenciaDeEncerrante", System.Data.SqlDbType.Int, 10, "No_SequenciaDeEncerrante")
        obCommand.Parameters.Add("@No_Tanque", System.Data.SqlDbType.Int, 10, "No_Tanque")
        obCommand.Parameters.Add("@No_TipoPagamento", System.Data.SqlDbType.Int, 10, "No_TipoPagamento")
        obCommand.Parameters.Add("@No_TipoVencimento", System.Data.SqlDbType.Int, 10, "No_TipoVencimento")
        obCommand.Parameters.Add("@Qt_Litros", System.Data.SqlDbType.Float, 15, "Qt_Litros")
        obCommand.Parameters.Add("@Qt_LitrosAutomacao", System.Data.SqlDbType.Float, 15, "Qt_LitrosAutomacao")
        obCommand.Parameters.Add("@Qt_TempoSegundos", System.Data.SqlDbType.Int, 10, "Qt_TempoSegundos")
        obCommand.Parameters.Add("@Tp_OrigemRegistro", System.Data.SqlDbType.Int, 10, "Tp_OrigemRegistro")
        obCommand.Parameters.Add("@Tx_DescontoAbastecimento", System.Data.SqlDbType.Decimal, 15, "Tx_DescontoAbastecimento")
        obCommand.Parameters.Add("@Vl_Preco", System.Data.SqlDbType.Decimal, 15, "Vl_Preco")
        obCommand.Parameters.Add("@Vl_Total", System.Data.SqlDbType.Decimal, 15, "Vl_Total")
        obCommand.Parameters.Add("@Cd_CaixaOrigem", System.Data.SqlDbType.Int, 10, "Cd_CaixaOrigem")
        obCommand.Parameters.Add("@Ic_MarcadoPOS", System.Data.SqlDbType.Bit, 5, "Ic_MarcadoPOS")
        obCommand.Parameters.Add("@Dt_TimeOutMarcadoPOS", System.Data.SqlDbType.DateTime, 15, "Dt_TimeOutMarcadoPOS")
        obCommand.Parameters.Add("@Cd_FuncionarioRecebeu", System.Data.SqlDbType.Int, 10, "Cd_FuncionarioRecebeu")
        obCommand.Parameters.Add("@Ds_IdentificadorTerminalTEF", System.Data.SqlDbType.VarChar, 20, "Ds_IdentificadorTerminalTEF")
        obCommand.Parameters.Add("@No_Recebimento", System.Data.SqlDbType.Int, 10, "No_Recebimento")
        obCommand.Parameters.Add("@Nm_ComputadorMarcou", System.Data.SqlDbType.VarChar, 50, "Nm_ComputadorMarcou")
        obCommand.Parameters.Add("@Dt_Afericao", System.Data.SqlDbType.DateTime, 15, "Dt_Afericao")
        obCommand.Parameters.Add("@Cd_DesbloqueioBico", System.Data.SqlDbType.Int, 10, "Cd_DesbloqueioBico")
        obCommand.Parameters.Add("@Ds_IdentificadorRfidCliente", System.Data.SqlDbType.VarChar, 16, "Ds_IdentificadorRfidCliente")
        obCommand.Parameters.Add("@Cd_ClienteFidelidade", System.Data.SqlDbType.Int, 10, "Cd_ClienteFidelidade")
        obCommand.Parameters.Add("@Vl_UnitTabela", System.Data.SqlDbType.Decimal, 15, "Vl_UnitTabela")
        Return obCommand
    End Function

    ''' <summary>
    ''' Declares only the key pair for the delete statement; excluir assigns their values after
    ''' creating the command.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbCommand
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._consultarSQLDelete()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(conexao, SqlClient.SqlConnection))

        obCommand.Parameters.Add("@Cd_Abastecimento", System.Data.SqlDbType.Int, 10, "Cd_Abastecimento")
        obCommand.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return obCommand
    End Function


    ''' <summary>
    ''' Declares the key pair for the per-record checksum statement; atualizarCheckSumDeRegistroPAF
    ''' assigns the values, turning 0 into NULL.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(conexao, SqlClient.SqlConnection))

        obCommand.Parameters.Add("@Cd_Abastecimento", System.Data.SqlDbType.Int, 10, "Cd_Abastecimento")

        obCommand.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return obCommand
    End Function

    ''' <summary>
    ''' The table-wide checksum statement takes no parameters, so the command is returned exactly as
    ''' built from the SQL text.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim psSQL As String
        Dim obCommand As System.Data.SqlClient.SqlCommand

        psSQL = AbastecimentoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        obCommand = New System.Data.SqlClient.SqlCommand(psSQL, DirectCast(conexao, SqlClient.SqlConnection))

        Return obCommand
    End Function

#End Region

End Class
