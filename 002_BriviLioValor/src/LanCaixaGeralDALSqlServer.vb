' Reads and writes cash ledger entries ("lançamentos do caixa geral") on SQL Server. Each
' interface method builds a SqlCommand on the connection held by the BancoDeDados argument. It
' gets the command text from LanCaixaGeralDALSQL or names a stored procedure, binds values, and
' runs it. Every implementing member is Private, so callers reach them only through an
' ILanCaixaGeralDAL reference. Most filters follow one rule: an Integer of 0 or a Date left at
' Nothing is not bound, and the generated text must not use a placeholder left unbound. Queries
' return an open reader that the caller owns and must close; SqlException becomes
' ExecuteSqlException and anything else is rethrown.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor


''' <summary>
''' Has no fields. All state for a call lives in the command it builds, and the connection always
''' comes from the caller's BancoDeDados, so no call depends on an earlier one.
''' </summary>
Public Class LanCaixaGeralDALSqlServer
    Implements ILanCaixaGeralDAL


#Region " Classe Dao Gerada "


#Region " Consultar "


    Private Function ILanCaixaGeralDAL_Consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtConciliacaoInicial As Date = Nothing, Optional ByVal DtConciliacaoFinal As Date = Nothing, Optional ByVal DtLancamentoInicial As Date = Nothing, Optional ByVal DtLancamentoFinal As Date = Nothing, Optional ByVal IcConciliado As Integer = -1, Optional ByVal NoLancamentoCaixaGeral As Integer = 0) As DbDataReader Implements ILanCaixaGeralDAL._consultar
        Dim strSQL As String = LanCaixaGeralDALSQL._consultarSQLSelect(CdCaixa, CdPessoaUsuaria, DtConciliacaoInicial, DtConciliacaoFinal, DtLancamentoInicial, DtLancamentoFinal, IcConciliado, NoLancamentoCaixaGeral)
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        ' In VB, comparing an Integer to Nothing compares it to 0, so a CdCaixa of 0 cannot be
        ' searched for; 0 means no filter on that column.
        If Not CdCaixa = Nothing Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' A date range is bound only when both ends are set. If only DtConciliacaoInicial is
        ' given, neither date parameter is added, so a half-open range cannot be requested. Date
        ' Nothing is 1 January 0001, 00:00.
        If Not DtConciliacaoInicial = Nothing And Not DtConciliacaoFinal = Nothing Then
            With cmd
                .Parameters.Add("@DtConciliacaoInicial", SqlDbType.Date)
                .Parameters.Add("@DtConciliacaoFinal", SqlDbType.Date)
                .Parameters("@DtConciliacaoInicial").Value = DtConciliacaoInicial
                .Parameters("@DtConciliacaoFinal").Value = DtConciliacaoFinal
            End With
        End If
        If Not DtLancamentoInicial = Nothing And Not DtLancamentoFinal = Nothing Then
            With cmd
                .Parameters.Add("@DtLancamentoInicial", SqlDbType.Date)
                .Parameters.Add("@DtLancamentoFinal", SqlDbType.Date)
                .Parameters("@DtLancamentoInicial").Value = DtLancamentoInicial
                .Parameters("@DtLancamentoFinal").Value = DtLancamentoFinal
            End With
        End If
        ' IcConciliado uses -1 rather than 0 as its no-filter value because 0 and 1 are both valid
        ' values for the Bit parameter. Any other value, such as 5, is bound too and left to the
        ' provider's Bit conversion.
        If Not IcConciliado = -1 Then
            With cmd
                .Parameters.Add("@IcConciliado", SqlDbType.Bit)
                .Parameters("@IcConciliado").Value = IcConciliado
            End With
        End If
        ' A NoLancamentoCaixaGeral of 0 means any number, as with the other Integer filters.
        If Not NoLancamentoCaixaGeral = Nothing Then
            With cmd
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If

        ' ExecuteReader needs BDados.Conexao to be open already. The reader it returns stays open
        ' on that connection until the caller closes it.
        Try
            Dim dtrReader As SqlDataReader
            dtrReader = cmd.ExecuteReader
            Return dtrReader
        Catch ex As SqlException
            ' The provider error is wrapped in ExecuteSqlException, whose message is built by
            ' ParaString.MergeSqlEParametro from both the command and the exception. The original
            ' error is kept as the inner exception. The same pattern ends every method below.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " Obter "


    ''' <summary>
    ''' Fetches by the two-part key CdPessoaUsuaria plus NoLancamentoCaixaGeral. A key part equal to
    ''' 0 is not bound, so the text from _obterSQLSelect, which receives the same two values, must
    ''' not reference it in that case.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_Obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer) As DbDataReader Implements ILanCaixaGeralDAL._obter
        Dim strSQL As String = LanCaixaGeralDALSQL._obterSQLSelect(CdPessoaUsuaria, NoLancamentoCaixaGeral)
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not NoLancamentoCaixaGeral = Nothing Then
            With cmd
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If

        Try
            Dim dtrReader As SqlDataReader
            dtrReader = cmd.ExecuteReader
            Return dtrReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " Incluir "

    ''' <summary>
    ''' Inserts one entry from the BO. The command comes from _consultarComandoIncluir with all
    ''' twelve parameters declared but empty, and this method only assigns their values. Each name
    ''' used here must exist in that helper, because the parameter indexer throws on an unknown
    ''' name.
    ''' </summary>
    Private Sub ILanCaixaGeralDAL_Incluir(ByRef BDados As BancoDeDados, ByRef LanCaixaGeralBO As LanCaixaGeralBO) Implements ILanCaixaGeralDAL._incluir

        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With LanCaixaGeralBO
            ' Integer and Date properties map their default value to SQL NULL. A CdCaixa of 0 is
            ' stored as NULL, not 0, and a DtLancamento left at Nothing is stored as NULL, not as
            ' year 1.
            If Not .CdCaixa = Nothing Then
                cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmd.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' Only a Nothing reference becomes NULL here, because IsNot checks the reference and
            ' not the text.
            If .DsHistorico IsNot Nothing Then
                cmd.Parameters("@Ds_Historico").Value = .DsHistorico
            Else
                cmd.Parameters("@Ds_Historico").Value = Convert.DBNull
            End If

            If Not .DtConciliacao = Nothing Then
                cmd.Parameters("@Dt_Conciliacao").Value = .DtConciliacao
            Else
                cmd.Parameters("@Dt_Conciliacao").Value = Convert.DBNull
            End If

            If Not .DtLancamento = Nothing Then
                cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                cmd.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If

            ' The Ic and Vl properties are tested with IsDBNull instead of against Nothing. They
            ' become NULL only when they actually hold DBNull.Value, so a False flag or an amount
            ' of zero is written as a real value.
            If Not IsDBNull(.IcConciliado) Then
                cmd.Parameters("@Ic_Conciliado").Value = .IcConciliado
            Else
                cmd.Parameters("@Ic_Conciliado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcLancamentoFeitoPeloSistema) Then
                cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = .IcLancamentoFeitoPeloSistema
            Else
                cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' The entry number follows the same zero-to-NULL rule, so a BO whose
            ' NoLancamentoCaixaGeral is 0 sends NULL for that column.
            If Not .NoLancamentoCaixaGeral = Nothing Then
                cmd.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                cmd.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoSequenciaLancamentoCaixa) Then
                cmd.Parameters("@No_SequenciaLancamentoCaixa").Value = .NoSequenciaLancamentoCaixa
            Else
                cmd.Parameters("@No_SequenciaLancamentoCaixa").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlLancamento) Then
                cmd.Parameters("@Vl_Lancamento").Value = .VlLancamento
            Else
                cmd.Parameters("@Vl_Lancamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSaldo) Then
                cmd.Parameters("@Vl_Saldo").Value = .VlSaldo
            Else
                cmd.Parameters("@Vl_Saldo").Value = Convert.DBNull
            End If

        End With
        ' Returns nothing on success. A constraint or key violation raised by the insert arrives
        ' as ExecuteSqlException.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " Alterar "

    ''' <summary>
    ''' Updates an entry with the same binding rules as the insert, using the command from
    ''' _consultarComandoAtualizar. All twelve parameters always receive a value, with defaults sent
    ''' as NULL. There is no way to mark a property as "leave unchanged" from this method.
    ''' </summary>
    Private Sub ILanCaixaGeralDAL_Alterar(ByRef BDados As BancoDeDados, ByRef LanCaixaGeralBO As LanCaixaGeralBO) Implements ILanCaixaGeralDAL._alterar

        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With LanCaixaGeralBO
            If Not .CdCaixa = Nothing Then
                cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmd.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .DsHistorico IsNot Nothing Then
                cmd.Parameters("@Ds_Historico").Value = .DsHistorico
            Else
                cmd.Parameters("@Ds_Historico").Value = Convert.DBNull
            End If

            If Not .DtConciliacao = Nothing Then
                cmd.Parameters("@Dt_Conciliacao").Value = .DtConciliacao
            Else
                cmd.Parameters("@Dt_Conciliacao").Value = Convert.DBNull
            End If

            If Not .DtLancamento = Nothing Then
                cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                cmd.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcConciliado) Then
                cmd.Parameters("@Ic_Conciliado").Value = .IcConciliado
            Else
                cmd.Parameters("@Ic_Conciliado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcLancamentoFeitoPeloSistema) Then
                cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = .IcLancamentoFeitoPeloSistema
            Else
                cmd.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' The key fields are bound like the rest, so a BO with CdPessoaUsuaria or
            ' NoLancamentoCaixaGeral left at 0 sends NULL for that key part.
            If Not .NoLancamentoCaixaGeral = Nothing Then
                cmd.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                cmd.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoSequenciaLancamentoCaixa) Then
                cmd.Parameters("@No_SequenciaLancamentoCaixa").Value = .NoSequenciaLancamentoCaixa
            Else
                cmd.Parameters("@No_SequenciaLancamentoCaixa").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlLancamento) Then
                cmd.Parameters("@Vl_Lancamento").Value = .VlLancamento
            Else
                cmd.Parameters("@Vl_Lancamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSaldo) Then
                cmd.Parameters("@Vl_Saldo").Value = .VlSaldo
            Else
                cmd.Parameters("@Vl_Saldo").Value = Convert.DBNull
            End If

        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " Excluir "

    ''' <summary>
    ''' Deletes the entry with this key. _consultarComandoExcluir declares the two parameters, and
    ''' their values are then assigned here directly. There is no zero check, so a key part of 0 is
    ''' sent as 0, not NULL.
    ''' </summary>
    Private Sub ILanCaixaGeralDAL_Excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer) Implements ILanCaixaGeralDAL._excluir

        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoLancamentoCaixaGeral)
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@No_LancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " Existe "


    ''' <summary>
    ''' Answers whether the key matches a row by running _existeSQLSelect as a scalar query. Key
    ''' parts equal to 0 are left unbound, as in Obter.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_Existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer) As Boolean Implements ILanCaixaGeralDAL._existe
        Dim strSQL As String = LanCaixaGeralDALSQL._existeSQLSelect(CdPessoaUsuaria, NoLancamentoCaixaGeral)
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not NoLancamentoCaixaGeral = Nothing Then
            With cmd
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If

        Try
            Dim dtrReader As String
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' comes back. VB treats a Nothing string as equal to String.Empty, so no row yields
            ' False and any non-empty text yields True.
            dtrReader = cmd.ExecuteScalar
            If dtrReader <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " Consultar Identificador "


    ''' <summary>
    ''' Reads one value from _consultarSQLSelectIdentificador and converts it with CInt; CInt turns
    ''' a Nothing result (no row) into 0.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_ConsultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILanCaixaGeralDAL._consultarIdentificador
        Dim strSQL As String = LanCaixaGeralDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        Try
            Return CInt(cmd.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region


#Region "CheckSum de Registro PAF"

    ''' <summary>
    ''' Returns the stored checksum number for one entry, with 0 standing for a DBNull result. The
    ''' key binding skips zero values, as in Obter.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_ObterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer) As Integer Implements ILanCaixaGeralDAL._obterNoCheckSum
        Dim strSQL As String = LanCaixaGeralDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoLancamentoCaixaGeral)
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)


        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not NoLancamentoCaixaGeral = Nothing Then
            With cmd
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If


        Try
            Dim intReader As Integer
            If IsDBNull(cmd.ExecuteScalar) Then
                intReader = 0
            Else
                intReader = cmd.ExecuteScalar
            End If
            Return intReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the stored checksum of one row using the statement from
    ''' _selectUpDateCheckSumDeRegistroPAFSQL. Only the key is passed, so anything the checksum is
    ''' computed from must already be in the database. The row has to be saved before this runs. A
    ''' key part of 0 is sent as NULL.
    ''' </summary>
    Private Sub ILanCaixaGeralDAL_AtualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LanCaixaGeralBO As LanCaixaGeralBO) Implements ILanCaixaGeralDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With LanCaixaGeralBO
            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .NoLancamentoCaixaGeral = Nothing Then
                cmd.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                cmd.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Table-level counterpart that runs the statement from _selectUpDateCheckSumDeTabelaPAFSQL
    ''' with no parameters.
    ''' </summary>
    Private Sub ILanCaixaGeralDAL_AtualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ILanCaixaGeralDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the validation scalar compares equal to 0. Any other number gives
    ''' False.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_ValidarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILanCaixaGeralDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String = LanCaixaGeralDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        Dim blnValor As Boolean = False
        Try
            ' The comparison is late-bound because ExecuteScalar returns Object, so the result's
            ' runtime type decides how it is compared with 0.
            If cmd.ExecuteScalar = 0 Then
                blnValor = True
            End If
            Return blnValor
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Row-level validation that declares its parameters here instead of in a helper. A key part
    ''' left at 0 is sent as NULL.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_ValidarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LanCaixaGeralBO As LanCaixaGeralBO) As Boolean Implements ILanCaixaGeralDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String = LanCaixaGeralDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        ' The fourth argument is a source-column name, which matters only when a DataAdapter maps
        ' rows. Here the values are assigned directly below.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")

        With LanCaixaGeralBO
            If Not .CdPessoaUsuaria = Nothing Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .NoLancamentoCaixaGeral = Nothing Then
                cmd.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                cmd.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If
        End With

        ' Starts as False, the Boolean default, so only a scalar equal to 0 marks the row as
        ' valid.
        Dim blnValor As Boolean
        Try
            If cmd.ExecuteScalar = 0 Then
                blnValor = True
            End If
            Return blnValor
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Lançamento Caixa Geral sem Relação com Suprimento e Sangrias"

    ''' <summary>
    ''' Returns a reader over the selection built from these two values. Both are bound
    ''' unconditionally, unlike most methods here, so 0 is sent as the value 0 rather than skipped.
    ''' The same values also go to the SQL builder.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_LancamentoCaixaGeralSemRelacaoSuprimentoESangrias(ByRef BDados As BancoDeDados,
                                                                                         CdPessoaUsuaria As Integer,
                                                                                         CdCaixa As Integer) As DbDataReader Implements ILanCaixaGeralDAL._lancamentoCaixaGeralSemRelacaoSuprimentoESangrias

        Dim strSQL As String = LanCaixaGeralDALSQL._lancamentoCaixaGeralSemRelacaoSuprimentoESangriasSQL(CdPessoaUsuaria, CdCaixa)
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        With cmd
            .Parameters.Add("@CdCaixa", SqlDbType.Int)
            .Parameters("@CdCaixa").Value = CdCaixa
        End With

        Try
            Dim dtrReader As SqlDataReader
            dtrReader = cmd.ExecuteReader
            Return dtrReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region


#Region "Lançamento Não Conciliado"

    ''' <summary>
    ''' Returns a reader over entries for one user from the fixed text of
    ''' _lancamentosNaoConciliadoSQL. The date parameters use SqlDbType.Date, so any time of day in
    ''' the arguments is dropped before it reaches the server.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_LancamentosNaoConciliado(ByRef BDados As BancoDeDados,
                                                                CdPessoaUsuaria As Integer,
                                                                DtInicial As Date,
                                                                DtFinal As Date) As DbDataReader Implements ILanCaixaGeralDAL._lancamentosNaoConciliado

        Dim strSQL As String = LanCaixaGeralDALSQL._lancamentosNaoConciliadoSQL()
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        ' @CdPessoaUsuaria is always bound, even when 0, because the fixed text has no variant
        ' without it.
        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        ' Date Nothing is 1 January 0001. A DtInicial left at that value is not bound at all,
        ' instead of being sent as that day.
        If Not DtInicial = Nothing Then
            With cmd
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial
            End With
        End If
        If Not DtInicial = Nothing Then
            With cmd
                .Parameters.Add("@DtFinal", SqlDbType.Date)
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If

        Try
            Dim dtrReader As SqlDataReader
            dtrReader = cmd.ExecuteReader
            Return dtrReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Lançamento Conciliado"

    ''' <summary>
    ''' Same shape as the unreconciled query, but it binds DateTime parameters, so the time of day
    ''' in each argument reaches the server unchanged.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_LancamentosConciliado(ByRef BDados As BancoDeDados,
                                                             CdPessoaUsuaria As Integer,
                                                             DtInicial As Date,
                                                             DtFinal As Date) As DbDataReader Implements ILanCaixaGeralDAL._lancamentosConciliado

        Dim strSQL As String = LanCaixaGeralDALSQL._lancamentosConciliadoSQL()
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        If Not DtInicial = Nothing Then
            With cmd
                .Parameters.Add("@DtInicial", SqlDbType.DateTime)
                .Parameters("@DtInicial").Value = DtInicial
            End With
        End If
        If Not DtInicial = Nothing Then
            With cmd
                .Parameters.Add("@DtFinal", SqlDbType.DateTime)
                ' For example, DtInicial = day D at 00:00 with DtFinal left at Nothing gives
                ' @DtInicial = D 00:00 and @DtFinal = NULL. CObj is needed so both branches of the
                ' If operator share the type Object.
                .Parameters("@DtFinal").Value = If(DtFinal = Nothing, Convert.DBNull, CObj(DtFinal))
            End With
        End If

        Try
            Dim dtrReader As SqlDataReader
            dtrReader = cmd.ExecuteReader
            Return dtrReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Incluir Conciliação em Lote"

    ''' <summary>
    ''' Runs the batch statement built by _incluirConciliacaoEmLoteSQL from DsLanCaixaGeral. That
    ''' list is handed to the builder as part of the statement text rather than bound as a
    ''' parameter. Only the user, and the date when set, become parameters.
    ''' </summary>
    Private Sub ILanCaixaGeralDAL_IncluirConciliacaoEmLote(ByRef BDados As BancoDeDados,
                                                           CdPessoaUsuaria As Integer,
                                                           DtConciliacao As DateTime,
                                                           DsLanCaixaGeral As String) Implements ILanCaixaGeralDAL._incluirConciliacaoEmLote

        Dim strSQL As String = LanCaixaGeralDALSQL._incluirConciliacaoEmLoteSQL(DsLanCaixaGeral)
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With
        ' DtConciliacao is declared as DateTime but bound as SqlDbType.Date, so any time part is
        ' dropped. Left at Nothing, it is not bound at all.
        If Not DtConciliacao = Nothing Then
            With cmd
                .Parameters.Add("@DtConciliacao", SqlDbType.Date)
                .Parameters("@DtConciliacao").Value = DtConciliacao
            End With
        End If
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Incluir conciliação do caixa"

    ''' <summary>
    ''' The text from _incluirConciliacaoDoCaixaSQL takes no arguments, so it is fixed. Each of the
    ''' three values is bound only when non-default, and the statement fails if it uses a
    ''' placeholder that was left unbound.
    ''' </summary>
    Private Sub ILanCaixaGeralDAL_IncluirConciliacaoDoCaixa(ByRef BDados As BancoDeDados,
                                                            CdPessoaUsuaria As Integer,
                                                            CdCaixa As Integer,
                                                            DtConciliacao As DateTime) Implements ILanCaixaGeralDAL._incluirConciliacaoDoCaixa

        Dim strSQL As String = LanCaixaGeralDALSQL._incluirConciliacaoDoCaixaSQL()
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdCaixa = Nothing Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        If Not DtConciliacao = Nothing Then
            If Not DtConciliacao = Nothing Then
                With cmd
                    .Parameters.Add("@DtConciliacao", SqlDbType.Date)
                    .Parameters("@DtConciliacao").Value = DtConciliacao
                End With
            End If
        End If

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Excluir Conciliação em Lote"

    Private Sub ILanCaixaGeralDAL_ExcluirConciliacaoEmLote(ByRef BDados As BancoDeDados,
                                                           CdPessoaUsuaria As Integer,
                                                           DsLanCaixaGeral As String) Implements ILanCaixaGeralDAL._excluirConciliacaoEmLote

        Dim strSQL As String = LanCaixaGeralDALSQL._excluirConciliacaoEmLoteSQL(DsLanCaixaGeral)
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region


#Region "Atualiza Saldo"

    ''' <summary>
    ''' Calls the AtualizaSaldo stored procedure for one user and reads its outcome from two output
    ''' parameters instead of a result set.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_AtualizaSaldo(ByRef BDados As BancoDeDados,
                                                     CdPessoaUsuaria As Integer) As Boolean Implements ILanCaixaGeralDAL._atualizaSaldo

        Dim cmd As New SqlCommand("AtualizaSaldo", BDados.Conexao)
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
        ' @Ds_Erro is declared with a size of 300 because a variable-length output parameter needs
        ' one to receive text from the procedure.
        cmd.Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output

        Try
            ' ExecuteScalar is used only to run the procedure; the output parameter values can be
            ' read once it returns.
            cmd.ExecuteScalar()
            ' A @No_Retorno above 0 counts as failure. The procedure's @Ds_Erro text becomes a
            ' plain Exception, which the generic Catch below rethrows unchanged. A value of 0 or
            ' less returns True, so the function reports failure only by throwing and never
            ' returns False.
            If cmd.Parameters("@No_Retorno").Value > 0 Then
                Throw New System.Exception(cmd.Parameters("@Ds_Erro").Value.ToString)
            End If
            Return True

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Consultar Caixa Geral por receita prestada"

    ''' <summary>
    ''' Returns a reader over entries tied to one receita, using fixed SQL text. Each of the two
    ''' identifiers is bound only when non-zero.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_ConsultarCaixaGeralPorReceita(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoReceita As Integer) As System.Data.Common.DbDataReader Implements ILanCaixaGeralDAL._consultarCaixaGeralPorReceita
        Dim strSQL As String = LanCaixaGeralDALSQL._consultarCaixaGeralPorReceitaSQL()
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not NoReceita = Nothing Then
            With cmd
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same pattern with three identifiers: a zero in any of them leaves that parameter unbound for
    ''' the fixed text from _obterLanCaixaGeralSQL.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_ObterLanCaixaGeral(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoReceita As Integer, NoRecebimento As Integer) As System.Data.Common.DbDataReader Implements ILanCaixaGeralDAL._obterLanCaixaGeral
        Dim strSQL As String = LanCaixaGeralDALSQL._obterLanCaixaGeralSQL()
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not NoReceita = Nothing Then
            With cmd
                .Parameters.Add("@NoReceita", SqlDbType.Int)
                .Parameters("@NoReceita").Value = NoReceita
            End With
        End If
        If Not NoRecebimento = Nothing Then
            With cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Same pattern keyed by user and NoContaAPagar, with the text from
    ''' _cosultarLancamentoCaixaGeralPorContaAPagarSQL.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_CosultarLancamentoCaixaGeralPorContaAPagar(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoContaAPagar As Integer) As System.Data.Common.DbDataReader Implements ILanCaixaGeralDAL._cosultarLancamentoCaixaGeralPorContaAPagar
        Dim strSQL As String = LanCaixaGeralDALSQL._cosultarLancamentoCaixaGeralPorContaAPagarSQL()
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not NoContaAPagar = Nothing Then
            With cmd
                .Parameters.Add("@NoContaAPagar", SqlDbType.Int)
                .Parameters("@NoContaAPagar").Value = NoContaAPagar
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region

#Region "Atualiza Saldo Caixa Geral"

    ''' <summary>
    ''' Uses the same output-status protocol as ILanCaixaGeralDAL_AtualizaSaldo but calls
    ''' pLanCaixaGeral_AtualizaSaldo and is a Sub. Success is simply returning without an exception.
    ''' </summary>
    Private Sub ILanCaixaGeralDAL_AtualizaSaldoCaixaGeral(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) Implements ILanCaixaGeralDAL._atualizaSaldoCaixaGeral
        Dim cmd As New SqlCommand("pLanCaixaGeral_AtualizaSaldo", BDados.Conexao)
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
        cmd.Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output

        Try
            cmd.ExecuteScalar()
            ' A @No_Retorno above 0 becomes an Exception carrying @Ds_Erro, which passes through
            ' the generic Catch to the caller.
            If cmd.Parameters("@No_Retorno").Value > 0 Then
                Throw New System.Exception(cmd.Parameters("@Ds_Erro").Value.ToString)
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' CdPessoaUsuaria is passed only to _obterSaldoCaixaGeralSQL and no parameter is added. Any
    ''' use of the value has to be in the text that builder produces.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_ObterSaldoCaixaGeral(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements ILanCaixaGeralDAL._obterSaldoCaixaGeral

        Dim strSQL As String = LanCaixaGeralDALSQL._obterSaldoCaixaGeralSQL(CdPessoaUsuaria)
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Verificar se existe diferença na Lançamento Caixa Geral para gerar contas corrente de fechamento"
    ''' <summary>
    ''' Returns a reader for one entry's key, using the usual skip-on-zero binding. The rows it
    ''' returns are defined entirely by _verificarSeExisteDiferecaoNaLanCaixaGeralSQL.
    ''' </summary>
    Private Function ILanCaixaGeralDAL_VerificarSeExisteDiferecaoNaLanCaixaGeral(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoLancamentoCaixaGeral As Integer) As System.Data.Common.DbDataReader Implements ILanCaixaGeralDAL._verificarSeExisteDiferecaoNaLanCaixaGeral
        Dim strSQL As String = LanCaixaGeralDALSQL._verificarSeExisteDiferecaoNaLanCaixaGeralSQL()
        Dim cmd As New SqlCommand(strSQL, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not NoLancamentoCaixaGeral = Nothing Then
            With cmd
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If

        Try
            Dim dtrReader As SqlDataReader
            dtrReader = cmd.ExecuteReader
            Return dtrReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region


#End Region


    '###############################################################################################################################################################
    '################################################################### FUNÇÕES PRIVADAS ##########################################################################
    '###############################################################################################################################################################




#Region "Funções Privadas"

    ''' <summary>
    ''' Builds the insert command with all twelve parameters declared but holding no value. The
    ''' source-column names serve DataAdapter-style mapping, and Incluir fills every Value before
    ''' executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String = LanCaixaGeralDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(strSQL, conexao)

        cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_Historico", SqlDbType.VarChar, 200, "Ds_Historico")
        cmd.Parameters.Add("@Dt_Conciliacao", SqlDbType.Date, 10, "Dt_Conciliacao")
        cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.Date, 10, "Dt_Lancamento")
        cmd.Parameters.Add("@Ic_Conciliado", SqlDbType.Bit, 6, "Ic_Conciliado")
        cmd.Parameters.Add("@Ic_LancamentoFeitoPeloSistema", SqlDbType.Bit, 6, "Ic_LancamentoFeitoPeloSistema")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        cmd.Parameters.Add("@No_SequenciaLancamentoCaixa", SqlDbType.Int, 10, "No_SequenciaLancamentoCaixa")
        cmd.Parameters.Add("@Vl_Lancamento", SqlDbType.Decimal, 15, "Vl_Lancamento")
        cmd.Parameters.Add("@Vl_Saldo", SqlDbType.Decimal, 15, "Vl_Saldo")

        Return cmd
    End Function

    ''' <summary>
    ''' Update twin of the insert helper. Its parameter names must match those that Alterar assigns
    ''' through the indexer, or the assignment throws.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String = LanCaixaGeralDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(strSQL, conexao)

        cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_Historico", SqlDbType.VarChar, 200, "Ds_Historico")
        cmd.Parameters.Add("@Dt_Conciliacao", SqlDbType.Date, 10, "Dt_Conciliacao")
        cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.Date, 10, "Dt_Lancamento")
        cmd.Parameters.Add("@Ic_Conciliado", SqlDbType.Bit, 6, "Ic_Conciliado")
        cmd.Parameters.Add("@Ic_LancamentoFeitoPeloSistema", SqlDbType.Bit, 6, "Ic_LancamentoFeitoPeloSistema")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        cmd.Parameters.Add("@No_SequenciaLancamentoCaixa", SqlDbType.Int, 10, "No_SequenciaLancamentoCaixa")
        cmd.Parameters.Add("@Vl_Lancamento", SqlDbType.Decimal, 15, "Vl_Lancamento")
        cmd.Parameters.Add("@Vl_Saldo", SqlDbType.Decimal, 15, "Vl_Saldo")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the delete text from _consultarSQLDelete; Excluir
    ''' then sets their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
                                              ByRef CdPessoaUsuaria As Integer,
                                              ByRef NoLancamentoCaixaGeral As Integer) As DbCommand

        Dim strSql As String
        strSql = LanCaixaGeralDALSQL._consultarSQLDelete()

        Dim cmd As New SqlCommand(strSql, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        Return cmd
    End Function


    ''' <summary>
    ''' Declares the key parameters for the per-row checksum statement;
    ''' AtualizarCheckSumDeRegistroPAF then sets their values, using NULL for zero.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String = LanCaixaGeralDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(strSQL, conexao)

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")

        Return cmd
    End Function

    ''' <summary>
    ''' Wraps the table checksum statement in a command with no parameters, which
    ''' AtualizarCheckSumDeTabelaPAF runs as is.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim strSQL As String = LanCaixaGeralDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(strSQL, conexao)

        Return cmd
    End Function


#End Region

End Class
