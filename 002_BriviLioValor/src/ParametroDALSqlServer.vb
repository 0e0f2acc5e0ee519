' Reads and writes parameter data in SQL Server for the IParametroDAL contract. Each method pairs
' SQL text or a prepared command from a helper with the connection held in BDados.Conexao. Nothing
' here opens, closes or disposes that connection or the readers and commands made on it, so the
' caller must open it first and release what comes back. _incluir and _alterar copy ParametroBO
' fields into named command parameters before running. Every method except
' _atualizarLogNoBancoBrivilio turns a SqlException into an ExecuteSqlException whose message
' ParaString.MergeSqlEParametro builds from the command and the exception, and rethrows other
' exceptions without wrapping.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.ParametroDALSQL

Partial Public Class ParametroDALSqlServer
    Implements IParametroDAL


    ''' <summary>
    ''' Returns the SqlDataReader still open on BDados.Conexao. The caller must read and close it,
    ''' and until then the same connection cannot run another command unless it allows multiple
    ''' active result sets. The SQL from _consultarSQLSelect takes no parameters, so what is read
    ''' depends on that text alone.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As System.Data.Common.DbDataReader Implements BriviLio.Valor.IParametroDAL._consultar

        Dim sSql As String

        sSql = _consultarSQLSelect()

        Dim comando As New SqlCommand(sSql, BDados.Conexao)

        Try
            Dim dtr As SqlDataReader
            dtr = comando.ExecuteReader()
            Return dtr

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function
    ''' <summary>
    ''' Follows the same flow as _consultar, but the SQL comes from _obterSQLSelect. The returned
    ''' reader is likewise left open for the caller to close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As System.Data.Common.DbDataReader Implements BriviLio.Valor.IParametroDAL._obter

        Dim sSql As String

        sSql = _obterSQLSelect()

        Dim comando As New SqlCommand(sSql, BDados.Conexao)
        Try
            Dim dtr As SqlDataReader
            dtr = comando.ExecuteReader
            Return dtr

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Fills the insert command from _consultarComandoIncluir with twenty ParametroBO fields and
    ''' then runs it once. Each parameter is looked up by name, so the command must already hold
    ''' every name assigned below. A missing name makes the indexer throw before anything is sent,
    ''' outside the Try. ParametroBO is only read, even though it is passed ByRef.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef ParametroBO As BriviLio.Valor.ParametroBO) Implements BriviLio.Valor.IParametroDAL._incluir

        Dim comando As DbCommand

        comando = _consultarComandoIncluir(BDados.Conexao)

        With ParametroBO
            ' Every block below keeps one rule: a field holding DBNull is sent as SQL NULL, and
            ' any other value is assigned as it is.
            If Not IsDBNull(.IcUtilizaSinconizacaoDoBancoDeDados) Then
                comando.Parameters("@Ic_UtilizaSinconizacaoDoBancoDeDados").Value = .IcUtilizaSinconizacaoDoBancoDeDados
            Else
                comando.Parameters("@Ic_UtilizaSinconizacaoDoBancoDeDados").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoBD) Then
                comando.Parameters("@No_BD").Value = .NoBD
            Else
                comando.Parameters("@No_BD").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoUltimaAtualizacao) Then
                comando.Parameters("@No_UltimaAtualizacao").Value = .NoUltimaAtualizacao
            Else
                comando.Parameters("@No_UltimaAtualizacao").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoUltimaAtualizacaoEnviada) Then
                comando.Parameters("@No_UltimaAtualizacaoEnviada").Value = .NoUltimaAtualizacaoEnviada
            Else
                comando.Parameters("@No_UltimaAtualizacaoEnviada").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoUltimaAtualizacaoRecebida) Then
                comando.Parameters("@No_UltimaAtualizacaoRecebida").Value = .NoUltimaAtualizacaoRecebida
            Else
                comando.Parameters("@No_UltimaAtualizacaoRecebida").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoUltimaCorrecaoAplicada) Then
                comando.Parameters("@No_UltimaCorrecaoAplicada").Value = .NoUltimaCorrecaoAplicada
            Else
                comando.Parameters("@No_UltimaCorrecaoAplicada").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoUltimaExclusaoLidaLocalProcessadaServidor) Then
                comando.Parameters("@No_UltimaExclusaoLidaLocalProcessadaServidor").Value = .NoUltimaExclusaoLidaLocalProcessadaServidor
            Else
                comando.Parameters("@No_UltimaExclusaoLidaLocalProcessadaServidor").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoUltimaExclusaoLidaServidorProcessadaLocal) Then
                comando.Parameters("@No_UltimaExclusaoLidaServidorProcessadaLocal").Value = .NoUltimaExclusaoLidaServidorProcessadaLocal
            Else
                comando.Parameters("@No_UltimaExclusaoLidaServidorProcessadaLocal").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoBD) Then
                comando.Parameters("@No_VersaoBD").Value = .NoVersaoBD
            Else
                comando.Parameters("@No_VersaoBD").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaNfe) Then
                comando.Parameters("@No_VersaoMinimaNfe").Value = .NoVersaoMinimaNfe
            Else
                comando.Parameters("@No_VersaoMinimaNfe").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaPermitidaPDV) Then
                comando.Parameters("@No_VersaoMinimaPermitidaPDV").Value = .NoVersaoMinimaPermitidaPDV
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaPDV").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaPermitidaRetFiscal) Then
                comando.Parameters("@No_VersaoMinimaPermitidaRetFiscal").Value = .NoVersaoMinimaPermitidaRetFiscal
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaRetFiscal").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaPermitidaRetGerencial) Then
                comando.Parameters("@No_VersaoMinimaPermitidaRetGerencial").Value = .NoVersaoMinimaPermitidaRetGerencial
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaRetGerencial").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaPermitidaSincronizador) Then
                comando.Parameters("@No_VersaoMinimaPermitidaSincronizador").Value = .NoVersaoMinimaPermitidaSincronizador
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaSincronizador").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaPermitidaPDV5) Then
                comando.Parameters("@No_VersaoMinimaPermitidaPDV5").Value = .NoVersaoMinimaPermitidaPDV5
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaPDV5").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaPermitidaRetGerencial5) Then
                comando.Parameters("@No_VersaoMinimaPermitidaRetGerencial5").Value = .NoVersaoMinimaPermitidaRetGerencial5
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaRetGerencial5").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.IcPermitirSomenteCaixaSequencial1) Then
                comando.Parameters("@Ic_PermitirSomenteCaixaSequencial1").Value = .IcPermitirSomenteCaixaSequencial1
            Else
                comando.Parameters("@Ic_PermitirSomenteCaixaSequencial1").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.IcUtilizaGatecash) Then
                comando.Parameters("@Ic_UtilizaGatecash").Value = .IcUtilizaGatecash
            Else
                comando.Parameters("@Ic_UtilizaGatecash").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            ' The member is written with a lower-case first letter. VB names are case-insensitive,
            ' so this binds to the same member however it is declared.
            If Not IsDBNull(.noVersaoMinimaPermitidaGAB) Then
                comando.Parameters("@No_VersaoMinimaPermitidaGAB").Value = .noVersaoMinimaPermitidaGAB
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaGAB").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.IcUtilizaSincronizacaoAdministradoraFidelidade) Then
                comando.Parameters("@Ic_UtilizaSincronizacaoAdministradoraFidelidade").Value = .IcUtilizaSincronizacaoAdministradoraFidelidade
            Else
                comando.Parameters("@Ic_UtilizaSincronizacaoAdministradoraFidelidade").Value = System.Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count from ExecuteNonQuery is discarded, so an insert that touches
            ' no rows still returns normally.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub _alterar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef ParametroBO As BriviLio.Valor.ParametroBO) Implements BriviLio.Valor.IParametroDAL._alterar

        Dim comando As DbCommand

        comando = _consultarComandoAtualizar(BDados.Conexao)

        ' As in _incluir, DBNull fields are sent as SQL NULL and other values are assigned
        ' directly. A parameter name missing from the command throws before execution.
        With ParametroBO
            If Not IsDBNull(.IcUtilizaSinconizacaoDoBancoDeDados) Then
                comando.Parameters("@Ic_UtilizaSinconizacaoDoBancoDeDados").Value = .IcUtilizaSinconizacaoDoBancoDeDados
            Else
                comando.Parameters("@Ic_UtilizaSinconizacaoDoBancoDeDados").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoBD) Then
                comando.Parameters("@No_BD").Value = .NoBD
            Else
                comando.Parameters("@No_BD").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoUltimaAtualizacao) Then
                comando.Parameters("@No_UltimaAtualizacao").Value = .NoUltimaAtualizacao
            Else
                comando.Parameters("@No_UltimaAtualizacao").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoUltimaAtualizacaoEnviada) Then
                comando.Parameters("@No_UltimaAtualizacaoEnviada").Value = .NoUltimaAtualizacaoEnviada
            Else
                comando.Parameters("@No_UltimaAtualizacaoEnviada").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoUltimaAtualizacaoRecebida) Then
                comando.Parameters("@No_UltimaAtualizacaoRecebida").Value = .NoUltimaAtualizacaoRecebida
            Else
                comando.Parameters("@No_UltimaAtualizacaoRecebida").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoUltimaCorrecaoAplicada) Then
                comando.Parameters("@No_UltimaCorrecaoAplicada").Value = .NoUltimaCorrecaoAplicada
            Else
                comando.Parameters("@No_UltimaCorrecaoAplicada").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoUltimaExclusaoLidaLocalProcessadaServidor) Then
                comando.Parameters("@No_UltimaExclusaoLidaLocalProcessadaServidor").Value = .NoUltimaExclusaoLidaLocalProcessadaServidor
            Else
                comando.Parameters("@No_UltimaExclusaoLidaLocalProcessadaServidor").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoUltimaExclusaoLidaServidorProcessadaLocal) Then
                comando.Parameters("@No_UltimaExclusaoLidaServidorProcessadaLocal").Value = .NoUltimaExclusaoLidaServidorProcessadaLocal
            Else
                comando.Parameters("@No_UltimaExclusaoLidaServidorProcessadaLocal").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoBD) Then
                comando.Parameters("@No_VersaoBD").Value = .NoVersaoBD
            Else
                comando.Parameters("@No_VersaoBD").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaNfe) Then
                comando.Parameters("@No_VersaoMinimaNfe").Value = .NoVersaoMinimaNfe
            Else
                comando.Parameters("@No_VersaoMinimaNfe").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaPermitidaPDV) Then
                comando.Parameters("@No_VersaoMinimaPermitidaPDV").Value = .NoVersaoMinimaPermitidaPDV
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaPDV").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaPermitidaRetFiscal) Then
                comando.Parameters("@No_VersaoMinimaPermitidaRetFiscal").Value = .NoVersaoMinimaPermitidaRetFiscal
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaRetFiscal").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaPermitidaRetGerencial) Then
                comando.Parameters("@No_VersaoMinimaPermitidaRetGerencial").Value = .NoVersaoMinimaPermitidaRetGerencial
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaRetGerencial").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaPermitidaSincronizador) Then
                comando.Parameters("@No_VersaoMinimaPermitidaSincronizador").Value = .NoVersaoMinimaPermitidaSincronizador
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaSincronizador").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaPermitidaPDV5) Then
                comando.Parameters("@No_VersaoMinimaPermitidaPDV5").Value = .NoVersaoMinimaPermitidaPDV5
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaPDV5").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.NoVersaoMinimaPermitidaRetGerencial5) Then
                comando.Parameters("@No_VersaoMinimaPermitidaRetGerencial5").Value = .NoVersaoMinimaPermitidaRetGerencial5
            Else
                comando.Parameters("@No_VersaoMinimaPermitidaRetGerencial5").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.IcPermitirSomenteCaixaSequencial1) Then
                comando.Parameters("@Ic_PermitirSomenteCaixaSequencial1").Value = .IcPermitirSomenteCaixaSequencial1
            Else
                comando.Parameters("@Ic_PermitirSomenteCaixaSequencial1").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.IcUtilizaGatecash) Then
                comando.Parameters("@Ic_UtilizaGatecash").Value = .IcUtilizaGatecash
            Else
                comando.Parameters("@Ic_UtilizaGatecash").Value = System.Convert.DBNull
            End If
        End With
        With ParametroBO
            If Not IsDBNull(.IcUtilizaSincronizacaoAdministradoraFidelidade) Then
                comando.Parameters("@Ic_UtilizaSincronizacaoAdministradoraFidelidade").Value = .IcUtilizaSincronizacaoAdministradoraFidelidade
            Else
                comando.Parameters("@Ic_UtilizaSincronizacaoAdministradoraFidelidade").Value = System.Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count is not checked, so an update that matches no row ends without
            ' error.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the delete command from _consultarComandoExcluir without filling in any values here.
    ''' The command alone decides which rows are removed, and the affected-row count is ignored.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) Implements BriviLio.Valor.IParametroDAL._excluir

        Dim comando As DbCommand
        comando = _consultarComandoExcluir(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Runs the SQL from _existeSQLSelect and turns the first column of its first row into a
    ''' Boolean, going through an implicit conversion to String.
    ''' </summary>
    Private Function _existe(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Boolean Implements BriviLio.Valor.IParametroDAL._existe

        Dim sSql As String

        sSql = _existeSQLSelect()

        Dim comando As New SqlCommand(sSql, BDados.Conexao)

        Try
            Dim Valor As String
            ' ExecuteScalar returns Object, and assigning it to a String converts it late. When
            ' there is no row the result is Nothing, which VB treats as equal to String.Empty, so
            ' the method returns False. A DBNull value cannot convert to String, so it throws and
            ' reaches the general Catch.
            Valor = comando.ExecuteScalar()
            ' For example, a scalar of 1 becomes "1" and gives True, while a scalar holding empty
            ' text gives False.
            If Valor <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the first column of the first row from _consultarSQLSelectIdentificador, converted
    ''' implicitly to Integer. With no row, Nothing converts to 0. A NULL value makes the conversion
    ''' throw.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Integer Implements BriviLio.Valor.IParametroDAL._consultarIdentificador

        Dim sSql As String
        sSql = _consultarSQLSelectIdentificador()

        Dim comando As New SqlCommand(sSql, BDados.Conexao)

        Try
            ' A value outside the Integer range, such as a bigint above 2147483647, fails the
            ' conversion with an overflow.
            Return comando.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Returns the scalar from _obterNoCheckSumSQLSelect as an Integer, with SQL NULL mapped to 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Integer Implements BriviLio.Valor.IParametroDAL._obterNoCheckSum

        Dim sSql As String
        sSql = _obterNoCheckSumSQLSelect()

        Dim comando As New SqlCommand(sSql, BDados.Conexao)

        Try
            ' The query runs twice: the first result only chooses the branch, and the second
            ' result is the one returned. With no row, the first call yields Nothing, which
            ' IsDBNull does not count as DBNull, and the second call's Nothing converts to 0. If
            ' the second run returns NULL while the first did not, the conversion throws.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar from ParametroDALSQL.ObterSQLDataHoraNoServidor, converted implicitly to
    ''' Date. No row gives the default Date value, and NULL throws on conversion.
    ''' </summary>
    Private Function _obterDataHoraNoServidor(ByRef BDados As BancoDeDados) As Date Implements IParametroDAL._obterDataHoraNoServidor

        Dim sSql As String
        sSql = ParametroDALSQL.ObterSQLDataHoraNoServidor()

        Dim comando As New SqlCommand(sSql, BDados.Conexao)

        Try
            Return comando.ExecuteScalar

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try


    End Function
    ''' <summary>
    ''' Returns the scalar from ParametroDALSQL.ObterNoUltimaAtualizacao, converted implicitly to
    ''' Integer. No row gives 0. Unlike _obterNoCheckSum, a NULL result is not mapped to 0 and makes
    ''' the conversion throw.
    ''' </summary>
    Private Function _obterNoUltimaAtualizacao(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Integer Implements BriviLio.Valor.IParametroDAL._obterNoUltimaAtualizacao
        Dim sql As String

        sql = ParametroDALSQL.ObterNoUltimaAtualizacao()

        Dim comando As New SqlCommand(sql, BDados.Conexao)
        Try
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Builds one command on BDados.Conexao, with SQL text from AtualizarLogNoBancoBrivilioSQL
    ''' built from the arguments and a log-error id, and also binds some arguments as parameters.
    ''' IcResultado reaches only the SQL builder, never a parameter. The id lookup and the extra
    ''' parameters are used only when DsErro has text.
    ''' </summary>
    Private Sub _atualizarLogNoBancoBrivilio(ByRef BDados As BancoDeDados, ByVal IdCliente As Integer, ByVal IdModuloSistema As Integer, ByVal DsErro As String, ByVal IcResultado As Boolean) Implements IParametroDAL._atualizarLogNoBancoBrivilio
        Dim sql As String
        ' Stays 0 when DsErro is empty, and that 0 is the value handed to the SQL builder.
        Dim PkLogErros As Integer

        ' Nothing compares equal to String.Empty in VB, so a DsErro of Nothing takes the same path
        ' as empty text.
        If DsErro <> String.Empty Then
            PkLogErros = ObterIdLogErros(BDados)
        End If
        sql = AtualizarLogNoBancoBrivilioSQL(IdCliente, IdModuloSistema, PkLogErros, DsErro, IcResultado)

        Dim comando As New Data.SqlClient.SqlCommand(sql, BDados.Conexao)

        With comando
            ' @IdCliente is added in every case, but the other two parameters are added only when
            ' there is error text. SQL built for the empty case must therefore not refer to them,
            ' or execution fails.
            .Parameters.Add("@IdCliente", SqlDbType.Int)
            .Parameters("@IdCliente").Value = IdCliente
        End With
        If DsErro <> String.Empty Then
            With comando
                .Parameters.Add("@IdModuloSistema", SqlDbType.Int)
                .Parameters("@IdModuloSistema").Value = IdModuloSistema
            End With
            With comando
                ' VarChar is given without a size, so the provider sizes the parameter from the
                ' length of DsErro.
                .Parameters.Add("@pDsErro", SqlDbType.VarChar)
                .Parameters("@pDsErro").Value = DsErro
            End With
        End If


        ' Every exception raised during execution is caught and discarded, so the caller gets no
        ' sign that the log row was not written. Errors raised before this Try, such as in
        ' building the SQL, still propagate.
        Try
            comando.ExecuteNonQuery()
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Returns the value from ParametroDALSQL.ObterIdLogErros, converted implicitly to Integer.
    ''' No row gives 0, and NULL throws. It is called only from _atualizarLogNoBancoBrivilio
    ''' when there is error text. There, any exception it raises happens before the swallowing
    ''' Try and reaches the caller.
    ''' </summary>
    Private Function ObterIdLogErros(ByRef BDados As BancoDeDados) As Integer Implements IParametroDAL.ObterIdLogErros
        Dim sql As String

        ' The SQL from ParametroDALSQL takes no parameters, so the id depends only on that query
        ' and the connection it runs on.
        sql = ParametroDALSQL.ObterIdLogErros()

        Dim comando As New SqlCommand(sql, BDados.Conexao)
        Try
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
