' Implements the SQL Server data access for loyalty-program point entries. Queries return open
' SqlDataReaders or scalar values, and insert, update and delete run as non-queries. The SQL text
' comes from LancamentoPontoProgramaFidelidadeDALSQL. This class creates SqlCommands on
' BDados.Conexao and fills their parameters. Writes go through private factories that declare the
' full parameter set, and the interface methods then copy each BO field into it, turning zero, the
' default Date or Nothing into DBNull for selected fields. Each execution wraps SqlException in
' ExecuteSqlException and rethrows other exceptions; the connection must be open before any call.
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Each interface member is implemented as a Private method, so callers reach it only through an
''' ILancamentoPontoProgramaFidelidadeDAL reference. The class holds no fields, so every call builds
''' a new command and shares nothing with other calls.
''' </summary>
Public Class LancamentoPontoProgramaFidelidadeDALSqlServer
    Implements ILancamentoPontoProgramaFidelidadeDAL

    ''' <summary>
    ''' Runs a filtered query for point entries. Every filter is optional, and its default means the
    ''' parameter is not sent: 0 for numbers, blank text, or the Date default #12:00:00 AM#, which
    ''' is 01/01/0001 at midnight. The same arguments go to _consultarSQLSelect. SQL Server rejects
    ''' a command whose text references a parameter that was not added, so the conditions below must
    ''' match the ones used to build that text.
    ''' </summary>
    Private Function ILancamentoPontoProgramaFidelidadeDAL_consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdClienteFidelidade As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal DsLancamentoPontoProgramaFidelidade As String = "", Optional ByVal CdVeiculo As String = "", Optional ByVal DtEmissaoInicial As Date = #12:00:00 AM#, Optional ByVal DtEmissaoFinal As Date = #12:00:00 AM#, Optional ByVal HrLancamentoInicial As Date = #12:00:00 AM#, Optional ByVal HrLancamentoFinal As Date = #12:00:00 AM#, Optional ByVal NoCupomFiscal As Integer = 0, Optional ByVal NoImpressora As Byte = 0, Optional ByVal NoLancamentoPontoProgramaFidelidade As Integer = 0, Optional ByVal NoModoIdentificacao As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal NoOperacao As Integer = 0, Optional ByVal NoResgateProgramaFidelidade As Integer = 0) As System.Data.Common.DbDataReader Implements ILancamentoPontoProgramaFidelidadeDAL._consultar

        Dim vSQLSelect As String = LancamentoPontoProgramaFidelidadeDALSQL._consultarSQLSelect(CdAbastecimento, CdFuncionario, CdClienteFidelidade, CdPessoaUsuaria, CdTipoNF, DsLancamentoPontoProgramaFidelidade, CdVeiculo, DtEmissaoInicial, DtEmissaoFinal, HrLancamentoInicial, HrLancamentoFinal, NoCupomFiscal, NoImpressora, NoLancamentoPontoProgramaFidelidade, NoModoIdentificacao, NoNota, NoOperacao, NoResgateProgramaFidelidade)
        ' The command is bound to BDados.Conexao, which must already be open when ExecuteReader
        ' runs further down.
        Dim vComando As New SqlClient.SqlCommand(vSQLSelect, BDados.Conexao)

        ' @CdAbastecimento int
        If (CdAbastecimento <> 0) Then
            With (vComando)
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        ' @CdFuncionario int
        If (CdFuncionario <> 0) Then
            With (vComando)
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If

        ' @CdClienteFidelidade int
        If (CdClienteFidelidade <> 0) Then
            With (vComando)
                .Parameters.Add("@CdClienteFidelidade", SqlDbType.Int)
                .Parameters("@CdClienteFidelidade").Value = CdClienteFidelidade
            End With
        End If

        ' @CdPessoaUsuaria int
        If (CdPessoaUsuaria <> 0) Then
            With (vComando)
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' @CdTipoNF tinyint
        If (CdTipoNF <> 0) Then
            With (vComando)
                ' The argument is a Byte but is sent as a 32-bit Int. Every Byte value fits, so
                ' CdTipoNF = 55 is sent as 55.
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        ' @DsLancamentoPontoProgramaFidelidade varchar
        If (DsLancamentoPontoProgramaFidelidade.Trim() <> "") Then
            With (vComando)
                .Parameters.Add("@DsLancamentoPontoProgramaFidelidade", SqlDbType.VarChar)
                .Parameters("@DsLancamentoPontoProgramaFidelidade").Value = DsLancamentoPontoProgramaFidelidade
            End With
        End If

        ' @CdVeiculo varchar
        If (CdVeiculo.Trim() <> "") Then
            With (vComando)
                .Parameters.Add("@CdVeiculo", SqlDbType.VarChar)
                .Parameters("@CdVeiculo").Value = CdVeiculo
            End With
        End If

        ' @DtEmissao datetime
        If (DtEmissaoInicial <> #12:00:00 AM# And DtEmissaoFinal <> #12:00:00 AM#) Then
            With (vComando)
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.DateTime)
                .Parameters("@DtEmissaoInicial").Value = DtEmissaoInicial
                .Parameters("@DtEmissaoFinal").Value = DtEmissaoFinal
            End With
        End If

        ' @HrLancamento datetime
        If (HrLancamentoInicial <> #12:00:00 AM# And HrLancamentoFinal <> #12:00:00 AM#) Then
            With (vComando)
                .Parameters.Add("@HrLancamentoInicial", SqlDbType.DateTime)
                .Parameters.Add("@HrLancamentoFinal", SqlDbType.DateTime)
                .Parameters("@HrLancamentoInicial").Value = HrLancamentoInicial
                .Parameters("@HrLancamentoFinal").Value = HrLancamentoFinal
            End With
        End If

        ' @NoCupomFiscal int
        If (NoCupomFiscal <> 0) Then
            With (vComando)
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If

        ' @NoImpressora tinyint
        If (NoImpressora <> 0) Then
            With (vComando)
                ' The printer number is a Byte sent as Int, just like CdTipoNF.
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        ' @NoLancamentoPontoProgramaFidelidade int
        If (NoLancamentoPontoProgramaFidelidade <> 0) Then
            With (vComando)
                .Parameters.Add("@NoLancamentoPontoProgramaFidelidade", SqlDbType.Int)
                .Parameters("@NoLancamentoPontoProgramaFidelidade").Value = NoLancamentoPontoProgramaFidelidade
            End With
        End If

        ' @NoModoIdentificacao tinyint
        If (NoModoIdentificacao <> 0) Then
            With (vComando)
                .Parameters.Add("@NoModoIdentificacao", SqlDbType.Int)
                .Parameters("@NoModoIdentificacao").Value = NoModoIdentificacao
            End With
        End If

        ' @NoNota int
        If (NoNota <> 0) Then
            With (vComando)
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        ' @NoOperacao smallint
        If (NoOperacao <> 0) Then
            With (vComando)
                .Parameters.Add("@NoOperacao", SqlDbType.Int)
                .Parameters("@NoOperacao").Value = NoOperacao
            End With
        End If

        ' @NoResgateProgramaFidelidade int
        If (NoResgateProgramaFidelidade <> 0) Then
            With (vComando)
                .Parameters.Add("@NoResgateProgramaFidelidade", SqlDbType.Int)
                .Parameters("@NoResgateProgramaFidelidade").Value = NoResgateProgramaFidelidade
            End With
        End If

        ' The reader is returned open, and the caller owns it and must close it. Unless the
        ' connection allows multiple active result sets, no other command can run on
        ' BDados.Conexao until that reader is closed.
        Try
            Dim vDataReader As SqlClient.SqlDataReader

            vDataReader = vComando.ExecuteReader()
            Return vDataReader
        Catch ex As SqlClient.SqlException
            ' The SqlException is wrapped in an ExecuteSqlException whose text is built by
            ' MergeSqlEParametro from the command and the error. The original error is kept as the
            ' inner exception. Any other exception goes to the next Catch and is rethrown.
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function ILancamentoPontoProgramaFidelidadeDAL_obter(ByRef BDados As BancoDeDados, ByRef NoLancamentoPontoProgramaFidelidade As Integer) As System.Data.Common.DbDataReader Implements ILancamentoPontoProgramaFidelidadeDAL._obter

        Dim vSQLSelect As String = LancamentoPontoProgramaFidelidadeDALSQL._obterSQLSelect(NoLancamentoPontoProgramaFidelidade)
        Dim vComando As New SqlClient.SqlCommand(vSQLSelect, BDados.Conexao)

        ' @NoLancamentoPontoProgramaFidelidade int
        If (NoLancamentoPontoProgramaFidelidade <> 0) Then
            With (vComando)
                .Parameters.Add("@NoLancamentoPontoProgramaFidelidade", SqlDbType.Int)
                .Parameters("@NoLancamentoPontoProgramaFidelidade").Value = NoLancamentoPontoProgramaFidelidade
            End With
        End If

        Try
            Dim vDataReader As SqlClient.SqlDataReader

            ' The same ownership rule as in _consultar applies here: the caller must close the
            ' returned reader.
            vDataReader = vComando.ExecuteReader()
            Return vDataReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Inserts one entry from the BO. The command comes from _consultarComandoIncluir with every
    ''' parameter already declared, so this method only assigns values. Each field maps either to
    ''' its value or to DBNull, so every declared parameter has a value before the insert runs.
    ''' </summary>
    Private Sub ILancamentoPontoProgramaFidelidadeDAL_incluir(ByRef BDados As BancoDeDados, ByRef LancamentoPontoProgramaFidelidadeBO As LancamentoPontoProgramaFidelidadeBO) Implements ILancamentoPontoProgramaFidelidadeDAL._incluir
        Dim vComando As System.Data.Common.DbCommand
        vComando = _consultarComandoIncluir(BDados.Conexao)

        With (LancamentoPontoProgramaFidelidadeBO)
            ' Code fields use 0 to mean "not set". CdAbastecimento = 0 is written as NULL, and
            ' CdAbastecimento = 1234 is written as 1234, so a real code of 0 cannot be stored.
            If (.CdAbastecimento <> 0) Then
                vComando.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                vComando.Parameters("@Cd_Abastecimento").Value = Convert.DBNull
            End If

            If (.CdFuncionario <> 0) Then
                vComando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                vComando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If

            If (.CdPessoaUsuaria <> 0) Then
                vComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                vComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.CdTipoNF <> 0) Then
                vComando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                vComando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If

            ' CdContaFidelidade is the same account code that
            ' _atualizaSaldoLancamentoPontoProgramaFidelidade takes. A value of 0 is written as
            ' NULL here.
            If (.CdContaFidelidade <> 0) Then
                vComando.Parameters("@Cd_ContaFidelidade").Value = .CdContaFidelidade
            Else
                vComando.Parameters("@Cd_ContaFidelidade").Value = Convert.DBNull
            End If

            ' Only Nothing becomes NULL, and an empty string is stored as an empty string. This
            ' differs from _consultar, where a blank description is treated as absent.
            If (.DsLancamentoPontoProgramaFidelidade IsNot Nothing) Then
                vComando.Parameters("@Ds_LancamentoPontoProgramaFidelidade").Value = .DsLancamentoPontoProgramaFidelidade
            Else
                vComando.Parameters("@Ds_LancamentoPontoProgramaFidelidade").Value = Convert.DBNull
            End If

            ' The Date default #12:00:00 AM# (01/01/0001 00:00) is written as NULL. That also
            ' keeps it away from the SQL datetime lower limit, since years before 1753 are
            ' rejected. Any other value is sent whole, including its time part.
            If (.DtEmissao <> #12:00:00 AM#) Then
                vComando.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                vComando.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If

            If (.HrLancamento <> #12:00:00 AM#) Then
                vComando.Parameters("@Hr_Lancamento").Value = .HrLancamento
            Else
                vComando.Parameters("@Hr_Lancamento").Value = Convert.DBNull
            End If

            ' Fields tested with IsDBNull instead of a zero check are sent even when they are zero
            ' or False. For example, IcSincronizado = False goes to the bit column as 0, and only
            ' a DBNull value becomes NULL.
            If (Not IsDBNull(.IcSincronizado)) Then
                vComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                vComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If (.NoCupomFiscal <> 0) Then
                vComando.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
            Else
                vComando.Parameters("@No_CupomFiscal").Value = Convert.DBNull
            End If

            If (.NoImpressora <> 0) Then
                vComando.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                vComando.Parameters("@No_Impressora").Value = Convert.DBNull
            End If

            ' The entry number is taken from the BO like any other column and is not generated in
            ' this method. A value of 0 is written as NULL.
            If (.NoLancamentoPontoProgramaFidelidade <> 0) Then
                vComando.Parameters("@No_LancamentoPontoProgramaFidelidade").Value = .NoLancamentoPontoProgramaFidelidade
            Else
                vComando.Parameters("@No_LancamentoPontoProgramaFidelidade").Value = Convert.DBNull
            End If

            ' The identification mode is sent even when it is 0, whereas the _consultar filter
            ' treats 0 as "no value".
            If (Not IsDBNull(.NoModoIdentificacao)) Then
                vComando.Parameters("@No_ModoIdentificacao").Value = .NoModoIdentificacao
            Else
                vComando.Parameters("@No_ModoIdentificacao").Value = Convert.DBNull
            End If

            If (.NoNota <> 0) Then
                vComando.Parameters("@No_Nota").Value = .NoNota
            Else
                vComando.Parameters("@No_Nota").Value = Convert.DBNull
            End If

            ' NoOperacao follows the IsDBNull rule, so 0 is stored as 0 rather than NULL.
            If (Not IsDBNull(.NoOperacao)) Then
                vComando.Parameters("@No_Operacao").Value = .NoOperacao
            Else
                vComando.Parameters("@No_Operacao").Value = Convert.DBNull
            End If

            If (.NoResgateProgramaFidelidade <> 0) Then
                vComando.Parameters("@No_ResgateProgramaFidelidade").Value = .NoResgateProgramaFidelidade
            Else
                vComando.Parameters("@No_ResgateProgramaFidelidade").Value = Convert.DBNull
            End If

            ' Quantities and the purchase amount keep zero. QtPonto = 0 is written as 0, which
            ' records a zero-point entry rather than a missing value.
            If (Not IsDBNull(.QtPonto)) Then
                vComando.Parameters("@Qt_Ponto").Value = .QtPonto
            Else
                vComando.Parameters("@Qt_Ponto").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.QtSaldo)) Then
                vComando.Parameters("@Qt_Saldo").Value = .QtSaldo
            Else
                vComando.Parameters("@Qt_Saldo").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.VlCompra)) Then
                vComando.Parameters("@Vl_Compra").Value = .VlCompra
            Else
                vComando.Parameters("@Vl_Compra").Value = Convert.DBNull
            End If

        End With

        Try
            ' The row count returned by ExecuteNonQuery is discarded, so an insert that affects no
            ' rows raises no error here.
            vComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Updates an entry using the same field-to-parameter mapping as _incluir, applied to the
    ''' command from _consultarComandoAtualizar. The mapping is written out twice, so a new column
    ''' or a changed rule must be repeated here, in _incluir and in both command factories.
    ''' </summary>
    Private Sub ILancamentoPontoProgramaFidelidadeDAL_alterar(ByRef BDados As BancoDeDados, ByRef LancamentoPontoProgramaFidelidadeBO As LancamentoPontoProgramaFidelidadeBO) Implements ILancamentoPontoProgramaFidelidadeDAL._alterar
        Dim vComando As System.Data.Common.DbCommand
        vComando = _consultarComandoAtualizar(BDados.Conexao)

        With (LancamentoPontoProgramaFidelidadeBO)
            ' Zero codes are sent as NULL just as in the insert. The parameter carries NULL rather
            ' than any marker meaning "keep the current value".
            If (.CdAbastecimento <> 0) Then
                vComando.Parameters("@Cd_Abastecimento").Value = .CdAbastecimento
            Else
                vComando.Parameters("@Cd_Abastecimento").Value = Convert.DBNull
            End If

            If (.CdFuncionario <> 0) Then
                vComando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                vComando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If

            If (.CdPessoaUsuaria <> 0) Then
                vComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                vComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If (.CdTipoNF <> 0) Then
                vComando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                vComando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If

            If (.CdContaFidelidade <> 0) Then
                vComando.Parameters("@Cd_ContaFidelidade").Value = .CdContaFidelidade
            Else
                vComando.Parameters("@Cd_ContaFidelidade").Value = Convert.DBNull
            End If

            If (.DsLancamentoPontoProgramaFidelidade IsNot Nothing) Then
                vComando.Parameters("@Ds_LancamentoPontoProgramaFidelidade").Value = .DsLancamentoPontoProgramaFidelidade
            Else
                vComando.Parameters("@Ds_LancamentoPontoProgramaFidelidade").Value = Convert.DBNull
            End If

            ' The default Date becomes NULL here too, so an update from a BO whose DtEmissao was
            ' never set sends NULL for this parameter.
            If (.DtEmissao <> #12:00:00 AM#) Then
                vComando.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                vComando.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If

            If (.HrLancamento <> #12:00:00 AM#) Then
                vComando.Parameters("@Hr_Lancamento").Value = .HrLancamento
            Else
                vComando.Parameters("@Hr_Lancamento").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.IcSincronizado)) Then
                vComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                vComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If (.NoCupomFiscal <> 0) Then
                vComando.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
            Else
                vComando.Parameters("@No_CupomFiscal").Value = Convert.DBNull
            End If

            If (.NoImpressora <> 0) Then
                vComando.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                vComando.Parameters("@No_Impressora").Value = Convert.DBNull
            End If

            If (.NoLancamentoPontoProgramaFidelidade <> 0) Then
                vComando.Parameters("@No_LancamentoPontoProgramaFidelidade").Value = .NoLancamentoPontoProgramaFidelidade
            Else
                vComando.Parameters("@No_LancamentoPontoProgramaFidelidade").Value = Convert.DBNull
            End If

            ' The IsDBNull fields behave as in the insert: zero or False is sent as a value, and
            ' only DBNull becomes NULL.
            If (Not IsDBNull(.NoModoIdentificacao)) Then
                vComando.Parameters("@No_ModoIdentificacao").Value = .NoModoIdentificacao
            Else
                vComando.Parameters("@No_ModoIdentificacao").Value = Convert.DBNull
            End If

            If (.NoNota <> 0) Then
                vComando.Parameters("@No_Nota").Value = .NoNota
            Else
                vComando.Parameters("@No_Nota").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.NoOperacao)) Then
                vComando.Parameters("@No_Operacao").Value = .NoOperacao
            Else
                vComando.Parameters("@No_Operacao").Value = Convert.DBNull
            End If

            If (.NoResgateProgramaFidelidade <> 0) Then
                vComando.Parameters("@No_ResgateProgramaFidelidade").Value = .NoResgateProgramaFidelidade
            Else
                vComando.Parameters("@No_ResgateProgramaFidelidade").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.QtPonto)) Then
                vComando.Parameters("@Qt_Ponto").Value = .QtPonto
            Else
                vComando.Parameters("@Qt_Ponto").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.QtSaldo)) Then
                vComando.Parameters("@Qt_Saldo").Value = .QtSaldo
            Else
                vComando.Parameters("@Qt_Saldo").Value = Convert.DBNull
            End If

            If (Not IsDBNull(.VlCompra)) Then
                vComando.Parameters("@Vl_Compra").Value = .VlCompra
            Else
                vComando.Parameters("@Vl_Compra").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is ignored, as in the insert, so an update that matches no
            ' row completes without error.
            vComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the entry with the given number. The factory declares the single parameter and this
    ''' method assigns it. The value is sent as given, including 0, unlike the read methods, which
    ''' leave the parameter out when it is 0.
    ''' </summary>
    Private Sub ILancamentoPontoProgramaFidelidadeDAL_excluir(ByRef BDados As BancoDeDados, ByRef NoLancamentoPontoProgramaFidelidade As Integer) Implements ILancamentoPontoProgramaFidelidadeDAL._excluir
        Dim vComando As System.Data.Common.DbCommand
        vComando = _consultarComandoExcluir(BDados.Conexao, NoLancamentoPontoProgramaFidelidade)

        vComando.Parameters("@No_LancamentoPontoProgramaFidelidade").Value = NoLancamentoPontoProgramaFidelidade

        Try
            ' The affected-row count is ignored, so deleting a number that does not exist
            ' completes without error.
            vComando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Reports whether a scalar query for the number returns a non-empty value. The scalar is
    ''' converted to String implicitly, so a result of 5 becomes "5" and gives True. When no row
    ''' comes back, the result is Nothing, which VB's string comparison treats as equal to
    ''' String.Empty, so the method returns False.
    ''' </summary>
    Private Function ILancamentoPontoProgramaFidelidadeDAL_existe(ByRef BDados As BancoDeDados, ByRef NoLancamentoPontoProgramaFidelidade As Integer) As Boolean Implements ILancamentoPontoProgramaFidelidadeDAL._existe

        Dim vSQLSelect As String = LancamentoPontoProgramaFidelidadeDALSQL._existeSQLSelect(NoLancamentoPontoProgramaFidelidade)
        Dim vComando As New SqlClient.SqlCommand(vSQLSelect, BDados.Conexao)
        Dim vObjeto As String

        ' As in _obter, a number of 0 adds no parameter, so the generated text for 0 must not
        ' reference it.
        If (NoLancamentoPontoProgramaFidelidade <> 0) Then
            With (vComando)
                .Parameters.Add("@NoLancamentoPontoProgramaFidelidade", SqlDbType.Int)
                .Parameters("@NoLancamentoPontoProgramaFidelidade").Value = NoLancamentoPontoProgramaFidelidade
            End With
        End If

        Try
            vObjeto = vComando.ExecuteScalar()
            If (vObjeto <> String.Empty) Then
                Return True
            End If
            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs a parameterless scalar query and returns the result converted implicitly to Integer. An
    ''' empty result (Nothing) converts to 0. A DBNull result makes the conversion throw
    ''' InvalidCastException, which the generic Catch rethrows.
    ''' </summary>
    Private Function ILancamentoPontoProgramaFidelidadeDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILancamentoPontoProgramaFidelidadeDAL._consultarIdentificador

        Dim vSQLSelect As String = LancamentoPontoProgramaFidelidadeDALSQL._consultarSQLSelectIdentificador()
        Dim vComando As New SqlClient.SqlCommand(vSQLSelect, BDados.Conexao)

        Try
            Return vComando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the number produced by a scalar query for one entry. A DBNull result is mapped to 0.
    ''' </summary>
    Private Function ILancamentoPontoProgramaFidelidadeDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef NoLancamentoPontoProgramaFidelidade As Integer) As Integer Implements ILancamentoPontoProgramaFidelidadeDAL._obterNoCheckSum

        Dim vSQLSelect As String = LancamentoPontoProgramaFidelidadeDALSQL._obterNoCheckSumSQLSelect(NoLancamentoPontoProgramaFidelidade)
        Dim vComando As New SqlClient.SqlCommand(vSQLSelect, BDados.Conexao)

        ' @NoLancamentoPontoProgramaFidelidade int
        If (NoLancamentoPontoProgramaFidelidade <> 0) Then
            With (vComando)
                .Parameters.Add("@NoLancamentoPontoProgramaFidelidade", SqlDbType.Int)
                .Parameters("@NoLancamentoPontoProgramaFidelidade").Value = NoLancamentoPontoProgramaFidelidade
            End With
        End If

        Try
            ' The command runs once for the DBNull test and again in the Else branch to produce
            ' the returned value, so a non-null result costs two executions. When no row matches,
            ' the first result is Nothing, which is not DBNull; the second execution then also
            ' yields Nothing, and that converts to 0 on return.
            If (IsDBNull(vComando.ExecuteScalar())) Then
                Return 0
            Else
                Return vComando.ExecuteScalar()
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recalculates a loyalty account's balance through a stored procedure. Errors arrive only as
    ''' exceptions. The function returns the procedure's @No_Retorno.
    ''' </summary>
    Private Function ILancamentoPontoProgramaFidelidadeDAL_atualizaSaldoLancamentoPontoProgramaFidelidade(ByRef BDados As BancoDeDados, CdContaFidelidade As Integer) As Integer Implements ILancamentoPontoProgramaFidelidadeDAL._atualizaSaldoLancamentoPontoProgramaFidelidade
        Dim vComando As New SqlClient.SqlCommand("pLancamentoPontoProgramaFidelidade_AtualizaSaldo", BDados.Conexao)

        ' StoredProcedure makes SqlClient call pLancamentoPontoProgramaFidelidade_AtualizaSaldo by
        ' name with named parameters, instead of sending the name as plain SQL text.
        vComando.CommandType = CommandType.StoredProcedure

        vComando.Parameters.Add("@Cd_ContaFidelidade", SqlDbType.Int).Direction = ParameterDirection.Input
        vComando.Parameters("@Cd_ContaFidelidade").Value = CdContaFidelidade

        ' Output parameters only receive their values after the command has executed.
        vComando.Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
        ' @Ds_Erro needs an explicit size, because SqlClient rejects a variable-length output
        ' parameter of size 0. Messages are limited to 300 characters.
        vComando.Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output

        Try
            ' ExecuteScalar is used only to run the procedure. Its result is ignored, and the
            ' outputs are read from the parameters afterwards.
            vComando.ExecuteScalar()
            ' A positive @No_Retorno causes a throw: with @No_Retorno = 2, the method raises an
            ' Exception carrying the @Ds_Erro text. That Exception is raised inside the Try, so it
            ' passes through the generic Catch below and is rethrown, and callers see a plain
            ' Exception rather than an ExecuteSqlException. With 0 or a negative value, the number
            ' is returned.
            If vComando.Parameters.Item("@No_Retorno").Value > 0 Then
                Throw New Exception(vComando.Parameters.Item("@Ds_Erro").Value.ToString)
            End If
            Return CInt(vComando.Parameters.Item("@No_Retorno").Value)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader from a fixed query. All four parameters are always sent, and none is
    ''' skipped for 0 the way _consultar skips them. A DtEmissao left at the Date default
    ''' (01/01/0001) is outside the SQL datetime range, so execution fails on conversion. That
    ''' failure is not a SqlException, so it is rethrown by the generic Catch.
    ''' </summary>
    Private Function ILancamentoPontoProgramaFidelidadeDAL_lancamentoProgramaFidelidadePorVeiculo(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, DtEmissao As Date) As Data.Common.DbDataReader Implements ILancamentoPontoProgramaFidelidadeDAL._lancamentoProgramaFidelidadePorVeiculo
        Dim cs As String
        cs = LancamentoPontoProgramaFidelidadeDALSQL._lancamentoProgramaFidelidadePorVeiculoSQL()
        Dim vComando As New SqlClient.SqlCommand(cs, BDados.Conexao)

        With (vComando)
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With (vComando)
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With (vComando)
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        With (vComando)
            .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
            .Parameters("@DtEmissao").Value = DtEmissao
        End With

        Try
            Dim vDataReader As SqlClient.SqlDataReader
            ' The caller owns the returned reader and must close it before running other commands
            ' on the same connection.
            vDataReader = vComando.ExecuteReader()
            Return vDataReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader for the given person, document type and note number, and all three
    ''' values are always sent. The method reads no rows itself, so interpreting the result is left
    ''' to the caller, who must also close the reader.
    ''' </summary>
    Private Function ILancamentoPontoProgramaFidelidadeDAL_verificaSeHouveRegistroDePontosParaEssaNota(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Data.Common.DbDataReader Implements ILancamentoPontoProgramaFidelidadeDAL._verificaSeHouveRegistroDePontosParaEssaNota
        Dim cs As String
        cs = LancamentoPontoProgramaFidelidadeDALSQL._verificaSeHouveRegistroDePontosParaEssaNotaSQL()
        Dim vComando As New SqlClient.SqlCommand(cs, BDados.Conexao)

        With (vComando)
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With (vComando)
            .Parameters.Add("@CdTipoNF", SqlDbType.Int)
            .Parameters("@CdTipoNF").Value = CdTipoNF
        End With

        With (vComando)
            .Parameters.Add("@NoNota", SqlDbType.Int)
            .Parameters("@NoNota").Value = NoNota
        End With

        Try
            Dim vDataReader As SqlClient.SqlDataReader
            vDataReader = vComando.ExecuteReader()
            Return vDataReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar result converted implicitly to Decimal. No row (Nothing) gives 0, while a
    ''' DBNull result throws InvalidCastException. CdVeiculo is passed ByRef but only read.
    ''' </summary>
    Private Function ILancamentoPontoProgramaFidelidadeDAL_consultarSaldoProgramaFidelidadePorPlaca(ByRef BDados As BancoDeDados, ByRef CdVeiculo As String) As Decimal Implements ILancamentoPontoProgramaFidelidadeDAL._consultarSaldoProgramaFidelidadePorPlaca
        Dim cs As String
        cs = LancamentoPontoProgramaFidelidadeDALSQL._consultarSaldoProgramaFidelidadePorPlacaSQL()
        Dim vComando As New SqlClient.SqlCommand(cs, BDados.Conexao)

        With (vComando)
            ' The VarChar parameter has no explicit size, so SqlClient infers it from the length
            ' of the value sent.
            .Parameters.Add("@CdVeiculo", SqlDbType.VarChar)
            .Parameters("@CdVeiculo").Value = CdVeiculo
        End With

        Try
            Return vComando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader for one plate and a date range. The method does not check that
    ''' DtInicial is on or before DtFinal.
    ''' </summary>
    Private Function ILancamentoPontoProgramaFidelidadeDAL_lancamentoPontoProgramaFidelidade(ByRef BDados As BancoDeDados, CdVeiculo As String, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader Implements ILancamentoPontoProgramaFidelidadeDAL._lancamentoPontoProgramaFidelidade
        Dim cs As String
        cs = LancamentoPontoProgramaFidelidadeDALSQL._lancamentoPontoProgramaFidelidadeSQL()
        Dim vComando As New SqlClient.SqlCommand(cs, BDados.Conexao)

        With (vComando)
            ' SqlDbType.Date sends only the date part, so DtFinal = 10/05 23:59 goes out as 10/05
            ' and its time of day is dropped.
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        With (vComando)
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        With (vComando)
            .Parameters.Add("@CdVeiculo", SqlDbType.VarChar)
            .Parameters("@CdVeiculo").Value = CdVeiculo
        End With

        Try
            Dim vDataReader As SqlClient.SqlDataReader
            vDataReader = vComando.ExecuteReader()
            Return vDataReader
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(vComando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Creates the INSERT command with all nineteen parameters declared and no values set. _incluir
    ''' must assign every one before execution, because SqlClient rejects a parameter that has no
    ''' value.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim vSQLInsert As String = LancamentoPontoProgramaFidelidadeDALSQL._consultarSQLInsert()
        Dim vComando As New SqlClient.SqlCommand(vSQLInsert, conexao)

        ' The fourth argument names a source column, which matters only when the command is used
        ' with a data adapter; here the values are assigned directly. The size is ignored for
        ' fixed-length types such as Int and Bit.
        vComando.Parameters.Add("@Cd_Abastecimento", SqlDbType.Int, 10, "Cd_Abastecimento")
        vComando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        vComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        vComando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        vComando.Parameters.Add("@Cd_ContaFidelidade", SqlDbType.Int, 10, "Cd_ContaFidelidade")
        ' The description is declared with size 100, and SqlClient truncates a longer input string
        ' to that length before sending it.
        vComando.Parameters.Add("@Ds_LancamentoPontoProgramaFidelidade", SqlDbType.VarChar, 100, "Ds_LancamentoPontoProgramaFidelidade")
        vComando.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        vComando.Parameters.Add("@Hr_Lancamento", SqlDbType.DateTime, 10, "Hr_Lancamento")
        vComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        vComando.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
        vComando.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        vComando.Parameters.Add("@No_LancamentoPontoProgramaFidelidade", SqlDbType.Int, 10, "No_LancamentoPontoProgramaFidelidade")
        vComando.Parameters.Add("@No_ModoIdentificacao", SqlDbType.Int, 10, "No_ModoIdentificacao")
        vComando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        vComando.Parameters.Add("@No_Operacao", SqlDbType.Int, 10, "No_Operacao")
        vComando.Parameters.Add("@No_ResgateProgramaFidelidade", SqlDbType.Int, 10, "No_ResgateProgramaFidelidade")
        ' The Decimal parameters set a size but no Precision or Scale, so SqlClient infers those
        ' from each value assigned.
        vComando.Parameters.Add("@Qt_Ponto", SqlDbType.Decimal, 15, "Qt_Ponto")
        vComando.Parameters.Add("@Qt_Saldo", SqlDbType.Decimal, 15, "Qt_Saldo")
        vComando.Parameters.Add("@Vl_Compra", SqlDbType.Decimal, 15, "Vl_Compra")

        Return vComando

    End Function

    ''' <summary>
    ''' Declares the same nineteen parameters as the insert factory, but over the UPDATE text.
    ''' Assigning a name that is not declared here throws in Parameters(name), so this list must
    ''' stay identical to the assignments in _alterar.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim vSQLUpdate As String = LancamentoPontoProgramaFidelidadeDALSQL._consultarSQLUpdate()
        Dim vComando As New SqlClient.SqlCommand(vSQLUpdate, conexao)

        vComando.Parameters.Add("@Cd_Abastecimento", SqlDbType.Int, 10, "Cd_Abastecimento")
        vComando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        vComando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        vComando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        vComando.Parameters.Add("@Cd_ContaFidelidade", SqlDbType.Int, 10, "Cd_ContaFidelidade")
        vComando.Parameters.Add("@Ds_LancamentoPontoProgramaFidelidade", SqlDbType.VarChar, 100, "Ds_LancamentoPontoProgramaFidelidade")
        vComando.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        vComando.Parameters.Add("@Hr_Lancamento", SqlDbType.DateTime, 10, "Hr_Lancamento")
        vComando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        vComando.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
        vComando.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        vComando.Parameters.Add("@No_LancamentoPontoProgramaFidelidade", SqlDbType.Int, 10, "No_LancamentoPontoProgramaFidelidade")
        vComando.Parameters.Add("@No_ModoIdentificacao", SqlDbType.Int, 10, "No_ModoIdentificacao")
        vComando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        vComando.Parameters.Add("@No_Operacao", SqlDbType.Int, 10, "No_Operacao")
        vComando.Parameters.Add("@No_ResgateProgramaFidelidade", SqlDbType.Int, 10, "No_ResgateProgramaFidelidade")
        vComando.Parameters.Add("@Qt_Ponto", SqlDbType.Decimal, 15, "Qt_Ponto")
        vComando.Parameters.Add("@Qt_Saldo", SqlDbType.Decimal, 15, "Qt_Saldo")
        vComando.Parameters.Add("@Vl_Compra", SqlDbType.Decimal, 15, "Vl_Compra")

        Return vComando
    End Function
    ''' <summary>
    ''' Creates the DELETE command with only the entry-number parameter declared. Its value is
    ''' assigned by _excluir after this method returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef NoLancamentoPontoProgramaFidelidade As Integer) As System.Data.Common.DbCommand

        Dim vSQLDelete As String = LancamentoPontoProgramaFidelidadeDALSQL._consultarSQLDelete()
        Dim vComando As New SqlClient.SqlCommand(vSQLDelete, conexao)

        vComando.Parameters.Add("@No_LancamentoPontoProgramaFidelidade", SqlDbType.Int, 10, "No_LancamentoPontoProgramaFidelidade")

        Return vComando
    End Function

End Class
