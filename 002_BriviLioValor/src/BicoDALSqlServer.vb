' Gives the bico records a SQL Server data layer: each public method takes the connection held by
' the BancoDeDados it receives, gets its SQL text from BicoDALSQL, binds typed SqlClient
' parameters and runs the command as a reader, a scalar or a non-query. No fields are kept, so
' every call builds a fresh SqlCommand and nothing carries over between calls. Inserts, updates,
' deletes and some status writes use private builder functions that declare the whole parameter
' list first; the public method then fills the values by name, turning zero, empty or missing
' values into DBNull. Any SqlException from execution is rethrown as an ExecuteSqlException built
' from MergeSqlEParametro, the command and the original error.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor
''' <summary>
''' None of the methods opens, closes or disposes the connection in BDados.Conexao, so it must
''' already be open before any call, and a caller that holds a reader returned here keeps that
''' connection busy until it closes the reader.
''' </summary>
Public Class BicoDALSqlServer
    Implements IBicoDAL

    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBico As Byte = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdBomba As Integer = 0, Optional ByVal NmProduto As String = "", Optional ByVal NoTipoControleResponsabilidade As Integer = 0, Optional IcBicoAtivo As Integer = -1) As System.Data.Common.DbDataReader Implements IBicoDAL._consultar
        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        Dim rdrDataReader As SqlDataReader

        ' The text is built per call from the filter values, so a filter that is added here also
        ' has to be added to the SQL builder with the same placeholder name.
        strSQL = BicoDALSQL._consultarSQLSelect(CdBico, CdPessoaUsuaria, CdBomba, NmProduto, NoTipoControleResponsabilidade, IcBicoAtivo)

        ' The command is bound to the connection from BDados; nothing here opens it, so
        ' ExecuteReader fails if that connection is closed.
        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' CdBico is a Byte, so only codes 0 to 255 can be asked for through this method, while
        ' other methods take Integer codes; it widens without loss into the Int parameter. Zero,
        ' which is also what Optional ... = Nothing gives a Byte, means no filter.
        If CdBico <> 0 Then
            With cmdCommand
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        ' Nothing on an Integer is 0, so the default leaves this filter off; any other value,
        ' negative ones included, is bound.
        If CdPessoaUsuaria <> 0 Then
            With cmdCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        ' Same zero-means-absent rule as the other numeric filters; a pump code of 0 cannot be
        ' searched for through this argument.
        If CdBomba <> 0 Then
            With cmdCommand
                .Parameters.Add("@CdBomba", SqlDbType.Int)
                .Parameters("@CdBomba").Value = CdBomba
            End With
        End If
        ' VB string comparison treats Nothing as equal to String.Empty, so both Nothing and ""
        ' leave the product filter off, while a blank such as " " is still bound. With no size
        ' given, SqlClient sizes the VarChar from the value.
        If NmProduto <> String.Empty Then
            With cmdCommand
                .Parameters.Add("@NmProduto", SqlDbType.VarChar)
                .Parameters("@NmProduto").Value = NmProduto
            End With
        End If

        ' Zero means no filter here as well, so a control type whose code is 0 cannot be selected
        ' through this argument.
        If NoTipoControleResponsabilidade <> 0 Then
            With cmdCommand
                .Parameters.Add("@NoTipoControleResponsabilidade", SqlDbType.Int)
                .Parameters("@NoTipoControleResponsabilidade").Value = NoTipoControleResponsabilidade
            End With
        End If

        ' -1 marks "any state"; any other value is bound as a Bit, for example 1 binds true and 0
        ' binds false.
        If IcBicoAtivo <> -1 Then
            With cmdCommand
                .Parameters.Add("@IcBicoAtivo", SqlDbType.Bit)
                .Parameters("@IcBicoAtivo").Value = IcBicoAtivo
            End With
        End If


        ' Only execution sits inside Try, so errors while building the text or the parameters
        ' reach the caller unwrapped. A SqlException becomes an ExecuteSqlException whose message
        ' comes from MergeSqlEParametro over this command and the error, with the original kept as
        ' inner exception; other exceptions propagate.
        Try
            rdrDataReader = cmdCommand.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        ' The reader is returned still open; on a connection without MARS no other command can run
        ' on that connection until the caller closes it.
        Return rdrDataReader
    End Function

    ''' <summary>
    ''' Returns an open reader for one bico selected by its two key parts. A zero part gets no
    ''' parameter, and _obterSQLSelect receives the same two values, so text and bindings must stay
    ''' in step. The ByRef arguments are only read, never assigned, so the caller's variables are
    ''' unchanged. CdBico is a Byte here, limiting lookups to codes 0 to 255.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IBicoDAL._obter
        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        Dim rdrDataReader As SqlDataReader

        ' Passing the key values to the SQL builder lets the text leave out the condition for a
        ' part that is zero.
        strSQL = BicoDALSQL._obterSQLSelect(CdBico, CdPessoaUsuaria)

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdBico <> 0 Then
            With cmdCommand
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        ' Same zero test as CdBico: when CdPessoaUsuaria is 0 no @CdPessoaUsuaria parameter exists
        ' on the command.
        If CdPessoaUsuaria <> 0 Then
            With cmdCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' SqlException handling matches _consultar; the reader is returned open and must be closed
        ' by the caller.
        Try
            rdrDataReader = cmdCommand.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return rdrDataReader
    End Function

    Function _consultarBicosSemCaixaQueNaoEstaoBloqueado(ByRef BDados As BancoDeDados,
                                                         ByVal CdPessoaUsuaria As Integer) As DbDataReader Implements IBicoDAL._consultarBicosSemCaixaQueNaoEstaoBloqueado

        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        Dim ddrDataReader As DbDataReader

        ' CdPessoaUsuaria goes to the SQL builder as well as into the bound parameter below.
        strSQL = BicoDALSQL._consultarBicosSemCaixaQueNaoEstaoBloqueadoSQL(CdPessoaUsuaria)

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)


        ' No zero test here: a CdPessoaUsuaria of 0 is sent as 0, not left unbound or sent as
        ' NULL.
        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        ' The SqlDataReader from ExecuteReader is stored in a DbDataReader variable and returned
        ' through that base type, as the interface requires.
        Try
            ddrDataReader = cmdCommand.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return ddrDataReader
    End Function

    ''' <summary>
    ''' Inserts one row built from BicoBO. The command comes from _consultarComandoIncluir with
    ''' every parameter already declared, so this method only assigns values, looking each one up by
    ''' name; a name the builder does not declare fails at lookup. The NULL mapping depends on the
    ''' test used: numeric keys test &lt;&gt; 0, strings tested against String.Empty send NULL for
    ''' both Nothing and "", and strings tested with Is Nothing send NULL only for Nothing.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BicoBO As BicoBO) Implements IBicoDAL._incluir
        Dim incluirCommand As DbCommand
        ' Only the connection is taken from BDados; the builder attaches it to the new command.
        incluirCommand = _consultarComandoIncluir(BDados.Conexao)
        With BicoBO
            ' Example of the zero rule: CdAgencia = 0 stores NULL in Cd_Agencia, CdAgencia = 12
            ' stores 12.
            If .CdAgencia <> 0 Then
                incluirCommand.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                incluirCommand.Parameters("@Cd_Agencia").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdAltPreco) Then
                incluirCommand.Parameters("@Cd_AltPreco").Value = .CdAltPreco
            Else
                incluirCommand.Parameters("@Cd_AltPreco").Value = System.Convert.DBNull
            End If
            ' CdAutomacaoBomba follows the zero rule, so a code of 0 is stored as NULL, not as 0.
            If .CdAutomacaoBomba <> 0 Then
                incluirCommand.Parameters("@Cd_AutomacaoBomba").Value = .CdAutomacaoBomba
            Else
                incluirCommand.Parameters("@Cd_AutomacaoBomba").Value = System.Convert.DBNull
            End If
            If .CdBanco <> 0 Then
                incluirCommand.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                incluirCommand.Parameters("@Cd_Banco").Value = System.Convert.DBNull
            End If
            ' A CdBico of 0 is stored as NULL; the key is taken as given from BicoBO and is not
            ' produced by this method.
            If .CdBico <> 0 Then
                incluirCommand.Parameters("@Cd_Bico").Value = .CdBico
            Else
                incluirCommand.Parameters("@Cd_Bico").Value = System.Convert.DBNull
            End If
            If .CdBomba <> 0 Then
                incluirCommand.Parameters("@Cd_Bomba").Value = .CdBomba
            Else
                incluirCommand.Parameters("@Cd_Bomba").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdCaixa) Then
                incluirCommand.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                incluirCommand.Parameters("@Cd_Caixa").Value = System.Convert.DBNull
            End If
            ' Because of the String.Empty test, Nothing and "" both store NULL in Cd_Conta; the
            ' builder declares this parameter as VarChar(20).
            If .CdConta <> String.Empty Then
                incluirCommand.Parameters("@Cd_Conta").Value = .CdConta
            Else
                incluirCommand.Parameters("@Cd_Conta").Value = System.Convert.DBNull
            End If
            ' CdPessoaUsuaria uses the zero rule, so an unset owner code becomes NULL in the new
            ' row.
            If .CdPessoaUsuaria <> 0 Then
                incluirCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                incluirCommand.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                incluirCommand.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                incluirCommand.Parameters("@Cd_Produto").Value = System.Convert.DBNull
            End If
            If .CdSisTubulacao <> 0 Then
                incluirCommand.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                incluirCommand.Parameters("@Cd_SisTubulacao").Value = System.Convert.DBNull
            End If
            ' CdVeiculo is treated like CdConta: Nothing and "" both become NULL; the builder
            ' declares it as VarChar(8).
            If .CdVeiculo <> String.Empty Then
                incluirCommand.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                incluirCommand.Parameters("@Cd_Veiculo").Value = System.Convert.DBNull
            End If
            ' The Is Nothing test means an empty address is stored as "" rather than NULL; only a
            ' Nothing address becomes NULL.
            If Not .DeEnderecoLogicoBico Is Nothing Then
                incluirCommand.Parameters("@De_EnderecoLogicoBico").Value = .DeEnderecoLogicoBico
            Else
                incluirCommand.Parameters("@De_EnderecoLogicoBico").Value = System.Convert.DBNull
            End If
            ' Status follows the Is Nothing rule too: "" is kept, Nothing becomes NULL; the
            ' builder declares the parameter as VarChar(1).
            If Not .DeStatus Is Nothing Then
                incluirCommand.Parameters("@De_Status").Value = .DeStatus
            Else
                incluirCommand.Parameters("@De_Status").Value = System.Convert.DBNull
            End If
            ' DsBico keeps "" and maps only Nothing to NULL, and is declared VarChar(2) by the
            ' builder.
            If Not .DsBico Is Nothing Then
                incluirCommand.Parameters("@Ds_Bico").Value = .DsBico
            Else
                incluirCommand.Parameters("@Ds_Bico").Value = System.Convert.DBNull
            End If
            ' Same Is Nothing rule for the reading-sequence text, declared as VarChar(5) by the
            ' builder.
            If Not .DsSequenciaLeituraEncerrante Is Nothing Then
                incluirCommand.Parameters("@Ds_SequenciaLeituraEncerrante").Value = .DsSequenciaLeituraEncerrante
            Else
                incluirCommand.Parameters("@Ds_SequenciaLeituraEncerrante").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.FlAlterarPrecoAutomacao) Then
                incluirCommand.Parameters("@Fl_AlterarPrecoAutomacao").Value = .FlAlterarPrecoAutomacao
            Else
                incluirCommand.Parameters("@Fl_AlterarPrecoAutomacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.FlAutorizarAbastecimento) Then
                incluirCommand.Parameters("@Fl_AutorizarAbastecimento").Value = .FlAutorizarAbastecimento
            Else
                incluirCommand.Parameters("@Fl_AutorizarAbastecimento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.FlBloquearBico) Then
                incluirCommand.Parameters("@Fl_BloquearBico").Value = .FlBloquearBico
            Else
                incluirCommand.Parameters("@Fl_BloquearBico").Value = System.Convert.DBNull
            End If
            ' Comparing a Date with Nothing compares it with Date's default, midnight on 1 January
            ' of year 1, so an unset time stores NULL and any other time is sent as is.
            If .HrUltimaConferenciaEncerrante <> Nothing Then
                incluirCommand.Parameters("@Hr_UltimaConferenciaEncerrante").Value = .HrUltimaConferenciaEncerrante
            Else
                incluirCommand.Parameters("@Hr_UltimaConferenciaEncerrante").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcBaixaAutomatica) Then
                incluirCommand.Parameters("@Ic_BaixaAutomatica").Value = .IcBaixaAutomatica
            Else
                incluirCommand.Parameters("@Ic_BaixaAutomatica").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcBloqueadoPorFaltaDeCaixa) Then
                incluirCommand.Parameters("@Ic_BloqueadoPorFaltaDeCaixa").Value = .IcBloqueadoPorFaltaDeCaixa
            Else
                incluirCommand.Parameters("@Ic_BloqueadoPorFaltaDeCaixa").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                incluirCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                incluirCommand.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If

            ' Only Nothing maps to NULL; an empty machine name is stored as "".
            If Not .NmComputadorBaixaAutomatica Is Nothing Then
                incluirCommand.Parameters("@Nm_ComputadorBaixaAutomatica").Value = .NmComputadorBaixaAutomatica
            Else
                incluirCommand.Parameters("@Nm_ComputadorBaixaAutomatica").Value = System.Convert.DBNull
            End If

            ' NmIdDocumento uses the String.Empty test like CdConta, so Nothing and "" are both
            ' stored as NULL.
            If .NmIdDocumento <> String.Empty Then
                incluirCommand.Parameters("@Nm_IdDocumento").Value = .NmIdDocumento
            Else
                incluirCommand.Parameters("@Nm_IdDocumento").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoBomba) Then
                incluirCommand.Parameters("@No_Bomba").Value = .NoBomba
            Else
                incluirCommand.Parameters("@No_Bomba").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoChecksumPAF) Then
                incluirCommand.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                incluirCommand.Parameters("@No_ChecksumPAF").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteInicial) Then
                incluirCommand.Parameters("@No_EncerranteInicial").Value = .NoEncerranteInicial
            Else
                incluirCommand.Parameters("@No_EncerranteInicial").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoHodometro) Then
                incluirCommand.Parameters("@No_Hodometro").Value = .NoHodometro
            Else
                incluirCommand.Parameters("@No_Hodometro").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoMangueira) Then
                incluirCommand.Parameters("@No_Mangueira").Value = .NoMangueira
            Else
                incluirCommand.Parameters("@No_Mangueira").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoSequenciaDeEncerrante) Then
                incluirCommand.Parameters("@No_SequenciaDeEncerrante").Value = .NoSequenciaDeEncerrante
            Else
                incluirCommand.Parameters("@No_SequenciaDeEncerrante").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoControleResponsabilidade) Then
                incluirCommand.Parameters("@No_TipoControleResponsabilidade").Value = .NoTipoControleResponsabilidade
            Else
                incluirCommand.Parameters("@No_TipoControleResponsabilidade").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoPagamento) Then
                incluirCommand.Parameters("@No_TipoPagamento").Value = .NoTipoPagamento
            Else
                incluirCommand.Parameters("@No_TipoPagamento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoVencimento) Then
                incluirCommand.Parameters("@No_TipoVencimento").Value = .NoTipoVencimento
            Else
                incluirCommand.Parameters("@No_TipoVencimento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoUltEncerrante) Then
                incluirCommand.Parameters("@No_UltEncerrante").Value = .NoUltEncerrante
            Else
                incluirCommand.Parameters("@No_UltEncerrante").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoUltEncerranteAutomacao) Then
                incluirCommand.Parameters("@No_UltEncerranteAutomacao").Value = .NoUltEncerranteAutomacao
            Else
                incluirCommand.Parameters("@No_UltEncerranteAutomacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoUltimoSequencialAutomacaoConferido) Then
                incluirCommand.Parameters("@No_UltimoSequencialAutomacaoConferido").Value = .NoUltimoSequencialAutomacaoConferido
            Else
                incluirCommand.Parameters("@No_UltimoSequencialAutomacaoConferido").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtAbaMed) Then
                incluirCommand.Parameters("@Qt_AbaMed").Value = .QtAbaMed
            Else
                incluirCommand.Parameters("@Qt_AbaMed").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.QtDiferenca) Then
                incluirCommand.Parameters("@Qt_Diferenca").Value = .QtDiferenca
            Else
                incluirCommand.Parameters("@Qt_Diferenca").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.QtDiferencaEncerranteMecanico) Then
                incluirCommand.Parameters("@Qt_DiferencaEncerranteMecanico").Value = .QtDiferencaEncerranteMecanico
            Else
                incluirCommand.Parameters("@Qt_DiferencaEncerranteMecanico").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.QtEmitir) Then
                incluirCommand.Parameters("@Qt_Emitir").Value = .QtEmitir
            Else
                incluirCommand.Parameters("@Qt_Emitir").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.QtLitrosReinicioAutomacao) Then
                incluirCommand.Parameters("@Qt_LitrosReinicioAutomacao").Value = .QtLitrosReinicioAutomacao
            Else
                incluirCommand.Parameters("@Qt_LitrosReinicioAutomacao").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.QtReinicioAutomacao) Then
                incluirCommand.Parameters("@Qt_ReinicioAutomacao").Value = .QtReinicioAutomacao
            Else
                incluirCommand.Parameters("@Qt_ReinicioAutomacao").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.TxAcrescimo) Then
                incluirCommand.Parameters("@Tx_Acrescimo").Value = .TxAcrescimo
            Else
                incluirCommand.Parameters("@Tx_Acrescimo").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.TxDesconto) Then
                incluirCommand.Parameters("@Tx_Desconto").Value = .TxDesconto
            Else
                incluirCommand.Parameters("@Tx_Desconto").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.TxDescontoAbastecimento) Then
                incluirCommand.Parameters("@Tx_DescontoAbastecimento").Value = .TxDescontoAbastecimento
            Else
                incluirCommand.Parameters("@Tx_DescontoAbastecimento").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.VlAbastecimento) Then
                incluirCommand.Parameters("@Vl_Abastecimento").Value = .VlAbastecimento
            Else
                incluirCommand.Parameters("@Vl_Abastecimento").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.VlAcrescimo) Then
                incluirCommand.Parameters("@Vl_Acrescimo").Value = .VlAcrescimo
            Else
                incluirCommand.Parameters("@Vl_Acrescimo").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.VlDesconto) Then
                incluirCommand.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                incluirCommand.Parameters("@Vl_Desconto").Value = System.Convert.DBNull
            End If

            ' Ic_Ativo is assigned last, but order does not matter: SqlClient matches parameters
            ' to the text by name.
            If Not IsDBNull(.IcAtivo) Then
                incluirCommand.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                incluirCommand.Parameters("@Ic_Ativo").Value = System.Convert.DBNull
            End If
        End With
        ' The affected-row count from ExecuteNonQuery is not read; only an exception signals that
        ' the insert did not happen.
        Try
            incluirCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(incluirCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes BicoBO's values through the command from _consultarComandoAtualizar, using the same
    ''' per-field mapping as _incluir: 0, Nothing, "" where tested against String.Empty, and the
    ''' Date default all become DBNull. Every declared parameter gets a value, so a BicoBO with
    ''' fields left at their defaults sends NULL for those columns. The two mappings are parallel
    ''' copies, so a column added to one builder and mapping also has to be added to the other pair.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BicoBO As BicoBO) Implements IBicoDAL._alterar
        Dim alterarCommand As DbCommand
        ' The update command carries the same parameter names as the insert command, which is what
        ' lets both mappings read the same BicoBO fields.
        alterarCommand = _consultarComandoAtualizar(BDados.Conexao)
        With BicoBO
            ' Zero rule as in _incluir: CdAgencia = 0 sends NULL.
            If .CdAgencia <> 0 Then
                alterarCommand.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                alterarCommand.Parameters("@Cd_Agencia").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdAltPreco) Then
                alterarCommand.Parameters("@Cd_AltPreco").Value = .CdAltPreco
            Else
                alterarCommand.Parameters("@Cd_AltPreco").Value = System.Convert.DBNull
            End If
            If .CdAutomacaoBomba <> 0 Then
                alterarCommand.Parameters("@Cd_AutomacaoBomba").Value = .CdAutomacaoBomba
            Else
                alterarCommand.Parameters("@Cd_AutomacaoBomba").Value = System.Convert.DBNull
            End If
            If .CdBanco <> 0 Then
                alterarCommand.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                alterarCommand.Parameters("@Cd_Banco").Value = System.Convert.DBNull
            End If
            If .CdBico <> 0 Then
                alterarCommand.Parameters("@Cd_Bico").Value = .CdBico
            Else
                alterarCommand.Parameters("@Cd_Bico").Value = System.Convert.DBNull
            End If
            If .CdBomba <> 0 Then
                alterarCommand.Parameters("@Cd_Bomba").Value = .CdBomba
            Else
                alterarCommand.Parameters("@Cd_Bomba").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdCaixa) Then
                alterarCommand.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                alterarCommand.Parameters("@Cd_Caixa").Value = System.Convert.DBNull
            End If
            ' As in the insert, Nothing and "" both send NULL for Cd_Conta.
            If .CdConta <> String.Empty Then
                alterarCommand.Parameters("@Cd_Conta").Value = .CdConta
            Else
                alterarCommand.Parameters("@Cd_Conta").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                alterarCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                alterarCommand.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdProduto <> 0 Then
                alterarCommand.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                alterarCommand.Parameters("@Cd_Produto").Value = System.Convert.DBNull
            End If
            If .CdSisTubulacao <> 0 Then
                alterarCommand.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                alterarCommand.Parameters("@Cd_SisTubulacao").Value = System.Convert.DBNull
            End If
            ' CdVeiculo again maps Nothing and "" to NULL.
            If .CdVeiculo <> String.Empty Then
                alterarCommand.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                alterarCommand.Parameters("@Cd_Veiculo").Value = System.Convert.DBNull
            End If
            ' The address keeps "" and sends NULL only for Nothing, matching the insert path.
            If Not .DeEnderecoLogicoBico Is Nothing Then
                alterarCommand.Parameters("@De_EnderecoLogicoBico").Value = .DeEnderecoLogicoBico
            Else
                alterarCommand.Parameters("@De_EnderecoLogicoBico").Value = System.Convert.DBNull
            End If
            If Not .DeStatus Is Nothing Then
                alterarCommand.Parameters("@De_Status").Value = .DeStatus
            Else
                alterarCommand.Parameters("@De_Status").Value = System.Convert.DBNull
            End If
            If Not .DsBico Is Nothing Then
                alterarCommand.Parameters("@Ds_Bico").Value = .DsBico
            Else
                alterarCommand.Parameters("@Ds_Bico").Value = System.Convert.DBNull
            End If
            If Not .DsSequenciaLeituraEncerrante Is Nothing Then
                alterarCommand.Parameters("@Ds_SequenciaLeituraEncerrante").Value = .DsSequenciaLeituraEncerrante
            Else
                alterarCommand.Parameters("@Ds_SequenciaLeituraEncerrante").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.FlAlterarPrecoAutomacao) Then
                alterarCommand.Parameters("@Fl_AlterarPrecoAutomacao").Value = .FlAlterarPrecoAutomacao
            Else
                alterarCommand.Parameters("@Fl_AlterarPrecoAutomacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.FlAutorizarAbastecimento) Then
                alterarCommand.Parameters("@Fl_AutorizarAbastecimento").Value = .FlAutorizarAbastecimento
            Else
                alterarCommand.Parameters("@Fl_AutorizarAbastecimento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.FlBloquearBico) Then
                alterarCommand.Parameters("@Fl_BloquearBico").Value = .FlBloquearBico
            Else
                alterarCommand.Parameters("@Fl_BloquearBico").Value = System.Convert.DBNull
            End If
            ' Same Date-default test as in _incluir: a time never set on BicoBO is sent as NULL.
            If .HrUltimaConferenciaEncerrante <> Nothing Then
                alterarCommand.Parameters("@Hr_UltimaConferenciaEncerrante").Value = .HrUltimaConferenciaEncerrante
            Else
                alterarCommand.Parameters("@Hr_UltimaConferenciaEncerrante").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcBaixaAutomatica) Then
                alterarCommand.Parameters("@Ic_BaixaAutomatica").Value = .IcBaixaAutomatica
            Else
                alterarCommand.Parameters("@Ic_BaixaAutomatica").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcBloqueadoPorFaltaDeCaixa) Then
                alterarCommand.Parameters("@Ic_BloqueadoPorFaltaDeCaixa").Value = .IcBloqueadoPorFaltaDeCaixa
            Else
                alterarCommand.Parameters("@Ic_BloqueadoPorFaltaDeCaixa").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                alterarCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                alterarCommand.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            ' Only Nothing becomes NULL; an empty machine name is written as "".
            If Not .NmComputadorBaixaAutomatica Is Nothing Then
                alterarCommand.Parameters("@Nm_ComputadorBaixaAutomatica").Value = .NmComputadorBaixaAutomatica
            Else
                alterarCommand.Parameters("@Nm_ComputadorBaixaAutomatica").Value = System.Convert.DBNull
            End If
            ' Nothing and "" both become NULL for the document id, as in the insert.
            If .NmIdDocumento <> String.Empty Then
                alterarCommand.Parameters("@Nm_IdDocumento").Value = .NmIdDocumento
            Else
                alterarCommand.Parameters("@Nm_IdDocumento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoBomba) Then
                alterarCommand.Parameters("@No_Bomba").Value = .NoBomba
            Else
                alterarCommand.Parameters("@No_Bomba").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoChecksumPAF) Then
                alterarCommand.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
            Else
                alterarCommand.Parameters("@No_ChecksumPAF").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoEncerranteInicial) Then
                alterarCommand.Parameters("@No_EncerranteInicial").Value = .NoEncerranteInicial
            Else
                alterarCommand.Parameters("@No_EncerranteInicial").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoHodometro) Then
                alterarCommand.Parameters("@No_Hodometro").Value = .NoHodometro
            Else
                alterarCommand.Parameters("@No_Hodometro").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoMangueira) Then
                alterarCommand.Parameters("@No_Mangueira").Value = .NoMangueira
            Else
                alterarCommand.Parameters("@No_Mangueira").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoSequenciaDeEncerrante) Then
                alterarCommand.Parameters("@No_SequenciaDeEncerrante").Value = .NoSequenciaDeEncerrante
            Else
                alterarCommand.Parameters("@No_SequenciaDeEncerrante").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoControleResponsabilidade) Then
                alterarCommand.Parameters("@No_TipoControleResponsabilidade").Value = .NoTipoControleResponsabilidade
            Else
                alterarCommand.Parameters("@No_TipoControleResponsabilidade").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoPagamento) Then
                alterarCommand.Parameters("@No_TipoPagamento").Value = .NoTipoPagamento
            Else
                alterarCommand.Parameters("@No_TipoPagamento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoVencimento) Then
                alterarCommand.Parameters("@No_TipoVencimento").Value = .NoTipoVencimento
            Else
                alterarCommand.Parameters("@No_TipoVencimento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoUltEncerrante) Then
                alterarCommand.Parameters("@No_UltEncerrante").Value = .NoUltEncerrante
            Else
                alterarCommand.Parameters("@No_UltEncerrante").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoUltEncerranteAutomacao) Then
                alterarCommand.Parameters("@No_UltEncerranteAutomacao").Value = .NoUltEncerranteAutomacao
            Else
                alterarCommand.Parameters("@No_UltEncerranteAutomacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoUltimoSequencialAutomacaoConferido) Then
                alterarCommand.Parameters("@No_UltimoSequencialAutomacaoConferido").Value = .NoUltimoSequencialAutomacaoConferido
            Else
                alterarCommand.Parameters("@No_UltimoSequencialAutomacaoConferido").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtAbaMed) Then
                alterarCommand.Parameters("@Qt_AbaMed").Value = .QtAbaMed
            Else
                alterarCommand.Parameters("@Qt_AbaMed").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDiferenca) Then
                alterarCommand.Parameters("@Qt_Diferenca").Value = .QtDiferenca
            Else
                alterarCommand.Parameters("@Qt_Diferenca").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtDiferencaEncerranteMecanico) Then
                alterarCommand.Parameters("@Qt_DiferencaEncerranteMecanico").Value = .QtDiferencaEncerranteMecanico
            Else
                alterarCommand.Parameters("@Qt_DiferencaEncerranteMecanico").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtEmitir) Then
                alterarCommand.Parameters("@Qt_Emitir").Value = .QtEmitir
            Else
                alterarCommand.Parameters("@Qt_Emitir").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtLitrosReinicioAutomacao) Then
                alterarCommand.Parameters("@Qt_LitrosReinicioAutomacao").Value = .QtLitrosReinicioAutomacao
            Else
                alterarCommand.Parameters("@Qt_LitrosReinicioAutomacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.QtReinicioAutomacao) Then
                alterarCommand.Parameters("@Qt_ReinicioAutomacao").Value = .QtReinicioAutomacao
            Else
                alterarCommand.Parameters("@Qt_ReinicioAutomacao").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TxAcrescimo) Then
                alterarCommand.Parameters("@Tx_Acrescimo").Value = .TxAcrescimo
            Else
                alterarCommand.Parameters("@Tx_Acrescimo").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TxDesconto) Then
                alterarCommand.Parameters("@Tx_Desconto").Value = .TxDesconto
            Else
                alterarCommand.Parameters("@Tx_Desconto").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.TxDescontoAbastecimento) Then
                alterarCommand.Parameters("@Tx_DescontoAbastecimento").Value = .TxDescontoAbastecimento
            Else
                alterarCommand.Parameters("@Tx_DescontoAbastecimento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlAbastecimento) Then
                alterarCommand.Parameters("@Vl_Abastecimento").Value = .VlAbastecimento
            Else
                alterarCommand.Parameters("@Vl_Abastecimento").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlAcrescimo) Then
                alterarCommand.Parameters("@Vl_Acrescimo").Value = .VlAcrescimo
            Else
                alterarCommand.Parameters("@Vl_Acrescimo").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlDesconto) Then
                alterarCommand.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                alterarCommand.Parameters("@Vl_Desconto").Value = System.Convert.DBNull
            End If
            ' Ic_Ativo is declared with size 5 on the update command and 6 on the insert command;
            ' size has no effect on a Bit parameter.
            If Not IsDBNull(.IcAtivo) Then
                alterarCommand.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                alterarCommand.Parameters("@Ic_Ativo").Value = System.Convert.DBNull
            End If
        End With
        ' The row count is not checked, so an update whose key matches no row completes without
        ' any error.
        Try
            alterarCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(alterarCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one bico by its two key parts. Unlike the insert and update paths, the values are
    ''' assigned without any zero test, so 0 is sent as 0, not NULL. CdBico is a Byte, limiting
    ''' deletes through this method to codes 0 to 255.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBico As Byte, ByRef CdPessoaUsuaria As Integer) Implements IBicoDAL._excluir
        Dim excluirCommand As DbCommand
        ' The builder declares @Cd_Bico and @Cd_PessoaUsuaria; this method only fills their
        ' values.
        excluirCommand = _consultarComandoExcluir(BDados.Conexao, CdBico, CdPessoaUsuaria)
        ' The Byte value widens into the Int parameter, so code 200 is sent as 200.
        excluirCommand.Parameters("@Cd_Bico").Value = CdBico
        excluirCommand.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            ' Deleting a key that matches no row raises nothing, because the affected-row count is
            ' not read.
            excluirCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(excluirCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Answers whether the query from _existeSQLSelect yields a non-empty scalar. The scalar is
    ''' converted to String: a query with no rows gives Nothing, which VB compares as equal to
    ''' String.Empty, so the answer is False, while any non-empty text, for example "1", gives True.
    ''' Key parts that are 0 are left unbound, as in _obter.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdBico As Byte,
                     ByRef CdPessoaUsuaria As Integer) As Boolean Implements IBicoDAL._existe
        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        Dim Result As String

        ' Both key values go to the SQL builder, which shapes the condition to match the
        ' parameters bound below.
        strSQL = BicoDALSQL._existeSQLSelect(CdBico, CdPessoaUsuaria)

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' CdBico is a Byte here too, so existence can only be checked for codes 0 to 255.
        If CdBico <> 0 Then
            With cmdCommand
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Both Return statements sit inside Try, so the method leaves from there; the Catch
        ' branches only rethrow.
        Try
            ' Assigning the Object scalar to a String uses VB's late conversion, so a numeric
            ' result such as 5 becomes "5" before the empty test.
            Result = cmdCommand.ExecuteScalar()

            ' Only an empty or Nothing result counts as absent; a result such as "0" is non-empty
            ' and still returns True.
            If Result <> String.Empty Then
                Return True
            Else
                Return False
            End If


        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the parameterless query from _consultarSQLSelectIdentificador and returns its scalar
    ''' through CInt. A query with no rows gives Nothing, which CInt turns into 0; a DBNull result
    ''' raises InvalidCastException, which is rethrown through the general Catch.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBicoDAL._consultarIdentificador
        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        Dim CdBico As Integer

        ' The SQL takes no arguments and no parameters are bound, so the result depends only on
        ' the table state at the moment of the call.
        strSQL = BicoDALSQL._consultarSQLSelectIdentificador()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        Try
            ' CInt rounds a fractional scalar to the nearest integer with ties to even, so 7.5
            ' becomes 8 and 6.5 becomes 6.
            CdBico = CInt(cmdCommand.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return CdBico
    End Function

    ''' <summary>
    ''' Returns the checksum number stored for one bico. A NULL column is mapped to 0 before
    ''' conversion, and a query with no rows also gives 0, because IsDBNull(Nothing) is False and
    ''' CInt(Nothing) is 0. Key parts that are 0 are left unbound, with the same values passed to
    ''' the SQL builder.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                               ByRef CdBico As Byte,
                               ByRef CdPessoaUsuaria As Integer) As Integer Implements IBicoDAL._obterNoCheckSum
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL._obterNoCheckSumSQLSelect(CdBico, CdPessoaUsuaria)

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' CdBico is a Byte, so checksums can only be read for codes 0 to 255 through this method.
        If CdBico <> 0 Then
            With cmdCommand
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmdCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The DBNull test has to come before CInt, which would throw InvalidCastException on a
            ' DBNull value.
            If IsDBNull(cmdCommand.ExecuteScalar()) Then
                Return 0
            Else
                ' A stored value such as 4821 comes back as 4821; a value outside Integer range
                ' would make CInt throw OverflowException.
                Return CInt(cmdCommand.ExecuteScalar())
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Function _obterNivelDePreco(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef CdBico As Integer) As Integer Implements IBicoDAL._obterNivelDePreco
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        ' The text takes no arguments, so both parameters below must always be present, even when
        ' 0.
        strSQL = BicoDALSQL.ObterSelectNivelDePrecoSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' No zero test: a CdPessoaUsuaria of 0 is sent as 0.
        With cmdCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@Cd_Bico", SqlDbType.Int)
            .Parameters("@Cd_Bico").Value = CdBico
        End With

        Try
            ' CInt(Nothing) is 0, so a missing row and a stored level of 0 cannot be told apart by
            ' the caller.
            Return CInt(cmdCommand.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Function _consultarStatusDoBicoNoBanco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, CdBico As Integer) As String Implements IBicoDAL._consultarStatusDoBicoNoBanco
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL._consultarStatusDoBicoNoBancoSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' CdPessoaUsuaria is ByVal here, unlike most methods, but it is only read, so callers see
        ' no difference.
        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@CdBico", SqlDbType.Int)
            .Parameters("@CdBico").Value = CdBico
        End With

        Try
            ' The late conversion from Object to String happens inside Try; a conversion error
            ' reaches the general Catch and is rethrown unwrapped.
            Return cmdCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the price for one bico as Decimal. CDec turns a query with no rows into 0 and keeps
    ''' a value such as 5.499 exactly.
    ''' </summary>
    Function _obterPreco(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef CdBico As Integer) As Decimal Implements IBicoDAL._obterPreco
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        ' The SQL comes from ObterSelectAlteracaoPreco and takes no arguments; both parameters
        ' below are always bound.
        strSQL = BicoDALSQL.ObterSelectAlteracaoPreco()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        With cmdCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@Cd_Bico", SqlDbType.Int)
            .Parameters("@Cd_Bico").Value = CdBico
        End With

        Try
            ' A DBNull scalar makes CDec throw InvalidCastException, which passes through the
            ' general Catch.
            Return CDec(cmdCommand.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Resolves the bico code for a logical address. The address is bound as VarChar with no size,
    ''' so SqlClient sends its full length, unlike the 2-character declarations in the insert and
    ''' update builders. The scalar is converted to Integer on return, so a query with no rows gives
    ''' 0.
    ''' </summary>
    Function _obterBicoPorEnderecoLogico(ByRef BDados As BancoDeDados,
                          ByRef CdPessoaUsuaria As Integer,
                          DeEnderecoLogico As String) As Integer Implements IBicoDAL._obterBicoPorEnderecoLogico
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL.ObterSelectBicoPorEnderecoLogicoSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' Both parameters are bound without zero or empty tests, so an empty address is sent as
        ' "".
        With cmdCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        ' The parameter name is @De_EnderecoLogicoBico, the same name the insert, update and
        ' status commands use for this column.
        With cmdCommand
            .Parameters.Add("@De_EnderecoLogicoBico", SqlDbType.VarChar)
            .Parameters("@De_EnderecoLogicoBico").Value = DeEnderecoLogico
        End With

        Try
            ' The Object-to-Integer conversion happens at Return inside Try; a DBNull result
            ' throws InvalidCastException there.
            Return cmdCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Resolves a bico code from a pump number and a hose number; all three parameters are always
    ''' bound, zeros included. A query with no rows converts to 0 on return.
    ''' </summary>
    Function _obterBicoPorBombaEMangueira(ByRef BDados As BancoDeDados,
                                       ByRef CdPessoaUsuaria As Integer,
                                       ByRef NoBomba As Integer,
                                       ByRef NoMangueira As Integer) As Integer Implements IBicoDAL._obterBicoPorBombaEMangueira
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL.ObterSelectBicoPorBombaEMangueiraSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' The three values are bound in the order owner, pump, hose, but SqlClient matches them to
        ' the text by name, so the order here is free.
        With cmdCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@No_Bomba", SqlDbType.Int)
            .Parameters("@No_Bomba").Value = NoBomba
        End With

        With cmdCommand
            .Parameters.Add("@No_Mangueira", SqlDbType.VarChar)
            .Parameters("@No_Mangueira").Value = NoMangueira
        End With

        Try
            ' A code of 0 from the query and a missing row both give 0 to the caller.
            Return cmdCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same three lookup keys as _obterBicoPorBombaEMangueira, but the scalar is returned as the
    ''' address text; a query with no rows returns Nothing.
    ''' </summary>
    Function _obterEnderecoLogicoPorBombaEMangueira(ByRef BDados As BancoDeDados,
                               ByRef CdPessoaUsuaria As Integer,
                               ByRef NoBomba As Integer,
                               ByRef NoMangueira As Integer) As String Implements IBicoDAL._obterEnderecoLogicoPorBombaEMangueira
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL.ObterSelectEnderecoLogicoPorBombaEMangueiraSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        With cmdCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@No_Bomba", SqlDbType.Int)
            .Parameters("@No_Bomba").Value = NoBomba
        End With

        With cmdCommand
            .Parameters.Add("@No_Mangueira", SqlDbType.VarChar)
            .Parameters("@No_Mangueira").Value = NoMangueira
        End With

        Try
            ' Conversion to String happens on return; a numeric scalar such as 12 would arrive as
            ' "12".
            Return cmdCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the date of the last fueling recorded for one bico. A NULL date and a query with no
    ''' rows both end as Date's default: DBNull takes the Else branch, and for no rows
    ''' IsDBNull(Nothing) is False and CDate(Nothing) gives the same default. Callers therefore test
    ''' for midnight on 1 January of year 1 rather than for Nothing in the object sense.
    ''' </summary>
    Function _obterDataDoUltimoAbastecimentoDoBico(ByRef BDados As BancoDeDados,
                                            ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdBico As Integer) As Date Implements IBicoDAL._obterDataDoUltimoAbastecimentoDoBico
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL.ObterDataDoUltimoAbastecimentoDoBicoSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        With cmdCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@Cd_Bico", SqlDbType.Int)
            .Parameters("@Cd_Bico").Value = CdBico
        End With

        Try
            ' The DBNull test must precede CDate, which throws InvalidCastException on DBNull.
            If Not IsDBNull(cmdCommand.ExecuteScalar()) Then
                Return CDate(cmdCommand.ExecuteScalar())
            Else
                ' Nothing in a Date function returns Date.MinValue, not a null reference.
                Return Nothing
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the tank code linked to one bico; both parameters are always bound, and a query with
    ''' no rows converts to 0 on return.
    ''' </summary>
    Function _obterTanqueDoBico(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef CdBico As Integer) As Integer Implements IBicoDAL._obterTanqueDoBico
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL.ObterSelectTanqueDoBicoSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        With cmdCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@Cd_Bico", SqlDbType.Int)
            .Parameters("@Cd_Bico").Value = CdBico
        End With

        Try
            ' A scalar of 0 and an empty result look the same to the caller.
            Return cmdCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the Integer scalar from ObterSelectExisteQuebraContinuidadeEncerranteSQL for one
    ''' bico and sequence number, not a Boolean. All three parameters are always bound, and a query
    ''' with no rows converts to 0.
    ''' </summary>
    Function _existeQuebraContinuidadeEncerrante(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef CdBico As Integer,
                            ByRef NoSequenciaDeEncerrante As Integer) As Integer Implements IBicoDAL._existeQuebraContinuidadeEncerrante
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL.ObterSelectExisteQuebraContinuidadeEncerranteSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        With cmdCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@Cd_Bico", SqlDbType.Int)
            .Parameters("@Cd_Bico").Value = CdBico
        End With

        ' The sequence number is bound as Int with no zero test, so a sequence of 0 is sent as 0.
        With cmdCommand
            .Parameters.Add("@No_SequenciaDeEncerrante", SqlDbType.Int)
            .Parameters("@No_SequenciaDeEncerrante").Value = NoSequenciaDeEncerrante
        End With

        Try
            ' The conversion to Integer happens at Return; a DBNull result throws
            ' InvalidCastException.
            Return cmdCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the sequence number the query yields, or 0. The result variable starts at 0 and is
    ''' replaced only when the scalar does not compare equal to Nothing; in VB both a Nothing object
    ''' and 0 compare equal to Nothing, so either leaves 0.
    ''' </summary>
    Function _verificarBicosComDiscontinuidadeEncerrantesAntesDaInclusao(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef CdBico As Integer,
                            ByRef NoSequenciaDeEncerrante As Integer) As Integer Implements IBicoDAL._verificarBicosComDiscontinuidadeEncerrantesAntesDaInclusao
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL.VerificarBicosComDiscontinuidadeEncerrantesAntesDaInclusaoSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' Starting at 0 makes 0 the answer whenever the query gives nothing usable.
        Dim NoSequencia As Integer = 0

        With cmdCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@Cd_Bico", SqlDbType.Int)
            .Parameters("@Cd_Bico").Value = CdBico
        End With

        With cmdCommand
            .Parameters.Add("No_SequenciaDeEncerrante", SqlDbType.Int)
            .Parameters("No_SequenciaDeEncerrante").Value = NoSequenciaDeEncerrante
        End With

        Try
            ' The comparison with Nothing is late-bound on Object; for a number it compares with
            ' 0, so a result of 0 skips the assignment and the method still returns 0.
            If Not cmdCommand.ExecuteScalar() = Nothing Then

                NoSequencia = cmdCommand.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        ' The return sits after Try, so the value is 0 or the scalar read in the If branch.
        Return NoSequencia
    End Function

    ''' <summary>
    ''' Returns an open reader over the rows _obterBicosQueDeveraoSerBloqueadosSQL selects for one
    ''' CdPessoaUsuaria and pump-automation code. Both parameters are always bound, zero included.
    ''' The caller owns the reader and must close it before reusing the connection.
    ''' </summary>
    Function _obterBicosQueDeveraoSerBloqueados(ByRef BDados As BancoDeDados,
                                                ByRef CdPessoaUsuaria As Integer,
                                                ByRef CdAutomacaoBomba As Integer) As DbDataReader Implements IBicoDAL._obterBicosQueDeveraoSerBloqueados
        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        Dim rdrDataReader As SqlDataReader

        strSQL = BicoDALSQL._obterBicosQueDeveraoSerBloqueadosSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        Dim NoSequencia As Integer = 0

        ' No zero test: a CdPessoaUsuaria of 0 is sent as 0.
        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
            .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
        End With

        Try
            ' The SQL text comes from a builder that takes no arguments, so the two placeholders
            ' must always be present in it.
            rdrDataReader = cmdCommand.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        ' The SqlDataReader is returned through the DbDataReader type the interface declares.
        Return rdrDataReader
    End Function

    ''' <summary>
    ''' Counterpart of _obterBicosQueDeveraoSerBloqueados using
    ''' _obterBicosQueDeveraoSerLiberadosSQL, with the same two always-bound parameters and the same
    ''' rule that the caller closes the returned reader.
    ''' </summary>
    Function _obterBicosQueDeveraoSerLiberados(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdAutomacaoBomba As Integer) As DbDataReader Implements IBicoDAL._obterBicosQueDeveraoSerLiberados
        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        Dim rdrDataReader As SqlDataReader

        strSQL = BicoDALSQL._obterBicosQueDeveraoSerLiberadosSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        Dim NoSequencia As Integer = 0

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@CdAutomacaoBomba", SqlDbType.Int)
            .Parameters("@CdAutomacaoBomba").Value = CdAutomacaoBomba
        End With

        Try
            rdrDataReader = cmdCommand.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return rdrDataReader
    End Function

    ''' <summary>
    ''' Writes the caixa-shortage flag for one bico. All three values are always bound with no NULL
    ''' mapping, so zero keys are sent as 0 and the flag is sent as a Bit.
    ''' </summary>
    Sub _atualizarIcBloqueadoPorFaltaDeCaixa(ByRef BDados As BancoDeDados,
                                             ByRef CdPessoaUsuaria As Integer,
                                             ByRef CdBico As Integer,
                                             ByRef IcBloqueadoPorFaltaDeCaixa As Boolean) Implements IBicoDAL._atualizarIcBloqueadoPorFaltaDeCaixa
        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        strSQL = BicoDALSQL._atualizarIcBloqueadoPorFaltaDeCaixaSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        Dim NoSequencia As Integer = 0

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@CdBico", SqlDbType.Int)
            .Parameters("@CdBico").Value = CdBico
        End With

        ' The Boolean binds to the Bit parameter as 1 for True and 0 for False.
        With cmdCommand
            .Parameters.Add("@IcBloqueadoPorFaltaDeCaixa", SqlDbType.Bit)
            .Parameters("@IcBloqueadoPorFaltaDeCaixa").Value = IcBloqueadoPorFaltaDeCaixa
        End With

        Try
            ' The affected-row count is ignored, so a bico that matches no row is not reported.
            cmdCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes the release data for one bico through the command from ComandoAtulizarLiberacaoBico,
    ''' filling its eleven parameters by name. Integer keys are compared with Nothing, which for an
    ''' Integer means 0, so a zero CdPessoaUsuaria, CdBico or CdCaixa is sent as NULL. CdVeiculo
    ''' becomes NULL only when it is Nothing; an empty plate string is sent as "".
    ''' </summary>
    Sub _atulizarLiberacaoBico(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdBico As Integer, ByRef CdCaixa As Integer, ByRef CdVeiculo As String, ByRef NoTipoPagamento As Integer, ByRef NoTipoVencimento As Integer, ByRef IcBaixaAutomatica As Boolean, ByRef VlAbastecimento As Decimal, ByRef TxDescontoAbastecimento As Decimal, ByRef FlAutorizarAbastecimento As Boolean, ByRef NoHodometro As Integer) Implements IBicoDAL._atulizarLiberacaoBico
        Dim atualizarCommand As DbCommand
        atualizarCommand = ComandoAtulizarLiberacaoBico(BDados.Conexao)


        ' Not X = Nothing on an Integer is true for any nonzero value, so 15 is sent as 15 and 0
        ' as NULL.
        If Not CdPessoaUsuaria = Nothing Then
            atualizarCommand.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Else
            atualizarCommand.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
        End If

        ' Same zero rule for CdBico: 0 sends NULL to @Cd_Bico.
        If Not CdBico = Nothing Then
            atualizarCommand.Parameters("@Cd_Bico").Value = CdBico
        Else
            atualizarCommand.Parameters("@Cd_Bico").Value = System.Convert.DBNull
        End If

        ' CdCaixa = 0 stores NULL in Cd_Caixa; CdCaixa = 4 stores 4.
        If Not CdCaixa = Nothing Then
            atualizarCommand.Parameters("@Cd_Caixa").Value = CdCaixa
        Else
            atualizarCommand.Parameters("@Cd_Caixa").Value = System.Convert.DBNull
        End If

        ' Only a Nothing plate becomes NULL; the builder declares the parameter as VarChar(8).
        If Not CdVeiculo Is Nothing Then
            atualizarCommand.Parameters("@Cd_Veiculo").Value = CdVeiculo
        Else
            atualizarCommand.Parameters("@Cd_Veiculo").Value = System.Convert.DBNull
        End If

        If Not IsDBNull(NoTipoPagamento) Then
            atualizarCommand.Parameters("@No_TipoPagamento").Value = NoTipoPagamento
        Else
            atualizarCommand.Parameters("@No_TipoPagamento").Value = System.Convert.DBNull
        End If

        If Not IsDBNull(NoTipoVencimento) Then
            atualizarCommand.Parameters("@No_TipoVencimento").Value = NoTipoVencimento
        Else
            atualizarCommand.Parameters("@No_TipoVencimento").Value = System.Convert.DBNull
        End If

        If Not IsDBNull(IcBaixaAutomatica) Then
            atualizarCommand.Parameters("@Ic_BaixaAutomatica").Value = IcBaixaAutomatica
        Else
            atualizarCommand.Parameters("@Ic_BaixaAutomatica").Value = System.Convert.DBNull
        End If

        If Not IsDBNull(VlAbastecimento) Then
            atualizarCommand.Parameters("@Vl_Abastecimento").Value = VlAbastecimento
        Else
            atualizarCommand.Parameters("@Vl_Abastecimento").Value = System.Convert.DBNull
        End If

        If Not IsDBNull(TxDescontoAbastecimento) Then
            atualizarCommand.Parameters("@Tx_DescontoAbastecimento").Value = TxDescontoAbastecimento
        Else
            atualizarCommand.Parameters("@Tx_DescontoAbastecimento").Value = System.Convert.DBNull
        End If

        If Not IsDBNull(FlAutorizarAbastecimento) Then
            atualizarCommand.Parameters("@Fl_AutorizarAbastecimento").Value = FlAutorizarAbastecimento
        Else
            atualizarCommand.Parameters("@Fl_AutorizarAbastecimento").Value = System.Convert.DBNull
        End If

        If Not IsDBNull(NoHodometro) Then
            atualizarCommand.Parameters("@No_Hodometro").Value = NoHodometro
        Else
            atualizarCommand.Parameters("@No_Hodometro").Value = System.Convert.DBNull
        End If

        Try
            atualizarCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(atualizarCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sets the status of a bico located by its number. Zero for CdPessoaUsuaria or NoBico sends
    ''' NULL, and because VB compares a Nothing string as equal to String.Empty, both Nothing and ""
    ''' send a NULL status. This overload and the next one both implement the same interface member
    ''' name and differ only by the hose number.
    ''' </summary>
    Sub _atualizarStatusPeloNumeroDaBico(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoBico As Integer, DeStatus As String) Implements IBicoDAL._atualizarStatusPeloNumeroDaBico
        Dim cmdAtulizar As DbCommand
        cmdAtulizar = ComandoAtualizarStatusNumeroBico(BDados.Conexao)

        With cmdAtulizar

            ' Comparing an Integer with Nothing compares with 0, so only a zero owner code becomes
            ' NULL.
            If CdPessoaUsuaria <> Nothing Then
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            Else
                .Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If NoBico <> Nothing Then
                .Parameters("@No_Bico").Value = NoBico
            Else
                .Parameters("@No_Bico").Value = System.Convert.DBNull
            End If

            ' The command declares @De_Status as VarChar(10) here, wider than the 1-character
            ' status declared for the insert, update and address-based status commands.
            If DeStatus <> String.Empty Then
                .Parameters("@De_Status").Value = DeStatus
            Else
                .Parameters("@De_Status").Value = System.Convert.DBNull
            End If

        End With
        Try
            cmdAtulizar.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdAtulizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same as the previous overload plus a hose number, taken through the command from
    ''' ComandoAtualizarStatusNumeroBicoEMangueira. Each zero number is sent as NULL, and Nothing or
    ''' "" status is sent as NULL.
    ''' </summary>
    Sub _atualizarStatusPeloNumeroDaBico(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoBico As Integer, ByRef NoMangueira As Integer, ByRef DeStatus As String) Implements IBicoDAL._atualizarStatusPeloNumeroDaBico
        Dim cmdAtulizar As DbCommand
        cmdAtulizar = ComandoAtualizarStatusNumeroBicoEMangueira(BDados.Conexao)

        With cmdAtulizar

            If CdPessoaUsuaria <> Nothing Then
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            Else
                .Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If NoBico <> Nothing Then
                .Parameters("@No_Bico").Value = NoBico
            Else
                .Parameters("@No_Bico").Value = System.Convert.DBNull
            End If

            ' A hose number of 0 is sent as NULL, not as 0.
            If NoMangueira <> Nothing Then
                .Parameters("@No_Mangueira").Value = NoMangueira
            Else
                .Parameters("@No_Mangueira").Value = System.Convert.DBNull
            End If

            If DeStatus <> String.Empty Then
                .Parameters("@De_Status").Value = DeStatus
            Else
                .Parameters("@De_Status").Value = System.Convert.DBNull
            End If

        End With
        Try
            cmdAtulizar.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdAtulizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sets the status of a bico located by its logical address. Both strings are tested against
    ''' String.Empty, so Nothing or "" become NULL; the insert and update paths, which test the
    ''' address with Is Nothing, keep "" instead.
    ''' </summary>
    Sub _atualizarStatusDoBico(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DeEnderecoLogico As String, ByRef DeStatus As String) Implements IBicoDAL._atualizarStatusDoBico
        Dim cmdAtulizar As DbCommand
        cmdAtulizar = ComandoAtualizarStatusDoBico(BDados.Conexao)

        With cmdAtulizar

            If CdPessoaUsuaria <> Nothing Then
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            Else
                .Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            ' An empty address sends NULL, so whether any row is matched then depends on how the
            ' SQL text compares against NULL.
            If DeEnderecoLogico <> String.Empty Then
                .Parameters("@De_EnderecoLogicoBico").Value = DeEnderecoLogico
            Else
                .Parameters("@De_EnderecoLogicoBico").Value = System.Convert.DBNull
            End If

            ' Status goes through the command declared as VarChar(1) by
            ' ComandoAtualizarStatusDoBico.
            If DeStatus <> String.Empty Then
                .Parameters("@De_Status").Value = DeStatus
            Else
                .Parameters("@De_Status").Value = System.Convert.DBNull
            End If

        End With
        Try
            cmdAtulizar.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdAtulizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the non-query from ObterUpdateVerificarBicosComQuebraContinuidadeEncerranteSQL for one
    ''' bico and sequence number and returns nothing to the caller. Each of the three values becomes
    ''' NULL when it is 0.
    ''' </summary>
    Sub _verificarBicosComQuebraContinuidadeEncerrantes(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdBico As Integer, ByRef NoSequenciaDeEncerrante As Integer) Implements IBicoDAL._verificarBicosComQuebraContinuidadeEncerrantes
        Dim cmdAtulizar As DbCommand
        cmdAtulizar = ComandoVerificarBicosComQuebraContinuidadeEncerrante(BDados.Conexao)

        Dim NoSequencia As Integer = 0

        With cmdAtulizar

            ' Integer compared with Nothing means compared with 0, so CdPessoaUsuaria = 0 sends
            ' NULL.
            If CdPessoaUsuaria <> Nothing Then
                .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            Else
                .Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If CdBico <> Nothing Then
                .Parameters("@Cd_Bico").Value = CdBico
            Else
                .Parameters("@Cd_Bico").Value = System.Convert.DBNull
            End If

            ' A sequence number of 0 is sent as NULL, not 0.
            If NoSequenciaDeEncerrante <> Nothing Then
                .Parameters("@No_SequenciaDeEncerrante").Value = NoSequenciaDeEncerrante
            Else
                .Parameters("@No_SequenciaDeEncerrante").Value = System.Convert.DBNull

            End If

        End With
        Try
            ' Only exceptions surface; the number of rows changed is not returned.
            cmdAtulizar.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdAtulizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the statement from _selectUpDateCheckSumDeRegistroPAFSQL for the bico named by BicoBO's
    ''' two key fields; no other field of BicoBO is read. A key part of 0 is sent as NULL.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BicoBO As BicoBO) Implements IBicoDAL._atualizarCheckSumDeRegistroPAF
        Dim cmdAtualizar As DbCommand

        cmdAtualizar = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        ' The command from _obterComandoCheckSumDeRegistroPAF already declares both parameters, so
        ' only their values are set here.
        With BicoBO

            If .CdPessoaUsuaria <> 0 Then
                cmdAtualizar.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdAtualizar.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdBico <> 0 Then
                cmdAtualizar.Parameters("@Cd_Bico").Value = .CdBico
            Else
                cmdAtualizar.Parameters("@Cd_Bico").Value = System.Convert.DBNull
            End If
        End With

        Try
            cmdAtualizar.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdAtualizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum statement with no parameters, so it acts on whatever rows its
    ''' SQL text covers.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IBicoDAL._atualizarCheckSumDeTabelaPAF
        Dim cmdAtualizar As DbCommand

        ' The builder attaches BDados.Conexao and adds no parameters.
        cmdAtualizar = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmdAtualizar.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdAtualizar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from _selectValidarCheckSumDeTabelaPAFSQL equals 0; any
    ''' other number, for example 2, leaves False. The comparison is late-bound, so a query with no
    ''' rows (Nothing) also compares equal to 0 and gives True.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IBicoDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        Dim CheckSumCorreto As Boolean = False

        strSQL = BicoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        Try
            ' Assignment happens only in the success case; the False initial value stands for
            ' every other result.
            If cmdCommand.ExecuteScalar() = 0 Then
                CheckSumCorreto = True
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        ' The result is returned after Try, so a rethrown exception leaves no value.
        Return CheckSumCorreto
    End Function

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BicoBO As BicoBO) As Boolean Implements IBicoDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        Dim CheckSumCorreto As Boolean

        strSQL = BicoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' The SQL builder here takes no arguments, unlike _obter, so the text is the same
        ' whichever key parts are bound.
        With BicoBO
            If .CdPessoaUsuaria <> 0 Then
                cmdCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmdCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            If .CdBico <> 0 Then
                cmdCommand.Parameters.Add("@Cd_Bico", SqlDbType.Int)
                cmdCommand.Parameters("@Cd_Bico").Value = .CdBico
            End If
        End With

        Try
            ' Example: a scalar of 0 gives True; a scalar of 1 gives False. Nothing also compares
            ' equal to 0 and gives True.
            If cmdCommand.ExecuteScalar() = 0 Then
                CheckSumCorreto = True
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return CheckSumCorreto
    End Function


    ''' <summary>
    ''' Runs the statement from _alterarPrecoBicoSQL for one CdPessoaUsuaria and product; both
    ''' parameters are always bound, zeros included, and nothing is returned.
    ''' </summary>
    Sub _alterarPrecoBico(ByRef BDados As BancoDeDados,
                   ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) Implements IBicoDAL._alterarPrecoBico
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL._alterarPrecoBicoSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)
        Dim NoSequencia As Integer = 0

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With cmdCommand
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
        End With

        Try
            cmdCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the statement from _atribuirSequenciaDeEncerranteAoBicoSQL for one bico and returns its
    ''' scalar through CInt, so a query with no rows gives 0 and DBNull throws InvalidCastException.
    ''' </summary>
    Function _atribuirSequenciaDeEncerranteAoBico(ByRef BDados As BancoDeDados,
   ByRef CdPessoaUsuaria As Integer, ByRef CdBico As Integer) As Integer Implements IBicoDAL._atribuirSequenciaDeEncerranteAoBico
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL._atribuirSequenciaDeEncerranteAoBicoSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)
        Dim NoSequencia As Integer = 0

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With cmdCommand
            .Parameters.Add("@CdBico", SqlDbType.Int)
            .Parameters("@CdBico").Value = CdBico
        End With

        Try
            ' The Return inside Try hands back the converted value; the Catch branches only
            ' rethrow.
            Return CInt(cmdCommand.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the statement from _atualizarBicoComQuebraContinuidadeEncerrantesSQL for one
    ''' CdPessoaUsuaria with no result returned.
    ''' </summary>
    Sub _atualizarBicoComQuebraContinuidadeEncerrantes(ByRef BDados As BancoDeDados,
                                                       ByVal CdPessoaUsuaria As Integer) Implements IBicoDAL._atualizarBicoComQuebraContinuidadeEncerrantes
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        ' The value goes to the SQL builder and is also bound as @CdPessoaUsuaria, which is always
        ' added, zero included.
        strSQL = BicoDALSQL._atualizarBicoComQuebraContinuidadeEncerrantesSQL(CdPessoaUsuaria)

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            cmdCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Runs the statement from _reenviarPrecoParaBicosSQL for one CdPessoaUsuaria; the value is
    ''' both passed to the builder and bound, zero included.
    ''' </summary>
    Sub _reenviarPrecoParaBicos(ByRef BDados As BancoDeDados,
                                ByVal CdPessoaUsuaria As Integer) Implements IBicoDAL._reenviarPrecoParaBicos
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        ' The text may depend on CdPessoaUsuaria, so it is built on every call.
        strSQL = BicoDALSQL._reenviarPrecoParaBicosSQL(CdPessoaUsuaria)

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            cmdCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the statement from _enviarPrecoParaBicosSQL for one CdPessoaUsuaria and product, with
    ''' both values always bound; unlike _reenviarPrecoParaBicos the builder takes no arguments.
    ''' </summary>
    Sub _enviarPrecoParaBicos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, CdProduto As Integer) Implements IBicoDAL._enviarPrecoParaBicos
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        ' Both placeholders must appear in the fixed text, since both parameters are always added.
        strSQL = BicoDALSQL._enviarPrecoParaBicosSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto
        End With

        Try
            cmdCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the statement from _atualizarResponsabilidadesSQL for one bico and caixa. BDados is
    ''' ByVal here, unlike most methods, but only its Conexao is read, so the passing mode makes no
    ''' difference to callers.
    ''' </summary>
    Sub _atualizarResponsabilidades(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, CdBico As Integer, CdCaixa As Integer) Implements IBicoDAL._atualizarResponsabilidades
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        ' The three values go to the SQL builder and are also bound below, all three always, zeros
        ' included.
        strSQL = BicoDALSQL._atualizarResponsabilidadesSQL(CdPessoaUsuaria, CdBico, CdCaixa)

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        Dim NoSequencia As Integer = 0

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@CdBico", SqlDbType.Int)
            .Parameters("@CdBico").Value = CdBico
        End With

        With cmdCommand
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            cmdCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the caixa code from the scalar of _obterUltimoCaixaQueAssumiuResponsabilidadeSQL for
    ''' one bico, given the current caixa; all three values are passed to the builder and always
    ''' bound.
    ''' </summary>
    Function _obterUltimoCaixaQueAssumiuResponsabilidade(BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBico As Integer, CdCaixaAtual As Integer) As Integer Implements IBicoDAL._obterUltimoCaixaQueAssumiuResponsabilidade
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL._obterUltimoCaixaQueAssumiuResponsabilidadeSQL(CdPessoaUsuaria, CdBico, CdCaixaAtual)

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@CdBico", SqlDbType.Int)
            .Parameters("@CdBico").Value = CdBico
        End With

        With cmdCommand
            .Parameters.Add("@CdCaixaAtual", SqlDbType.Int)
            .Parameters("@CdCaixaAtual").Value = CdCaixaAtual
        End With

        Try
            ' The Object-to-Integer conversion happens at Return, so a query with no rows gives 0
            ' and a DBNull result throws InvalidCastException.
            Return cmdCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the last electronic encerrante for a bico located by logical address, as Decimal
    ''' converted from the scalar; a query with no rows gives 0.
    ''' </summary>
    Function _obterUltimoEncerranteEletronico(BDados As BancoDeDados, CdPessoaUsuaria As Integer, DeEnderecoLogicoBico As String) As Decimal Implements IBicoDAL._obterUltimoEncerranteEletronico
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        ' Both values go to the SQL builder and are also bound; the address parameter is VarChar
        ' with no size, so its full length is sent.
        strSQL = BicoDALSQL._ObterUltimoEncerranteEletronicoSQL(CdPessoaUsuaria, DeEnderecoLogicoBico)
        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@DeEnderecoLogicoBico", SqlDbType.VarChar)
            .Parameters("@DeEnderecoLogicoBico").Value = DeEnderecoLogicoBico
        End With

        Try
            ' A DBNull scalar makes the implicit Decimal conversion throw InvalidCastException,
            ' which passes through the general Catch.
            Return cmdCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the statement from _excluirResponsabilidadeDeCaixaFechadoSQL for one CdPessoaUsuaria,
    ''' always binding the value, zero included.
    ''' </summary>
    Sub _excluirResponsabilidadeDeCaixaFechado(BDados As BancoDeDados, CdPessoaUsuaria As Integer) Implements IBicoDAL._excluirResponsabilidadeDeCaixaFechado
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        ' The builder receives the same value that is bound below, so both must keep using
        ' @CdPessoaUsuaria.
        strSQL = BicoDALSQL._excluirResponsabilidadeDeCaixaFechadoSQL(CdPessoaUsuaria)

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            cmdCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the responsibility-control type of one bico, mapping a NULL result to 0 and
    ''' converting other values with CInt; a query with no rows also gives 0. Each key part is bound
    ''' only when nonzero.
    ''' </summary>
    Function _obterTipoControleResponsabilidadeDoBico(ByRef BDados As BancoDeDados,
                                            ByVal CdPessoaUsuaria As Integer,
                                            ByVal CdBico As Integer) As Integer Implements IBicoDAL._obterTipoControleResponsabilidadeDoBico
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        ' The builder takes CdBico first and CdPessoaUsuaria second, the reverse of this method's
        ' parameter order; keep that order when changing either signature.
        strSQL = BicoDALSQL._obterTipoControleResponsabilidadeDoBicoSQL(CdBico, CdPessoaUsuaria)

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' Comparing an Integer with Nothing compares with 0, so a zero owner code leaves
        ' @CdPessoaUsuaria unbound.
        If CdPessoaUsuaria <> Nothing Then
            With cmdCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdBico <> Nothing Then
            With cmdCommand
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        Try
            ' The DBNull test must come before CInt, which would throw on DBNull.
            If IsDBNull(cmdCommand.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(cmdCommand.ExecuteScalar())
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the Boolean read from _verificaSeHouveTrocaDeTurnoSQL for one CdPessoaUsuaria and
    ''' caixa; both values are always bound. A NULL result gives False, and otherwise the scalar
    ''' converts to Boolean.
    ''' </summary>
    Function _verificaSeHouveTrocaDeTurno(ByRef BDados As BancoDeDados,
                                          CdPessoaUsuaria As Integer, CdCaixa As Integer) As Boolean Implements IBicoDAL._verificaSeHouveTrocaDeTurno
        Dim strSQL As String
        Dim cmdCommand As SqlCommand = Nothing

        strSQL = BicoDALSQL._verificaSeHouveTrocaDeTurnoSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            ' A query with no rows gives Nothing, which is not DBNull, so it reaches the Else
            ' branch, where Nothing converts to False.
            If IsDBNull(cmdCommand.ExecuteScalar()) Then
                Return False
            Else
                ' Numeric results convert as 0 to False and any other number to True, so 1 or 2
                ' both give True.
                Return cmdCommand.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over encerrante control rows for one CdPessoaUsuaria between two
    ''' dates. All three parameters are always bound, and both dates are sent as SqlDbType.Date. The
    ''' caller owns the reader and must close it.
    ''' </summary>
    Function _obterControleDeEncerrante(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As System.Data.Common.DbDataReader Implements IBicoDAL._obterControleDeEncerrante
        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        Dim rdrDataReader As SqlDataReader

        strSQL = BicoDALSQL._obterControleDeEncerranteSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        Dim NoSequencia As Integer = 0

        With cmdCommand
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmdCommand
            ' SqlDbType.Date keeps only the day, so day D at 18:30 is sent as day D and the time
            ' part of the argument has no effect.
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With cmdCommand
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            ' The SQL text comes from a builder with no arguments, so all three placeholders must
            ' be present in it.
            rdrDataReader = cmdCommand.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return rdrDataReader
    End Function

    ''' <summary>
    ''' Returns a bico count through CInt. CdPessoaUsuaria is bound only when nonzero, and
    ''' IcBicoAtivo only when it is not -1, here as Int rather than the Bit used by _consultar.
    ''' </summary>
    Function _obterQuantidadeDeBico(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, IcBicoAtivo As Integer) As Integer Implements IBicoDAL._obterQuantidadeDeBico
        Dim strSQL As String
        Dim cmdCommand As SqlCommand

        strSQL = BicoDALSQL._obterQuantidadeDeBicoSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmdCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' -1 is the "any state" marker, the same as in _consultar; 0 and 1 are sent as integers.
        If IcBicoAtivo <> -1 Then
            With cmdCommand
                .Parameters.Add("@IcBicoAtivo", SqlDbType.Int)
                .Parameters("@IcBicoAtivo").Value = IcBicoAtivo
            End With
        End If

        Try
            ' A query with no rows gives 0 through CInt, the same as a real count of 0.
            Return CInt(cmdCommand.ExecuteScalar())

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader over rows of _bicosComRemanescenteSQL for a window computed from the
    ''' clock at call time. CdPessoaUsuaria is bound only when nonzero; both dates are always bound.
    ''' </summary>
    Function _bicosComRemanescente(ByRef BDados As BancoDeDados,
                                    CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IBicoDAL._bicosComRemanescente
        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        Dim rdrDataReader As SqlDataReader

        strSQL = BicoDALSQL._bicosComRemanescenteSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmdCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' DtInicial is three days before now, reduced to its date: a call on day D at 10:00 binds
        ' day D-3.
        With cmdCommand
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DateTime.Now.AddDays(-3)
        End With

        ' DtFinal is today's date; DateTime.Now is read separately from the line above, so a call
        ' right at midnight can bind dates four days apart.
        With cmdCommand
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DateTime.Now
        End With

        Try
            rdrDataReader = cmdCommand.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return rdrDataReader
    End Function

    ''' <summary>
    ''' Returns an open reader over the opening and closing encerrantes and sales for one closing
    ''' date. CdPessoaUsuaria is bound only when nonzero; the date is always bound.
    ''' </summary>
    Function _encerranteInicialFinalEVenda(ByRef BDados As BancoDeDados,
                                   CdPessoaUsuaria As Integer,
                                   DtFechamento As Date) As System.Data.Common.DbDataReader Implements IBicoDAL._encerranteInicialFinalEVenda

        Dim strSQL As String
        Dim cmdCommand As SqlCommand
        Dim rdrDataReader As SqlDataReader

        strSQL = BicoDALSQL._encerranteInicialFinalEVendaSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmdCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' SqlDbType.Date drops the time of DtFechamento, so any time on day D selects day D.
        With cmdCommand
            .Parameters.Add("@DtFechamento", SqlDbType.Date)
            .Parameters("@DtFechamento").Value = DtFechamento
        End With

        Try
            rdrDataReader = cmdCommand.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return rdrDataReader
    End Function

    ''' <summary>
    ''' Returns an open reader over the tanks linked to one bico. Each key part is bound only when
    ''' nonzero, so the fixed text from _tanquesLigadosAoBicoSQL is run with whichever of the two
    ''' parameters exist.
    ''' </summary>
    Function _tanquesLigadosAoBico(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdBico As Integer) As DbDataReader Implements IBicoDAL._tanquesLigadosAoBico
        Dim strSQL As String
        Dim cmdCommand As SqlCommand = Nothing
        Dim rdrDataReader As SqlDataReader

        strSQL = BicoDALSQL._tanquesLigadosAoBicoSQL()

        cmdCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With cmdCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Comparing an Integer with Nothing means comparing with 0, so CdBico = 0 leaves @CdBico
        ' unbound.
        If CdBico <> Nothing Then
            With cmdCommand
                .Parameters.Add("@CdBico", SqlDbType.Int)
                .Parameters("@CdBico").Value = CdBico
            End With
        End If

        Try
            rdrDataReader = cmdCommand.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmdCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return rdrDataReader
    End Function

    ''' <summary>
    ''' Declares every parameter the insert text uses, each with a SQL type, a size and a
    ''' source-column name. The source column only matters when a DataAdapter drives the command;
    ''' here _incluir assigns every value directly. For fixed-length types such as Int, Bit,
    ''' DateTime and Float the size is ignored; for VarChar it is the most characters sent.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmdComando As SqlCommand
        Dim strSQL As String

        strSQL = BicoDALSQL._consultarSQLInsert()
        cmdComando = New SqlCommand(strSQL, conexao)

        ' The names declared here are the ones _incluir looks up; renaming one here without
        ' renaming it there, and in the SQL text, breaks the insert.
        cmdComando.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        cmdComando.Parameters.Add("@Cd_AltPreco", SqlDbType.Int, 10, "Cd_AltPreco")
        cmdComando.Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int, 10, "Cd_AutomacaoBomba")
        cmdComando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        cmdComando.Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
        cmdComando.Parameters.Add("@Cd_Bomba", SqlDbType.Int, 10, "Cd_Bomba")
        cmdComando.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        ' Cd_Conta is limited to 20 characters and Cd_Veiculo below to 8.
        cmdComando.Parameters.Add("@Cd_Conta", SqlDbType.VarChar, 20, "Cd_Conta")
        cmdComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdComando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmdComando.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        ' With a size of 8, a longer plate value is cut to its first 8 characters when sent.
        cmdComando.Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")

        ' The address is capped at 2 characters and the status at 1; a status such as "AB" is sent
        ' as "A".
        cmdComando.Parameters.Add("@De_EnderecoLogicoBico", SqlDbType.VarChar, 2, "De_EnderecoLogicoBico")
        cmdComando.Parameters.Add("@De_Status", SqlDbType.VarChar, 1, "De_Status")

        cmdComando.Parameters.Add("@Ds_Bico", SqlDbType.VarChar, 2, "Ds_Bico")
        cmdComando.Parameters.Add("@Ds_SequenciaLeituraEncerrante", SqlDbType.VarChar, 5, "Ds_SequenciaLeituraEncerrante")

        ' Flags are Bit parameters, so the size of 6 has no effect.
        cmdComando.Parameters.Add("@Fl_AlterarPrecoAutomacao", SqlDbType.Bit, 6, "Fl_AlterarPrecoAutomacao")
        cmdComando.Parameters.Add("@Fl_AutorizarAbastecimento", SqlDbType.Bit, 6, "Fl_AutorizarAbastecimento")
        cmdComando.Parameters.Add("@Fl_BloquearBico", SqlDbType.Bit, 6, "Fl_BloquearBico")

        ' DateTime keeps the full time, unlike the Date parameters used by the reporting readers.
        cmdComando.Parameters.Add("@Hr_UltimaConferenciaEncerrante", SqlDbType.DateTime, 10, "Hr_UltimaConferenciaEncerrante")

        cmdComando.Parameters.Add("@Ic_BaixaAutomatica", SqlDbType.Bit, 6, "Ic_BaixaAutomatica")
        cmdComando.Parameters.Add("@Ic_BloqueadoPorFaltaDeCaixa", SqlDbType.Bit, 6, "Ic_BloqueadoPorFaltaDeCaixa")
        cmdComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        cmdComando.Parameters.Add("@Nm_ComputadorBaixaAutomatica", SqlDbType.VarChar, 30, "Nm_ComputadorBaixaAutomatica")
        cmdComando.Parameters.Add("@Nm_IdDocumento", SqlDbType.VarChar, 20, "Nm_IdDocumento")

        cmdComando.Parameters.Add("@No_Bomba", SqlDbType.Int, 10, "No_Bomba")
        cmdComando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        ' Encerrante and quantity values are Float, so they travel as doubles; the size of 15 has
        ' no effect on Float.
        cmdComando.Parameters.Add("@No_EncerranteInicial", SqlDbType.Float, 15, "No_EncerranteInicial")
        cmdComando.Parameters.Add("@No_Hodometro", SqlDbType.Int, 10, "No_Hodometro")
        cmdComando.Parameters.Add("@No_Mangueira", SqlDbType.Int, 10, "No_Mangueira")
        cmdComando.Parameters.Add("@No_SequenciaDeEncerrante", SqlDbType.Int, 10, "No_SequenciaDeEncerrante")
        cmdComando.Parameters.Add("@No_TipoControleResponsabilidade", SqlDbType.Int, 10, "No_TipoControleResponsabilidade")
        cmdComando.Parameters.Add("@No_TipoPagamento", SqlDbType.Int, 10, "No_TipoPagamento")
        cmdComando.Parameters.Add("@No_TipoVencimento", SqlDbType.Int, 10, "No_TipoVencimento")
        cmdComando.Parameters.Add("@No_UltEncerrante", SqlDbType.Float, 15, "No_UltEncerrante")
        cmdComando.Parameters.Add("@No_UltEncerranteAutomacao", SqlDbType.Float, 15, "No_UltEncerranteAutomacao")
        cmdComando.Parameters.Add("@No_UltimoSequencialAutomacaoConferido", SqlDbType.Int, 10, "No_UltimoSequencialAutomacaoConferido")

        cmdComando.Parameters.Add("@Qt_AbaMed", SqlDbType.Float, 15, "Qt_AbaMed")
        cmdComando.Parameters.Add("@Qt_Diferenca", SqlDbType.Float, 15, "Qt_Diferenca")
        cmdComando.Parameters.Add("@Qt_DiferencaEncerranteMecanico", SqlDbType.Float, 15, "Qt_DiferencaEncerranteMecanico")
        cmdComando.Parameters.Add("@Qt_Emitir", SqlDbType.Float, 15, "Qt_Emitir")
        cmdComando.Parameters.Add("@Qt_LitrosReinicioAutomacao", SqlDbType.Int, 10, "Qt_LitrosReinicioAutomacao")
        cmdComando.Parameters.Add("@Qt_ReinicioAutomacao", SqlDbType.Int, 10, "Qt_ReinicioAutomacao")

        ' For Decimal parameters 15 is a size, not a precision, and no precision or scale is set
        ' here.
        cmdComando.Parameters.Add("@Tx_Acrescimo", SqlDbType.Decimal, 15, "Tx_Acrescimo")
        cmdComando.Parameters.Add("@Tx_Desconto", SqlDbType.Decimal, 15, "Tx_Desconto")
        cmdComando.Parameters.Add("@Tx_DescontoAbastecimento", SqlDbType.Decimal, 15, "Tx_DescontoAbastecimento")

        cmdComando.Parameters.Add("@Vl_Abastecimento", SqlDbType.Decimal, 15, "Vl_Abastecimento")
        cmdComando.Parameters.Add("@Vl_Acrescimo", SqlDbType.Decimal, 15, "Vl_Acrescimo")
        cmdComando.Parameters.Add("@Vl_Desconto", SqlDbType.Decimal, 15, "Vl_Desconto")
        cmdComando.Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")

        ' The command is returned unfilled; the caller must set every value before executing it.
        Return cmdComando
    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmdComando As SqlCommand
        Dim strSQL As String

        strSQL = BicoDALSQL._consultarSQLUpdate()
        cmdComando = New SqlCommand(strSQL, conexao)

        cmdComando.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        cmdComando.Parameters.Add("@Cd_AltPreco", SqlDbType.Int, 10, "Cd_AltPreco")
        cmdComando.Parameters.Add("@Cd_AutomacaoBomba", SqlDbType.Int, 10, "Cd_AutomacaoBomba")
        cmdComando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        cmdComando.Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
        cmdComando.Parameters.Add("@Cd_Bomba", SqlDbType.Int, 10, "Cd_Bomba")
        cmdComando.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmdComando.Parameters.Add("@Cd_Conta", SqlDbType.VarChar, 20, "Cd_Conta")
        cmdComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdComando.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmdComando.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        cmdComando.Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")

        cmdComando.Parameters.Add("@De_EnderecoLogicoBico", SqlDbType.VarChar, 2, "De_EnderecoLogicoBico")
        cmdComando.Parameters.Add("@De_Status", SqlDbType.VarChar, 1, "De_Status")

        cmdComando.Parameters.Add("@Ds_Bico", SqlDbType.VarChar, 2, "Ds_Bico")
        cmdComando.Parameters.Add("@Ds_SequenciaLeituraEncerrante", SqlDbType.VarChar, 5, "Ds_SequenciaLeituraEncerrante")

        cmdComando.Parameters.Add("@Fl_AlterarPrecoAutomacao", SqlDbType.Bit, 6, "Fl_AlterarPrecoAutomacao")
        cmdComando.Parameters.Add("@Fl_AutorizarAbastecimento", SqlDbType.Bit, 6, "Fl_AutorizarAbastecimento")
        cmdComando.Parameters.Add("@Fl_BloquearBico", SqlDbType.Bit, 6, "Fl_BloquearBico")

        cmdComando.Parameters.Add("@Hr_UltimaConferenciaEncerrante", SqlDbType.DateTime, 10, "Hr_UltimaConferenciaEncerrante")

        cmdComando.Parameters.Add("@Ic_BaixaAutomatica", SqlDbType.Bit, 6, "Ic_BaixaAutomatica")
        cmdComando.Parameters.Add("@Ic_BloqueadoPorFaltaDeCaixa", SqlDbType.Bit, 6, "Ic_BloqueadoPorFaltaDeCaixa")
        cmdComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        cmdComando.Parameters.Add("@Nm_ComputadorBaixaAutomatica", SqlDbType.VarChar, 30, "Nm_ComputadorBaixaAutomatica")
        cmdComando.Parameters.Add("@Nm_IdDocumento", SqlDbType.VarChar, 20, "Nm_IdDocumento")

        cmdComando.Parameters.Add("@No_Bomba", SqlDbType.Int, 10, "No_Bomba")
        cmdComando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        cmdComando.Parameters.Add("@No_EncerranteInicial", SqlDbType.Float, 15, "No_EncerranteInicial")
        cmdComando.Parameters.Add("@No_Hodometro", SqlDbType.Int, 10, "No_Hodometro")
        cmdComando.Parameters.Add("@No_Mangueira", SqlDbType.Int, 10, "No_Mangueira")
        cmdComando.Parameters.Add("@No_SequenciaDeEncerrante", SqlDbType.Int, 10, "No_SequenciaDeEncerrante")
        cmdComando.Parameters.Add("@No_TipoControleResponsabilidade", SqlDbType.Int, 10, "No_TipoControleResponsabilidade")
        cmdComando.Parameters.Add("@No_TipoPagamento", SqlDbType.Int, 10, "No_TipoPagamento")
        cmdComando.Parameters.Add("@No_TipoVencimento", SqlDbType.Int, 10, "No_TipoVencimento")
        cmdComando.Parameters.Add("@No_UltEncerrante", SqlDbType.Float, 15, "No_UltEncerrante")
        cmdComando.Parameters.Add("@No_UltEncerranteAutomacao", SqlDbType.Float, 15, "No_UltEncerranteAutomacao")
        cmdComando.Parameters.Add("@No_UltimoSequencialAutomacaoConferido", SqlDbType.Int, 10, "No_UltimoSequencialAutomacaoConferido")

        cmdComando.Parameters.Add("@Qt_AbaMed", SqlDbType.Float, 15, "Qt_AbaMed")
        cmdComando.Parameters.Add("@Qt_Diferenca", SqlDbType.Float, 15, "Qt_Diferenca")
        cmdComando.Parameters.Add("@Qt_DiferencaEncerranteMecanico", SqlDbType.Float, 15, "Qt_DiferencaEncerranteMecanico")
        cmdComando.Parameters.Add("@Qt_Emitir", SqlDbType.Float, 15, "Qt_Emitir")
        cmdComando.Parameters.Add("@Qt_LitrosReinicioAutomacao", SqlDbType.Int, 10, "Qt_LitrosReinicioAutomacao")
        cmdComando.Parameters.Add("@Qt_ReinicioAutomacao", SqlDbType.Int, 10, "Qt_ReinicioAutomacao")

        cmdComando.Parameters.Add("@Tx_Acrescimo", SqlDbType.Decimal, 15, "Tx_Acrescimo")
        cmdComando.Parameters.Add("@Tx_Desconto", SqlDbType.Decimal, 15, "Tx_Desconto")
        cmdComando.Parameters.Add("@Tx_DescontoAbastecimento", SqlDbType.Decimal, 15, "Tx_DescontoAbastecimento")

        cmdComando.Parameters.Add("@Vl_Abastecimento", SqlDbType.Decimal, 15, "Vl_Abastecimento")
        cmdComando.Parameters.Add("@Vl_Acrescimo", SqlDbType.Decimal, 15, "Vl_Acrescimo")
        cmdComando.Parameters.Add("@Vl_Desconto", SqlDbType.Decimal, 15, "Vl_Desconto")
        ' Size 5 here against 6 in the insert builder; both are ignored for Bit.
        cmdComando.Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 5, "Ic_Ativo")

        Return cmdComando
    End Function

    ''' <summary>
    ''' Declares only the two key parameters of the delete text; _excluir fills their values after
    ''' this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection,
                                              ByRef CdBico As Byte,
                                              ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
        Dim cmdComando As SqlCommand
        Dim strSQL As String

        strSQL = BicoDALSQL._consultarSQLDelete()
        cmdComando = New SqlCommand(strSQL, conexao)

        cmdComando.Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
        cmdComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmdComando
    End Function

    ''' <summary>
    ''' Declares the eleven parameters that _atulizarLiberacaoBico fills by name, on the text from
    ''' ObterUPADATELiberacaoBicoSQL.
    ''' </summary>
    Private Function ComandoAtulizarLiberacaoBico(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmdComando As SqlCommand
        Dim strSQL As String

        strSQL = BicoDALSQL.ObterUPADATELiberacaoBicoSQL()
        cmdComando = New SqlCommand(strSQL, conexao)

        ' Key and caixa parameters are Int; the plate is VarChar(8), matching the insert and
        ' update commands.
        cmdComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdComando.Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
        cmdComando.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmdComando.Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
        cmdComando.Parameters.Add("@No_TipoPagamento", SqlDbType.Int, 10, "No_TipoPagamento")
        cmdComando.Parameters.Add("@No_TipoVencimento", SqlDbType.Int, 10, "No_TipoVencimento")
        cmdComando.Parameters.Add("@Ic_BaixaAutomatica", SqlDbType.VarChar, 0, "Ic_BaixaAutomatica")
        cmdComando.Parameters.Add("@Vl_Abastecimento", SqlDbType.Decimal, 15, "Vl_Abastecimento")
        cmdComando.Parameters.Add("@Tx_DescontoAbastecimento", SqlDbType.Decimal, 15, "Tx_DescontoAbastecimento")
        cmdComando.Parameters.Add("@Fl_AutorizarAbastecimento", SqlDbType.VarChar, 0, "Fl_AutorizarAbastecimento")
        cmdComando.Parameters.Add("@No_Hodometro", SqlDbType.Int, 10, "No_Hodometro")

        Return cmdComando
    End Function

    ''' <summary>
    ''' Declares the three parameters used by the first _atualizarStatusPeloNumeroDaBico overload,
    ''' on the text from ObterUpdateStatusNumeroBicoSQL.
    ''' </summary>
    Private Function ComandoAtualizarStatusNumeroBico(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmdComando As SqlCommand
        Dim strSQL As String

        strSQL = BicoDALSQL.ObterUpdateStatusNumeroBicoSQL()
        cmdComando = New SqlCommand(strSQL, conexao)

        cmdComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdComando.Parameters.Add("@No_Bico", SqlDbType.Int, 10, "No_Bico")
        ' Status is VarChar(10) here, so texts up to 10 characters go through whole.
        cmdComando.Parameters.Add("@De_Status", SqlDbType.VarChar, 10, "De_Status")

        Return cmdComando
    End Function

    Private Function ComandoAtualizarStatusNumeroBicoEMangueira(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmdComando As SqlCommand
        Dim strSQL As String

        strSQL = BicoDALSQL.ObterUpdateStatusNumeroBicoEMangueiraSQL()
        cmdComando = New SqlCommand(strSQL, conexao)

        cmdComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdComando.Parameters.Add("@No_Bico", SqlDbType.Int, 10, "No_Bico")
        cmdComando.Parameters.Add("@No_Mangueira", SqlDbType.Int, 10, "No_Mangueira")
        cmdComando.Parameters.Add("@De_Status", SqlDbType.VarChar, 10, "De_Status")

        Return cmdComando
    End Function

    ''' <summary>
    ''' Declares the three parameters used by _atualizarStatusDoBico; the address is capped at 2
    ''' characters and the status at 1, matching the insert and update commands.
    ''' </summary>
    Private Function ComandoAtualizarStatusDoBico(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmdComando As SqlCommand
        Dim strSQL As String

        strSQL = BicoDALSQL.ObterUpdateStatusDoBicoSQL()
        cmdComando = New SqlCommand(strSQL, conexao)

        cmdComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdComando.Parameters.Add("@De_EnderecoLogicoBico", SqlDbType.VarChar, 2, "De_EnderecoLogicoBico")
        cmdComando.Parameters.Add("@De_Status", SqlDbType.VarChar, 1, "De_Status")

        Return cmdComando
    End Function

    ''' <summary>
    ''' Declares the three parameters filled by _verificarBicosComQuebraContinuidadeEncerrantes, all
    ''' Int.
    ''' </summary>
    Private Function ComandoVerificarBicosComQuebraContinuidadeEncerrante(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmdComando As SqlCommand
        Dim strSQL As String

        strSQL = BicoDALSQL.ObterUpdateVerificarBicosComQuebraContinuidadeEncerranteSQL()
        cmdComando = New SqlCommand(strSQL, conexao)

        cmdComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdComando.Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")
        cmdComando.Parameters.Add("@No_SequenciaDeEncerrante", SqlDbType.Int, 10, "@No_SequenciaDeEncerrante")

        Return cmdComando
    End Function

    ''' <summary>
    ''' Declares the two key parameters used by _atualizarCheckSumDeRegistroPAF on the text from
    ''' _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmdUpDate As SqlCommand
        Dim strSQL As String

        strSQL = BicoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        cmdUpDate = New SqlCommand(strSQL, conexao)

        cmdUpDate.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdUpDate.Parameters.Add("@Cd_Bico", SqlDbType.Int, 10, "Cd_Bico")

        Return cmdUpDate
    End Function

    ''' <summary>
    ''' Builds a command with no parameters for the table-wide checksum statement run by
    ''' _atualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim cmdUpDate As SqlCommand
        Dim strSQL As String

        ' The text takes no arguments, so every call runs the same statement.
        strSQL = BicoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        cmdUpDate = New SqlCommand(strSQL, conexao)

        Return cmdUpDate
    End Function
End Class
