' Implements ISangriaNaoRegistradaDAL for SQL Server. Each method gets its SQL text from
' SangriaNaoRegistradaDALSQL, binds values on a SqlCommand tied to BDados.Conexao, and runs it as
' a reader, a scalar or a non-query. The lookups skip a parameter when its value is zero or the
' default Date, while the BO-based incluir and alterar send DBNull for such values. The private
' _consultarComando and _obterComando helpers declare the named parameters that the interface
' methods fill, so a name added in one place must also be added in the other. Every execution
' wraps a SqlException in ExecuteSqlException, using text from ParaString.MergeSqlEParametro, and
' rethrows any other exception.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' The interface members are implemented as Private methods, so callers reach them only through an
''' ISangriaNaoRegistradaDAL reference. The class holds no fields: each call builds its own
''' SqlCommand, and the only shared state is the connection taken from the BancoDeDados passed in.
''' </summary>
Public Class SangriaNaoRegistradaDALSqlServer
    Implements ISangriaNaoRegistradaDAL

    ''' <summary>
    ''' Returns an open reader over the rows selected by whichever filters are nonzero. Every filter
    ''' is optional and defaults to zero, or to the default Date for the two emission dates. The
    ''' caller owns the returned reader and must close it. Until then the connection is busy with
    ''' this result set.
    ''' </summary>
    Private Function ISangriaNaoRegistradaDAL_consultar(ByRef BDados As BancoDeDados,
           Optional CdCaixa As Integer = 0,   Optional CdPessoaUsuaria As Integer = 0,   Optional CdTipoRecebimento As Byte = 0,   Optional CdTipoSangria As Integer = 0,   Optional DtEmissaoInicial As Date = #12:00:00 AM#,   Optional DtEmissaoFinal As Date = #12:00:00 AM#,Optional NoColetaDeSangria As Integer = 0,   Optional NoIdentificacao As Integer = 0,   Optional NoLancamentoCaixaGeral As Integer = 0,   Optional NoSangriaNaoRegistrada As Integer = 0 ) As DbDataReader Implements ISangriaNaoRegistradaDAL._consultar
        Dim sSQL As String

        ' The same ten values go to the text builder and to the binding tests below. If a zero
        ' test changes on one side, it must change on the other, or a placeholder and its
        ' parameter fall out of step.
        sSQL = SangriaNaoRegistradaDALSQL._consultarSQLSelect(CdCaixa, CdPessoaUsuaria, CdTipoRecebimento, CdTipoSangria, DtEmissaoInicial, DtEmissaoFinal, NoColetaDeSangria,NoIdentificacao,NoLancamentoCaixaGeral,NoSangriaNaoRegistrada)

        ' Nothing in this class opens the connection, so BDados.Conexao must already be open when
        ' the command executes.
        Dim sqlCmd As New SqlCommand(sSQL, BDados.Conexao)

         ' Zero is the "no filter" value for every integer criterion, so a real key of 0 cannot be
         ' searched for through this method.
         If CdCaixa <> 0 Then 
            With sqlCmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        If CdPessoaUsuaria <> 0 Then 
            With sqlCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoRecebimento <> 0 Then 
            With sqlCmd
                ' CdTipoRecebimento arrives as a Byte (0 to 255) but is bound as Int. The value
                ' always fits, so nothing is lost in the widening.
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If
        If CdTipoSangria <> 0 Then 
            With sqlCmd
                .Parameters.Add("@CdTipoSangria", SqlDbType.Int)
                .Parameters("@CdTipoSangria").Value = CdTipoSangria
            End With
        End If
        ' The range is bound only when both ends are set. For example, with DtEmissaoInicial set
        ' to a real date and DtEmissaoFinal left at #12:00:00 AM# (1 January 0001, midnight),
        ' neither parameter is added. Because And evaluates both sides, either operand can be
        ' reordered freely.
        If DtEmissaoInicial <> #12:00:00 AM# And DtEmissaoFinal <> #12:00:00 AM# Then 
            With sqlCmd
                ' Bound as DateTime, so the time of day on each end is kept and compared as given.
                .Parameters.Add("@DtEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoFinal", SqlDbType.DateTime)
                .Parameters("@DtEmissaoInicial").Value = DtEmissaoInicial
                .Parameters("@DtEmissaoFinal").Value = DtEmissaoFinal
            End With
        End If
        If NoColetaDeSangria <> 0 Then 
            With sqlCmd
                .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
                .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
            End With
        End If
        If NoIdentificacao <> 0 Then 
            With sqlCmd
                .Parameters.Add("@NoIdentificacao", SqlDbType.Int)
                .Parameters("@NoIdentificacao").Value = NoIdentificacao
            End With
        End If
        If NoLancamentoCaixaGeral <> 0 Then 
            With sqlCmd
                .Parameters.Add("@NoLancamentoCaixaGeral", SqlDbType.Int)
                .Parameters("@NoLancamentoCaixaGeral").Value = NoLancamentoCaixaGeral
            End With
        End If
        If NoSangriaNaoRegistrada <> 0 Then 
            With sqlCmd
                .Parameters.Add("@NoSangriaNaoRegistrada", SqlDbType.Int)
                .Parameters("@NoSangriaNaoRegistrada").Value = NoSangriaNaoRegistrada
            End With
        End If
        Try
            ' The reader is returned still open; closing it is left entirely to the caller.
            Return sqlCmd.ExecuteReader()
        Catch ex As SqlException
            ' The new exception's text is built from both the command and the error, and the
            ' original SqlException is kept as the inner exception, so its Number and Errors stay
            ' available to callers.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, ex), ex)
        Catch ex As Exception
            ' Any other failure, such as the InvalidOperationException raised for a closed
            ' connection, reaches the caller with its type unchanged.
            Throw ex
        End Try


    End Function
    ''' <summary>
    ''' Reads the row for one CdPessoaUsuaria and NoSangriaNaoRegistrada pair and returns an open
    ''' reader for the caller to close. Each key is bound only when nonzero, matching the arguments
    ''' given to the builder. The ByRef keys are only read and never written back.
    ''' </summary>
    Private Function ISangriaNaoRegistradaDAL_obter(ByRef BDados As BancoDeDados,ByRef CdPessoaUsuaria As Integer ,ByRef NoSangriaNaoRegistrada As Integer ) As DbDataReader Implements ISangriaNaoRegistradaDAL._obter
        Dim sSQL As String

        sSQL = SangriaNaoRegistradaDALSQL._obterSQLSelect(CdPessoaUsuaria,NoSangriaNaoRegistrada)

        Dim sqlCmd As New SqlCommand(sSQL, BDados.Conexao)

             If CdPessoaUsuaria <> 0 Then 
                With sqlCmd
                    .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                    .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
                End With
            End If
        If NoSangriaNaoRegistrada <> 0 Then 
            With sqlCmd
                .Parameters.Add("@NoSangriaNaoRegistrada", SqlDbType.Int)
                .Parameters("@NoSangriaNaoRegistrada").Value = NoSangriaNaoRegistrada
            End With
        End If
        Try
            Return sqlCmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    Private Sub ISangriaNaoRegistradaDAL_incluir(ByRef BDados As BancoDeDados, ByRef SangriaNaoRegistradaBO As SangriaNaoRegistradaBO) Implements ISangriaNaoRegistradaDAL._incluir
        ' The command arrives with all twelve parameters declared and no values. Every branch
        ' below assigns either a BO value or DBNull, so no declared parameter is left unset.
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With SangriaNaoRegistradaBO
            ' Zero is mapped to DBNull, so a BO with CdCaixa = 0 stores NULL, not 0. The same
            ' applies to every field tested against 0 below.
            If.CdCaixa <> 0 Then
                cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmd.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If

            If.CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If.CdTipoRecebimento <> 0 Then
                cmd.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                cmd.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If

            If.CdTipoSangria <> 0 Then
                cmd.Parameters("@Cd_TipoSangria").Value = .CdTipoSangria
            Else
                cmd.Parameters("@Cd_TipoSangria").Value = Convert.DBNull
            End If

            ' The default Date value (#12:00:00 AM#) means "no emission date" and is stored as
            ' NULL.
            If.DtEmissao <> #12:00:00 AM# Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If

            ' IcSincronizado, NoIdentificacao and VlSangria are tested with IsDBNull instead of
            ' against zero, so only a DBNull value becomes NULL. For example, a VlSangria of 0 is
            ' written as 0, while a CdCaixa of 0 is written as NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If.NoColetaDeSangria <> 0 Then
                cmd.Parameters("@No_ColetaDeSangria").Value = .NoColetaDeSangria
            Else
                cmd.Parameters("@No_ColetaDeSangria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoIdentificacao) Then
                cmd.Parameters("@No_Identificacao").Value = .NoIdentificacao
            Else
                cmd.Parameters("@No_Identificacao").Value = Convert.DBNull
            End If

            If.NoLancamentoCaixaGeral <> 0 Then
                cmd.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                cmd.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If

            ' The key is taken from the BO as it is. Nothing here generates one, so the caller
            ' must set it before the call or accept NULL for a zero key.
            If.NoSangriaNaoRegistrada <> 0 Then
                cmd.Parameters("@No_SangriaNaoRegistrada").Value = .NoSangriaNaoRegistrada
            Else
                cmd.Parameters("@No_SangriaNaoRegistrada").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSangria) Then
                cmd.Parameters("@Vl_Sangria").Value = .VlSangria
            Else
                cmd.Parameters("@Vl_Sangria").Value = Convert.DBNull
            End If

            If .CdCaixaOrigem <> 0 Then
                cmd.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                cmd.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is discarded, so an execution that writes no row raises no
            ' error here.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    Private Sub ISangriaNaoRegistradaDAL_alterar(ByRef BDados As BancoDeDados, ByRef SangriaNaoRegistradaBO As SangriaNaoRegistradaBO) Implements ISangriaNaoRegistradaDAL._alterar
        ' Uses the same field-to-parameter mapping as _incluir, on the command built from
        ' _consultarSQLUpdate. The key pair is bound like every other column, with zero becoming
        ' DBNull. The two copies of the mapping must be changed together when a column is added.
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With SangriaNaoRegistradaBO
            If.CdCaixa <> 0 Then
                cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
            Else
                cmd.Parameters("@Cd_Caixa").Value = Convert.DBNull
            End If

            If.CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If.CdTipoRecebimento <> 0 Then
                cmd.Parameters("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                cmd.Parameters("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If

            If.CdTipoSangria <> 0 Then
                cmd.Parameters("@Cd_TipoSangria").Value = .CdTipoSangria
            Else
                cmd.Parameters("@Cd_TipoSangria").Value = Convert.DBNull
            End If

            If.DtEmissao <> #12:00:00 AM# Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If

            ' Same IsDBNull rule as in _incluir: only a DBNull value is sent as NULL, so false or
            ' 0 values are written as they are.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If.NoColetaDeSangria <> 0 Then
                cmd.Parameters("@No_ColetaDeSangria").Value = .NoColetaDeSangria
            Else
                cmd.Parameters("@No_ColetaDeSangria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoIdentificacao) Then
                cmd.Parameters("@No_Identificacao").Value = .NoIdentificacao
            Else
                cmd.Parameters("@No_Identificacao").Value = Convert.DBNull
            End If

            If.NoLancamentoCaixaGeral <> 0 Then
                cmd.Parameters("@No_LancamentoCaixaGeral").Value = .NoLancamentoCaixaGeral
            Else
                cmd.Parameters("@No_LancamentoCaixaGeral").Value = Convert.DBNull
            End If

            If.NoSangriaNaoRegistrada <> 0 Then
                cmd.Parameters("@No_SangriaNaoRegistrada").Value = .NoSangriaNaoRegistrada
            Else
                cmd.Parameters("@No_SangriaNaoRegistrada").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSangria) Then
                cmd.Parameters("@Vl_Sangria").Value = .VlSangria
            Else
                cmd.Parameters("@Vl_Sangria").Value = Convert.DBNull
            End If

            If .CdCaixaOrigem <> 0 Then
                cmd.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
            Else
                cmd.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is not checked, so a key pair that matches no row completes
            ' without error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Both keys are bound unconditionally, so a zero key is sent as 0 rather than DBNull. This
    ''' differs from the zero-to-DBNull mapping in _incluir, _alterar and
    ''' _atualizarCheckSumDeRegistroPAF.
    ''' </summary>
    Private Sub ISangriaNaoRegistradaDAL_excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer,ByRef NoSangriaNaoRegistrada As Integer) Implements ISangriaNaoRegistradaDAL._excluir
        Dim cmd As DbCommand

        cmd = _consultarComandoExcluir(BDados.Conexao,CdPessoaUsuaria, NoSangriaNaoRegistrada)
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@No_SangriaNaoRegistrada").Value = NoSangriaNaoRegistrada

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Reports whether the lookup for the key pair yields a non-empty first value. Each key is
    ''' bound only when nonzero, in step with the arguments passed to _existeSQLSelect.
    ''' </summary>
    Private Function ISangriaNaoRegistradaDAL_existe(ByRef BDados As BancoDeDados,ByRef CdPessoaUsuaria As Integer ,ByRef NoSangriaNaoRegistrada As Integer ) As Boolean Implements ISangriaNaoRegistradaDAL._existe
        Dim retorno As String
        Dim SQL As String
        SQL = SangriaNaoRegistradaDALSQL._existeSQLSelect(CdPessoaUsuaria,NoSangriaNaoRegistrada)
       
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
             If CdPessoaUsuaria <> 0 Then 
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoSangriaNaoRegistrada <> 0 Then 
            With cmd
                .Parameters.Add("@NoSangriaNaoRegistrada", SqlDbType.Int)
                .Parameters("@NoSangriaNaoRegistrada").Value = NoSangriaNaoRegistrada
            End With
        End If
        Try
            ' When no row comes back, ExecuteScalar yields Nothing, and CStr(Nothing) compares
            ' equal to String.Empty in VB, so the result is False. A first column such as 42
            ' converts to "42" and returns True.
            retorno = CStr(cmd.ExecuteScalar)
            If retorno <> String.Empty Then Return True
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function
    ''' <summary>
    ''' Runs the parameterless identifier query and returns its scalar as an Integer. When no row
    ''' comes back, ExecuteScalar yields Nothing and CInt turns that into 0.
    ''' </summary>
    Private Function ISangriaNaoRegistradaDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ISangriaNaoRegistradaDAL._consultarIdentificador
        Dim retorno As Integer
        Dim SQL As String
        SQL = SangriaNaoRegistradaDALSQL._consultarSQLSelectIdentificador()
       
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
      
        Try
            retorno = CInt(cmd.ExecuteScalar)
            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Returns the stored checksum for one key pair. It returns 0 when the value is DBNull. With no
    ''' matching row, ExecuteScalar yields Nothing, IsDBNull is False for it, and CInt(Nothing) also
    ''' gives 0.
    ''' </summary>
    Private Function ISangriaNaoRegistradaDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSangriaNaoRegistrada As Integer) As Integer Implements ISangriaNaoRegistradaDAL._obterNoCheckSum
        Dim sSQL As String

        sSQL = SangriaNaoRegistradaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoSangriaNaoRegistrada)

        Dim sqlCmd As New SqlCommand(sSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With sqlCmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoSangriaNaoRegistrada <> 0 Then
            With sqlCmd
                .Parameters.Add("@NoSangriaNaoRegistrada", SqlDbType.Int)
                .Parameters("@NoSangriaNaoRegistrada").Value = NoSangriaNaoRegistrada
            End With
        End If

        Try
            ' The query runs once for the DBNull test and a second time to read the value, each
            ' time with the same bound parameters.
            If IsDBNull(sqlCmd.ExecuteScalar) Then Return 0
            Return CInt(sqlCmd.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(sqlCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Reads only the two key fields of the BO, mapping zero to DBNull. It then runs the text from
    ''' _selectUpDateCheckSumDeRegistroPAFSQL for that pair; no other BO field is used.
    ''' </summary>
    Private Sub ISangriaNaoRegistradaDAL_atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SangriaNaoRegistradaBO As SangriaNaoRegistradaBO) Implements ISangriaNaoRegistradaDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With SangriaNaoRegistradaBO

            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .NoSangriaNaoRegistrada <> 0 Then
                cmd.Parameters("@No_SangriaNaoRegistrada").Value = .NoSangriaNaoRegistrada
            Else
                cmd.Parameters("@No_SangriaNaoRegistrada").Value = Convert.DBNull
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

    Private Sub ISangriaNaoRegistradaDAL_atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ISangriaNaoRegistradaDAL._atualizarCheckSumDeTabelaPAF

        ' Takes no input beyond the connection: the command carries no parameters and is executed
        ' as it is built.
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
    ''' Treats a scalar equal to 0 as valid and any other value as invalid. The comparison between
    ''' Object and 0 is late-bound, so a scalar that cannot be converted to a number raises an
    ''' InvalidCastException instead of returning False.
    ''' </summary>
    Private Function ISangriaNaoRegistradaDAL_validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ISangriaNaoRegistradaDAL._validarCheckSumDeTabelaPAF
        Dim SQL As String = SangriaNaoRegistradaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        Dim ValidarCheckSum As Boolean = False
        Try
            If cmd.ExecuteScalar = 0 Then ValidarCheckSum = True
            Return ValidarCheckSum
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Applies the same zero-means-valid rule as _validarCheckSumDeTabelaPAF, but to the row for
    ''' the BO's key pair. ValidarCheckSum starts as False, so any nonzero scalar returns False.
    ''' </summary>
    Private Function ISangriaNaoRegistradaDAL_validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef SangriaNaoRegistradaBO As SangriaNaoRegistradaBO) As Boolean Implements ISangriaNaoRegistradaDAL._validarCheckSumDeRegistroPAF
        Dim SQL As String = SangriaNaoRegistradaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        Dim ValidarCheckSum As Boolean
        ' The size and source-column arguments matter only when a DataAdapter maps rows. Here the
        ' command runs directly, so only the values assigned below take effect.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_SangriaNaoRegistrada", SqlDbType.Int, 10, "No_SangriaNaoRegistrada")
        With SangriaNaoRegistradaBO
            ' A value is assigned only when the BO key is nonzero, so a zero key leaves its
            ' declared parameter without a value.
            If .CdPessoaUsuaria <> 0 Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria

            If .NoSangriaNaoRegistrada <> 0 Then cmd.Parameters("@No_SangriaNaoRegistrada").Value = .NoSangriaNaoRegistrada

        End With

        Try
            If cmd.ExecuteScalar = 0 Then ValidarCheckSum = True
            Return ValidarCheckSum
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts from loose values rather than from a BO. The insert text is built from
    ''' NoColetaDeSangria alone, which goes to the builder and is never bound as a parameter. The
    ''' optional values are bound only when nonzero.
    ''' </summary>
    Private Sub ISangriaNaoRegistradaDAL_incluirSangriaNaoRegistrada(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoColetaDeSangria As Integer, DtEmissao As Date, CdTipoSangria As Integer, CdTipoRecebimento As Integer, CdCaixa As Integer, VlSangria As Decimal, NoIdentificacao As Integer) Implements ISangriaNaoRegistradaDAL._incluirSangriaNaoRegistrada
        Dim SQL As String
        SQL = SangriaNaoRegistradaDALSQL._incluirSangriaNaoRegistradaSQL(NoColetaDeSangria)
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtEmissao <> #12:00:00 AM# Then
            With cmd
                ' SqlDbType.Date carries only the date, so any time on DtEmissao is dropped. The
                ' BO-based _incluir binds DateTime and keeps the time.
                .Parameters.Add("@DtEmissao", SqlDbType.Date)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If CdTipoSangria <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoSangria", SqlDbType.Int)
                .Parameters("@CdTipoSangria").Value = CdTipoSangria
            End With
        End If
        If CdTipoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If
        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        ' A VlSangria of exactly 0 counts as absent and is not bound. By contrast, the BO-based
        ' methods send 0 for it.
        If VlSangria <> 0 Then
            With cmd
                .Parameters.Add("@VlSangria", SqlDbType.Decimal)
                .Parameters("@VlSangria").Value = VlSangria
            End With
        End If

        With cmd
            ' NoIdentificacao is bound on every call, and a 0 passes through as 0 instead of being
            ' skipped or turned into DBNull.
            .Parameters.Add("@NoIdentificacao", SqlDbType.Int)
            .Parameters("@NoIdentificacao").Value = NoIdentificacao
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
    ''' Unlike the insert variant, the text comes from a builder with no arguments, so it is the
    ''' same on every call. The set of bound parameters still varies with which arguments are
    ''' nonzero, and each key part is bound only when it is nonzero.
    ''' </summary>
    Private Sub ISangriaNaoRegistradaDAL_alterarSangriaNaoRegistrada(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoSangriaNaoRegistrada As Integer, DtEmissao As Date, CdTipoRecebimento As Integer, CdCaixa As Integer, VlSangria As Decimal, NoIdentificacao As Integer) Implements ISangriaNaoRegistradaDAL._alterarSangriaNaoRegistrada
        Dim SQL As String
        SQL = SangriaNaoRegistradaDALSQL._alterarSangriaNaoRegistrada()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If NoSangriaNaoRegistrada <> 0 Then
            With cmd
                .Parameters.Add("@NoSangriaNaoRegistrada", SqlDbType.Int)
                .Parameters("@NoSangriaNaoRegistrada").Value = NoSangriaNaoRegistrada
            End With
        End If
        If DtEmissao <> #12:00:00 AM# Then
            With cmd
                ' Date-only binding, as in _incluirSangriaNaoRegistrada, so the time of day is not
                ' sent.
                .Parameters.Add("@DtEmissao", SqlDbType.Date)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If CdTipoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoRecebimento", SqlDbType.Int)
                .Parameters("@CdTipoRecebimento").Value = CdTipoRecebimento
            End With
        End If
        If CdCaixa <> 0 Then
            With cmd
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If
        ' Same rule as the insert variant: a VlSangria of 0 is left unbound.
        If VlSangria <> 0 Then
            With cmd
                .Parameters.Add("@VlSangria", SqlDbType.Decimal)
                .Parameters("@VlSangria").Value = VlSangria
            End With
        End If

        With cmd
            ' NoIdentificacao is bound on every call, as in the insert variant, so a 0 is sent as
            ' 0.
            .Parameters.Add("@NoIdentificacao", SqlDbType.Int)
            .Parameters("@NoIdentificacao").Value = NoIdentificacao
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
    ''' Builds the command for _consultarSQLInsert with twelve parameters declared and no values;
    ''' _incluir fills every one before executing. The CType cast throws InvalidCastException if the
    ''' connection in BDados is not a SqlConnection.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        SQL = SangriaNaoRegistradaDALSQL._consultarSQLInsert()

        Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        cmd.Parameters.Add("@Cd_TipoSangria", SqlDbType.Int, 10, "Cd_TipoSangria")
        ' Dt_Emissao is DateTime here, so the time of day is kept on insert.
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int, 10, "No_ColetaDeSangria")
        cmd.Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
        cmd.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        cmd.Parameters.Add("@No_SangriaNaoRegistrada", SqlDbType.Int, 10, "No_SangriaNaoRegistrada")
        cmd.Parameters.Add("@Vl_Sangria", SqlDbType.Decimal, 15, "Vl_Sangria")
        cmd.Parameters.Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")
        Return cmd

    End Function
    ''' <summary>
    ''' Declares the same twelve names as the insert command, because _alterar looks each one up by
    ''' name. A name left out here makes that lookup throw before the command runs.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        SQL = SangriaNaoRegistradaDALSQL._consultarSQLUpdate()

        Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        cmd.Parameters.Add("@Cd_TipoSangria", SqlDbType.Int, 10, "Cd_TipoSangria")
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int, 10, "No_ColetaDeSangria")
        cmd.Parameters.Add("@No_Identificacao", SqlDbType.Int, 10, "No_Identificacao")
        cmd.Parameters.Add("@No_LancamentoCaixaGeral", SqlDbType.Int, 10, "No_LancamentoCaixaGeral")
        cmd.Parameters.Add("@No_SangriaNaoRegistrada", SqlDbType.Int, 10, "No_SangriaNaoRegistrada")
        cmd.Parameters.Add("@Vl_Sangria", SqlDbType.Decimal, 15, "Vl_Sangria")
        cmd.Parameters.Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")
        Return cmd

    End Function
    ''' <summary>
    ''' Declares only the two key parameters; _excluir assigns their values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer,ByRef NoSangriaNaoRegistrada As Integer) As DbCommand
        Dim SQL As String
        SQL = SangriaNaoRegistradaDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))  
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_SangriaNaoRegistrada", SqlDbType.Int, 10, "No_SangriaNaoRegistrada")
        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the key pair; _atualizarCheckSumDeRegistroPAF assigns each a value or DBNull
    ''' before executing.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        SQL = SangriaNaoRegistradaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@No_SangriaNaoRegistrada", SqlDbType.Int, 10, "No_SangriaNaoRegistrada")
        Return cmd

    End Function

    ''' <summary>
    ''' Returns a command with no parameters, which _atualizarCheckSumDeTabelaPAF executes exactly
    ''' as built.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQL As String
        SQL = SangriaNaoRegistradaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(SQL, CType(conexao, SqlConnection))
        Return cmd

    End Function
   
End Class
