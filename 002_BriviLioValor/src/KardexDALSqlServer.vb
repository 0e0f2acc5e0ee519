' Implements IKardexDAL for SQL Server. Each method takes the open connection from
' BancoDeDados.Conexao and builds a SqlCommand from text supplied by KardexDALSQL, or from the
' stored procedure Estoque_AtualizarEstoque. It then binds typed parameters and runs the command
' as a reader, a scalar or a non-query. Insert, update, delete and the per-row PAF checksum update
' first get a command with its full parameter list from the factory functions at the end of the
' class, then copy values into it from a KardexBO or from key arguments. Readers are returned
' open, so the caller owns closing them, and every SqlException is rewrapped as
' ExecuteSqlException while other exceptions pass through.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports System.Data.Common

''' <summary>
''' The class keeps no fields. Each call creates its own command on the connection it is given, so
''' nothing carries over between calls, and opening and closing the connection is left to
''' BancoDeDados.
''' </summary>
Public Class KardexDALSqlServer : Implements IKardexDAL

#Region " Métodos Gerados "

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdKardex As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdSisTubulacao As Byte = 0, Optional ByVal CdTipoKardex As Integer = 0, Optional ByVal CdTipoMovimentoKardex As Integer = 0) As System.Data.Common.DbDataReader Implements IKardexDAL._consultar
        Dim _SQL As String = KardexDALSQL._consultarSQLSelect(CdKardex, CdPessoaUsuaria, CdProduto, CdSisTubulacao, CdTipoKardex, CdTipoMovimentoKardex)

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        If CdKardex <> 0 Then
            With cmd
                .Parameters.Add("@CdKardex", SqlDbType.Int)
                .Parameters("@CdKardex").Value = CdKardex
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        ' CdSisTubulacao arrives as a Byte but is bound as Int, so values 1 to 255 reach the
        ' server widened. A Byte cannot be negative, so only 0 skips this parameter.
        If CdSisTubulacao <> 0 Then
            With cmd
                .Parameters.Add("@CdSisTubulacao", SqlDbType.Int)
                .Parameters("@CdSisTubulacao").Value = CdSisTubulacao
            End With
        End If

        If CdTipoKardex <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoKardex", SqlDbType.Int)
                .Parameters("@CdTipoKardex").Value = CdTipoKardex
            End With
        End If

        If CdTipoMovimentoKardex <> 0 Then
            With cmd
                .Parameters.Add("@CdTipoMovimentoKardex", SqlDbType.Int)
                .Parameters("@CdTipoMovimentoKardex").Value = CdTipoMovimentoKardex
            End With
        End If


        ' The reader is returned open and stays attached to the connection. The caller must close
        ' it before running another command on that connection, unless multiple active result sets
        ' are enabled.
        Try
            Dim dr As SqlDataReader

            dr = cmd.ExecuteReader()

            Return dr
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches one kardex by its two-part key, CdKardex together with CdPessoaUsuaria, and returns
    ''' an open reader. It uses the same zero rule as _consultar: a key part equal to 0 adds no
    ''' parameter. The ByRef arguments are only read, so the caller's variables are left unchanged.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdKardex As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IKardexDAL._obter
        Dim _SQL As String = KardexDALSQL._obterSQLSelect(CdKardex, CdPessoaUsuaria)

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        If CdKardex <> 0 Then
            With cmd
                .Parameters.Add("@CdKardex", SqlDbType.Int)
                .Parameters("@CdKardex").Value = CdKardex
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim dr As SqlDataReader

            dr = cmd.ExecuteReader()

            Return dr
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row built from KardexBO. The command from _consultarComandoIncluir already
    ''' declares all eleven parameters, and this method only assigns their values. Every name used
    ''' here must therefore exist in that factory list, or the collection lookup throws. Numeric
    ''' codes equal to 0 and a default Date are written as NULL, so a literal 0 cannot be stored in
    ''' those columns through this path.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef KardexBO As KardexBO) Implements IKardexDAL._incluir
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With KardexBO

            If .CdAlmoxarifado <> 0 Then
                cmd.Parameters("@Cd_Almoxarifado").Value = .CdAlmoxarifado
            Else
                cmd.Parameters("@Cd_Almoxarifado").Value = System.Convert.DBNull
            End If


            ' The key column follows the same zero-to-NULL rule, so an insert with CdKardex 0
            ' sends NULL for it, not 0.
            If .CdKardex <> 0 Then
                cmd.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                cmd.Parameters("@Cd_Kardex").Value = System.Convert.DBNull
            End If


            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If


            If .CdProduto <> 0 Then
                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = System.Convert.DBNull
            End If


            If .CdSisTubulacao <> 0 Then
                cmd.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                cmd.Parameters("@Cd_SisTubulacao").Value = System.Convert.DBNull
            End If


            If .CdTipoKardex <> 0 Then
                cmd.Parameters("@Cd_TipoKardex").Value = .CdTipoKardex
            Else
                cmd.Parameters("@Cd_TipoKardex").Value = System.Convert.DBNull
            End If


            If .CdTipoMovimentoKardex <> 0 Then
                cmd.Parameters("@Cd_TipoMovimentoKardex").Value = .CdTipoMovimentoKardex
            Else
                cmd.Parameters("@Cd_TipoMovimentoKardex").Value = System.Convert.DBNull
            End If


            ' For a Date, comparing with Nothing means comparing with the type's default value.
            ' Only an unset DtMovimento becomes NULL; any real moment, including midnight, is sent
            ' as given.
            If .DtMovimento <> Nothing Then
                cmd.Parameters("@Dt_Movimento").Value = .DtMovimento
            Else
                cmd.Parameters("@Dt_Movimento").Value = System.Convert.DBNull
            End If


            ' These three fields are tested with IsDBNull rather than against zero. A value of 0,
            ' False or 0.00 is therefore stored as given, and only a property that actually holds
            ' DBNull becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If


            If Not IsDBNull(.QtUnidade) Then
                cmd.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                cmd.Parameters("@Qt_Unidade").Value = System.Convert.DBNull
            End If


            If Not IsDBNull(.VlUnitario) Then
                cmd.Parameters("@Vl_Unitario").Value = .VlUnitario
            Else
                cmd.Parameters("@Vl_Unitario").Value = System.Convert.DBNull
            End If

        End With
        ' ExecuteNonQuery's affected-row count is not read, so the caller is not told whether the
        ' insert changed a row.
        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Updates one row from KardexBO using the command from _consultarComandoAtualizar. It applies
    ''' exactly the mapping of _incluir: zero codes and a default date become NULL, and the three
    ''' IsDBNull-checked fields pass through unless they hold DBNull. The two methods repeat this
    ''' code line for line, so a change to the mapping has to be made in both to keep inserted and
    ''' updated rows alike.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef KardexBO As KardexBO) Implements IKardexDAL._alterar
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With KardexBO

            If .CdAlmoxarifado <> 0 Then
                cmd.Parameters("@Cd_Almoxarifado").Value = .CdAlmoxarifado
            Else
                cmd.Parameters("@Cd_Almoxarifado").Value = System.Convert.DBNull
            End If


            ' A zero CdKardex or CdPessoaUsuaria is sent as NULL here as well. In SQL an equality
            ' comparison with NULL is never true, so if the update text locates the row by these
            ' parameters, a zero key matches nothing.
            If .CdKardex <> 0 Then
                cmd.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                cmd.Parameters("@Cd_Kardex").Value = System.Convert.DBNull
            End If


            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If


            If .CdProduto <> 0 Then
                cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                cmd.Parameters("@Cd_Produto").Value = System.Convert.DBNull
            End If


            If .CdSisTubulacao <> 0 Then
                cmd.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                cmd.Parameters("@Cd_SisTubulacao").Value = System.Convert.DBNull
            End If


            If .CdTipoKardex <> 0 Then
                cmd.Parameters("@Cd_TipoKardex").Value = .CdTipoKardex
            Else
                cmd.Parameters("@Cd_TipoKardex").Value = System.Convert.DBNull
            End If


            If .CdTipoMovimentoKardex <> 0 Then
                cmd.Parameters("@Cd_TipoMovimentoKardex").Value = .CdTipoMovimentoKardex
            Else
                cmd.Parameters("@Cd_TipoMovimentoKardex").Value = System.Convert.DBNull
            End If


            If .DtMovimento <> Nothing Then
                cmd.Parameters("@Dt_Movimento").Value = .DtMovimento
            Else
                cmd.Parameters("@Dt_Movimento").Value = System.Convert.DBNull
            End If


            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If


            If Not IsDBNull(.QtUnidade) Then
                cmd.Parameters("@Qt_Unidade").Value = .QtUnidade
            Else
                cmd.Parameters("@Qt_Unidade").Value = System.Convert.DBNull
            End If


            If Not IsDBNull(.VlUnitario) Then
                cmd.Parameters("@Vl_Unitario").Value = .VlUnitario
            Else
                cmd.Parameters("@Vl_Unitario").Value = System.Convert.DBNull
            End If

        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Deletes by the two-part key. Unlike insert and update, both values are assigned
    ''' unconditionally, so a zero key is sent as the number 0 rather than NULL. The key arguments
    ''' passed to _consultarComandoExcluir are not read there; the values are set here.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdKardex As Integer, ByRef CdPessoaUsuaria As Integer) Implements IKardexDAL._excluir
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdKardex, CdPessoaUsuaria)

        cmd.Parameters("@Cd_Kardex").Value = CdKardex
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Reports whether the key query yields a value. ExecuteScalar returns the first column of the
    ''' first row, or Nothing when there is no row. In Visual Basic, Nothing stored in a String
    ''' compares equal to String.Empty, so no row gives False and any non-empty text gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdKardex As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IKardexDAL._existe
        Dim _SQL As String

        _SQL = KardexDALSQL._existeSQLSelect(CdKardex, CdPessoaUsuaria)

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)
        Dim retorno As String


        If CdKardex <> 0 Then
            With cmd
                .Parameters.Add("@CdKardex", SqlDbType.Int)
                .Parameters("@CdKardex").Value = CdKardex
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The Object result is converted to String implicitly. A numeric result such as 5
            ' becomes "5" and counts as found.
            retorno = cmd.ExecuteScalar()

            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs the identifier query with no parameters and converts its single scalar implicitly to
    ''' Integer. The meaning of the number comes entirely from the text in
    ''' KardexDALSQL._consultarSQLSelectIdentificador.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IKardexDAL._consultarIdentificador
        Dim _SQL As String = KardexDALSQL._consultarSQLSelectIdentificador

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar()
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "PAF"

    ''' <summary>
    ''' Reads a checksum number for one kardex, keyed and bound with the same zero rule as _obter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdKardex As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IKardexDAL._obterNoCheckSum
        Dim _SQL As String = KardexDALSQL._obterNoCheckSumSQLSelect(CdKardex, CdPessoaUsuaria)

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        If CdKardex <> 0 Then
            With cmd
                .Parameters.Add("@CdKardex", SqlDbType.Int)
                .Parameters("@CdKardex").Value = CdKardex
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' A DBNull scalar maps to 0. Any other value is returned converted to Integer, and when no
        ' row exists ExecuteScalar gives Nothing, which also converts to 0.
        Try
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return cmd.ExecuteScalar()
            End If

        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns a scalar for one kardex, converted implicitly to Integer. Both key parts are always
    ''' bound, even when zero, unlike _obter. In this signature CdPessoaUsuaria comes before
    ''' CdKardex, the reverse of the other key-based methods, so positional callers must follow this
    ''' order.
    ''' </summary>
    Private Function _obterQtEstoqueAntesAlteracao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdKardex As Integer) As Integer Implements IKardexDAL._obterQtEstoqueAntesAlteracao
        Dim _SQL As String = KardexDALSQL.SelectQtEstoqueAntesAlteracaoSQL
        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@Cd_Kardex", SqlDbType.Int)
            .Parameters("@Cd_Kardex").Value = CdKardex
        End With

        Try
            Return cmd.ExecuteScalar
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs the per-row checksum update for the row named by KardexBO's two key fields. The command
    ''' from _obterComandoCheckSumDeRegistroPAF declares only these two parameters. Zero keys are
    ''' sent as NULL, which follows the insert mapping rather than the delete one.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef KardexBO As KardexBO) Implements IKardexDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With KardexBO

            If .CdKardex <> 0 Then
                cmd.Parameters("@Cd_Kardex").Value = .CdKardex
            Else
                cmd.Parameters("@Cd_Kardex").Value = System.Convert.DBNull
            End If


            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Runs the table-wide checksum update. The command comes without parameters from
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF and keeps the default 30-second timeout.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IKardexDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when the validation scalar equals 0; any other number gives False. retorno
    ''' starts as False and is set at most once. The Return sits after the Try block, so an
    ''' exception leaves through the catches and never returns a value.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IKardexDAL._validarCheckSumDeTabelaPAF
        Dim _SQL As String = KardexDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)
        Dim retorno As Boolean = False

        Try

            If cmd.ExecuteScalar = 0 Then
                retorno = True
            End If

        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try

        Return retorno
    End Function


    ''' <summary>
    ''' Per-row counterpart of _validarCheckSumDeTabelaPAF: it returns True only when the scalar for
    ''' the given key is 0. It builds its own command and adds each key parameter only when nonzero.
    ''' By contrast, ObterComandoValidarCheckSumDeRegistroPAF always declares both parameters.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef KardexBO As KardexBO) As Boolean Implements IKardexDAL._validarCheckSumDeRegistroPAF
        Dim _SQL As String = KardexDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)
        ' The variable is not initialised, so it holds Boolean's default, False, unless the scalar
        ' is 0.
        Dim retorno As Boolean

        With KardexBO

            If .CdKardex <> 0 Then
                cmd.Parameters.Add("@Cd_Kardex", SqlDbType.Int)
                cmd.Parameters("@Cd_Kardex").Value = .CdKardex
            End If


            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If

        End With

        Try

            If cmd.ExecuteScalar = 0 Then
                retorno = True
            End If

            Return retorno
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#End Region

#Region " Implementação dos métodos que não são gerados "

    ''' <summary>
    ''' Returns an open reader over one CdPessoaUsuaria, DsSerieHD and date range. The text is
    ''' generated from the same arguments, yet all four parameters are always bound. Both dates are
    ''' bound as SQL date, so any time of day in DtInicial or DtFinal is dropped before it reaches
    ''' the server.
    ''' </summary>
    Private Function _consultarMargemContribuicaoSintetica(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DsSerieHD As String, ByVal DtInicial As Date, ByVal DtFinal As Date) As System.Data.Common.DbDataReader Implements IKardexDAL._consultarMargemContribuicaoSintetica
        Dim _SQL As String = KardexDALSQL._consultarMargemContribuicaoSinteticaSQL(CdPessoaUsuaria, DsSerieHD, DtInicial, DtFinal)
        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

        End With

        With cmd
            ' VarChar is declared without a size, so SqlClient sizes the parameter from the length
            ' of the assigned string.
            .Parameters.Add("@DsSerieHD", SqlDbType.VarChar)
            .Parameters("@DsSerieHD").Value = DsSerieHD

        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial

        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.Date)
            .Parameters("@DtFinal").Value = DtFinal
        End With

        Try
            Dim dr As SqlDataReader

            dr = cmd.ExecuteReader()

            Return dr
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Detail counterpart of the summary query, filtered by DsSerieHD and CdProduto. Both
    ''' parameters are always bound, and the reader is left open for the caller.
    ''' </summary>
    Private Function _consultarMargemContribuicaoAnalitica(ByRef BDados As BancoDeDados, ByVal DsSerieHD As String, ByVal CdProduto As Integer) As System.Data.Common.DbDataReader Implements IKardexDAL._consultarMargemContribuicaoAnalitica
        Dim _SQL As String = KardexDALSQL._consultarMargemContribuicaoAnaliticaSQL(DsSerieHD, CdProduto)
        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)


        With cmd
            .Parameters.Add("@DsSerieHD", SqlDbType.VarChar)
            .Parameters("@DsSerieHD").Value = DsSerieHD

        End With

        With cmd
            .Parameters.Add("@CdProduto", SqlDbType.Int)
            .Parameters("@CdProduto").Value = CdProduto

        End With

        Try
            Dim dr As SqlDataReader

            dr = cmd.ExecuteReader()

            Return dr
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns an open reader from a fixed text for one CdPessoaUsuaria and a starting date. The
    ''' date is bound as SQL date, so its time part is dropped. Since the text does not depend on
    ''' the arguments, both parameters are always present.
    ''' </summary>
    Private Function _conferirCalculoEstoque(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicialDeAtualizacao As Date) As System.Data.Common.DbDataReader Implements IKardexDAL._conferirCalculoEstoque
        Dim _SQL As String = KardexDALSQL._conferirCalculoEstoqueSQL
        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

        End With

        With cmd
            .Parameters.Add("@DtInicialDeAtualizacao", SqlDbType.Date)
            .Parameters("@DtInicialDeAtualizacao").Value = DtInicialDeAtualizacao

        End With

        Try
            Dim dr As SqlDataReader

            dr = cmd.ExecuteReader()

            Return dr
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    Private Sub _tirarHoraNoLancamentoDoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtFechamento As Date) Implements IKardexDAL._tirarHoraNoLancamentoDoKardex
        Dim _SQL As String = KardexDALSQL._tirarHoraNoLancamentoDoKardexSQL

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        Dim dtInicial As DateTime = New DateTime(DtFechamento.Year, DtFechamento.Month, DtFechamento.Day, 0, 0, 0)
        Dim dtFinal As DateTime = New DateTime(DtFechamento.Year, DtFechamento.Month, DtFechamento.Day, 23, 59, 59)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.DateTime)
            .Parameters("@DtInicial").Value = dtInicial
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.DateTime)
            .Parameters("@DtFinal").Value = dtFinal
        End With

        Try
            ' 600 seconds (ten minutes) replaces SqlCommand's default timeout of 30 seconds. The
            ' timeout must be set before execution to apply to this run.
            cmd.CommandTimeout = 600
            cmd.ExecuteNonQuery()

        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Bulk delete for one CdPessoaUsuaria, driven by a start date bound as SQL date. The fixed
    ''' text from KardexDALSQL decides which rows are removed, under the same ten-minute timeout.
    ''' </summary>
    Private Sub _excluirKardexSemVenda(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) Implements IKardexDAL._excluirKardexSemVenda
        Dim _SQL As String = KardexDALSQL._excluirKardexSemVendaSQL

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        Try
            cmd.CommandTimeout = 600
            cmd.ExecuteNonQuery()

        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Uses the same one-day window as _tirarHoraNoLancamentoDoKardex. DtInicialFechamento is
    ''' reduced to its day and turned into 00:00:00 and 23:59:59 bounds bound as DateTime. Calls
    ''' made with different times on the same day therefore send identical bounds.
    ''' </summary>
    Private Sub _excluirAbastecimentoRemanscentePendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicialFechamento As Date) Implements IKardexDAL._excluirAbastecimentoRemanscentePendente
        Dim _SQL As String = KardexDALSQL._excluirAbastecimentoRemanscentePendenteSQL

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        Dim dtInicial As DateTime = New DateTime(DtInicialFechamento.Year, DtInicialFechamento.Month, DtInicialFechamento.Day, 0, 0, 0)
        Dim dtFinal As DateTime = New DateTime(DtInicialFechamento.Year, DtInicialFechamento.Month, DtInicialFechamento.Day, 23, 59, 59)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.DateTime)
            .Parameters("@DtInicial").Value = dtInicial
        End With

        With cmd
            .Parameters.Add("@DtFinal", SqlDbType.DateTime)
            .Parameters("@DtFinal").Value = dtFinal
        End With

        Try
            cmd.CommandTimeout = 600
            cmd.ExecuteNonQuery()

        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Takes the same owner-plus-date pair as _excluirKardexSemVenda, bound the same way, and
    ''' differs only in the text it runs.
    ''' </summary>
    Private Sub _excluirKardexDeLancamentoDuplicidadeNoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) Implements IKardexDAL._excluirKardexDeLancamentoDuplicidadeNoKardex
        Dim _SQL As String = KardexDALSQL._excluirKardexDeLancamentoDuplicidadeNoKardexSQL

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        Try
            cmd.CommandTimeout = 600
            cmd.ExecuteNonQuery()

        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Another owner-plus-date bulk command with the ten-minute timeout. All of the selection logic
    ''' lives in KardexDALSQL's text.
    ''' </summary>
    Private Sub _excluirRelacaoComKardexDeItemExcluido(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) Implements IKardexDAL._excluirRelacaoComKardexDeItemExcluido
        Dim _SQL As String = KardexDALSQL._excluirRelacaoComKardexDeItemExcluidoSQL

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        Try
            cmd.CommandTimeout = 600
            cmd.ExecuteNonQuery()

        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Bound like the other owner-plus-date deletes: the date parameter is SQL date, so the
    ''' caller's time of day has no effect.
    ''' </summary>
    Private Sub _excluirKardexDeAbastecimentoSemAbastecimentoRelacionado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) Implements IKardexDAL._excluirKardexDeAbastecimentoSemAbastecimentoRelacionado
        Dim _SQL As String = KardexDALSQL._excluirKardexDeAbastecimentoSemAbastecimentoRelacionadoSQL

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        Try
            cmd.CommandTimeout = 600
            cmd.ExecuteNonQuery()

        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' The only cleanup command in this class that is scoped by CdPessoaUsuaria alone. No date is
    ''' bound, so any date limit would have to be written into the text itself.
    ''' </summary>
    Private Sub _excluirKardexDeTransferenciaSemItemTransferenciaEmbalagem(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) Implements IKardexDAL._excluirKardexDeTransferenciaSemItemTransferenciaEmbalagem
        Dim _SQL As String = KardexDALSQL._ExcluirKardexDeTransferenciaSemItemTransferenciaEmbalagemSQL

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        Try
            cmd.CommandTimeout = 600
            cmd.ExecuteNonQuery()

        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Owner-plus-date maintenance update, bound and timed like the deletes above it.
    ''' </summary>
    Private Sub _corrigirDataDeMovimentoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) Implements IKardexDAL._corrigirDataDeMovimentoKardex
        Dim _SQL As String = KardexDALSQL._CorrigirDataDeMovimentoKardexSQL

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        Try
            cmd.CommandTimeout = 600
            cmd.ExecuteNonQuery()

        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    Public Function _atualizaEstoqueKardex(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date) As Integer Implements IKardexDAL._atualizaEstoqueKardex
        Dim cmd As New SqlCommand("Estoque_AtualizarEstoque", BDados.Conexao)

        With cmd
            .CommandType = CommandType.StoredProcedure
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = ParameterDirection.Input
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Add("@Dt_Inicio", SqlDbType.Date).Direction = ParameterDirection.Input
            .Parameters("@Dt_Inicio").Value = DtInicial
            .Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = ParameterDirection.Output
            ' String output parameters need an explicit size for SqlClient to receive them. With
            ' size 300, a longer error text from the server is cut to 300 characters.
            .Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
        End With

        Try
            cmd.CommandTimeout = 600

            ' ExecuteScalar only runs the procedure here. Its own result is ignored, and only the
            ' output parameters are read.
            cmd.ExecuteScalar()

            If cmd.Parameters("@No_Retorno").Value > 0 Then
                ' This Exception is not a SqlException, so it skips the first catch and is
                ' rethrown by the general one. It reaches the caller as a plain Exception, not as
                ' ExecuteSqlException.
                Throw New Exception(cmd.Parameters("@Ds_Erro").Value.ToString)
            End If

            Return cmd.Parameters("@No_Retorno").Value
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Owner-plus-date correction command with the ten-minute timeout. The date is bound as SQL
    ''' date.
    ''' </summary>
    Private Sub _corrigirErrosNoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) Implements IKardexDAL._corrigirErrosNoKardex
        Dim _SQL As String = KardexDALSQL._corrigirErrosNoKardexSQL

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        With cmd
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With cmd
            .Parameters.Add("@DtInicial", SqlDbType.Date)
            .Parameters("@DtInicial").Value = DtInicial
        End With

        Try
            cmd.CommandTimeout = 600
            cmd.ExecuteNonQuery()

        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Returns the scalar of a fixed text, converted to Integer, so no row gives 0. Parameters are
    ''' added only for nonzero arguments while the text stays the same. If the text references a
    ''' placeholder whose argument was zero, SQL Server raises an undeclared-variable error, which
    ''' surfaces as ExecuteSqlException.
    ''' </summary>
    Private Function _vericarSeExisteKardexParaProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer) As Integer Implements IKardexDAL._vericarSeExisteKardexParaProduto
        Dim SQL As String = KardexDALSQL._vericarSeExisteKardexParaProdutoSQL

        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            Return cmd.ExecuteScalar()
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader from a fixed text for an owner and an emission date. A zero owner or
    ''' a default Date adds no parameter, with the same undeclared-variable consequence as in
    ''' _vericarSeExisteKardexParaProduto. No extended timeout is set.
    ''' </summary>
    Private Function _perdasESobrasDoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtEmissao As Date) As System.Data.Common.DbDataReader Implements IKardexDAL._perdasESobrasDoKardex
        Dim _SQL As String = KardexDALSQL._perdasESobrasDoKardexSQL
        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtEmissao <> Nothing Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.Date)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If

        Try
            Dim dr As SqlDataReader

            dr = cmd.ExecuteReader
            Return dr
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Deletes kardex rows linked to an LMC date for an owner, using the conditional binding above.
    ''' Unlike the other bulk deletes, it keeps the default 30-second timeout.
    ''' </summary>
    Private Sub _excluirKardexDasDiferencasDoLmc(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtLMC As Date) Implements IKardexDAL._excluirKardexDasDiferencasDoLmc
        Dim _SQL As String = KardexDALSQL._excluirKardexDasDiferencasDoLmcSQL

        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtLMC <> Nothing Then
            With cmd
                .Parameters.Add("@DtLMC", SqlDbType.Date)
                .Parameters("@DtLMC").Value = DtLMC
            End With
        End If

        Try
            cmd.ExecuteNonQuery()
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Returns the scalar of a fixed text for owner, product and date, converted implicitly to
    ''' Decimal. Each parameter is added only for a nonzero or non-default argument.
    ''' </summary>
    Private Function _comprasNoKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As Decimal Implements IKardexDAL._comprasNoKardex
        Dim _SQL As String = KardexDALSQL._comprasNoKardexSQL
        Dim cmd As New SqlCommand(_SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If DtLmc <> Nothing Then
            With cmd
                .Parameters.Add("@DtLmc", SqlDbType.Date)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If

        Try
            Return cmd.ExecuteScalar
        Catch ex1 As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex1), ex1)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " COMANDOS UTILIZADOS NA INCLUSÃO E NA ALTERAÇÃO "

    ''' <summary>
    ''' Builds the insert command with every column parameter declared but no values; _incluir fills
    ''' them by name. Each Add also passes a size and a source column name. The size has no effect
    ''' on the fixed-length Int, Date and Bit types, and the source column matters only when a data
    ''' adapter maps DataRow values, which this class does not do.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim _SQL As String = KardexDALSQL._consultarSQLInsert
        Dim cmd As SqlCommand = New SqlCommand(_SQL, conexao)

        cmd.Parameters.Add("@Cd_Almoxarifado", SqlDbType.Int, 10, "Cd_Almoxarifado")
        cmd.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        cmd.Parameters.Add("@Cd_TipoKardex", SqlDbType.Int, 10, "Cd_TipoKardex")
        cmd.Parameters.Add("@Cd_TipoMovimentoKardex", SqlDbType.Int, 10, "Cd_TipoMovimentoKardex")
        cmd.Parameters.Add("@Dt_Movimento", SqlDbType.Date, 10, "Dt_Movimento")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' No precision or scale is set on the Decimal parameters, so SqlClient takes them from
        ' each value assigned.
        cmd.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")
        cmd.Parameters.Add("@Vl_Unitario", SqlDbType.Decimal, 15, "Vl_Unitario")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same eleven parameters as the insert command. _alterar assigns values with the
    ''' same names as _incluir, so a parameter added to only one of the two lists makes the other
    ''' method's lookup fail.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim _SQL As String = KardexDALSQL._consultarSQLUpdate
        Dim cmd As SqlCommand = New SqlCommand(_SQL, conexao)

        cmd.Parameters.Add("@Cd_Almoxarifado", SqlDbType.Int, 10, "Cd_Almoxarifado")
        cmd.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        cmd.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")
        cmd.Parameters.Add("@Cd_TipoKardex", SqlDbType.Int, 10, "Cd_TipoKardex")
        cmd.Parameters.Add("@Cd_TipoMovimentoKardex", SqlDbType.Int, 10, "Cd_TipoMovimentoKardex")
        cmd.Parameters.Add("@Dt_Movimento", SqlDbType.Date, 10, "Dt_Movimento")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Qt_Unidade", SqlDbType.Decimal, 15, "Qt_Unidade")
        cmd.Parameters.Add("@Vl_Unitario", SqlDbType.Decimal, 15, "Vl_Unitario")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the two key parameters for the delete. The key arguments are accepted but not read,
    ''' since _excluir assigns the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdKardex As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand
        Dim _SQL As String = KardexDALSQL._consultarSQLDelete
        Dim cmd As SqlCommand = New SqlCommand(_SQL, conexao)

        cmd.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function


#Region "PAF"

    ''' <summary>
    ''' Command for the per-row checksum update. It declares only the two key parameters, which
    ''' _atualizarCheckSumDeRegistroPAF then fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim _SQL As String = KardexDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As SqlCommand = New SqlCommand(_SQL, conexao)

        cmd.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function


    ''' <summary>
    ''' Builds a command over the same per-row validation text as _validarCheckSumDeRegistroPAF.
    ''' Here both key parameters are always declared, and no values are assigned to them.
    ''' </summary>
    Private Function ObterComandoValidarCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim _SQL As String = KardexDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim cmd As SqlCommand = New SqlCommand(_SQL, conexao)

        cmd.Parameters.Add("@Cd_Kardex", SqlDbType.Int, 10, "Cd_Kardex")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return cmd
    End Function

    ''' <summary>
    ''' The table-wide checksum update has no parameters, so the command is returned exactly as
    ''' constructed.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim _SQL As String = KardexDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Return New SqlCommand(_SQL, conexao)
    End Function

#End Region


#End Region

End Class
