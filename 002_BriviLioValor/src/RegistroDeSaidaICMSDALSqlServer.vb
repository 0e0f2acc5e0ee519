' Reads and writes RegistroDeSaidaICMSBO rows in SQL Server for the IRegistroDeSaidaICMSDAL
' contract. RegistroDeSaidaICMSDALSQL supplies the SQL text, and this class binds values onto
' SqlCommand objects that run over the connection held by BancoDeDados. Reads take the eight key
' values (CdCfop, CdPessoaUsuaria, CdTipoNF, DtEscrituracao, NoAno, NoDocumentoFiscalInicial,
' NoMes, TxIcms) as filters, and each parameter is added only when its value differs from its
' "absent" marker. Writes take a business object and send NULL for fields that are zero,
' Date.MinValue or Nothing. The checksum methods bind the same eight keys to run per-row
' statements, or run whole-table statements without parameters. Every SqlException is rethrown as
' ExecuteSqlException.
Imports BriviLio.Valor.Comum

''' <summary>
''' All interface members are Private, but each carries an Implements clause, so callers reach them
''' only through an IRegistroDeSaidaICMSDAL reference. The five command builders at the end have no
''' Implements clause and serve only the methods here.
''' </summary>
Public Class RegistroDeSaidaICMSDALSqlServer
    Implements IRegistroDeSaidaICMSDAL

    ''' <summary>
    ''' Returns an open reader over the rows that match the filters. Every optional argument
    ''' defaults to its "no filter" marker, except the rate (see the TxIcms guard). The reader stays
    ''' attached to BDados.Conexao, so the caller owns it and must close it before that connection
    ''' runs another command, unless the connection allows multiple active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCfop As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal DtEscrituracao As Date = Nothing, Optional ByVal NoAno As Integer = 0, Optional ByVal NoDocumentoFiscalInicial As Integer = 0, Optional ByVal NoMes As Integer = 0, Optional ByVal TxIcms As Decimal = 0) As Data.Common.DbDataReader Implements IRegistroDeSaidaICMSDAL._consultar
        ' The same values drive both the SQL text builder and the guards below. Any placeholder
        ' that builder writes must match a parameter added here by name, in the @CdCfop style
        ' without the underscore used by the write commands. If it does not match, execution fails
        ' with a SqlException.
        Dim consultaSQL As String = RegistroDeSaidaICMSDALSQL._consultarSQLSelect(CdCfop, CdPessoaUsuaria, CdTipoNF, DtEscrituracao, NoAno, NoDocumentoFiscalInicial, NoMes, TxIcms)
        ' No transaction is set on the command, and BDados.Conexao must already be open or
        ' ExecuteReader throws.
        Dim _comando As New Data.SqlClient.SqlCommand(consultaSQL, BDados.Conexao)
        ' Zero means "no filter" for the integer keys. With CdCfop = 0, no @CdCfop is added; with
        ' CdCfop = 7, @CdCfop is bound to 7.
        If CdCfop <> 0 Then
            With _comando
                .Parameters.Add("@CdCfop", Data.SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' CdTipoNF arrives as a Byte (0 to 255) but is bound as SqlDbType.Int, a lossless
        ' widening. Zero still means "omit".
        If CdTipoNF <> 0 Then
            With _comando
                .Parameters.Add("@CdTipoNF", Data.SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If
        ' An unassigned Date (Nothing) holds Date.MinValue, so leaving DtEscrituracao at its
        ' default omits the date parameter.
        If DtEscrituracao <> Date.MinValue Then
            With _comando
                .Parameters.Add("@DtEscrituracao", Data.SqlDbType.DateTime)
                .Parameters("@DtEscrituracao").Value = DtEscrituracao
            End With
        End If
        If NoAno <> 0 Then
            With _comando
                .Parameters.Add("@NoAno", Data.SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End With
        End If
        If NoDocumentoFiscalInicial <> 0 Then
            With _comando
                .Parameters.Add("@NoDocumentoFiscalInicial", Data.SqlDbType.Int)
                .Parameters("@NoDocumentoFiscalInicial").Value = NoDocumentoFiscalInicial
            End With
        End If
        If NoMes <> 0 Then
            With _comando
                .Parameters.Add("@NoMes", Data.SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End With
        End If
        ' The rate alone uses -1 as its omit marker, not 0. The optional default of 0 is therefore
        ' still bound as @TxIcms = 0, and only an explicit -1 leaves the parameter out.
        If TxIcms <> -1 Then
            With _comando
                .Parameters.Add("@TxIcms", Data.SqlDbType.Decimal)
                .Parameters("@TxIcms").Value = TxIcms
            End With
        End If
        ' A SqlException becomes an ExecuteSqlException whose message MergeSqlEParametro builds
        ' from the command and the exception; the original is kept as the inner exception. Any
        ' other exception goes to the second Catch and is thrown on.
        Try
            Return _comando.ExecuteReader()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds parameters exactly as _consultar does, but every key is required and passed ByRef, and
    ''' the text comes from _obterSQLSelect. The zero, MinValue and -1 guards still apply, so a zero
    ''' key omits its parameter here too.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As Data.Common.DbDataReader Implements IRegistroDeSaidaICMSDAL._obter
        Dim consultaSQL As String = RegistroDeSaidaICMSDALSQL._obterSQLSelect(CdCfop, CdPessoaUsuaria, CdTipoNF, DtEscrituracao, NoAno, NoDocumentoFiscalInicial, NoMes, TxIcms)
        Dim _comando As New Data.SqlClient.SqlCommand(consultaSQL, BDados.Conexao)
        If CdCfop <> 0 Then
            With _comando
                .Parameters.Add("@CdCfop", Data.SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoNF <> 0 Then
            With _comando
                .Parameters.Add("@CdTipoNF", Data.SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If
        If DtEscrituracao <> Date.MinValue Then
            With _comando
                .Parameters.Add("@DtEscrituracao", Data.SqlDbType.DateTime)
                .Parameters("@DtEscrituracao").Value = DtEscrituracao
            End With
        End If
        If NoAno <> 0 Then
            With _comando
                .Parameters.Add("@NoAno", Data.SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End With
        End If
        If NoDocumentoFiscalInicial <> 0 Then
            With _comando
                .Parameters.Add("@NoDocumentoFiscalInicial", Data.SqlDbType.Int)
                .Parameters("@NoDocumentoFiscalInicial").Value = NoDocumentoFiscalInicial
            End With
        End If
        If NoMes <> 0 Then
            With _comando
                .Parameters.Add("@NoMes", Data.SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End With
        End If
        ' As in _consultar, only -1 omits the rate; a rate of 0 is bound.
        If TxIcms <> -1 Then
            With _comando
                .Parameters.Add("@TxIcms", Data.SqlDbType.Decimal)
                .Parameters("@TxIcms").Value = TxIcms
            End With
        End If
        ' The returned reader follows the same ownership rule as in _consultar: the caller must
        ' close it before BDados.Conexao runs another command.
        Try
            Return _comando.ExecuteReader()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the business object. _consultarComandoIncluir supplies a command with
    ''' all 22 typed parameters already declared; this method only fills in their values, sending
    ''' DBNull for each field left "empty".
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO) Implements IRegistroDeSaidaICMSDAL._incluir
        ' Values are looked up by the underscore names (@Cd_Cfop) that the builder declared. A
        ' name missing from the builder makes the Parameters(...) lookup throw before anything is
        ' executed.
        Dim _comando As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With RegistroDeSaidaICMSBO
            ' Numeric keys and codes treat 0 as unset. NoMes = 0 stores NULL in No_Mes, while
            ' NoMes = 3 stores 3, so this method cannot store a real zero in these columns.
            If .CdCfop <> 0 Then _comando.Parameters("@Cd_Cfop").Value = .CdCfop Else _comando.Parameters("@Cd_Cfop").Value = Convert.DBNull
            If .CdPessoaUsuaria <> 0 Then _comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else _comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdTipoNF <> 0 Then _comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF Else _comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            ' A date at Date.MinValue, the default of an unassigned Date, is stored as NULL.
            If .DtEscrituracao <> Date.MinValue Then _comando.Parameters("@Dt_Escrituracao").Value = .DtEscrituracao Else _comando.Parameters("@Dt_Escrituracao").Value = Convert.DBNull
            If .NoAno <> 0 Then _comando.Parameters("@No_Ano").Value = .NoAno Else _comando.Parameters("@No_Ano").Value = Convert.DBNull
            If .NoDocumentoFiscalInicial <> 0 Then _comando.Parameters("@No_DocumentoFiscalInicial").Value = .NoDocumentoFiscalInicial Else _comando.Parameters("@No_DocumentoFiscalInicial").Value = Convert.DBNull
            If .NoMes <> 0 Then _comando.Parameters("@No_Mes").Value = .NoMes Else _comando.Parameters("@No_Mes").Value = Convert.DBNull
            ' Fields tested with IsDBNull are sent as they are unless the property value itself is
            ' DBNull. A zero amount or a False flag is therefore stored as 0, not as NULL.
            If Not IsDBNull(.TxIcms) Then _comando.Parameters("@Tx_Icms").Value = .TxIcms Else _comando.Parameters("@Tx_Icms").Value = Convert.DBNull
            If .CdUFDestino <> 0 Then _comando.Parameters("@Cd_UFDestino").Value = .CdUFDestino Else _comando.Parameters("@Cd_UFDestino").Value = Convert.DBNull
            ' Only Nothing maps to NULL, so an empty string is stored as an empty string. The
            ' builder declares these as VarChar with size 200, so longer text is cut to 200
            ' characters when sent.
            If .DsObservacaoSistema IsNot Nothing Then _comando.Parameters("@Ds_ObservacaoSistema").Value = .DsObservacaoSistema Else _comando.Parameters("@Ds_ObservacaoSistema").Value = Convert.DBNull
            If .DsObservacaoUsuario IsNot Nothing Then _comando.Parameters("@Ds_ObservacaoUsuario").Value = .DsObservacaoUsuario Else _comando.Parameters("@Ds_ObservacaoUsuario").Value = Convert.DBNull
            If .DtMovimento <> Date.MinValue Then _comando.Parameters("@Dt_Movimento").Value = .DtMovimento Else _comando.Parameters("@Dt_Movimento").Value = Convert.DBNull
            If Not IsDBNull(.IcCancelada) Then _comando.Parameters("@Ic_Cancelada").Value = .IcCancelada Else _comando.Parameters("@Ic_Cancelada").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then _comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else _comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not IsDBNull(.NoDocumentoFiscalFinal) Then _comando.Parameters("@No_DocumentoFiscalFinal").Value = .NoDocumentoFiscalFinal Else _comando.Parameters("@No_DocumentoFiscalFinal").Value = Convert.DBNull
            ' NoImpressora and QtContReducoes follow the zero-to-NULL rule, unlike the
            ' DBNull-tested amounts below them.
            If .NoImpressora <> 0 Then _comando.Parameters("@No_Impressora").Value = .NoImpressora Else _comando.Parameters("@No_Impressora").Value = Convert.DBNull
            If .QtContReducoes <> 0 Then _comando.Parameters("@Qt_ContReducoes").Value = .QtContReducoes Else _comando.Parameters("@Qt_ContReducoes").Value = Convert.DBNull
            If Not IsDBNull(.VlBaseCalculoICMS) Then _comando.Parameters("@Vl_BaseCalculoICMS").Value = .VlBaseCalculoICMS Else _comando.Parameters("@Vl_BaseCalculoICMS").Value = Convert.DBNull
            If Not IsDBNull(.VlContabil) Then _comando.Parameters("@Vl_Contabil").Value = .VlContabil Else _comando.Parameters("@Vl_Contabil").Value = Convert.DBNull
            If Not IsDBNull(.VlIcms) Then _comando.Parameters("@Vl_Icms").Value = .VlIcms Else _comando.Parameters("@Vl_Icms").Value = Convert.DBNull
            If Not IsDBNull(.VlIsentasOuNaoTributada) Then _comando.Parameters("@Vl_IsentasOuNaoTributada").Value = .VlIsentasOuNaoTributada Else _comando.Parameters("@Vl_IsentasOuNaoTributada").Value = Convert.DBNull
            If Not IsDBNull(.VlOutras) Then _comando.Parameters("@Vl_Outras").Value = .VlOutras Else _comando.Parameters("@Vl_Outras").Value = Convert.DBNull
        End With
        ' The affected-row count from ExecuteNonQuery is not checked.
        Try
            _comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a row using the same 22-field mapping as _incluir, with text from
    ''' _consultarSQLUpdate. How that text uses the key parameters decides which row changes. Keys
    ''' follow the zero-to-NULL rule, so a key of 0 is sent as NULL rather than 0.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO) Implements IRegistroDeSaidaICMSDAL._alterar
        Dim _comando As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With RegistroDeSaidaICMSBO
            ' This mapping matches _incluir line for line, including the zero, MinValue, Nothing
            ' and DBNull rules, so a change to a column's handling has to be made in both places.
            If .CdCfop <> 0 Then _comando.Parameters("@Cd_Cfop").Value = .CdCfop Else _comando.Parameters("@Cd_Cfop").Value = Convert.DBNull
            If .CdPessoaUsuaria <> 0 Then _comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else _comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdTipoNF <> 0 Then _comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF Else _comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            If .DtEscrituracao <> Date.MinValue Then _comando.Parameters("@Dt_Escrituracao").Value = .DtEscrituracao Else _comando.Parameters("@Dt_Escrituracao").Value = Convert.DBNull
            If .NoAno <> 0 Then _comando.Parameters("@No_Ano").Value = .NoAno Else _comando.Parameters("@No_Ano").Value = Convert.DBNull
            If .NoDocumentoFiscalInicial <> 0 Then _comando.Parameters("@No_DocumentoFiscalInicial").Value = .NoDocumentoFiscalInicial Else _comando.Parameters("@No_DocumentoFiscalInicial").Value = Convert.DBNull
            If .NoMes <> 0 Then _comando.Parameters("@No_Mes").Value = .NoMes Else _comando.Parameters("@No_Mes").Value = Convert.DBNull
            If Not IsDBNull(.TxIcms) Then _comando.Parameters("@Tx_Icms").Value = .TxIcms Else _comando.Parameters("@Tx_Icms").Value = Convert.DBNull
            If .CdUFDestino <> 0 Then _comando.Parameters("@Cd_UFDestino").Value = .CdUFDestino Else _comando.Parameters("@Cd_UFDestino").Value = Convert.DBNull
            If .DsObservacaoSistema IsNot Nothing Then _comando.Parameters("@Ds_ObservacaoSistema").Value = .DsObservacaoSistema Else _comando.Parameters("@Ds_ObservacaoSistema").Value = Convert.DBNull
            If .DsObservacaoUsuario IsNot Nothing Then _comando.Parameters("@Ds_ObservacaoUsuario").Value = .DsObservacaoUsuario Else _comando.Parameters("@Ds_ObservacaoUsuario").Value = Convert.DBNull
            If .DtMovimento <> Date.MinValue Then _comando.Parameters("@Dt_Movimento").Value = .DtMovimento Else _comando.Parameters("@Dt_Movimento").Value = Convert.DBNull
            If Not IsDBNull(.IcCancelada) Then _comando.Parameters("@Ic_Cancelada").Value = .IcCancelada Else _comando.Parameters("@Ic_Cancelada").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then _comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else _comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not IsDBNull(.NoDocumentoFiscalFinal) Then _comando.Parameters("@No_DocumentoFiscalFinal").Value = .NoDocumentoFiscalFinal Else _comando.Parameters("@No_DocumentoFiscalFinal").Value = Convert.DBNull
            If .NoImpressora <> 0 Then _comando.Parameters("@No_Impressora").Value = .NoImpressora Else _comando.Parameters("@No_Impressora").Value = Convert.DBNull
            If .QtContReducoes <> 0 Then _comando.Parameters("@Qt_ContReducoes").Value = .QtContReducoes Else _comando.Parameters("@Qt_ContReducoes").Value = Convert.DBNull
            If Not IsDBNull(.VlBaseCalculoICMS) Then _comando.Parameters("@Vl_BaseCalculoICMS").Value = .VlBaseCalculoICMS Else _comando.Parameters("@Vl_BaseCalculoICMS").Value = Convert.DBNull
            If Not IsDBNull(.VlContabil) Then _comando.Parameters("@Vl_Contabil").Value = .VlContabil Else _comando.Parameters("@Vl_Contabil").Value = Convert.DBNull
            If Not IsDBNull(.VlIcms) Then _comando.Parameters("@Vl_Icms").Value = .VlIcms Else _comando.Parameters("@Vl_Icms").Value = Convert.DBNull
            If Not IsDBNull(.VlIsentasOuNaoTributada) Then _comando.Parameters("@Vl_IsentasOuNaoTributada").Value = .VlIsentasOuNaoTributada Else _comando.Parameters("@Vl_IsentasOuNaoTributada").Value = Convert.DBNull
            If Not IsDBNull(.VlOutras) Then _comando.Parameters("@Vl_Outras").Value = .VlOutras Else _comando.Parameters("@Vl_Outras").Value = Convert.DBNull
        End With
        ' The updated-row count is not checked, so an update whose keys match no row completes
        ' without error.
        Try
            _comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the eight key values. Unlike insert and update, the values are assigned directly
    ''' without mapping zero to DBNull, so a key of 0 is sent as 0. A DtEscrituracao of
    ''' Date.MinValue lies below the range of SqlDbType.DateTime and fails when the command runs.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) Implements IRegistroDeSaidaICMSDAL._excluir
        ' The builder receives the key values but only declares the eight parameters; the lines
        ' below assign the values.
        Dim _comando As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCfop, CdPessoaUsuaria, CdTipoNF, DtEscrituracao, NoAno, NoDocumentoFiscalInicial, NoMes, TxIcms)
        _comando.Parameters("@Cd_Cfop").Value = CdCfop
        _comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        ' The Byte CdTipoNF goes into a parameter declared as Int.
        _comando.Parameters("@Cd_TipoNF").Value = CdTipoNF
        _comando.Parameters("@Dt_Escrituracao").Value = DtEscrituracao
        _comando.Parameters("@No_Ano").Value = NoAno
        _comando.Parameters("@No_DocumentoFiscalInicial").Value = NoDocumentoFiscalInicial
        _comando.Parameters("@No_Mes").Value = NoMes
        _comando.Parameters("@Tx_Icms").Value = TxIcms
        ' The deleted-row count is not checked, so deleting a key that is not present returns
        ' normally.
        Try
            _comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns whether the scalar from _existeSQLSelect, converted with CStr, is a non-empty
    ''' string. When the query returns no row, ExecuteScalar yields Nothing, CStr turns it into an
    ''' empty string, and the result is False. Any scalar with non-empty text gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As Boolean Implements IRegistroDeSaidaICMSDAL._existe
        Dim consultaSQL As String = RegistroDeSaidaICMSDALSQL._existeSQLSelect(CdCfop, CdPessoaUsuaria, CdTipoNF, DtEscrituracao, NoAno, NoDocumentoFiscalInicial, NoMes, TxIcms)
        Dim _comando As New Data.SqlClient.SqlCommand(consultaSQL, BDados.Conexao)
        Dim _resultado As String
        ' The guards match _consultar. Calling with every key at 0, the date at Date.MinValue and
        ' TxIcms = 0 binds only @TxIcms, set to 0.
        If CdCfop <> 0 Then
            With _comando
                .Parameters.Add("@CdCfop", Data.SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoNF <> 0 Then
            With _comando
                .Parameters.Add("@CdTipoNF", Data.SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If
        If DtEscrituracao <> Date.MinValue Then
            With _comando
                .Parameters.Add("@DtEscrituracao", Data.SqlDbType.DateTime)
                .Parameters("@DtEscrituracao").Value = DtEscrituracao
            End With
        End If
        If NoAno <> 0 Then
            With _comando
                .Parameters.Add("@NoAno", Data.SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End With
        End If
        If NoDocumentoFiscalInicial <> 0 Then
            With _comando
                .Parameters.Add("@NoDocumentoFiscalInicial", Data.SqlDbType.Int)
                .Parameters("@NoDocumentoFiscalInicial").Value = NoDocumentoFiscalInicial
            End With
        End If
        If NoMes <> 0 Then
            With _comando
                .Parameters.Add("@NoMes", Data.SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End With
        End If
        ' The -1 marker applies here too, so a TxIcms of 0 is bound as 0.
        If TxIcms <> -1 Then
            With _comando
                .Parameters.Add("@TxIcms", Data.SqlDbType.Decimal)
                .Parameters("@TxIcms").Value = TxIcms
            End With
        End If
        Try
            _resultado = CStr(_comando.ExecuteScalar())
            If _resultado <> String.Empty Then Return True
            Return False
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the parameterless identifier query and returns its scalar as an Integer. CInt turns a
    ''' Nothing result (no row) into 0. A value that cannot convert throws, and the general Catch
    ''' throws it on.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRegistroDeSaidaICMSDAL._consultarIdentificador
        Dim consultaSQL As String = RegistroDeSaidaICMSDALSQL._consultarSQLSelectIdentificador()
        Dim _comando As New Data.SqlClient.SqlCommand(consultaSQL, BDados.Conexao)
        Try
            Return CInt(_comando.ExecuteScalar())
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum number for one key combination. The key parameters are bound
    ''' with the same guards as _consultar, including -1 as the rate's omit marker.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As Integer Implements IRegistroDeSaidaICMSDAL._obterNoCheckSum
        Dim consultaSQL As String = RegistroDeSaidaICMSDALSQL._obterNoCheckSumSQLSelect(CdCfop, CdPessoaUsuaria, CdTipoNF, DtEscrituracao, NoAno, NoDocumentoFiscalInicial, NoMes, TxIcms)
        Dim _comando As New Data.SqlClient.SqlCommand(consultaSQL, BDados.Conexao)
        If CdCfop <> 0 Then
            With _comando
                .Parameters.Add("@CdCfop", Data.SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With _comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdTipoNF <> 0 Then
            With _comando
                .Parameters.Add("@CdTipoNF", Data.SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If
        If DtEscrituracao <> Date.MinValue Then
            With _comando
                .Parameters.Add("@DtEscrituracao", Data.SqlDbType.DateTime)
                .Parameters("@DtEscrituracao").Value = DtEscrituracao
            End With
        End If
        If NoAno <> 0 Then
            With _comando
                .Parameters.Add("@NoAno", Data.SqlDbType.Int)
                .Parameters("@NoAno").Value = NoAno
            End With
        End If
        If NoDocumentoFiscalInicial <> 0 Then
            With _comando
                .Parameters.Add("@NoDocumentoFiscalInicial", Data.SqlDbType.Int)
                .Parameters("@NoDocumentoFiscalInicial").Value = NoDocumentoFiscalInicial
            End With
        End If
        If NoMes <> 0 Then
            With _comando
                .Parameters.Add("@NoMes", Data.SqlDbType.Int)
                .Parameters("@NoMes").Value = NoMes
            End With
        End If
        If TxIcms <> -1 Then
            With _comando
                .Parameters.Add("@TxIcms", Data.SqlDbType.Decimal)
                .Parameters("@TxIcms").Value = TxIcms
            End With
        End If
        Try
            ' A DBNull scalar yields 0. Otherwise CInt converts the scalar, and a missing row
            ' (Nothing) also becomes 0.
            If IsDBNull(_comando.ExecuteScalar()) Then Return 0
            Return CInt(_comando.ExecuteScalar())
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-row statement from _selectUpDateCheckSumDeRegistroPAFSQL for the row identified
    ''' by the business object's keys. Only the eight key fields are sent; none of the amount, flag
    ''' or text fields are bound.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO) Implements IRegistroDeSaidaICMSDAL._atualizarCheckSumDeRegistroPAF
        Dim _comando As Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With RegistroDeSaidaICMSBO
            If .CdCfop <> 0 Then _comando.Parameters("@Cd_Cfop").Value = .CdCfop Else _comando.Parameters("@Cd_Cfop").Value = Convert.DBNull
            If .CdPessoaUsuaria <> 0 Then _comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else _comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdTipoNF <> 0 Then _comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF Else _comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            If .DtEscrituracao <> Date.MinValue Then _comando.Parameters("@Dt_Escrituracao").Value = .DtEscrituracao Else _comando.Parameters("@Dt_Escrituracao").Value = Convert.DBNull
            If .NoAno <> 0 Then _comando.Parameters("@No_Ano").Value = .NoAno Else _comando.Parameters("@No_Ano").Value = Convert.DBNull
            If .NoDocumentoFiscalInicial <> 0 Then _comando.Parameters("@No_DocumentoFiscalInicial").Value = .NoDocumentoFiscalInicial Else _comando.Parameters("@No_DocumentoFiscalInicial").Value = Convert.DBNull
            If .NoMes <> 0 Then _comando.Parameters("@No_Mes").Value = .NoMes Else _comando.Parameters("@No_Mes").Value = Convert.DBNull
            ' Here the rate maps 0 to NULL, unlike the -1 marker of the read methods. For example,
            ' a rate of 0 that _obterNoCheckSum would bind as 0 is sent as NULL by this method.
            If .TxIcms <> 0 Then _comando.Parameters("@Tx_Icms").Value = .TxIcms Else _comando.Parameters("@Tx_Icms").Value = Convert.DBNull
        End With
        Try
            _comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the whole-table checksum statement, which has no parameters, through the command from
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRegistroDeSaidaICMSDAL._atualizarCheckSumDeTabelaPAF
        Dim _comando As Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            _comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from the validation query equals 0; any other number gives
    ''' False. The Object scalar is compared with 0 through late-bound conversion, so a Nothing
    ''' result counts as 0 and yields True.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRegistroDeSaidaICMSDAL._validarCheckSumDeTabelaPAF
        Dim consultaSQL As String = RegistroDeSaidaICMSDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim _comando As New Data.SqlClient.SqlCommand(consultaSQL, BDados.Conexao)
        ' Starts as False so that only the zero case turns it True.
        Dim _valido As Boolean = False
        Try
            If _comando.ExecuteScalar() = 0 Then _valido = True
            Return _valido
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks one row's checksum. The eight keys are declared and bound inline rather than through
    ''' a builder, and the method returns True only when the scalar equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO) As Boolean Implements IRegistroDeSaidaICMSDAL._validarCheckSumDeRegistroPAF
        Dim consultaSQL As String = RegistroDeSaidaICMSDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim _comando As New Data.SqlClient.SqlCommand(consultaSQL, BDados.Conexao)
        ' A Boolean local starts as False in Visual Basic, so _valido stays False unless the
        ' scalar is 0.
        Dim _valido As Boolean
        ' Names, types and sizes match those in _obterComandoCheckSumDeRegistroPAF. Each list must
        ' match the placeholders of its own SQL text.
        _comando.Parameters.Add("@Cd_Cfop", Data.SqlDbType.Int, 10, "Cd_Cfop")
        _comando.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _comando.Parameters.Add("@Cd_TipoNF", Data.SqlDbType.Int, 10, "Cd_TipoNF")
        _comando.Parameters.Add("@Dt_Escrituracao", Data.SqlDbType.DateTime, 10, "Dt_Escrituracao")
        _comando.Parameters.Add("@No_Ano", Data.SqlDbType.Int, 10, "No_Ano")
        _comando.Parameters.Add("@No_DocumentoFiscalInicial", Data.SqlDbType.Int, 10, "No_DocumentoFiscalInicial")
        _comando.Parameters.Add("@No_Mes", Data.SqlDbType.Int, 10, "No_Mes")
        _comando.Parameters.Add("@Tx_Icms", Data.SqlDbType.Decimal, 15, "Tx_Icms")
        With RegistroDeSaidaICMSBO
            ' Keys map 0 and Date.MinValue to DBNull, and the rate maps 0 to DBNull, as in
            ' _atualizarCheckSumDeRegistroPAF. Validation therefore binds the same values that the
            ' update bound for the same business object.
            If .CdCfop <> 0 Then _comando.Parameters("@Cd_Cfop").Value = .CdCfop Else _comando.Parameters("@Cd_Cfop").Value = Convert.DBNull
            If .CdPessoaUsuaria <> 0 Then _comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else _comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdTipoNF <> 0 Then _comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF Else _comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
            If .DtEscrituracao <> Date.MinValue Then _comando.Parameters("@Dt_Escrituracao").Value = .DtEscrituracao Else _comando.Parameters("@Dt_Escrituracao").Value = Convert.DBNull
            If .NoAno <> 0 Then _comando.Parameters("@No_Ano").Value = .NoAno Else _comando.Parameters("@No_Ano").Value = Convert.DBNull
            If .NoDocumentoFiscalInicial <> 0 Then _comando.Parameters("@No_DocumentoFiscalInicial").Value = .NoDocumentoFiscalInicial Else _comando.Parameters("@No_DocumentoFiscalInicial").Value = Convert.DBNull
            If .NoMes <> 0 Then _comando.Parameters("@No_Mes").Value = .NoMes Else _comando.Parameters("@No_Mes").Value = Convert.DBNull
            If .TxIcms <> 0 Then _comando.Parameters("@Tx_Icms").Value = .TxIcms Else _comando.Parameters("@Tx_Icms").Value = Convert.DBNull
        End With
        Try
            ' As in the table-wide check, a scalar other than 0 leaves _valido False.
            If _comando.ExecuteScalar() = 0 Then _valido = True
            Return _valido
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with all 22 parameters declared but no values. Each Add sets the
    ''' SQL type, a size, and a source column named like the parameter without the "@". _incluir
    ''' looks the parameters up by these names, so a new column needs an entry here, a value
    ''' assignment in _incluir and a placeholder in the insert text.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim consultaSQL As String = RegistroDeSaidaICMSDALSQL._consultarSQLInsert()
        Dim _comando As New Data.SqlClient.SqlCommand(consultaSQL, conexao)
        ' The size argument limits the VarChar entries to 200 characters. For Int, DateTime and
        ' Bit, the type itself fixes how the value is stored.
        _comando.Parameters.Add("@Cd_Cfop", Data.SqlDbType.Int, 10, "Cd_Cfop")
        _comando.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _comando.Parameters.Add("@Cd_TipoNF", Data.SqlDbType.Int, 10, "Cd_TipoNF")
        _comando.Parameters.Add("@Cd_UFDestino", Data.SqlDbType.Int, 10, "Cd_UFDestino")
        _comando.Parameters.Add("@Ds_ObservacaoSistema", Data.SqlDbType.VarChar, 200, "Ds_ObservacaoSistema")
        _comando.Parameters.Add("@Ds_ObservacaoUsuario", Data.SqlDbType.VarChar, 200, "Ds_ObservacaoUsuario")
        _comando.Parameters.Add("@Dt_Escrituracao", Data.SqlDbType.DateTime, 10, "Dt_Escrituracao")
        _comando.Parameters.Add("@Dt_Movimento", Data.SqlDbType.DateTime, 10, "Dt_Movimento")
        _comando.Parameters.Add("@Ic_Cancelada", Data.SqlDbType.Bit, 6, "Ic_Cancelada")
        _comando.Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        _comando.Parameters.Add("@No_Ano", Data.SqlDbType.Int, 10, "No_Ano")
        _comando.Parameters.Add("@No_DocumentoFiscalFinal", Data.SqlDbType.Int, 10, "No_DocumentoFiscalFinal")
        _comando.Parameters.Add("@No_DocumentoFiscalInicial", Data.SqlDbType.Int, 10, "No_DocumentoFiscalInicial")
        _comando.Parameters.Add("@No_Impressora", Data.SqlDbType.Int, 10, "No_Impressora")
        _comando.Parameters.Add("@No_Mes", Data.SqlDbType.Int, 10, "No_Mes")
        _comando.Parameters.Add("@Qt_ContReducoes", Data.SqlDbType.Int, 10, "Qt_ContReducoes")
        ' Decimal parameters get a size of 15 but no precision or scale here.
        _comando.Parameters.Add("@Tx_Icms", Data.SqlDbType.Decimal, 15, "Tx_Icms")
        _comando.Parameters.Add("@Vl_BaseCalculoICMS", Data.SqlDbType.Decimal, 15, "Vl_BaseCalculoICMS")
        _comando.Parameters.Add("@Vl_Contabil", Data.SqlDbType.Decimal, 15, "Vl_Contabil")
        _comando.Parameters.Add("@Vl_Icms", Data.SqlDbType.Decimal, 15, "Vl_Icms")
        _comando.Parameters.Add("@Vl_IsentasOuNaoTributada", Data.SqlDbType.Decimal, 15, "Vl_IsentasOuNaoTributada")
        _comando.Parameters.Add("@Vl_Outras", Data.SqlDbType.Decimal, 15, "Vl_Outras")
        Return _comando
    End Function

    ''' <summary>
    ''' Declares the same 22 parameters as the insert builder, paired with the update text. _alterar
    ''' fills them by these exact names, so this list and the insert list have to change together.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim consultaSQL As String = RegistroDeSaidaICMSDALSQL._consultarSQLUpdate()
        Dim _comando As New Data.SqlClient.SqlCommand(consultaSQL, conexao)
        _comando.Parameters.Add("@Cd_Cfop", Data.SqlDbType.Int, 10, "Cd_Cfop")
        _comando.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _comando.Parameters.Add("@Cd_TipoNF", Data.SqlDbType.Int, 10, "Cd_TipoNF")
        _comando.Parameters.Add("@Cd_UFDestino", Data.SqlDbType.Int, 10, "Cd_UFDestino")
        _comando.Parameters.Add("@Ds_ObservacaoSistema", Data.SqlDbType.VarChar, 200, "Ds_ObservacaoSistema")
        _comando.Parameters.Add("@Ds_ObservacaoUsuario", Data.SqlDbType.VarChar, 200, "Ds_ObservacaoUsuario")
        _comando.Parameters.Add("@Dt_Escrituracao", Data.SqlDbType.DateTime, 10, "Dt_Escrituracao")
        _comando.Parameters.Add("@Dt_Movimento", Data.SqlDbType.DateTime, 10, "Dt_Movimento")
        _comando.Parameters.Add("@Ic_Cancelada", Data.SqlDbType.Bit, 6, "Ic_Cancelada")
        _comando.Parameters.Add("@Ic_Sincronizado", Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        _comando.Parameters.Add("@No_Ano", Data.SqlDbType.Int, 10, "No_Ano")
        _comando.Parameters.Add("@No_DocumentoFiscalFinal", Data.SqlDbType.Int, 10, "No_DocumentoFiscalFinal")
        _comando.Parameters.Add("@No_DocumentoFiscalInicial", Data.SqlDbType.Int, 10, "No_DocumentoFiscalInicial")
        _comando.Parameters.Add("@No_Impressora", Data.SqlDbType.Int, 10, "No_Impressora")
        _comando.Parameters.Add("@No_Mes", Data.SqlDbType.Int, 10, "No_Mes")
        _comando.Parameters.Add("@Qt_ContReducoes", Data.SqlDbType.Int, 10, "Qt_ContReducoes")
        _comando.Parameters.Add("@Tx_Icms", Data.SqlDbType.Decimal, 15, "Tx_Icms")
        _comando.Parameters.Add("@Vl_BaseCalculoICMS", Data.SqlDbType.Decimal, 15, "Vl_BaseCalculoICMS")
        _comando.Parameters.Add("@Vl_Contabil", Data.SqlDbType.Decimal, 15, "Vl_Contabil")
        _comando.Parameters.Add("@Vl_Icms", Data.SqlDbType.Decimal, 15, "Vl_Icms")
        _comando.Parameters.Add("@Vl_IsentasOuNaoTributada", Data.SqlDbType.Decimal, 15, "Vl_IsentasOuNaoTributada")
        _comando.Parameters.Add("@Vl_Outras", Data.SqlDbType.Decimal, 15, "Vl_Outras")
        Return _comando
    End Function

    ''' <summary>
    ''' Declares only the eight key parameters that the delete text uses; _excluir assigns their
    ''' values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdCfop As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef DtEscrituracao As Date, ByRef NoAno As Integer, ByRef NoDocumentoFiscalInicial As Integer, ByRef NoMes As Integer, ByRef TxIcms As Decimal) As Data.Common.DbCommand
        Dim consultaSQL As String = RegistroDeSaidaICMSDALSQL._consultarSQLDelete()
        Dim _comando As New Data.SqlClient.SqlCommand(consultaSQL, conexao)
        _comando.Parameters.Add("@Cd_Cfop", Data.SqlDbType.Int, 10, "Cd_Cfop")
        _comando.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _comando.Parameters.Add("@Cd_TipoNF", Data.SqlDbType.Int, 10, "Cd_TipoNF")
        _comando.Parameters.Add("@Dt_Escrituracao", Data.SqlDbType.DateTime, 10, "Dt_Escrituracao")
        _comando.Parameters.Add("@No_Ano", Data.SqlDbType.Int, 10, "No_Ano")
        _comando.Parameters.Add("@No_DocumentoFiscalInicial", Data.SqlDbType.Int, 10, "No_DocumentoFiscalInicial")
        _comando.Parameters.Add("@No_Mes", Data.SqlDbType.Int, 10, "No_Mes")
        _comando.Parameters.Add("@Tx_Icms", Data.SqlDbType.Decimal, 15, "Tx_Icms")
        Return _comando
    End Function

    ''' <summary>
    ''' Declares the eight key parameters for the per-row checksum statement;
    ''' _atualizarCheckSumDeRegistroPAF fills them with the DBNull mapping.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim consultaSQL As String = RegistroDeSaidaICMSDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim _comando As New Data.SqlClient.SqlCommand(consultaSQL, conexao)
        _comando.Parameters.Add("@Cd_Cfop", Data.SqlDbType.Int, 10, "Cd_Cfop")
        _comando.Parameters.Add("@Cd_PessoaUsuaria", Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        _comando.Parameters.Add("@Cd_TipoNF", Data.SqlDbType.Int, 10, "Cd_TipoNF")
        _comando.Parameters.Add("@Dt_Escrituracao", Data.SqlDbType.DateTime, 10, "Dt_Escrituracao")
        _comando.Parameters.Add("@No_Ano", Data.SqlDbType.Int, 10, "No_Ano")
        _comando.Parameters.Add("@No_DocumentoFiscalInicial", Data.SqlDbType.Int, 10, "No_DocumentoFiscalInicial")
        _comando.Parameters.Add("@No_Mes", Data.SqlDbType.Int, 10, "No_Mes")
        _comando.Parameters.Add("@Tx_Icms", Data.SqlDbType.Decimal, 15, "Tx_Icms")
        Return _comando
    End Function

    ''' <summary>
    ''' Wraps the whole-table checksum statement in a command with no parameters, which
    ''' _atualizarCheckSumDeTabelaPAF executes.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim consultaSQL As String = RegistroDeSaidaICMSDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim _comando As New Data.SqlClient.SqlCommand(consultaSQL, conexao)
        Return _comando
    End Function

End Class
