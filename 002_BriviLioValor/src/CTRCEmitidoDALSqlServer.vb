' Reads and writes emitted CTRC rows in SQL Server over the connection held by a BancoDeDados, and
' checks and refreshes their PAF checksums. Each operation of ICTRCEmitidoDAL gets its SQL text
' from CTRCEmitidoDALSQL, creates a SqlCommand on BDados.Conexao, binds values and runs it. The
' insert, update, delete and checksum-update commands are first built with a fixed parameter list
' by the helper methods at the end, and the callers then look those parameters up by name and fill
' them. Throughout, an integer of zero and a Date equal to Nothing mean "no value": filters leave
' the parameter out, while writes send NULL. Every SqlException is rethrown as
' ExecuteSqlException, with a message built by MergeSqlEParametro from the command and the error.
' The connection must already be open, and readers returned by the query methods stay open for the
' caller to close.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Its members are Private and are reachable only through the ICTRCEmitidoDAL interface they
''' implement, so callers work with the interface, not this class.
''' </summary>
Public Class CTRCEmitidoDALSqlServer
    Implements ICTRCEmitidoDAL
#Region "Consultar"
    Private Function _consultar(ByRef BDados As BancoDeDados,
                        Optional CdPessoaUsuaria As Int32 = 0,
                        Optional ByVal CdTipoCtrc As Int32 = 0,
                        Optional ByVal NoCTRCEmitido As Int32 = 0,
                        Optional ByVal CdCliente As Int32 = 0,
                        Optional ByVal CdClienteNF As Int32 = 0,
                        Optional ByVal DtEmissaoCTRCEmitidoInicial As Date = #12:00:00 AM#,
                        Optional ByVal DtEmissaoCTRCEmitidoFinal As Date = #12:00:00 AM#,
                        Optional ByVal DtEmissaoNFInicial As Date = Nothing,
                        Optional ByVal DtEmissaoNFFinal As Date = Nothing) As System.Data.Common.DbDataReader Implements ICTRCEmitidoDAL._consultar

        ' If the text names a parameter that the code below does not add, SQL Server rejects the
        ' command. The conditions here and in the SQL builder must therefore change together.
        Dim ComandoSQL As String = CTRCEmitidoDALSQL._consultarSQLSelect(CdPessoaUsuaria,
                                                  CdTipoCtrc,
                                                  NoCTRCEmitido,
                                                  CdCliente,
                                                  CdClienteNF, DtEmissaoCTRCEmitidoInicial, DtEmissaoCTRCEmitidoFinal, DtEmissaoNFInicial, DtEmissaoNFFinal)

        Dim comando As New SqlCommand(ComandoSQL, BDados.Conexao)

        ' An Int32 used as a condition is True for any nonzero value, negative ones included. Zero
        ' skips the parameter, so a value of 0 can never be searched for.
        If CdPessoaUsuaria Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCtrc Then
            With comando
                .Parameters.Add("@CdTipoCtrc", SqlDbType.Int)
                .Parameters.Item("@CdTipoCtrc").Value = CdTipoCtrc
            End With
        End If

        If NoCTRCEmitido Then
            With comando
                .Parameters.Add("@NoCTRCEmitido", SqlDbType.Int)
                .Parameters.Item("@NoCTRCEmitido").Value = NoCTRCEmitido
            End With
        End If
        If CdCliente Then
            With comando
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters.Item("@CdCliente").Value = CdCliente
            End With
        End If
        If CdClienteNF Then
            With comando
                .Parameters.Add("@CdClienteNF", SqlDbType.Int)
                .Parameters.Item("@CdClienteNF").Value = CdClienteNF
            End With
        End If

        ' Both ends of a range must be set. With only DtEmissaoCTRCEmitidoInicial given, neither
        ' parameter is added. A Date equals Nothing when it is 01/01/0001 00:00, the Date default.
        If DtEmissaoCTRCEmitidoInicial <> Nothing And _
           DtEmissaoCTRCEmitidoFinal <> Nothing Then
            With comando
                .Parameters.Add("@DtEmissaoCTRCEmitidoInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoCTRCEmitidoFinal", SqlDbType.DateTime)
                .Parameters.Item("@DtEmissaoCTRCEmitidoInicial").Value = DtEmissaoCTRCEmitidoInicial
                .Parameters.Item("@DtEmissaoCTRCEmitidoFinal").Value = DtEmissaoCTRCEmitidoFinal
            End With
        End If

        ' The same rule applies to the NF emission range, independently of the CTRC range above,
        ' so either range, both or neither may apply.
        If DtEmissaoNFInicial <> Nothing And _
           DtEmissaoNFFinal <> Nothing Then
            With comando
                .Parameters.Add("@DtEmissaoNFInicial", SqlDbType.DateTime)
                .Parameters.Add("@DtEmissaoNFFinal", SqlDbType.DateTime)
                .Parameters.Item("@DtEmissaoNFInicial").Value = DtEmissaoNFInicial
                .Parameters.Item("@DtEmissaoNFFinal").Value = DtEmissaoNFFinal
            End With
        End If

        ' The reader is returned open and the command is not disposed here. Until the caller
        ' closes the reader, other commands on the same connection may fail unless multiple active
        ' result sets are enabled.
        Try
            Dim R1 As SqlDataReader
            R1 = comando.ExecuteReader
            Return R1
        Catch ex As SqlException
            ' MergeSqlEParametro receives both the command and the error to build the message, and
            ' the original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region
#Region "Obter"
    ''' <summary>
    ''' Fetches rows by the three values CdPessoaUsuaria, CdTipoCtrc and NoCTRCEmitido, using the
    ''' same zero-means-omitted rule as _consultar. With all three nonzero, all three are bound; any
    ''' zero value is left out of the parameters.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCTRCEmitido As Int32) As System.Data.Common.DbDataReader Implements ICTRCEmitidoDAL._obter

        Dim ComandoSQL As String = CTRCEmitidoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTipoCtrc, NoCTRCEmitido)
        Dim comando As New SqlCommand(ComandoSQL, BDados.Conexao)

        ' This is the same zero test as in _consultar. With all three values zero, the command
        ' runs with no parameters at all.
        If CdPessoaUsuaria Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCtrc Then
            With comando
                .Parameters.Add("@CdTipoCtrc", SqlDbType.Int)
                .Parameters.Item("@CdTipoCtrc").Value = CdTipoCtrc
            End With
        End If

        If NoCTRCEmitido Then
            With comando
                .Parameters.Add("@NoCTRCEmitido", SqlDbType.Int)
                .Parameters.Item("@NoCTRCEmitido").Value = NoCTRCEmitido
            End With
        End If

        ' As in _consultar, the caller owns the returned reader and must close it.
        Try
            Dim R1 As SqlDataReader
            R1 = comando.ExecuteReader
            Return R1
        Catch ex As SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region
#Region "Incluir"
    ''' <summary>
    ''' Inserts one row from a CTRCEmitidoBO. The command comes from _consultarComandoIncluir with
    ''' all nineteen parameters declared but empty, and each one is filled here by name. Two rules
    ''' decide NULL. Properties tested as integers send NULL for zero. Properties tested with
    ''' IsDBNull send NULL only when they hold DBNull.Value. So a VlFrete of 0 is stored as 0, but a
    ''' CdCliente of 0 is stored as NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CTRCEmitidoBO As CTRCEmitidoBO) Implements ICTRCEmitidoDAL._incluir
        Dim comando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With CTRCEmitidoBO

            ' Zero becomes NULL, so a code of 0 can never be saved; any nonzero value, negative
            ' ones included, is stored as given.
            If .CdCfop Then
                comando.Parameters.Item("@Cd_Cfop").Value = .CdCfop
            Else
                comando.Parameters.Item("@Cd_Cfop").Value = System.Convert.DBNull
            End If

            If .CdCliente Then
                comando.Parameters.Item("@Cd_Cliente").Value = .CdCliente
            Else
                comando.Parameters.Item("@Cd_Cliente").Value = System.Convert.DBNull
            End If

            ' IsDBNull is True only for DBNull.Value, so any other value, 0 included, is passed on
            ' to the parameter unchanged.
            If Not IsDBNull(.CdClienteNF) Then
                comando.Parameters.Item("@Cd_ClienteNF").Value = .CdClienteNF
            Else
                comando.Parameters.Item("@Cd_ClienteNF").Value = System.Convert.DBNull
            End If

            If .CdPessoaUsuaria Then
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            If .CdTipoCtrc Then
                comando.Parameters.Item("@Cd_TipoCtrc").Value = .CdTipoCtrc
            Else
                comando.Parameters.Item("@Cd_TipoCtrc").Value = System.Convert.DBNull
            End If

            If .CdTipoNF Then
                comando.Parameters.Item("@Cd_TipoNF").Value = .CdTipoNF
            Else
                comando.Parameters.Item("@Cd_TipoNF").Value = System.Convert.DBNull
            End If

            ' Only Nothing becomes NULL; an empty string is sent as an empty string. The parameter
            ' is declared VarChar of size 44, so SqlClient cuts a longer value to 44 characters.
            If .DsChaveCte IsNot Nothing Then
                comando.Parameters.Item("@Ds_ChaveCte").Value = .DsChaveCte
            Else
                comando.Parameters.Item("@Ds_ChaveCte").Value = System.Convert.DBNull
            End If

            ' Nothing here is the Date default 01/01/0001, which SqlDbType.DateTime cannot hold
            ' because its range starts in 1753, so that value is sent as NULL instead.
            If .DtEmissaoCTRCEmitido <> Nothing Then
                comando.Parameters.Item("@Dt_EmissaoCTRCEmitido").Value = .DtEmissaoCTRCEmitido
            Else
                comando.Parameters.Item("@Dt_EmissaoCTRCEmitido").Value = System.Convert.DBNull
            End If

            If .DtEmissaoNF <> Nothing Then
                comando.Parameters.Item("@Dt_EmissaoNF").Value = .DtEmissaoNF
            Else
                comando.Parameters.Item("@Dt_EmissaoNF").Value = System.Convert.DBNull
            End If

            ' IcSincronizado goes to a Bit parameter. Only DBNull.Value yields NULL, so False is
            ' stored as 0, not as NULL.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters.Item("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If

            If .NoCTRCEmitido Then
                comando.Parameters.Item("@No_CTRCEmitido").Value = .NoCTRCEmitido
            Else
                comando.Parameters.Item("@No_CTRCEmitido").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoModalidadeFrete) Then
                comando.Parameters.Item("@No_ModalidadeFrete").Value = .NoModalidadeFrete
            Else
                comando.Parameters.Item("@No_ModalidadeFrete").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoNf) Then
                comando.Parameters.Item("@No_Nf").Value = .NoNf
            Else
                comando.Parameters.Item("@No_Nf").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.VlBaseCalculoIcms) Then
                comando.Parameters.Item("@Vl_BaseCalculoIcms").Value = .VlBaseCalculoIcms
            Else
                comando.Parameters.Item("@Vl_BaseCalculoIcms").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.VlFrete) Then
                comando.Parameters.Item("@Vl_Frete").Value = .VlFrete
            Else
                comando.Parameters.Item("@Vl_Frete").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.VlIcms) Then
                comando.Parameters.Item("@Vl_Icms").Value = .VlIcms
            Else
                comando.Parameters.Item("@Vl_Icms").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.VlIsenta) Then
                comando.Parameters.Item("@Vl_Isenta").Value = .VlIsenta
            Else
                comando.Parameters.Item("@Vl_Isenta").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.VlNf) Then
                comando.Parameters.Item("@Vl_Nf").Value = .VlNf
            Else
                comando.Parameters.Item("@Vl_Nf").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.VlOutras) Then
                comando.Parameters.Item("@Vl_Outras").Value = .VlOutras
            Else
                comando.Parameters.Item("@Vl_Outras").Value = System.Convert.DBNull
            End If
        End With

        ' The affected-row count from ExecuteNonQuery is discarded. Database errors such as a
        ' duplicate key still surface as ExecuteSqlException.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region "Alterar"
    ''' <summary>
    ''' Writes a CTRCEmitidoBO through the command from _consultarComandoAtualizar. It binds every
    ''' field with exactly the same NULL rules as _incluir, so a field that maps to NULL on insert
    ''' also maps to NULL on update. A change to how one field is bound should be made in both
    ''' methods.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CTRCEmitidoBO As CTRCEmitidoBO) Implements ICTRCEmitidoDAL._alterar
        Dim comando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With CTRCEmitidoBO

            If .CdCfop Then
                comando.Parameters.Item("@Cd_Cfop").Value = .CdCfop
            Else
                comando.Parameters.Item("@Cd_Cfop").Value = System.Convert.DBNull
            End If
            If .CdCliente Then
                comando.Parameters.Item("@Cd_Cliente").Value = .CdCliente
            Else
                comando.Parameters.Item("@Cd_Cliente").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.CdClienteNF) Then
                comando.Parameters.Item("@Cd_ClienteNF").Value = .CdClienteNF
            Else
                comando.Parameters.Item("@Cd_ClienteNF").Value = System.Convert.DBNull
            End If
            If .CdPessoaUsuaria Then
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdTipoCtrc Then
                comando.Parameters.Item("@Cd_TipoCtrc").Value = .CdTipoCtrc
            Else
                comando.Parameters.Item("@Cd_TipoCtrc").Value = System.Convert.DBNull
            End If
            If .CdTipoNF Then
                comando.Parameters.Item("@Cd_TipoNF").Value = .CdTipoNF
            Else
                comando.Parameters.Item("@Cd_TipoNF").Value = System.Convert.DBNull
            End If
            If .DsChaveCte IsNot Nothing Then
                comando.Parameters.Item("@Ds_ChaveCte").Value = .DsChaveCte
            Else
                comando.Parameters.Item("@Ds_ChaveCte").Value = System.Convert.DBNull
            End If
            ' As in _incluir, the Date default is sent as NULL, because SqlDbType.DateTime cannot
            ' represent year 1.
            If .DtEmissaoCTRCEmitido <> Nothing Then
                comando.Parameters.Item("@Dt_EmissaoCTRCEmitido").Value = .DtEmissaoCTRCEmitido
            Else
                comando.Parameters.Item("@Dt_EmissaoCTRCEmitido").Value = System.Convert.DBNull
            End If
            If .DtEmissaoNF <> Nothing Then
                comando.Parameters.Item("@Dt_EmissaoNF").Value = .DtEmissaoNF
            Else
                comando.Parameters.Item("@Dt_EmissaoNF").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters.Item("@Ic_Sincronizado").Value = System.Convert.DBNull
            End If
            If .NoCTRCEmitido Then
                comando.Parameters.Item("@No_CTRCEmitido").Value = .NoCTRCEmitido
            Else
                comando.Parameters.Item("@No_CTRCEmitido").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoModalidadeFrete) Then
                comando.Parameters.Item("@No_ModalidadeFrete").Value = .NoModalidadeFrete
            Else
                comando.Parameters.Item("@No_ModalidadeFrete").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.NoNf) Then
                comando.Parameters.Item("@No_Nf").Value = .NoNf
            Else
                comando.Parameters.Item("@No_Nf").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlBaseCalculoIcms) Then
                comando.Parameters.Item("@Vl_BaseCalculoIcms").Value = .VlBaseCalculoIcms
            Else
                comando.Parameters.Item("@Vl_BaseCalculoIcms").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlFrete) Then
                comando.Parameters.Item("@Vl_Frete").Value = .VlFrete
            Else
                comando.Parameters.Item("@Vl_Frete").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlIcms) Then
                comando.Parameters.Item("@Vl_Icms").Value = .VlIcms
            Else
                comando.Parameters.Item("@Vl_Icms").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlIsenta) Then
                comando.Parameters.Item("@Vl_Isenta").Value = .VlIsenta
            Else
                comando.Parameters.Item("@Vl_Isenta").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlNf) Then
                comando.Parameters.Item("@Vl_Nf").Value = .VlNf
            Else
                comando.Parameters.Item("@Vl_Nf").Value = System.Convert.DBNull
            End If
            If Not IsDBNull(.VlOutras) Then
                comando.Parameters.Item("@Vl_Outras").Value = .VlOutras
            Else
                comando.Parameters.Item("@Vl_Outras").Value = System.Convert.DBNull
            End If
        End With

        ' The affected-row count is ignored, so an update that matches no row raises nothing here.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region "Excluir"
    ''' <summary>
    ''' Deletes by the three values, which are bound as given with no zero check. Unlike the writes
    ''' above, 0 is sent as 0 rather than as NULL. _consultarComandoExcluir declares the parameters,
    ''' and the values are assigned here after it returns.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCTRCEmitido As Int32) Implements ICTRCEmitidoDAL._excluir

        Dim comando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTipoCtrc, NoCTRCEmitido)

        comando.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters.Item("@Cd_TipoCtrc").Value = CdTipoCtrc
        comando.Parameters.Item("@No_CTRCEmitido").Value = NoCTRCEmitido

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region
#Region "Existe"
    ''' <summary>
    ''' Reports whether the query from _existeSQLSelect yields a non-empty first value. Its
    ''' parameters follow the zero-means-omitted rule of _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCTRCEmitido As Int32) As Boolean Implements ICTRCEmitidoDAL._existe

        Dim ComandoSQL As String = CTRCEmitidoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTipoCtrc, NoCTRCEmitido)
        Dim comando As New SqlCommand(ComandoSQL, BDados.Conexao)
        Dim v1 As String

        If CdPessoaUsuaria Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCtrc Then
            With comando
                .Parameters.Add("@CdTipoCtrc", SqlDbType.Int)
                .Parameters.Item("@CdTipoCtrc").Value = CdTipoCtrc
            End With
        End If

        If NoCTRCEmitido Then
            With comando
                .Parameters.Add("@NoCTRCEmitido", SqlDbType.Int)
                .Parameters.Item("@NoCTRCEmitido").Value = NoCTRCEmitido
            End With
        End If

        Try
            ' ExecuteScalar reads the first column of the first row. With no row it returns
            ' Nothing, which VB string comparison treats as equal to String.Empty, so the result
            ' is False. A first value that converts to "" also gives False; any other value, such
            ' as 1, gives True.
            v1 = comando.ExecuteScalar
            If v1 <> String.Empty Then Return True
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region
#Region "ConsultarIdentificador"
    ''' <summary>
    ''' Returns the first value of the query from _consultarSQLSelectIdentificador, converted
    ''' implicitly to Integer. With no row, ExecuteScalar gives Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICTRCEmitidoDAL._consultarIdentificador
        Dim ComandoSQL As String = CTRCEmitidoDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(ComandoSQL, BDados.Conexao)
        Try
            Return comando.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "ObterCheckSum"
    ''' <summary>
    ''' Returns the checksum value for the given row. As in _consultar, zero-valued arguments are
    ''' left out of the parameters.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCTRCEmitido As Int32) As Int32 Implements ICTRCEmitidoDAL._obterNoCheckSum
        Dim ComandoSQL As String = CTRCEmitidoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoCtrc, NoCTRCEmitido)
        Dim comando As New SqlCommand(ComandoSQL, BDados.Conexao)

        If CdPessoaUsuaria Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoCtrc Then
            With comando
                .Parameters.Add("@CdTipoCtrc", SqlDbType.Int)
                .Parameters.Item("@CdTipoCtrc").Value = CdTipoCtrc
            End With
        End If

        If NoCTRCEmitido Then
            With comando
                .Parameters.Add("@NoCTRCEmitido", SqlDbType.Int)
                .Parameters.Item("@NoCTRCEmitido").Value = NoCTRCEmitido
            End With
        End If

        Try
            ' The query runs twice: once to test for NULL and again to read the value. A NULL
            ' first value returns 0. With no row, ExecuteScalar returns Nothing, which IsDBNull
            ' does not treat as DBNull, so the second run also gives Nothing and the implicit
            ' conversion to Int32 yields 0.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the checksum update SQL from _obterComandoCheckSumDeRegistroPAF for the row named by
    ''' the BO's three values. As in _incluir, a zero value is bound as NULL rather than omitted.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CTRCEmitidoBO As CTRCEmitidoBO) Implements ICTRCEmitidoDAL._atualizarCheckSumDeRegistroPAF
        Dim comando As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With CTRCEmitidoBO

            If .CdPessoaUsuaria Then
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If
            If .CdTipoCtrc Then
                comando.Parameters.Item("@Cd_TipoCtrc").Value = .CdTipoCtrc
            Else
                comando.Parameters.Item("@Cd_TipoCtrc").Value = System.Convert.DBNull
            End If
            If .NoCTRCEmitido Then
                comando.Parameters.Item("@No_CTRCEmitido").Value = .NoCTRCEmitido
            Else
                comando.Parameters.Item("@No_CTRCEmitido").Value = System.Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update with no parameters; the SQL from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL decides which rows it touches.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICTRCEmitidoDAL._atualizarCheckSumDeTabelaPAF
        Dim comando As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from _selectValidarCheckSumDeTabelaPAFSQL equals 0; any
    ''' other number returns False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICTRCEmitidoDAL._validarCheckSumDeTabelaPAF
        Dim ComandoSQL As String = CTRCEmitidoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(ComandoSQL, BDados.Conexao)
        Dim ChecksumBase As Boolean = False

        Try
            ' ExecuteScalar returns an Object, which is compared with 0 through late-bound VB
            ' conversion. A result of 3, for example, leaves ChecksumBase False.
            If comando.ExecuteScalar = 0 Then
                ChecksumBase = True
            End If
            Return ChecksumBase
        Catch ex As SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks one row's checksum, returning True only when the scalar from
    ''' _selectValidarCheckSumDeRegistroPAFSQL equals 0. Unlike _atualizarCheckSumDeRegistroPAF, a
    ''' zero value here adds no parameter at all instead of binding NULL. If the SQL text names that
    ''' parameter, the call fails with ExecuteSqlException.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CTRCEmitidoBO As CTRCEmitidoBO) As Boolean Implements ICTRCEmitidoDAL._validarCheckSumDeRegistroPAF
        Dim ComandoSQL As String = CTRCEmitidoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(ComandoSQL, BDados.Conexao)
        ' This starts as False, the Boolean default, and becomes True only when the scalar is 0.
        Dim ChecksumBase As Boolean

        With CTRCEmitidoBO
            If .CdPessoaUsuaria Then
                comando.Parameters.AddWithValue("@Cd_PessoaUsuaria", .CdPessoaUsuaria)
            End If
            If .CdTipoCtrc Then
                comando.Parameters.AddWithValue("@Cd_TipoCtrc", .CdTipoCtrc)
            End If
            If .NoCTRCEmitido Then
                comando.Parameters.AddWithValue("@No_CTRCEmitido", .NoCTRCEmitido)
            End If
        End With
        Try
            If comando.ExecuteScalar = 0 Then
                ChecksumBase = True
            End If
            Return ChecksumBase
        Catch ex As SqlException
            Throw New ExecuteSqlException(comando.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Métodos Assessores"

    ''' <summary>
    ''' Builds the insert command with all nineteen parameters declared and no values; _incluir then
    ''' fills each one by the same name. Looking up, through Parameters.Item, a name that is not
    ''' declared here throws, so any name added there must also be declared here. The size given to
    ''' the Int, DateTime and Bit parameters has no effect for these fixed-length types. The source
    ''' column names matter only if a data adapter runs the command.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim ComandoSQL As String = CTRCEmitidoDALSQL._consultarSQLInsert
        Dim Comando As New SqlClient.SqlCommand(ComandoSQL, conexao)

        Comando.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        Comando.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        Comando.Parameters.Add("@Cd_ClienteNF", SqlDbType.Int, 10, "Cd_ClienteNF")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_TipoCtrc", SqlDbType.Int, 10, "Cd_TipoCtrc")
        Comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        ' Size 44 caps the length of the value sent for Ds_ChaveCte.
        Comando.Parameters.Add("@Ds_ChaveCte", SqlDbType.VarChar, 44, "Ds_ChaveCte")
        Comando.Parameters.Add("@Dt_EmissaoCTRCEmitido", SqlDbType.DateTime, 10, "Dt_EmissaoCTRCEmitido")
        Comando.Parameters.Add("@Dt_EmissaoNF", SqlDbType.DateTime, 10, "Dt_EmissaoNF")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@No_CTRCEmitido", SqlDbType.Int, 10, "No_CTRCEmitido")
        Comando.Parameters.Add("@No_ModalidadeFrete", SqlDbType.Int, 10, "No_ModalidadeFrete")
        Comando.Parameters.Add("@No_Nf", SqlDbType.Int, 10, "No_Nf")
        Comando.Parameters.Add("@Vl_BaseCalculoIcms", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcms")
        Comando.Parameters.Add("@Vl_Frete", SqlDbType.Decimal, 15, "Vl_Frete")
        Comando.Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
        Comando.Parameters.Add("@Vl_Isenta", SqlDbType.Decimal, 15, "Vl_Isenta")
        Comando.Parameters.Add("@Vl_Nf", SqlDbType.Decimal, 15, "Vl_Nf")
        Comando.Parameters.Add("@Vl_Outras", SqlDbType.Decimal, 15, "Vl_Outras")

        Return Comando
    End Function

    ''' <summary>
    ''' Declares the same nineteen parameters as _consultarComandoIncluir, in the same order, for
    ''' the update text from _consultarSQLUpdate. _alterar fills them by name, so this list and the
    ''' names used there must stay in step.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim ComandoSQL As String = CTRCEmitidoDALSQL._consultarSQLUpdate
        Dim Comando As New SqlClient.SqlCommand(ComandoSQL, conexao)

        Comando.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        Comando.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        Comando.Parameters.Add("@Cd_ClienteNF", SqlDbType.Int, 10, "Cd_ClienteNF")
        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_TipoCtrc", SqlDbType.Int, 10, "Cd_TipoCtrc")
        Comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        Comando.Parameters.Add("@Ds_ChaveCte", SqlDbType.VarChar, 44, "Ds_ChaveCte")
        Comando.Parameters.Add("@Dt_EmissaoCTRCEmitido", SqlDbType.DateTime, 10, "Dt_EmissaoCTRCEmitido")
        Comando.Parameters.Add("@Dt_EmissaoNF", SqlDbType.DateTime, 10, "Dt_EmissaoNF")
        Comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Comando.Parameters.Add("@No_CTRCEmitido", SqlDbType.Int, 10, "No_CTRCEmitido")
        Comando.Parameters.Add("@No_ModalidadeFrete", SqlDbType.Int, 10, "No_ModalidadeFrete")
        Comando.Parameters.Add("@No_Nf", SqlDbType.Int, 10, "No_Nf")
        Comando.Parameters.Add("@Vl_BaseCalculoIcms", SqlDbType.Decimal, 15, "Vl_BaseCalculoIcms")
        Comando.Parameters.Add("@Vl_Frete", SqlDbType.Decimal, 15, "Vl_Frete")
        Comando.Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
        Comando.Parameters.Add("@Vl_Isenta", SqlDbType.Decimal, 15, "Vl_Isenta")
        Comando.Parameters.Add("@Vl_Nf", SqlDbType.Decimal, 15, "Vl_Nf")
        Comando.Parameters.Add("@Vl_Outras", SqlDbType.Decimal, 15, "Vl_Outras")


        Return Comando
    End Function

    ''' <summary>
    ''' Declares the three parameters for the text from _consultarSQLDelete, without values;
    ''' _excluir assigns the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCtrc As Int32, ByRef NoCTRCEmitido As Int32) As System.Data.Common.DbCommand

        Dim ComandoSQL As String = CTRCEmitidoDALSQL._consultarSQLDelete
        Dim Comando As New SqlClient.SqlCommand(ComandoSQL, conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_TipoCtrc", SqlDbType.Int, 10, "Cd_TipoCtrc")
        Comando.Parameters.Add("@No_CTRCEmitido", SqlDbType.Int, 10, "No_CTRCEmitido")

        Return Comando
    End Function

    ''' <summary>
    ''' Declares the three parameters that _atualizarCheckSumDeRegistroPAF fills by name, for the
    ''' text from _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim ComandoSQL As String = CTRCEmitidoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim Comando As New SqlClient.SqlCommand(ComandoSQL, conexao)

        Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Comando.Parameters.Add("@Cd_TipoCtrc", SqlDbType.Int, 10, "Cd_TipoCtrc")
        Comando.Parameters.Add("@No_CTRCEmitido", SqlDbType.Int, 10, "No_CTRCEmitido")

        Return Comando
    End Function

    ''' <summary>
    ''' Wraps the table-checksum update text in a command on the given connection. It takes no
    ''' parameters, so _atualizarCheckSumDeTabelaPAF runs it as returned.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim ComandoSQL As String = CTRCEmitidoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim Comando As New SqlClient.SqlCommand(ComandoSQL, conexao)

        Return Comando
    End Function

#End Region
End Class
