' Reads and writes carteira de boleto rows on SQL Server for the ICarteiraBoletoDAL contract. It
' takes its SQL text from CarteiraBoletoDALSQL and runs it on the connection held by BancoDeDados.
' The lookup methods treat integer 0, -1 for IcAtiva and blank strings as "no filter" and add a
' parameter only for values that are set. Insert and update bind every column of a
' CarteiraBoletoBO through fixed command builders, turning zero keys and Nothing strings into
' NULL. Each command catches SqlException and rethrows it as ExecuteSqlException, keeping the
' original as inner exception. Option Strict Off lets scalar results reach String and Int32
' through implicit and late-bound conversion.
Option Strict Off

Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
''' <summary>
''' Every member is Private and reachable only through ICarteiraBoletoDAL, so callers must hold this
''' object typed as that interface.
''' </summary>
Public Class CarteiraBoletoDALSqlServer

    Implements ICarteiraBoletoDAL

#Region " Construtores "


#End Region

#Region " Consulta "

    ''' <summary>
    ''' Returns an open reader over the rows the generated SELECT finds. The caller owns it and must
    ''' close it, and while it is open the shared connection cannot run another command unless
    ''' multiple active result sets are enabled. An argument left at its default adds no parameter,
    ''' so the SQL built from the same arguments must not reference that placeholder, or SQL Server
    ''' rejects the command for an undeclared variable.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAgencia As Integer = 0, Optional ByVal CdBanco As Integer = 0, Optional ByVal CdCarteiraBoleto As Integer = 0, Optional ByVal CdConta As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsNumeroConvenio As String = "", Optional ByVal IcAtiva As Integer = -1, Optional ByVal NmCarteiraBoleto As String = "", Optional ByVal NoProximoNossoNumero As Integer = 0, Optional ByVal NoTipoArquivoRemessaERetorno As Integer = 0) As DbDataReader Implements ICarteiraBoletoDAL._consultar
        ' The SQL text is built from the same argument values that decide, below, which parameters
        ' are added, so the two must stay in step.
        Dim sql = CarteiraBoletoDALSQL._consultarSQLSelect(CdAgencia, CdBanco, CdCarteiraBoleto, CdConta, CdPessoaUsuaria, DsNumeroConvenio, IcAtiva, NmCarteiraBoleto, NoProximoNossoNumero, NoTipoArquivoRemessaERetorno)
        ' The command uses BDados.Conexao as given; the connection must already be open when
        ' ExecuteReader runs.
        Dim cmd = New SqlCommand(sql, BDados.Conexao)
        ' Example: called with only CdBanco = 341, this block is skipped and only @CdBanco is
        ' added. A negative code is not zero, so it still counts as set and is bound.
        If CdAgencia <> 0 Then
            With cmd
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters("@CdAgencia").Value = CdAgencia
            End With
        End If
        If CdBanco <> 0 Then
            With cmd
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If
        If CdCarteiraBoleto <> 0 Then
            With cmd
                .Parameters.Add("@CdCarteiraBoleto", SqlDbType.Int)
                .Parameters("@CdCarteiraBoleto").Value = CdCarteiraBoleto
            End With
        End If
        If CdConta <> 0 Then
            With cmd
                .Parameters.Add("@CdConta", SqlDbType.Int)
                .Parameters("@CdConta").Value = CdConta
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Trim only decides whether the filter applies: "  " adds nothing, while " 123 " is bound
        ' with its spaces kept. A Nothing value here throws NullReferenceException, so callers
        ' pass "" for no filter.
        If DsNumeroConvenio.Trim() <> "" Then
            With cmd
                .Parameters.Add("@DsNumeroConvenio", SqlDbType.VarChar)
                .Parameters("@DsNumeroConvenio").Value = DsNumeroConvenio
            End With
        End If
        ' -1 is the "any" marker because 0 is a real value for the bit: 0 binds false and filters
        ' on inactive rows, 1 binds true.
        If IcAtiva <> -1 Then
            With cmd
                .Parameters.Add("@IcAtiva", SqlDbType.Bit)
                .Parameters("@IcAtiva").Value = IcAtiva
            End With
        End If
        If NmCarteiraBoleto.Trim() <> "" Then
            With cmd
                .Parameters.Add("@NmCarteiraBoleto", SqlDbType.VarChar)
                .Parameters("@NmCarteiraBoleto").Value = NmCarteiraBoleto
            End With
        End If
        If NoProximoNossoNumero <> 0 Then
            With cmd
                .Parameters.Add("@NoProximoNossoNumero", SqlDbType.Int)
                .Parameters("@NoProximoNossoNumero").Value = NoProximoNossoNumero
            End With
        End If
        If NoTipoArquivoRemessaERetorno <> 0 Then
            With cmd
                .Parameters.Add("@NoTipoArquivoRemessaERetorno", SqlDbType.Int)
                .Parameters("@NoTipoArquivoRemessaERetorno").Value = NoTipoArquivoRemessaERetorno
            End With
        End If
        ' Only SqlException is wrapped; anything else, such as the InvalidOperationException from
        ' a closed connection, goes through the second Catch and is rethrown.
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' The message is built by MergeSqlEParametro from both the command and the server
            ' error, and ex is kept as InnerException so its error number stays reachable.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAgencia As System.Int32, ByRef CdBanco As System.Int32, ByRef CdCarteiraBoleto As System.Int32, ByRef CdConta As System.Int32, ByRef CdPessoaUsuaria As System.Int32) As DbDataReader Implements ICarteiraBoletoDAL._obter
        Dim sql = CarteiraBoletoDALSQL._obterSQLSelect(CdAgencia, CdBanco, CdCarteiraBoleto, CdConta, CdPessoaUsuaria)
        Dim cmd = New SqlCommand(sql, BDados.Conexao)
        If CdAgencia <> 0 Then
            With cmd
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters("@CdAgencia").Value = CdAgencia
            End With
        End If
        If CdBanco <> 0 Then
            With cmd
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If
        If CdCarteiraBoleto <> 0 Then
            With cmd
                .Parameters.Add("@CdCarteiraBoleto", SqlDbType.Int)
                .Parameters("@CdCarteiraBoleto").Value = CdCarteiraBoleto
            End With
        End If
        If CdConta <> 0 Then
            With cmd
                .Parameters.Add("@CdConta", SqlDbType.Int)
                .Parameters("@CdConta").Value = CdConta
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " Alterações "

    ''' <summary>
    ''' Fills the insert command from the business object and runs it once, returning no row count
    ''' or key. Each of the builder's parameters gets a value, with 0 in a key or Nothing in a
    ''' string becoming NULL, so a BO with CdConta = 0 inserts Cd_Conta as NULL rather than 0.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CarteiraBoletoBO As CarteiraBoletoBO) Implements ICarteiraBoletoDAL._incluir
        With CarteiraBoletoBO
            ' The names looked up below use the underscored form (@Cd_Agencia) created by the
            ' builder, not the @CdAgencia form of the lookups. Looking up a name the builder did
            ' not add throws IndexOutOfRangeException.
            Dim cmd = _consultarComandoIncluir(BDados.Conexao)
            If .CdAgencia <> 0 Then
                cmd.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                cmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If
            If .CdBanco <> 0 Then
                cmd.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                cmd.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            If .CdCarteiraBoleto <> 0 Then
                cmd.Parameters("@Cd_CarteiraBoleto").Value = .CdCarteiraBoleto
            Else
                cmd.Parameters("@Cd_CarteiraBoleto").Value = Convert.DBNull
            End If
            If .CdConta <> 0 Then
                cmd.Parameters("@Cd_Conta").Value = .CdConta
            Else
                cmd.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' Only Nothing becomes NULL; an empty string is sent as an empty VARCHAR, so "" and
            ' Nothing end up stored differently.
            If .DsNumeroConvenio IsNot Nothing Then
                cmd.Parameters("@Ds_NumeroConvenio").Value = .DsNumeroConvenio
            Else
                cmd.Parameters("@Ds_NumeroConvenio").Value = Convert.DBNull
            End If
            If .DsPrimeiraInstrucaoBoleto IsNot Nothing Then
                cmd.Parameters("@Ds_PrimeiraInstrucaoBoleto").Value = .DsPrimeiraInstrucaoBoleto
            Else
                cmd.Parameters("@Ds_PrimeiraInstrucaoBoleto").Value = Convert.DBNull
            End If
            If .DsSegundaInstrucaoBoleto IsNot Nothing Then
                cmd.Parameters("@Ds_SegundaInstrucaoBoleto").Value = .DsSegundaInstrucaoBoleto
            Else
                cmd.Parameters("@Ds_SegundaInstrucaoBoleto").Value = Convert.DBNull
            End If
            If .DsLocalPagamento IsNot Nothing Then
                cmd.Parameters("@Ds_LocalPagamento").Value = .DsLocalPagamento
            Else
                cmd.Parameters("@Ds_LocalPagamento").Value = Convert.DBNull
            End If
            ' IsDBNull is True only when the property holds DBNull.Value; any other value,
            ' including False or 0, is bound as it is.
            If IsDBNull(.IcAtiva) = False Then
                cmd.Parameters("@Ic_Ativa").Value = .IcAtiva
            Else
                cmd.Parameters("@Ic_Ativa").Value = Convert.DBNull
            End If
            If IsDBNull(.IcSincronizado) = False Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If IsDBNull(.IcUtilizarNoBdEmNossoNumero) = False Then
                cmd.Parameters("@Ic_UtilizarNoBdEmNossoNumero").Value = .IcUtilizarNoBdEmNossoNumero
            Else
                cmd.Parameters("@Ic_UtilizarNoBdEmNossoNumero").Value = Convert.DBNull
            End If
            If .NmCarteiraBoleto IsNot Nothing Then
                cmd.Parameters("@Nm_CarteiraBoleto").Value = .NmCarteiraBoleto
            Else
                cmd.Parameters("@Nm_CarteiraBoleto").Value = Convert.DBNull
            End If
            If IsDBNull(.NoBDFezAtualizacao) = False Then
                cmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmd.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If
            If IsDBNull(.NoMaximoNossoNumero) = False Then
                cmd.Parameters("@No_MaximoNossoNumero").Value = .NoMaximoNossoNumero
            Else
                cmd.Parameters("@No_MaximoNossoNumero").Value = Convert.DBNull
            End If
            If IsDBNull(.NoProximoNossoNumero) = False Then
                cmd.Parameters("@No_ProximoNossoNumero").Value = .NoProximoNossoNumero
            Else
                cmd.Parameters("@No_ProximoNossoNumero").Value = Convert.DBNull
            End If
            If IsDBNull(.NoTipoArquivoRemessaERetorno) = False Then
                cmd.Parameters("@No_TipoArquivoRemessaERetorno").Value = .NoTipoArquivoRemessaERetorno
            Else
                cmd.Parameters("@No_TipoArquivoRemessaERetorno").Value = Convert.DBNull
            End If
            If .DsLocalPagamento IsNot Nothing Then
                cmd.Parameters("@Ds_LocalPagamento").Value = .DsLocalPagamento
            Else
                cmd.Parameters("@Ds_LocalPagamento").Value = Convert.DBNull
            End If
            If IsDBNull(.IcGerarMensagemVariavelRemessa) = False Then
                cmd.Parameters("@Ic_GerarMensagemVariavelRemessa").Value = .IcGerarMensagemVariavelRemessa
            Else
                cmd.Parameters("@Ic_GerarMensagemVariavelRemessa").Value = Convert.DBNull
            End If
            If IsDBNull(.TxDeJurosAposVencimento) = False Then
                cmd.Parameters("@Tx_DeJurosAposVencimento").Value = .TxDeJurosAposVencimento
            Else
                cmd.Parameters("@Tx_DeJurosAposVencimento").Value = Convert.DBNull
            End If
            If IsDBNull(.TxDeMultaAposVencimento) = False Then
                cmd.Parameters("@Tx_DeMultaAposVencimento").Value = .TxDeMultaAposVencimento
            Else
                cmd.Parameters("@Tx_DeMultaAposVencimento").Value = Convert.DBNull
            End If
            ' The row count from ExecuteNonQuery is discarded, so failure shows up only as an
            ' exception.
            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Uses the same binding rules as _incluir against the UPDATE text from
    ''' _consultarComandoAtualizar, which decides which parameters pick the row. A zero key bound as
    ''' NULL there matches no stored key through an equality test under default ANSI_NULLS.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CarteiraBoletoBO As CarteiraBoletoBO) Implements ICarteiraBoletoDAL._alterar
        With CarteiraBoletoBO
            ' The builder declares the same names as the insert builder, which is what lets this
            ' binding code mirror _incluir line for line.
            Dim cmd = _consultarComandoAtualizar(BDados.Conexao)
            If .CdAgencia <> 0 Then
                cmd.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                cmd.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If
            If .CdBanco <> 0 Then
                cmd.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                cmd.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            If .CdCarteiraBoleto <> 0 Then
                cmd.Parameters("@Cd_CarteiraBoleto").Value = .CdCarteiraBoleto
            Else
                cmd.Parameters("@Cd_CarteiraBoleto").Value = Convert.DBNull
            End If
            If .CdConta <> 0 Then
                cmd.Parameters("@Cd_Conta").Value = .CdConta
            Else
                cmd.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsNumeroConvenio IsNot Nothing Then
                cmd.Parameters("@Ds_NumeroConvenio").Value = .DsNumeroConvenio
            Else
                cmd.Parameters("@Ds_NumeroConvenio").Value = Convert.DBNull
            End If
            If .DsPrimeiraInstrucaoBoleto IsNot Nothing Then
                cmd.Parameters("@Ds_PrimeiraInstrucaoBoleto").Value = .DsPrimeiraInstrucaoBoleto
            Else
                cmd.Parameters("@Ds_PrimeiraInstrucaoBoleto").Value = Convert.DBNull
            End If
            If .DsSegundaInstrucaoBoleto IsNot Nothing Then
                cmd.Parameters("@Ds_SegundaInstrucaoBoleto").Value = .DsSegundaInstrucaoBoleto
            Else
                cmd.Parameters("@Ds_SegundaInstrucaoBoleto").Value = Convert.DBNull
            End If
            If .DsLocalPagamento IsNot Nothing Then
                cmd.Parameters("@Ds_LocalPagamento").Value = .DsLocalPagamento
            Else
                cmd.Parameters("@Ds_LocalPagamento").Value = Convert.DBNull
            End If
            If IsDBNull(.IcAtiva) = False Then
                cmd.Parameters("@Ic_Ativa").Value = .IcAtiva
            Else
                cmd.Parameters("@Ic_Ativa").Value = Convert.DBNull
            End If
            If IsDBNull(.IcSincronizado) = False Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If IsDBNull(.IcUtilizarNoBdEmNossoNumero) = False Then
                cmd.Parameters("@Ic_UtilizarNoBdEmNossoNumero").Value = .IcUtilizarNoBdEmNossoNumero
            Else
                cmd.Parameters("@Ic_UtilizarNoBdEmNossoNumero").Value = Convert.DBNull
            End If
            If .NmCarteiraBoleto IsNot Nothing Then
                cmd.Parameters("@Nm_CarteiraBoleto").Value = .NmCarteiraBoleto
            Else
                cmd.Parameters("@Nm_CarteiraBoleto").Value = Convert.DBNull
            End If
            If IsDBNull(.NoBDFezAtualizacao) = False Then
                cmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmd.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If
            If IsDBNull(.NoMaximoNossoNumero) = False Then
                cmd.Parameters("@No_MaximoNossoNumero").Value = .NoMaximoNossoNumero
            Else
                cmd.Parameters("@No_MaximoNossoNumero").Value = Convert.DBNull
            End If
            If IsDBNull(.NoProximoNossoNumero) = False Then
                cmd.Parameters("@No_ProximoNossoNumero").Value = .NoProximoNossoNumero
            Else
                cmd.Parameters("@No_ProximoNossoNumero").Value = Convert.DBNull
            End If
            If IsDBNull(.NoTipoArquivoRemessaERetorno) = False Then
                cmd.Parameters("@No_TipoArquivoRemessaERetorno").Value = .NoTipoArquivoRemessaERetorno
            Else
                cmd.Parameters("@No_TipoArquivoRemessaERetorno").Value = Convert.DBNull
            End If
            If IsDBNull(.IcGerarMensagemVariavelRemessa) = False Then
                cmd.Parameters("@Ic_GerarMensagemVariavelRemessa").Value = .IcGerarMensagemVariavelRemessa
            Else
                cmd.Parameters("@Ic_GerarMensagemVariavelRemessa").Value = Convert.DBNull
            End If
            If IsDBNull(.TxDeJurosAposVencimento) = False Then
                cmd.Parameters("@Tx_DeJurosAposVencimento").Value = .TxDeJurosAposVencimento
            Else
                cmd.Parameters("@Tx_DeJurosAposVencimento").Value = Convert.DBNull
            End If
            If IsDBNull(.TxDeMultaAposVencimento) = False Then
                cmd.Parameters("@Tx_DeMultaAposVencimento").Value = .TxDeMultaAposVencimento
            Else
                cmd.Parameters("@Tx_DeMultaAposVencimento").Value = Convert.DBNull
            End If
            Try
                ' The affected-row count is not checked, so an update whose keys match no row
                ' completes without error.
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub
    ''' <summary>
    ''' All five keys are bound exactly as given, with no skip or zero-to-NULL rule, so a zero key
    ''' is sent as the integer 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAgencia As System.Int32, ByRef CdBanco As System.Int32, ByRef CdCarteiraBoleto As System.Int32, ByRef CdConta As System.Int32, ByRef CdPessoaUsuaria As System.Int32) Implements ICarteiraBoletoDAL._excluir
        ' The keys passed to the builder are not read there; their values are set on the next
        ' lines.
        Dim cmd = _consultarComandoExcluir(BDados.Conexao, CdAgencia, CdBanco, CdCarteiraBoleto, CdConta, CdPessoaUsuaria)
        cmd.Parameters("@Cd_Agencia").Value = CdAgencia
        cmd.Parameters("@Cd_Banco").Value = CdBanco
        cmd.Parameters("@Cd_CarteiraBoleto").Value = CdCarteiraBoleto
        cmd.Parameters("@Cd_Conta").Value = CdConta
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            ' The count of deleted rows is discarded, so deleting a row that is not there is not
            ' an error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Outras funcionalidades "

    ''' <summary>
    ''' Runs the generated existence query with the same skip-zero key filtering as _obter and
    ''' decides from the first column of the first row returned.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAgencia As System.Int32, ByRef CdBanco As System.Int32, ByRef CdCarteiraBoleto As System.Int32, ByRef CdConta As System.Int32, ByRef CdPessoaUsuaria As System.Int32) As Boolean Implements ICarteiraBoletoDAL._existe
        Dim sql = CarteiraBoletoDALSQL._existeSQLSelect(CdAgencia, CdBanco, CdCarteiraBoleto, CdConta, CdPessoaUsuaria)
        Dim cmd = New SqlCommand(sql, BDados.Conexao)
        ' Only nonzero keys become parameters; for example, CdAgencia = 0 leaves @CdAgencia out
        ' entirely.
        If CdAgencia <> 0 Then
            With cmd
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters("@CdAgencia").Value = CdAgencia
            End With
        End If
        If CdBanco <> 0 Then
            With cmd
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If
        If CdCarteiraBoleto <> 0 Then
            With cmd
                .Parameters.Add("@CdCarteiraBoleto", SqlDbType.Int)
                .Parameters("@CdCarteiraBoleto").Value = CdCarteiraBoleto
            End With
        End If
        If CdConta <> 0 Then
            With cmd
                .Parameters.Add("@CdConta", SqlDbType.Int)
                .Parameters("@CdConta").Value = CdConta
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Dim retorno As String
        Try
            ' Under Option Strict Off the scalar is converted to String. With no row it is
            ' Nothing, which VB's <> treats as equal to String.Empty, so the method returns False.
            ' A row whose first column is 5 gives "5" and returns True.
            retorno = cmd.ExecuteScalar
            If retorno <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados, CdCarteiraBoleto As Integer) As System.Int32 Implements ICarteiraBoletoDAL._consultarIdentificador
        Dim sql = CarteiraBoletoDALSQL._consultarSQLSelectIdentificador()
        Dim cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            If (CdCarteiraBoleto <> 0) Then
                With cmd
                    .Parameters.Add("@CdCarteiraBoleto", SqlDbType.Int)
                    .Parameters("@CdCarteiraBoleto").Value = CdCarteiraBoleto
                End With
            End If
            Dim retorno = cmd.ExecuteScalar()

            ' retorno is an Object, so this comparison is late-bound. A scalar of 0 and no row at
            ' all (Nothing compares equal to 0) both fall back to the second query. For example, a
            ' scalar of 12 returns 12, while 0 calls
            ' _consultarIdentificadorComNumeroDoBancoDeDados.
            If retorno = 0 Then
                ' The fallback wraps its own SqlException. ExecuteSqlException is not a
                ' SqlException, so it passes through the general Catch below and is rethrown as it
                ' is.
                Return _consultarIdentificadorComNumeroDoBancoDeDados(BDados, CdCarteiraBoleto)
            Else
                ' The Object is converted to Int32 implicitly on return, which Option Strict Off
                ' permits.
                Return retorno
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _consultarIdentificadorComNumeroDoBancoDeDados(ByRef BDados As BancoDeDados, CdCarteiraBoleto As Integer) As System.Int32 Implements ICarteiraBoletoDAL._consultarIdentificadorComNumeroDoBancoDeDados
        Dim sql = CarteiraBoletoDALSQL._consultarSQLSelectIdentificadorComNumeroBandoDeDados()
        Dim cmd = New SqlCommand(sql, BDados.Conexao)
        Try
            If (CdCarteiraBoleto <> 0) Then
                With cmd
                    .Parameters.Add("@CdCarteiraBoleto", SqlDbType.Int)
                    .Parameters("@CdCarteiraBoleto").Value = CdCarteiraBoleto
                End With
            End If
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the checksum value from the generated query, using the same skip-zero key filtering
    ''' as _obter; a DBNull result is turned into 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAgencia As Integer, ByRef CdBanco As Integer, ByRef CdCarteiraBoleto As Integer, ByRef CdConta As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements ICarteiraBoletoDAL._obterNoCheckSum
        Dim sql = CarteiraBoletoDALSQL._obterNoCheckSumSQLSelect(CdAgencia, CdBanco, CdCarteiraBoleto, CdConta, CdPessoaUsuaria)
        Dim cmd = New SqlCommand(sql, BDados.Conexao)
        If CdAgencia <> 0 Then
            With cmd
                .Parameters.Add("@CdAgencia", SqlDbType.Int)
                .Parameters("@CdAgencia").Value = CdAgencia
            End With
        End If
        If CdBanco <> 0 Then
            With cmd
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If
        If CdCarteiraBoleto <> 0 Then
            With cmd
                .Parameters.Add("@CdCarteiraBoleto", SqlDbType.Int)
                .Parameters("@CdCarteiraBoleto").Value = CdCarteiraBoleto
            End With
        End If
        If CdConta <> 0 Then
            With cmd
                .Parameters.Add("@CdConta", SqlDbType.Int)
                .Parameters("@CdConta").Value = CdConta
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' The command is executed once for this DBNull test and again for the value it
            ' returns, so the query reaches the server twice and the value comes from the second
            ' run.
            If IsDBNull(cmd.ExecuteScalar()) = True Then
                Return 0
            End If
            ' A Nothing scalar (no row) becomes 0 through the implicit Int32 conversion on return.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " Comando de alteração "

    ''' <summary>
    ''' Creates the INSERT command with twenty parameters declared but no values. _incluir must
    ''' assign each one before executing, because SQL Server reports a parameter with no value as
    ''' not supplied.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As DbCommand
        Dim sql = CarteiraBoletoDALSQL._consultarSQLInsert()
        Dim cmd = New SqlCommand(sql, conexao)
        ' The size argument has no effect for fixed-length types such as Int and Bit. The fourth
        ' argument sets SourceColumn, which only a DataAdapter reads; here values are assigned by
        ' hand.
        cmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        cmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        cmd.Parameters.Add("@Cd_CarteiraBoleto", SqlDbType.Int, 10, "Cd_CarteiraBoleto")
        cmd.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' For VarChar the size caps what is sent, so a 40-character convenio number goes out as
        ' its first 30 characters.
        cmd.Parameters.Add("@Ds_NumeroConvenio", SqlDbType.VarChar, 30, "Ds_NumeroConvenio")
        cmd.Parameters.Add("@Ds_PrimeiraInstrucaoBoleto", SqlDbType.VarChar, 100, "Ds_PrimeiraInstrucaoBoleto")
        cmd.Parameters.Add("@Ds_SegundaInstrucaoBoleto", SqlDbType.VarChar, 100, "Ds_SegundaInstrucaoBoleto")
        cmd.Parameters.Add("@Ds_LocalPagamento", SqlDbType.VarChar, 100, "Ds_LocalPagamento")
        cmd.Parameters.Add("@Ic_Ativa", SqlDbType.Bit, 6, "Ic_Ativa")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Ic_UtilizarNoBdEmNossoNumero", SqlDbType.Bit, 6, "Ic_UtilizarNoBdEmNossoNumero")
        cmd.Parameters.Add("@Nm_CarteiraBoleto", SqlDbType.VarChar, 50, "Nm_CarteiraBoleto")
        cmd.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        cmd.Parameters.Add("@No_MaximoNossoNumero", SqlDbType.Int, 10, "No_MaximoNossoNumero")
        cmd.Parameters.Add("@No_ProximoNossoNumero", SqlDbType.Int, 10, "No_ProximoNossoNumero")
        cmd.Parameters.Add("@No_TipoArquivoRemessaERetorno", SqlDbType.Int, 10, "No_TipoArquivoRemessaERetorno")
        cmd.Parameters.Add("@Ic_GerarMensagemVariavelRemessa", SqlDbType.Bit, 6, "Ic_GerarMensagemVariavelRemessa")
        cmd.Parameters.Add("@Tx_DeJurosAposVencimento", SqlDbType.Decimal, 15, "Tx_DeJurosAposVencimento")
        cmd.Parameters.Add("@Tx_DeMultaAposVencimento", SqlDbType.Decimal, 15, "Tx_DeMultaAposVencimento")
        Return cmd
    End Function
    ''' <summary>
    ''' Builds the UPDATE command with the same twenty names, types and sizes as the INSERT builder.
    ''' A change to a column's type or size has to be made in both builders and in both binding
    ''' methods.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As DbCommand
        Dim sql = CarteiraBoletoDALSQL._consultarSQLUpdate()
        Dim cmd = New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        cmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        cmd.Parameters.Add("@Cd_CarteiraBoleto", SqlDbType.Int, 10, "Cd_CarteiraBoleto")
        cmd.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_NumeroConvenio", SqlDbType.VarChar, 30, "Ds_NumeroConvenio")
        cmd.Parameters.Add("@Ds_PrimeiraInstrucaoBoleto", SqlDbType.VarChar, 100, "Ds_PrimeiraInstrucaoBoleto")
        cmd.Parameters.Add("@Ds_SegundaInstrucaoBoleto", SqlDbType.VarChar, 100, "Ds_SegundaInstrucaoBoleto")
        cmd.Parameters.Add("@Ds_LocalPagamento", SqlDbType.VarChar, 100, "Ds_LocalPagamento")
        cmd.Parameters.Add("@Ic_Ativa", SqlDbType.Bit, 6, "Ic_Ativa")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Ic_UtilizarNoBdEmNossoNumero", SqlDbType.Bit, 6, "Ic_UtilizarNoBdEmNossoNumero")
        cmd.Parameters.Add("@Nm_CarteiraBoleto", SqlDbType.VarChar, 50, "Nm_CarteiraBoleto")
        cmd.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        cmd.Parameters.Add("@No_MaximoNossoNumero", SqlDbType.Int, 10, "No_MaximoNossoNumero")
        cmd.Parameters.Add("@No_ProximoNossoNumero", SqlDbType.Int, 10, "No_ProximoNossoNumero")
        cmd.Parameters.Add("@No_TipoArquivoRemessaERetorno", SqlDbType.Int, 10, "No_TipoArquivoRemessaERetorno")
        cmd.Parameters.Add("@Ic_GerarMensagemVariavelRemessa", SqlDbType.Bit, 6, "Ic_GerarMensagemVariavelRemessa")
        cmd.Parameters.Add("@Tx_DeJurosAposVencimento", SqlDbType.Decimal, 15, "Tx_DeJurosAposVencimento")
        cmd.Parameters.Add("@Tx_DeMultaAposVencimento", SqlDbType.Decimal, 15, "Tx_DeMultaAposVencimento")
        Return cmd
    End Function
    ''' <summary>
    ''' Declares only the five key parameters for the DELETE text. The ByRef key arguments are not
    ''' read here; _excluir assigns the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdAgencia As System.Int32, ByRef CdBanco As System.Int32, ByRef CdCarteiraBoleto As System.Int32, ByRef CdConta As System.Int32, ByRef CdPessoaUsuaria As System.Int32) As DbCommand
        Dim sql = CarteiraBoletoDALSQL._consultarSQLDelete()
        Dim cmd = New SqlCommand(sql, conexao)
        cmd.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
        cmd.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        cmd.Parameters.Add("@Cd_CarteiraBoleto", SqlDbType.Int, 10, "Cd_CarteiraBoleto")
        cmd.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmd
    End Function

#End Region

End Class
