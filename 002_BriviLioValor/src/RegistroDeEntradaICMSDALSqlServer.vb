' Provides the SQL Server data access for ICMS entry-register rows: filtered reads, existence
' tests, insert, update and delete, per-row and per-table checksum maintenance and validation, and
' generating the register for one entry. Each method takes its statement text from
' RegistroDeEntradaICMSDALSQL, binds values to a SqlClient command on the connection held by
' BancoDeDados, and executes it there; none of the methods opens or closes that connection. A row
' is keyed by eight values: CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal,
' NoMes and TxIcms. The read methods bind only the non-zero keys (TxIcms unless it is -1), while
' insert, update and the checksum methods send 0 integer keys as NULL. Each executing method wraps
' a SqlException in ExecuteSqlException and rethrows anything else.
Imports BriviLio.Valor.BO
Imports BriviLio.Valor.DAL
Imports Newtonsoft.Json
Imports NReco.PdfGenerator
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Every member is Private and reachable only through IRegistroDeEntradaICMSDAL, so callers use the
''' interface names. The class has no fields. All state lives in the connection passed in on each
''' call, so one instance can serve any number of connections.
''' </summary>
Public Class RegistroDeEntradaICMSDALSqlServer
    Implements IRegistroDeEntradaICMSDAL

#Region " ConsultarBaseNoBanco "

    Private Function [_consultar](ByRef BDados As BancoDeDados, _
                                       Optional ByVal CdCfop As Integer = 0, _
                                       Optional ByVal CdPessoa As Integer = 0, _
                                       Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                       Optional ByVal CdTipoNF As Byte = 0, _
                                       Optional ByVal NoAno As Integer = 0, _
                                       Optional ByVal NoDocumentoFiscal As Integer = 0, _
                                       Optional ByVal NoMes As Integer = 0, _
                                       Optional ByVal TxIcms As Decimal = 0, _
                                       Optional ByVal NoEntrada As Integer = 0 _
                              ) As Common.DbDataReader Implements IRegistroDeEntradaICMSDAL._consultar

        Dim SQLSelect As String

        ' The SQL builder receives the same nine values as the binding code below, so the
        ' placeholders it writes and the parameters added here can line up one for one.
        SQLSelect = RegistroDeEntradaICMSDALSQL._consultarSQLSelect(CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms, NoEntrada)
        ' The cast raises InvalidCastException if the connection held by BancoDeDados is not a
        ' SqlConnection. No Transaction is assigned to the command.
        Dim comando As New SqlClient.SqlCommand(SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        If Not CdCfop = 0 Then
            With comando
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If

        If Not CdPessoa = 0 Then
            With comando
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        If Not CdPessoaUsuaria = 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' CdTipoNF is a Byte but is bound as Int, so its 0-255 range widens without loss.
        If Not CdTipoNF = 0 Then
            With comando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If Not NoAno = 0 Then
            With comando
                .Parameters.Add("@NoAno", SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End With
        End If

        If Not NoDocumentoFiscal = 0 Then
            With comando
                .Parameters.Add("@NoDocumentoFiscal", SqlDbType.Int)
                .Parameters("@NoDocumentoFiscal").Value = NoDocumentoFiscal
            End With
        End If

        If Not NoMes = 0 Then
            With comando
                .Parameters.Add("@NoMes", SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End With
        End If

        If Not TxIcms = -1 Then
            With comando
                .Parameters.Add("@TxIcms", SqlDbType.Decimal)
                .Parameters("@TxIcms").Value = TxIcms
            End With
        End If

        ' NoEntrada is a filter that only this read method accepts. _obter, _existe and
        ' _obterNoCheckSum have no such argument.
        If Not NoEntrada = 0 Then
            With comando
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If


        Dim DR As SqlClient.SqlDataReader
        Try
            ' The reader is returned open and the caller owns it. The caller must read and close
            ' it before another command runs on the same connection, unless that connection allows
            ' multiple active result sets.
            DR = comando.ExecuteReader()
            Return DR
        Catch ex As SqlClient.SqlException
            ' A SQL Server error is rewrapped with a message that ParaString.MergeSqlEParametro
            ' builds from the command and the error, and the original is kept as the inner
            ' exception. Any other exception reaches the second handler and is thrown again.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Uses the same filter binding as _consultar, but without NoEntrada and with every argument
    ''' required; it differs only in calling _obterSQLSelect. The ByRef arguments are only read and
    ''' never assigned, so the caller's variables are left unchanged.
    ''' </summary>
    Private Function [_obter](ByRef BDados As BancoDeDados, _
                              ByRef CdCfop As Integer, _
                              ByRef CdPessoa As Integer, _
                              ByRef CdPessoaUsuaria As Integer, _
                              ByRef CdTipoNF As Byte, _
                              ByRef NoAno As Integer, _
                              ByRef NoDocumentoFiscal As Integer, _
                              ByRef NoMes As Integer, _
                              ByRef TxIcms As Decimal _
                              ) As Common.DbDataReader Implements IRegistroDeEntradaICMSDAL._obter

        Dim SQLSelect As String

        ' This builder gets eight values, with no NoEntrada, and must omit a condition for each
        ' key this method leaves unbound.
        SQLSelect = RegistroDeEntradaICMSDALSQL._obterSQLSelect(CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms)
        Dim comando As New SqlClient.SqlCommand(SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))
        If Not CdCfop = 0 Then
            With comando
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If

        If Not CdPessoa = 0 Then
            With comando
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        If Not CdPessoaUsuaria = 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not CdTipoNF = 0 Then
            With comando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If Not NoAno = 0 Then
            With comando
                .Parameters.Add("@NoAno", SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End With
        End If

        If Not NoDocumentoFiscal = 0 Then
            With comando
                .Parameters.Add("@NoDocumentoFiscal", SqlDbType.Int)
                .Parameters("@NoDocumentoFiscal").Value = NoDocumentoFiscal
            End With
        End If

        If Not NoMes = 0 Then
            With comando
                .Parameters.Add("@NoMes", SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End With
        End If

        If Not TxIcms = -1 Then
            With comando
                .Parameters.Add("@TxIcms", SqlDbType.Decimal)
                .Parameters("@TxIcms").Value = TxIcms
            End With
        End If

        Dim DR As SqlClient.SqlDataReader
        Try
            ' As in _consultar, the open reader is handed back to the caller, who must close it.
            DR = comando.ExecuteReader()
            Return DR
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one row from a business object. The command from _consultarComandoIncluir already
    ''' declares every parameter, and this method only assigns values by name. Integer keys and
    ''' NoEntrada equal to 0 are written as NULL, and the ByRef object is read but never replaced.
    ''' </summary>
    Private Sub [_incluir](ByRef BDados As BancoDeDados, _
                           ByRef RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO _
                          ) Implements IRegistroDeEntradaICMSDAL._incluir

        ' Parameters are looked up by name below, so each name here must exactly match one
        ' declared in _consultarComandoIncluir, or the lookup throws.
        Dim comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With RegistroDeEntradaICMSBO

            ' In a key field, 0 means unset and is sent as NULL. For example, CdTipoNF=0 writes
            ' NULL into Cd_TipoNF, not 0.
            If Not .CdCfop = 0 Then
                comando.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                comando.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If

            If Not .CdPessoa = 0 Then
                comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdTipoNF = 0 Then
                comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If

            If Not .NoAno = 0 Then
                comando.Parameters("@No_Ano").Value = .NoAno
            Else
                comando.Parameters("@No_Ano").Value = Convert.DBNull
            End If

            If Not .NoDocumentoFiscal = 0 Then
                comando.Parameters("@No_DocumentoFiscal").Value = .NoDocumentoFiscal
            Else
                comando.Parameters("@No_DocumentoFiscal").Value = Convert.DBNull
            End If

            If Not .NoMes = 0 Then
                comando.Parameters("@No_Mes").Value = .NoMes
            Else
                comando.Parameters("@No_Mes").Value = Convert.DBNull
            End If

            ' TxIcms and the monetary values are tested with IsDBNull rather than compared with 0.
            ' A zero amount or rate is therefore written as 0, not NULL.
            If Not IsDBNull(.TxIcms) Then
                comando.Parameters("@Tx_Icms").Value = .TxIcms
            Else
                comando.Parameters("@Tx_Icms").Value = Convert.DBNull
            End If

            ' Only Nothing becomes NULL; an empty string is stored as an empty string. The
            ' parameter is declared VarChar 200.
            If .DsObservacaoUsuario IsNot Nothing Then
                comando.Parameters("@Ds_ObservacaoUsuario").Value = .DsObservacaoUsuario
            Else
                comando.Parameters("@Ds_ObservacaoUsuario").Value = Convert.DBNull
            End If

            ' The date is compared with Nothing, which is the default value of the property's
            ' type, so an unset date is stored as NULL and any other date is stored as given.
            If Not .DtEscrituracao = Nothing Then
                comando.Parameters("@Dt_Escrituracao").Value = .DtEscrituracao
            Else
                comando.Parameters("@Dt_Escrituracao").Value = Convert.DBNull
            End If

            ' Ic_Sincronizado is bound as Bit. A False flag is still written as 0, because only
            ' DBNull becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            ' NoEntrada is not part of the eight-value key used by _existe, _excluir and the
            ' checksum methods, but it follows the same 0-as-NULL rule here.
            If Not .NoEntrada = 0 Then
                comando.Parameters("@No_Entrada").Value = .NoEntrada
            Else
                comando.Parameters("@No_Entrada").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBasCalIcmsNF) Then
                comando.Parameters("@Vl_BasCalIcmsNF").Value = .VlBasCalIcmsNF
            Else
                comando.Parameters("@Vl_BasCalIcmsNF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBasCalIcmsSTNF) Then
                comando.Parameters("@Vl_BasCalIcmsSTNF").Value = .VlBasCalIcmsSTNF
            Else
                comando.Parameters("@Vl_BasCalIcmsSTNF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBaseCalculoICMS) Then
                comando.Parameters("@Vl_BaseCalculoICMS").Value = .VlBaseCalculoICMS
            Else
                comando.Parameters("@Vl_BaseCalculoICMS").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlContabil) Then
                comando.Parameters("@Vl_Contabil").Value = .VlContabil
            Else
                comando.Parameters("@Vl_Contabil").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcms) Then
                comando.Parameters("@Vl_Icms").Value = .VlIcms
            Else
                comando.Parameters("@Vl_Icms").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcmsNF) Then
                comando.Parameters("@Vl_IcmsNF").Value = .VlIcmsNF
            Else
                comando.Parameters("@Vl_IcmsNF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcmsSTNF) Then
                comando.Parameters("@Vl_IcmsSTNF").Value = .VlIcmsSTNF
            Else
                comando.Parameters("@Vl_IcmsSTNF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIsentasOuNaoTributada) Then
                comando.Parameters("@Vl_IsentasOuNaoTributada").Value = .VlIsentasOuNaoTributada
            Else
                comando.Parameters("@Vl_IsentasOuNaoTributada").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlOutras) Then
                comando.Parameters("@Vl_Outras").Value = .VlOutras
            Else
                comando.Parameters("@Vl_Outras").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is discarded, so only a server error signals a failed insert.
            Call comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates a row using the same field-by-field mapping as _incluir, with the command from
    ''' _consultarComandoAtualizar. All twenty-one parameters are filled, and the text from
    ''' _consultarSQLUpdate decides which of them locate the row and which are written.
    ''' </summary>
    Private Sub [_alterar](ByRef BDados As BancoDeDados, _
                           ByRef RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO) Implements IRegistroDeEntradaICMSDAL._alterar

        ' The value blocks below mirror _incluir exactly, so a change to how a field is mapped on
        ' insert should be repeated here to keep stored and updated rows consistent.
        Dim comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With RegistroDeEntradaICMSBO

            ' A 0 key is sent as NULL, as on insert, so the update sees the key in the same form
            ' the insert stored it.
            If Not .CdCfop = 0 Then
                comando.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                comando.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If

            If Not .CdPessoa = 0 Then
                comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdTipoNF = 0 Then
                comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If

            If Not .NoAno = 0 Then
                comando.Parameters("@No_Ano").Value = .NoAno
            Else
                comando.Parameters("@No_Ano").Value = Convert.DBNull
            End If

            If Not .NoDocumentoFiscal = 0 Then
                comando.Parameters("@No_DocumentoFiscal").Value = .NoDocumentoFiscal
            Else
                comando.Parameters("@No_DocumentoFiscal").Value = Convert.DBNull
            End If

            If Not .NoMes = 0 Then
                comando.Parameters("@No_Mes").Value = .NoMes
            Else
                comando.Parameters("@No_Mes").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TxIcms) Then
                comando.Parameters("@Tx_Icms").Value = .TxIcms
            Else
                comando.Parameters("@Tx_Icms").Value = Convert.DBNull
            End If

            If .DsObservacaoUsuario IsNot Nothing Then
                comando.Parameters("@Ds_ObservacaoUsuario").Value = .DsObservacaoUsuario
            Else
                comando.Parameters("@Ds_ObservacaoUsuario").Value = Convert.DBNull
            End If

            If Not .DtEscrituracao = Nothing Then
                comando.Parameters("@Dt_Escrituracao").Value = .DtEscrituracao
            Else
                comando.Parameters("@Dt_Escrituracao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not .NoEntrada = 0 Then
                comando.Parameters("@No_Entrada").Value = .NoEntrada
            Else
                comando.Parameters("@No_Entrada").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBasCalIcmsNF) Then
                comando.Parameters("@Vl_BasCalIcmsNF").Value = .VlBasCalIcmsNF
            Else
                comando.Parameters("@Vl_BasCalIcmsNF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBasCalIcmsSTNF) Then
                comando.Parameters("@Vl_BasCalIcmsSTNF").Value = .VlBasCalIcmsSTNF
            Else
                comando.Parameters("@Vl_BasCalIcmsSTNF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBaseCalculoICMS) Then
                comando.Parameters("@Vl_BaseCalculoICMS").Value = .VlBaseCalculoICMS
            Else
                comando.Parameters("@Vl_BaseCalculoICMS").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlContabil) Then
                comando.Parameters("@Vl_Contabil").Value = .VlContabil
            Else
                comando.Parameters("@Vl_Contabil").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcms) Then
                comando.Parameters("@Vl_Icms").Value = .VlIcms
            Else
                comando.Parameters("@Vl_Icms").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcmsNF) Then
                comando.Parameters("@Vl_IcmsNF").Value = .VlIcmsNF
            Else
                comando.Parameters("@Vl_IcmsNF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIcmsSTNF) Then
                comando.Parameters("@Vl_IcmsSTNF").Value = .VlIcmsSTNF
            Else
                comando.Parameters("@Vl_IcmsSTNF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlIsentasOuNaoTributada) Then
                comando.Parameters("@Vl_IsentasOuNaoTributada").Value = .VlIsentasOuNaoTributada
            Else
                comando.Parameters("@Vl_IsentasOuNaoTributada").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlOutras) Then
                comando.Parameters("@Vl_Outras").Value = .VlOutras
            Else
                comando.Parameters("@Vl_Outras").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is ignored, so an update whose key matches no row finishes
            ' without any error.
            Call comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the row named by the eight-value key. Unlike insert and update, the values are bound
    ''' raw: a 0 key is sent as 0, not NULL, and TxIcms is sent as given, with no -1 convention.
    ''' </summary>
    Private Sub [_excluir](ByRef BDados As BancoDeDados, _
                           ByRef CdCfop As Integer, _
                           ByRef CdPessoa As Integer, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef CdTipoNF As Byte, _
                           ByRef NoAno As Integer, _
                           ByRef NoDocumentoFiscal As Integer, _
                           ByRef NoMes As Integer, _
                           ByRef TxIcms As Decimal) Implements IRegistroDeEntradaICMSDAL._excluir

        ' The key arguments are forwarded to _consultarComandoExcluir, but that helper uses only
        ' the connection. The values are assigned in the block that follows.
        Dim comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms)

        With comando
            .Parameters("@Cd_Cfop").Value = CdCfop
            .Parameters("@Cd_Pessoa").Value = CdPessoa
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_TipoNF").Value = CdTipoNF
            .Parameters("@No_Ano").Value = NoAno
            .Parameters("@No_DocumentoFiscal").Value = NoDocumentoFiscal
            .Parameters("@No_Mes").Value = NoMes
            .Parameters("@Tx_Icms").Value = TxIcms
        End With

        Try
            ' The count is not read, so deleting a key that matches nothing also returns normally.
            Call comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first column. Binding follows
    ''' _consultar: a 0 key adds no parameter and TxIcms is skipped only at -1, so _existeSQLSelect,
    ''' which receives the same values, must leave out the same conditions.
    ''' </summary>
    Private Function [_existe](ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoa As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoAno As Integer, ByRef NoDocumentoFiscal As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As Boolean Implements IRegistroDeEntradaICMSDAL._existe

        Dim SQLSelect As String

        SQLSelect = RegistroDeEntradaICMSDALSQL._existeSQLSelect(CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms)
        Dim comando As New SqlClient.SqlCommand(SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        If Not CdCfop = 0 Then
            With comando
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If

        If Not CdPessoa = 0 Then
            With comando
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        If Not CdPessoaUsuaria = 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not CdTipoNF = 0 Then
            With comando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If Not NoAno = 0 Then
            With comando
                .Parameters.Add("@NoAno", SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End With
        End If

        If Not NoDocumentoFiscal = 0 Then
            With comando
                .Parameters.Add("@NoDocumentoFiscal", SqlDbType.Int)
                .Parameters("@NoDocumentoFiscal").Value = NoDocumentoFiscal
            End With
        End If

        If Not NoMes = 0 Then
            With comando
                .Parameters.Add("@NoMes", SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End With
        End If

        If Not TxIcms = -1 Then
            With comando
                .Parameters.Add("@TxIcms", SqlDbType.Decimal)
                .Parameters("@TxIcms").Value = TxIcms
            End With
        End If

        Dim resultado As String
        Try
            ' The scalar is converted to String. If there is no row, the scalar is Nothing, which
            ' VB treats as equal to String.Empty, so the method returns False. Any non-empty value
            ' returns True.
            resultado = comando.ExecuteScalar()
            If Not resultado = String.Empty Then
                Return True
            End If

            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the single integer that the identifier query yields, with no parameters. If there is
    ''' no row, the scalar is Nothing and converts to 0. A NULL result is DBNull, which cannot be
    ''' converted and raises InvalidCastException through the generic handler.
    ''' </summary>
    Private Function [_consultarIdentificador](ByRef BDados As BancoDeDados) As Integer Implements IRegistroDeEntradaICMSDAL._consultarIdentificador

        Dim SQLSelect As String

        SQLSelect = RegistroDeEntradaICMSDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlClient.SqlCommand(SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            Return CType(comando.ExecuteScalar(), Integer)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#Region " Checksum - PAF "

    ''' <summary>
    ''' Reads the stored checksum for one key, using the same optional-filter binding as the other
    ''' read methods. A NULL checksum reads as 0. For any other result, the query is executed a
    ''' second time and that second result is converted, so both executions must see the same data.
    ''' </summary>
    Private Function [_obterNoCheckSum] _
                            (ByRef BDados As BancoDeDados, _
                             ByRef CdCfop As Integer, _
                             ByRef CdPessoa As Integer, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef CdTipoNF As Byte, _
                             ByRef NoAno As Integer, _
                             ByRef NoDocumentoFiscal As Integer, _
                             ByRef NoMes As Integer, _
                             ByRef TxIcms As Decimal) As Integer Implements IRegistroDeEntradaICMSDAL._obterNoCheckSum

        Dim SQLSelect As String

        SQLSelect = RegistroDeEntradaICMSDALSQL._obterNoCheckSumSQLSelect(CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms)
        Dim comando As New SqlClient.SqlCommand(SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        If Not CdCfop = 0 Then
            With comando
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If

        If Not CdPessoa = 0 Then
            With comando
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If

        If Not CdPessoaUsuaria = 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not CdTipoNF = 0 Then
            With comando
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If Not NoAno = 0 Then
            With comando
                .Parameters.Add("@NoAno", SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End With
        End If

        If Not NoDocumentoFiscal = 0 Then
            With comando
                .Parameters.Add("@NoDocumentoFiscal", SqlDbType.Int)
                .Parameters("@NoDocumentoFiscal").Value = NoDocumentoFiscal
            End With
        End If

        If Not NoMes = 0 Then
            With comando
                .Parameters.Add("@NoMes", SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End With
        End If

        If Not TxIcms = -1 Then
            With comando
                .Parameters.Add("@TxIcms", SqlDbType.Decimal)
                .Parameters("@TxIcms").Value = TxIcms
            End With
        End If

        Try
            ' DBNull is tested first because converting DBNull to Integer throws. When there is no
            ' row, both executions return Nothing, which converts to 0 on the next line.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return 0
            End If
            Return CType(comando.ExecuteScalar(), Integer)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the per-row checksum statement for the row keyed by the business object. Only its eight
    ''' key values are bound, using the insert's rule that a 0 integer key is NULL, so the key has
    ''' the same form _incluir stored.
    ''' </summary>
    Private Sub [_atualizarCheckSumDeRegistroPAF] _
                           (ByRef BDados As BancoDeDados, _
                            ByRef RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO) Implements IRegistroDeEntradaICMSDAL._atualizarCheckSumDeRegistroPAF

        ' The helper declares the eight key parameters without values, and the block below fills
        ' each one by name.
        Dim comando As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With RegistroDeEntradaICMSBO

            If Not .CdCfop = 0 Then
                comando.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                comando.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If

            If Not .CdPessoa = 0 Then
                comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdTipoNF = 0 Then
                comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If

            If Not .NoAno = 0 Then
                comando.Parameters("@No_Ano").Value = .NoAno
            Else
                comando.Parameters("@No_Ano").Value = Convert.DBNull
            End If

            If Not .NoDocumentoFiscal = 0 Then
                comando.Parameters("@No_DocumentoFiscal").Value = .NoDocumentoFiscal
            Else
                comando.Parameters("@No_DocumentoFiscal").Value = Convert.DBNull
            End If

            If Not .NoMes = 0 Then
                comando.Parameters("@No_Mes").Value = .NoMes
            Else
                comando.Parameters("@No_Mes").Value = Convert.DBNull
            End If

            ' Here a zero rate is sent as 0, as the insert stores it. In the query methods 0 is a
            ' real rate and only -1 means "none", so the two conventions must not be mixed when
            ' the same key is passed around.
            If Not IsDBNull(.TxIcms) Then
                comando.Parameters("@Tx_Icms").Value = .TxIcms
            Else
                comando.Parameters("@Tx_Icms").Value = Convert.DBNull
            End If

        End With

        Try
            ' A key that matches no row is not reported, because the affected-row count is
            ' ignored.
            Call comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum statement, which takes no parameters, on the caller's
    ''' connection.
    ''' </summary>
    Private Sub [_atualizarCheckSumDeTabelaPAF] _
                            (ByRef BDados As BancoDeDados) Implements IRegistroDeEntradaICMSDAL._atualizarCheckSumDeTabelaPAF

        Dim comando As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            Call comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the table validation query's scalar equals 0, and False for any other
    ''' value. The comparison is late-bound, because ExecuteScalar returns Object.
    ''' </summary>
    Private Function [_validarCheckSumDeTabelaPAF] _
                            (ByRef BDados As BancoDeDados) As Boolean Implements IRegistroDeEntradaICMSDAL._validarCheckSumDeTabelaPAF

        Dim SQLSelect As String

        SQLSelect = RegistroDeEntradaICMSDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlClient.SqlCommand(SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        Dim resultado As Boolean = False
        Try
            ' The scalar is compared directly with 0, with no DBNull check before the comparison.
            If comando.ExecuteScalar() = 0 Then
                resultado = True
            End If
            Return resultado
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the same 0-means-valid test for a single row. The eight key parameters are declared
    ''' inline with the same names, types and sizes as in _obterComandoCheckSumDeRegistroPAF, and
    ''' they are filled with the same 0-as-NULL rule used when the checksum was written.
    ''' </summary>
    Private Function [_validarCheckSumDeRegistroPAF] _
                            (ByRef BDados As BancoDeDados, _
                            ByRef RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO) As Boolean Implements IRegistroDeEntradaICMSDAL._validarCheckSumDeRegistroPAF

        Dim SQLSelect As String

        SQLSelect = RegistroDeEntradaICMSDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlClient.SqlCommand(SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        ' Size and source column have no effect when a command is executed directly. Only the
        ' names matter, and each must match a placeholder in the validation SQL.
        comando.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        comando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
        comando.Parameters.Add("@No_DocumentoFiscal", SqlDbType.Int, 10, "No_DocumentoFiscal")
        comando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
        comando.Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")

        With RegistroDeEntradaICMSBO

            If Not .CdCfop = 0 Then
                comando.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                comando.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If

            If Not .CdPessoa = 0 Then
                comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
            Else
                comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = 0 Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdTipoNF = 0 Then
                comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            End If

            If Not .NoAno = 0 Then
                comando.Parameters("@No_Ano").Value = .NoAno
            Else
                comando.Parameters("@No_Ano").Value = Convert.DBNull
            End If

            If Not .NoDocumentoFiscal = 0 Then
                comando.Parameters("@No_DocumentoFiscal").Value = .NoDocumentoFiscal
            Else
                comando.Parameters("@No_DocumentoFiscal").Value = Convert.DBNull
            End If

            If Not .NoMes = 0 Then
                comando.Parameters("@No_Mes").Value = .NoMes
            Else
                comando.Parameters("@No_Mes").Value = Convert.DBNull
            End If

            ' As in the checksum update, a zero rate is sent as 0, as the insert stores it. The key
            ' sent for validation must match how the row was keyed when its checksum was written.
            If Not IsDBNull(.TxIcms) Then
                comando.Parameters("@Tx_Icms").Value = .TxIcms
            Else
                comando.Parameters("@Tx_Icms").Value = Convert.DBNull
            End If

        End With

        ' resultado starts as False, so any scalar other than 0 leaves it False.
        Dim resultado As Boolean
        Try
            If comando.ExecuteScalar() = 0 Then
                resultado = True
            End If
            Return resultado
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " Gerar Registro de Entrada "

    ''' <summary>
    ''' Generates the register for one entry in two steps. It first reads a Decimal for operation
    ''' code 40 through _obterValorItemPorOperacao, then passes that value to
    ''' _gerarRegistroDeEntradaSQL while the statement text is built. It then executes the statement
    ''' with the user and entry bound as parameters. Both steps run on the same connection and in
    ''' that order.
    ''' </summary>
    Private Sub [_gerarRegistroDeEntrada] _
                            (ByVal BDados As BancoDeDados, _
                             ByVal CdPessoaUsuaria As Integer, _
                             ByVal NoEntrada As Integer) Implements IRegistroDeEntradaICMSDAL._gerarRegistroDeEntrada

        ' The operation code is fixed inside this method; the caller cannot choose it.
        Dim Cd_Operacao As Integer = 40

        ' If the value lookup finds a NULL, it throws InvalidCastException here, before any write
        ' statement runs.
        Dim Valor As Decimal = _obterValorItemPorOperacao(BDados, CdPessoaUsuaria, NoEntrada, Cd_Operacao)
        Dim SqlString As String = RegistroDeEntradaICMSDALSQL._gerarRegistroDeEntradaSQL(Valor)

        Dim Cmd As New SqlClient.SqlCommand(SqlString, CType(BDados.Conexao, SqlClient.SqlConnection))
        ' A 0 user or entry adds no parameter, so the generated statement must not refer to that
        ' placeholder in that case.
        If Not CdPessoaUsuaria = 0 Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If


        If Not NoEntrada = 0 Then
            With Cmd
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If
        Try
            ' The affected-row count is not read; only a server error stops the method.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Decimal stored for a user, entry and operation. Parameters follow the rule that
    ''' 0 means omit, but _obterValorItemPorOperacaoSQL takes no arguments, so its text is the same
    ''' in every case. A 0 argument leaves a placeholder unbound, which the server rejects if the
    ''' text uses it.
    ''' </summary>
    Private Function [_obterValorItemPorOperacao] _
                           (ByVal BDados As BancoDeDados, _
                            ByVal CdPessoaUsuaria As Integer, _
                            ByVal NoEntrada As Integer, _
                            ByVal CdOperacao As Integer) As Decimal

        Dim SQLSelect As String = RegistroDeEntradaICMSDALSQL._obterValorItemPorOperacaoSQL()
        Dim comando As New SqlClient.SqlCommand(SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        If Not CdPessoaUsuaria = 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoEntrada = 0 Then
            With comando
                .Parameters.Add("@NoEntrada", SqlDbType.Int)
                .Parameters("@NoEntrada").Value = NoEntrada
            End With
        End If

        If Not CdOperacao = 0 Then
            With comando
                .Parameters.Add("@CdOperacao", SqlDbType.Int)
                .Parameters("@CdOperacao").Value = CdOperacao
            End With
        End If

        Try
            ' If there is no row, the scalar is Nothing and converts to 0. A DBNull result cannot
            ' be converted and throws InvalidCastException.
            Return CType(comando.ExecuteScalar(), Decimal)
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Builds the insert command and declares all twenty-one parameters without values, and
    ''' _incluir fills them by name. Each name must match a placeholder in _consultarSQLInsert. Each
    ''' parameter must also receive a value, either data or DBNull, before execution, because
    ''' SqlClient treats a parameter whose Value is Nothing as not supplied.
    ''' </summary>
    Private Function [_consultarComandoIncluir](ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQLInsert As String
        SQLInsert = RegistroDeEntradaICMSDALSQL._consultarSQLInsert()
        Dim comando As New SqlClient.SqlCommand(SQLInsert, CType(conexao, SqlClient.SqlConnection))

        comando.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        ' On a VarChar parameter the declared size of 200 limits how much of the observation is
        ' sent, so longer text is cut to that length.
        comando.Parameters.Add("@Ds_ObservacaoUsuario", SqlDbType.VarChar, 200, "Ds_ObservacaoUsuario")
        ' The size argument is ignored for fixed-length types such as DateTime, Bit and Int; only
        ' the Decimal and VarChar declarations are affected by it.
        comando.Parameters.Add("@Dt_Escrituracao", SqlDbType.DateTime, 10, "Dt_Escrituracao")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
        comando.Parameters.Add("@No_DocumentoFiscal", SqlDbType.Int, 10, "No_DocumentoFiscal")
        comando.Parameters.Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
        comando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
        comando.Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")
        comando.Parameters.Add("@Vl_BasCalIcmsNF", SqlDbType.Decimal, 15, "Vl_BasCalIcmsNF")
        comando.Parameters.Add("@Vl_BasCalIcmsSTNF", SqlDbType.Decimal, 15, "Vl_BasCalIcmsSTNF")
        comando.Parameters.Add("@Vl_BaseCalculoICMS", SqlDbType.Decimal, 15, "Vl_BaseCalculoICMS")
        comando.Parameters.Add("@Vl_Contabil", SqlDbType.Decimal, 15, "Vl_Contabil")
        comando.Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
        comando.Parameters.Add("@Vl_IcmsNF", SqlDbType.Decimal, 15, "Vl_IcmsNF")
        comando.Parameters.Add("@Vl_IcmsSTNF", SqlDbType.Decimal, 15, "Vl_IcmsSTNF")
        comando.Parameters.Add("@Vl_IsentasOuNaoTributada", SqlDbType.Decimal, 15, "Vl_IsentasOuNaoTributada")
        comando.Parameters.Add("@Vl_Outras", SqlDbType.Decimal, 15, "Vl_Outras")

        Return comando

    End Function

    ''' <summary>
    ''' Declares the same twenty-one parameters as the insert command, bound to _consultarSQLUpdate.
    ''' _alterar relies on these names being identical to the insert's.
    ''' </summary>
    Private Function [_consultarComandoAtualizar](ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQLUpdate As String
        SQLUpdate = RegistroDeEntradaICMSDALSQL._consultarSQLUpdate()
        Dim comando As New SqlClient.SqlCommand(SQLUpdate, CType(conexao, SqlClient.SqlConnection))

        comando.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        comando.Parameters.Add("@Ds_ObservacaoUsuario", SqlDbType.VarChar, 200, "Ds_ObservacaoUsuario")
        comando.Parameters.Add("@Dt_Escrituracao", SqlDbType.DateTime, 10, "Dt_Escrituracao")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
        comando.Parameters.Add("@No_DocumentoFiscal", SqlDbType.Int, 10, "No_DocumentoFiscal")
        comando.Parameters.Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
        comando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
        comando.Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")
        comando.Parameters.Add("@Vl_BasCalIcmsNF", SqlDbType.Decimal, 15, "Vl_BasCalIcmsNF")
        comando.Parameters.Add("@Vl_BasCalIcmsSTNF", SqlDbType.Decimal, 15, "Vl_BasCalIcmsSTNF")
        comando.Parameters.Add("@Vl_BaseCalculoICMS", SqlDbType.Decimal, 15, "Vl_BaseCalculoICMS")
        comando.Parameters.Add("@Vl_Contabil", SqlDbType.Decimal, 15, "Vl_Contabil")
        comando.Parameters.Add("@Vl_Icms", SqlDbType.Decimal, 15, "Vl_Icms")
        comando.Parameters.Add("@Vl_IcmsNF", SqlDbType.Decimal, 15, "Vl_IcmsNF")
        comando.Parameters.Add("@Vl_IcmsSTNF", SqlDbType.Decimal, 15, "Vl_IcmsSTNF")
        comando.Parameters.Add("@Vl_IsentasOuNaoTributada", SqlDbType.Decimal, 15, "Vl_IsentasOuNaoTributada")
        comando.Parameters.Add("@Vl_Outras", SqlDbType.Decimal, 15, "Vl_Outras")

        Return comando

    End Function

    ''' <summary>
    ''' Declares the eight key parameters for the delete statement. The key arguments are accepted
    ''' but not read, and _excluir assigns the values after this returns.
    ''' </summary>
    Private Function [_consultarComandoExcluir] _
                            (ByRef conexao As Common.DbConnection, _
                             ByRef CdCfop As Integer, _
                             ByRef CdPessoa As Integer, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef CdTipoNF As Byte, _
                             ByRef NoAno As Integer, _
                             ByRef NoDocumentoFiscal As Integer, _
                             ByRef NoMes As Integer, _
                             ByRef TxIcms As Decimal) As Common.DbCommand

        Dim SQLDelete As String

        SQLDelete = RegistroDeEntradaICMSDALSQL._consultarSQLDelete()
        Dim comando As New SqlClient.SqlCommand(SQLDelete, CType(conexao, SqlClient.SqlConnection))

        comando.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        comando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
        comando.Parameters.Add("@No_DocumentoFiscal", SqlDbType.Int, 10, "No_DocumentoFiscal")
        comando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
        comando.Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")

        Return comando

    End Function

    ''' <summary>
    ''' Declares the eight key parameters for the per-row checksum statement. Their names match
    ''' those that _atualizarCheckSumDeRegistroPAF fills from the business object.
    ''' </summary>
    Private Function [_obterComandoCheckSumDeRegistroPAF] _
                            (ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQLSelect As String

        SQLSelect = RegistroDeEntradaICMSDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlClient.SqlCommand(SQLSelect, CType(conexao, SqlClient.SqlConnection))

        comando.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        comando.Parameters.Add("@No_Ano", SqlDbType.Int, 10, "No_Ano")
        comando.Parameters.Add("@No_DocumentoFiscal", SqlDbType.Int, 10, "No_DocumentoFiscal")
        comando.Parameters.Add("@No_Mes", SqlDbType.Int, 10, "No_Mes")
        comando.Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")

        Return comando

    End Function

    ''' <summary>
    ''' Wraps the table-level checksum statement in a command on the given connection, with no
    ''' parameters to declare.
    ''' </summary>
    Private Function [_obterComandoAtualizarCheckSumDeTabelaPAF] _
                           (ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim SQLSelect As String
        SQLSelect = RegistroDeEntradaICMSDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlClient.SqlCommand(SQLSelect, CType(conexao, SqlClient.SqlConnection))

        Return comando

    End Function

End Class
