''' <summary>
''' Gives SQL Server access to manifestation records described by ManifestacaoNFeBO, behind the
''' IManifestacaoNFeDAL interface, and holds no state between calls. Every method takes its SQL text
''' from ManifestacaoNFeDALSQL, builds a new SqlCommand on BDados.Conexao, binds parameters, runs it
''' and turns any SqlException into Valor.ExecuteSqlException. Lookup methods treat 0, an empty
''' string, -1 or an unset Date as "no filter" and add a parameter only when a real value is given.
''' Write methods bind every column from the BO, sending NULL for unset values. The private helpers
''' at the end build the fixed parameter lists that the insert, update, delete and checksum-update
''' commands fill in.
''' </summary>
Public Class ManifestacaoNFeDALSqlServer
    Implements IManifestacaoNFeDAL

    Private Function _consultar(ByRef BDados As BancoDeDados,
                                Optional ByVal CdPessoaUsuaria As Integer = 0,
                                Optional ByVal NoNsu As Integer = 0,
                                Optional ByVal DsChaveNfe As String = "",
                                Optional ByVal DsCnpjOuCpf As String = "",
                                Optional ByVal HrEmissaoInicial As Date = Nothing,
                                Optional ByVal HrEmissaoFinal As Date = Nothing,
                                Optional ByVal IcFoiBaixadoXml As Integer = -1,
                                Optional ByVal NmPessoaEmitente As String = "",
                                Optional ByVal NoNota As Integer = 0,
                                Optional ByVal NoSituacaoNfe As Integer = 0,
                                Optional ByVal NoTipoEvento As Integer = -1,
                                Optional ByVal NoTipoOperacao As Integer = 0) _
        As System.Data.Common.DbDataReader Implements IManifestacaoNFeDAL._consultar
        ' The SQL builder receives the same arguments. It must emit a placeholder for exactly the
        ' filters that get a parameter below, because SQL Server rejects a query that names an @
        ' variable the command never supplies.
        Dim strSQL As String = ManifestacaoNFeDALSQL._consultarSQLSelect(CdPessoaUsuaria, _
                                                                         NoNsu, _
                                                                         DsChaveNfe, _
                                                                         DsCnpjOuCpf, _
                                                                         HrEmissaoInicial, _
                                                                         HrEmissaoFinal, _
                                                                         IcFoiBaixadoXml, _
                                                                         NmPessoaEmitente, _
                                                                         NoNota, _
                                                                         NoSituacaoNfe, _
                                                                         NoTipoEvento, _
                                                                         NoTipoOperacao)
        ' The command runs on the connection held by BDados, so that connection must already be
        ' open when this method is called.
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)
        ' Zero means "any user", so a user code of 0 can never be used as a filter value.
        If CdPessoaUsuaria <> 0 Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoNsu <> 0 Then
            With command
                .Parameters.Add("@NoNsu", SqlDbType.Int)
                .Parameters("@NoNsu").Value = NoNsu
            End With
        End If

        ' In Visual Basic a string that is Nothing compares equal to String.Empty, so both Nothing
        ' and "" skip the @DsChaveNfe filter.
        If DsChaveNfe <> String.Empty Then
            With command
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If

        If DsCnpjOuCpf <> String.Empty Then
            With command
                .Parameters.Add("@DsCnpjOuCpf", SqlDbType.VarChar)
                .Parameters("@DsCnpjOuCpf").Value = DsCnpjOuCpf
            End With
        End If

        ' A Date compared with Nothing is tested against the default value 01/01/0001 00:00. The
        ' range is bound only when both ends are set. For example, a start of 2020-01-01 with no
        ' end adds neither parameter, and the builder has been given the same pair of values.
        If HrEmissaoInicial <> Nothing And HrEmissaoFinal <> Nothing Then
            With command
                .Parameters.Add("@HrEmissaoInicial", SqlDbType.DateTime)
                .Parameters.Add("@HrEmissaoFinal", SqlDbType.DateTime)
                .Parameters("@HrEmissaoInicial").Value = HrEmissaoInicial
                .Parameters("@HrEmissaoFinal").Value = HrEmissaoFinal
            End With
        End If

        ' The sentinel here is -1 instead of 0, so a value of 0 still filters. For example,
        ' IcFoiBaixadoXml = 0 binds @IcFoiBaixadoXml as bit 0 and selects rows whose XML flag is
        ' off.
        If IcFoiBaixadoXml <> -1 Then
            With command
                .Parameters.Add("@IcFoiBaixadoXml", SqlDbType.Bit)
                .Parameters("@IcFoiBaixadoXml").Value = IcFoiBaixadoXml
            End With
        End If

        If NmPessoaEmitente <> String.Empty Then
            With command
                .Parameters.Add("@NmPessoaEmitente", SqlDbType.VarChar)
                .Parameters("@NmPessoaEmitente").Value = NmPessoaEmitente
            End With
        End If

        If NoNota <> 0 Then
            With command
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        ' Unlike NoTipoEvento, this filter uses 0 as its sentinel, so a status of 0 cannot be
        ' searched for.
        If NoSituacaoNfe <> 0 Then
            With command
                .Parameters.Add("@NoSituacaoNfe", SqlDbType.Int)
                .Parameters("@NoSituacaoNfe").Value = NoSituacaoNfe
            End With
        End If

        ' A sentinel of -1 lets event type 0 act as a real filter value.
        If NoTipoEvento <> -1 Then
            With command
                .Parameters.Add("@NoTipoEvento", SqlDbType.Int)
                .Parameters("@NoTipoEvento").Value = NoTipoEvento
            End With
        End If

        If NoTipoOperacao <> 0 Then
            With command
                .Parameters.Add("@NoTipoOperacao", SqlDbType.Int)
                .Parameters("@NoTipoOperacao").Value = NoTipoOperacao
            End With
        End If

        ' The reader is returned still open, and the caller becomes its owner. Under SqlClient's
        ' usual rules, the caller must close it before running another command on the same
        ' connection, unless multiple active result sets are enabled on that connection.
        Try
            Dim reader As SqlClient.SqlDataReader
            reader = command.ExecuteReader()
            Return reader
        Catch ex As SqlClient.SqlException
            ' Wraps the database error in Valor.ExecuteSqlException. The message comes from
            ' MergeSqlEParametro applied to this command and the exception, and the original
            ' SqlException is kept as the inner exception.
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            ' Any exception other than a SqlException reaches the caller without being wrapped.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the row or rows for one user and NSU pair, using the same bind-only-if-nonzero rule as
    ''' _consultar. If both keys are 0, no parameter is bound, and the result depends entirely on
    ''' what _obterSQLSelect emits for zeros.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef NoNsu As Integer) _
                            As System.Data.Common.DbDataReader Implements IManifestacaoNFeDAL._obter
        ' Both keys go to the SQL builder so that it can emit only the placeholders bound below.
        Dim strSQL As String = ManifestacaoNFeDALSQL._obterSQLSelect(CdPessoaUsuaria, NoNsu)
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoNsu <> 0 Then
            With command
                .Parameters.Add("@NoNsu", SqlDbType.Int)
                .Parameters("@NoNsu").Value = NoNsu
            End With
        End If

        Try
            Dim reader As SqlClient.SqlDataReader
            reader = command.ExecuteReader()
            ' As in _consultar, the caller receives an open reader and must close it.
            Return reader
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record built from every field of the BO. Each parameter already exists on the
    ''' command created by _consultarComandoIncluir, so this method only assigns values, and each
    ''' unset field is sent as NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                         ByRef ManifestacaoNFeBO As ManifestacaoNFeBO) _
                         Implements IManifestacaoNFeDAL._incluir
        Dim command As System.Data.Common.DbCommand
        ' A new command with the full parameter list is created on every call, so no values carry
        ' over between inserts.
        command = _consultarComandoIncluir(BDados.Conexao)
        With ManifestacaoNFeBO
            ' A user code of 0 is stored as NULL, not as 0. For example, a BO with CdPessoaUsuaria
            ' = 0 inserts NULL into that column.
            If (.CdPessoaUsuaria <> 0) Then
                command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' For strings, only Nothing becomes NULL; an empty string is stored as an empty
            ' string. The lookup methods treat "" and Nothing alike, but this method does not.
            If (.DsChaveNfe IsNot Nothing) Then
                command.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            Else
                command.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
            End If
            If (.DsCnpjOuCpf IsNot Nothing) Then
                command.Parameters("@Ds_CnpjOuCpf").Value = .DsCnpjOuCpf
            Else
                command.Parameters("@Ds_CnpjOuCpf").Value = Convert.DBNull
            End If
            If (.DsDigestValue IsNot Nothing) Then
                command.Parameters("@Ds_DigestValue").Value = .DsDigestValue
            Else
                command.Parameters("@Ds_DigestValue").Value = Convert.DBNull
            End If
            If (.DsInscricaoEstadual IsNot Nothing) Then
                command.Parameters("@Ds_InscricaoEstadual").Value = .DsInscricaoEstadual
            Else
                command.Parameters("@Ds_InscricaoEstadual").Value = Convert.DBNull
            End If
            If (.DsJustificativa IsNot Nothing) Then
                command.Parameters("@Ds_Justificativa").Value = .DsJustificativa
            Else
                command.Parameters("@Ds_Justificativa").Value = Convert.DBNull
            End If
            If (.DsMotivoRejeicao IsNot Nothing) Then
                command.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                command.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
            End If
            If (.DsProtocolo IsNot Nothing) Then
                command.Parameters("@Ds_Protocolo").Value = .DsProtocolo
            Else
                command.Parameters("@Ds_Protocolo").Value = Convert.DBNull
            End If
            ' An unset Date (01/01/0001) is written as NULL instead of that default date.
            If (.HrAutorizacao <> Nothing) Then
                command.Parameters("@Hr_Autorizacao").Value = .HrAutorizacao
            Else
                command.Parameters("@Hr_Autorizacao").Value = Convert.DBNull
            End If
            If (.HrEmissao <> Nothing) Then
                command.Parameters("@Hr_Emissao").Value = .HrEmissao
            Else
                command.Parameters("@Hr_Emissao").Value = Convert.DBNull
            End If
            ' IsDBNull is true only for DBNull.Value. For this field and the others checked this
            ' way, a zero or False value is written as given, while CdPessoaUsuaria, NoNota and
            ' NoNsu turn 0 into NULL.
            If Not IsDBNull(.IcFoiBaixadoXml) Then
                command.Parameters("@Ic_FoiBaixadoXml").Value = .IcFoiBaixadoXml
            Else
                command.Parameters("@Ic_FoiBaixadoXml").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                command.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                command.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (.NmPessoaEmitente IsNot Nothing) Then
                command.Parameters("@Nm_PessoaEmitente").Value = .NmPessoaEmitente
            Else
                command.Parameters("@Nm_PessoaEmitente").Value = Convert.DBNull
            End If
            ' A note number of 0 is written as NULL.
            If (.NoNota <> 0) Then
                command.Parameters("@No_Nota").Value = .NoNota
            Else
                command.Parameters("@No_Nota").Value = Convert.DBNull
            End If
            ' An NSU of 0 is written as NULL. The parameter is declared BigInt even though the BO
            ' value is compared as a whole number here.
            If (.NoNsu <> 0) Then
                command.Parameters("@No_Nsu").Value = .NoNsu
            Else
                command.Parameters("@No_Nsu").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSituacaoNfe) Then
                command.Parameters("@No_SituacaoNfe").Value = .NoSituacaoNfe
            Else
                command.Parameters("@No_SituacaoNfe").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoEvento) Then
                command.Parameters("@No_TipoEvento").Value = .NoTipoEvento
            Else
                command.Parameters("@No_TipoEvento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoOperacao) Then
                command.Parameters("@No_TipoOperacao").Value = .NoTipoOperacao
            Else
                command.Parameters("@No_TipoOperacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoVersaoLeiaute) Then
                command.Parameters("@No_VersaoLeiaute").Value = .NoVersaoLeiaute
            Else
                command.Parameters("@No_VersaoLeiaute").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlTotal) Then
                command.Parameters("@Vl_Total").Value = .VlTotal
            Else
                command.Parameters("@Vl_Total").Value = Convert.DBNull
            End If
        End With
        Try
            ' The count of affected rows is not checked, so a statement that inserts nothing does
            ' not raise an error here.
            command.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a record using the same value-to-parameter rules as _incluir: 0 becomes NULL for the
    ''' user code, note and NSU; Nothing becomes NULL for strings; the default date becomes NULL.
    ''' Which row changes is decided by the SQL from _consultarSQLUpdate through these same
    ''' parameters, so the two binding blocks must stay identical for the BO to map the same way in
    ''' both.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                         ByRef ManifestacaoNFeBO As ManifestacaoNFeBO) _
                         Implements IManifestacaoNFeDAL._alterar
        Dim command As System.Data.Common.DbCommand
        ' The update command declares the same twenty parameters as the insert command, with the
        ' same names, types and sizes.
        command = _consultarComandoAtualizar(BDados.Conexao)
        With ManifestacaoNFeBO
            If (.CdPessoaUsuaria <> 0) Then
                command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.DsChaveNfe IsNot Nothing) Then
                command.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            Else
                command.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
            End If
            If (.DsCnpjOuCpf IsNot Nothing) Then
                command.Parameters("@Ds_CnpjOuCpf").Value = .DsCnpjOuCpf
            Else
                command.Parameters("@Ds_CnpjOuCpf").Value = Convert.DBNull
            End If
            If (.DsDigestValue IsNot Nothing) Then
                command.Parameters("@Ds_DigestValue").Value = .DsDigestValue
            Else
                command.Parameters("@Ds_DigestValue").Value = Convert.DBNull
            End If
            If (.DsInscricaoEstadual IsNot Nothing) Then
                command.Parameters("@Ds_InscricaoEstadual").Value = .DsInscricaoEstadual
            Else
                command.Parameters("@Ds_InscricaoEstadual").Value = Convert.DBNull
            End If
            If (.DsJustificativa IsNot Nothing) Then
                command.Parameters("@Ds_Justificativa").Value = .DsJustificativa
            Else
                command.Parameters("@Ds_Justificativa").Value = Convert.DBNull
            End If
            If (.DsMotivoRejeicao IsNot Nothing) Then
                command.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                command.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
            End If
            If (.DsProtocolo IsNot Nothing) Then
                command.Parameters("@Ds_Protocolo").Value = .DsProtocolo
            Else
                command.Parameters("@Ds_Protocolo").Value = Convert.DBNull
            End If
            If (.HrAutorizacao <> Nothing) Then
                command.Parameters("@Hr_Autorizacao").Value = .HrAutorizacao
            Else
                command.Parameters("@Hr_Autorizacao").Value = Convert.DBNull
            End If
            If (.HrEmissao <> Nothing) Then
                command.Parameters("@Hr_Emissao").Value = .HrEmissao
            Else
                command.Parameters("@Hr_Emissao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcFoiBaixadoXml) Then
                command.Parameters("@Ic_FoiBaixadoXml").Value = .IcFoiBaixadoXml
            Else
                command.Parameters("@Ic_FoiBaixadoXml").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                command.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                command.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (.NmPessoaEmitente IsNot Nothing) Then
                command.Parameters("@Nm_PessoaEmitente").Value = .NmPessoaEmitente
            Else
                command.Parameters("@Nm_PessoaEmitente").Value = Convert.DBNull
            End If
            If (.NoNota <> 0) Then
                command.Parameters("@No_Nota").Value = .NoNota
            Else
                command.Parameters("@No_Nota").Value = Convert.DBNull
            End If
            If (.NoNsu <> 0) Then
                command.Parameters("@No_Nsu").Value = .NoNsu
            Else
                command.Parameters("@No_Nsu").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoSituacaoNfe) Then
                command.Parameters("@No_SituacaoNfe").Value = .NoSituacaoNfe
            Else
                command.Parameters("@No_SituacaoNfe").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoEvento) Then
                command.Parameters("@No_TipoEvento").Value = .NoTipoEvento
            Else
                command.Parameters("@No_TipoEvento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoOperacao) Then
                command.Parameters("@No_TipoOperacao").Value = .NoTipoOperacao
            Else
                command.Parameters("@No_TipoOperacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoVersaoLeiaute) Then
                command.Parameters("@No_VersaoLeiaute").Value = .NoVersaoLeiaute
            Else
                command.Parameters("@No_VersaoLeiaute").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlTotal) Then
                command.Parameters("@Vl_Total").Value = .VlTotal
            Else
                command.Parameters("@Vl_Total").Value = Convert.DBNull
            End If
        End With
        Try
            command.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the record identified by the user and NSU pair.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                         ByRef CdPessoaUsuaria As Integer,
                         ByRef NoNsu As Integer) _
                         Implements IManifestacaoNFeDAL._excluir
        Dim command As System.Data.Common.DbCommand
        command = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoNsu)
        ' Unlike the lookups, both keys are assigned unconditionally, so a 0 is sent as the value
        ' 0 and not left out or turned into NULL.
        command.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        command.Parameters("@No_Nsu").Value = NoNsu
        Try
            command.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a record exists for the user and NSU pair by checking whether the first
    ''' column of the query result is a non-empty string.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                             ByRef CdPessoaUsuaria As Integer,
                             ByRef NoNsu As Integer) _
                             As Boolean Implements IManifestacaoNFeDAL._existe
        Dim strSQL As String = ManifestacaoNFeDALSQL._existeSQLSelect(CdPessoaUsuaria, NoNsu)
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)
        ' The scalar result is converted to String on assignment.
        Dim reader As String
        If CdPessoaUsuaria <> 0 Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoNsu <> 0 Then
            With command
                .Parameters.Add("@NoNsu", SqlDbType.Int)
                .Parameters("@NoNsu").Value = NoNsu
            End With
        End If

        Try
            ' When no row comes back, ExecuteScalar returns Nothing, which becomes a Nothing
            ' string. Visual Basic treats that as equal to String.Empty, so the method returns
            ' False. A returned value such as 15 becomes "15", which gives True.
            reader = command.ExecuteScalar()
            If reader <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Works like _existe, but identifies the record by user and access key, binding each one only
    ''' when it is non-zero or non-empty.
    ''' </summary>
    Private Function _existePelaChave(ByRef BDados As BancoDeDados,
                                      ByRef CdPessoaUsuaria As Integer,
                                      ByRef DsChaveNfe As String) _
                                      As Boolean Implements IManifestacaoNFeDAL._existePelaChave
        Dim strSQL As String = ManifestacaoNFeDALSQL._existePelaChaveSQLSelect(CdPessoaUsuaria, DsChaveNfe)
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Dim reader As String
        If CdPessoaUsuaria <> 0 Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Both Nothing and "" skip the key parameter, so the builder must drop the key condition
        ' for those values.
        If DsChaveNfe <> String.Empty Then
            With command
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If

        Try
            reader = command.ExecuteScalar()
            If reader <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value produced by _consultarSQLSelectIdentificador, converted implicitly
    ''' to Integer on return. The command has no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IManifestacaoNFeDAL._consultarIdentificador
        Dim strSQL As String = ManifestacaoNFeDALSQL._consultarSQLSelectIdentificador()
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Try
            Return command.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum number for one user and NSU pair, binding each key only when it is
    ''' non-zero.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                      ByRef CdPessoaUsuaria As Integer,
                                      ByRef NoNsu As Integer) _
                                      As Integer Implements IManifestacaoNFeDAL._obterNoCheckSum
        Dim strSQL As String = ManifestacaoNFeDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoNsu)
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoNsu <> 0 Then
            With command
                .Parameters.Add("@NoNsu", SqlDbType.Int)
                .Parameters("@NoNsu").Value = NoNsu
            End With
        End If
        Try
            ' A NULL in the database gives 0. Otherwise the query is run a second time, and that
            ' second result is returned, converted to Integer.
            If IsDBNull(command.ExecuteScalar) Then
                Return 0
            Else
                Return command.ExecuteScalar()
            End If

        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the value from _obterUltimoNsuSQL for one user, binding the user only when it is
    ''' non-zero.
    ''' </summary>
    Private Function _obterUltimoNsu(ByRef BDados As BancoDeDados,
                                     ByVal CdPessoaUsuaria As Integer) As Integer Implements IManifestacaoNFeDAL._obterUltimoNsu
        Dim strSQL As String = ManifestacaoNFeDALSQL._obterUltimoNsuSQL(CdPessoaUsuaria)
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' CInt turns a Nothing result (no row) into 0. For example, a user with no stored rows
            ' gets 0 back when the query returns no row.
            Return CInt(command.ExecuteScalar)
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the value produced by ObterMenorNsuSemXmlSQL for one user. As in the other lookups,
    ''' user 0 binds no parameter.
    ''' </summary>
    Private Function _obterMenorNsuSemBaixarXml(ByVal BDados As BancoDeDados,
                                                ByVal CdPessoaUsuaria As Integer) As Integer Implements IManifestacaoNFeDAL._obterMenorNsuSemBaixarXml
        Dim strSQL As String = ManifestacaoNFeDALSQL.ObterMenorNsuSemXmlSQL(CdPessoaUsuaria)
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' As in _obterUltimoNsu, an empty result becomes 0 through CInt.
            Return CInt(command.ExecuteScalar)
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs ObterMenorNsuParaSavalNoBancoSQL with no parameters and converts the single result to
    ''' Integer, so a result with no row gives 0.
    ''' </summary>
    Private Function _obterMenorNsuParaSavalNoBanco(ByVal BDados As BancoDeDados) As Integer Implements IManifestacaoNFeDAL._obterMenorNsuParaSavalNoBanco
        Dim strSQL As String = ManifestacaoNFeDALSQL.ObterMenorNsuParaSavalNoBancoSQL
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Try
            Return CInt(command.ExecuteScalar)
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update from _selectUpDateCheckSumDeRegistroPAFSQL. Only the
    ''' user code and access key are taken from the BO. A user code of 0 and an access key of
    ''' Nothing are sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef ManifestacaoNfeBO As ManifestacaoNFeBO) _
                                        Implements IManifestacaoNFeDAL._atualizarCheckSumDeRegistroPAF

        Dim command As System.Data.Common.DbCommand

        command = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ManifestacaoNfeBO
            If (.CdPessoaUsuaria <> 0) Then
                command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.DsChaveNfe IsNot Nothing) Then
                command.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            Else
                command.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
            End If
        End With

        Try
            command.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the table-wide checksum update with no parameters on the given connection.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) _
    Implements IManifestacaoNFeDAL._atualizarCheckSumDeTabelaPAF

        Dim command As System.Data.Common.DbCommand

        command = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            command.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the table-level check query yields 0 and False for any other value.
    ''' Resultado starts as False, so only a scalar equal to 0 changes the answer.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean _
    Implements IManifestacaoNFeDAL._validarCheckSumDeTabelaPAF

        Dim strSQL As String = ManifestacaoNFeDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Dim Resultado As Boolean = False

        Try
            ' The comparison is late-bound. For example, a result of 0 makes Resultado True, and a
            ' result of 3 leaves it False.
            If command.ExecuteScalar = 0 Then
                Resultado = True
            End If
            Return Resultado
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Checks one record's checksum and returns True only when the query yields 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef ManifestacaoNfeBO As ManifestacaoNFeBO) As Boolean _
                                           Implements IManifestacaoNFeDAL._validarCheckSumDeRegistroPAF

        Dim strSQL As String = ManifestacaoNFeDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)
        Dim Resultado As Boolean

        With ManifestacaoNfeBO
            ' Parameters are added only for a non-zero user code and a non-Nothing key. These
            ' names use the underscore form (@Cd_PessoaUsuaria) like the write commands, not the
            ' @CdPessoaUsuaria form used by the lookups.
            If .CdPessoaUsuaria <> 0 Then
                command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            If .DsChaveNfe IsNot Nothing Then
                command.Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar)
                command.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            End If
        End With

        Try
            If command.ExecuteScalar = 0 Then
                Resultado = True
            End If
            Return Resultado
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Stores the given NSU as the latest one for the user through
    ''' _atualizarUltimoNSUEmpresaUsuariaSQL.
    ''' </summary>
    Private Sub _atualizarUltimoNSUEmpresaUsuaria(ByVal BDados As BancoDeDados,
                                            ByVal CdPessoaUsuaria As Integer,
                                            ByVal NoNSU As Integer) Implements IManifestacaoNFeDAL._atualizarUltimoNSUEmpresaUsuaria
        Dim strSQL As String = ManifestacaoNFeDALSQL._atualizarUltimoNSUEmpresaUsuariaSQL(CdPessoaUsuaria, NoNSU)
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, BDados.Conexao)

        ' Both parameters are always bound, even when a value is 0, because the SQL builder is
        ' given both values unconditionally.
        With command
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With command
            .Parameters.Add("@NoNSU", SqlDbType.Int)
            .Parameters("@NoNSU").Value = NoNSU
        End With

        Try
            command.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New Valor.ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds the insert command with all twenty parameters declared and no values set. _incluir
    ''' fills in every value before running it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String = ManifestacaoNFeDALSQL._consultarSQLInsert()
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, conexao)
        ' Each Add call gives the name, the SQL type, a size and a source column. For VarChar
        ' parameters the size is the longest value sent, for example 44 characters for
        ' @Ds_ChaveNfe and 1000 for @Ds_Justificativa.
        command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        command.Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
        command.Parameters.Add("@Ds_CnpjOuCpf", SqlDbType.VarChar, 18, "Ds_CnpjOuCpf")
        command.Parameters.Add("@Ds_DigestValue", SqlDbType.VarChar, 28, "Ds_DigestValue")
        command.Parameters.Add("@Ds_InscricaoEstadual", SqlDbType.VarChar, 14, "Ds_InscricaoEstadual")
        command.Parameters.Add("@Ds_Justificativa", SqlDbType.VarChar, 1000, "Ds_Justificativa")
        command.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        command.Parameters.Add("@Ds_Protocolo", SqlDbType.VarChar, 15, "Ds_Protocolo")
        command.Parameters.Add("@Hr_Autorizacao", SqlDbType.DateTime, 10, "Hr_Autorizacao")
        command.Parameters.Add("@Hr_Emissao", SqlDbType.DateTime, 10, "Hr_Emissao")
        command.Parameters.Add("@Ic_FoiBaixadoXml", SqlDbType.Bit, 6, "Ic_FoiBaixadoXml")
        command.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        command.Parameters.Add("@Nm_PessoaEmitente", SqlDbType.VarChar, 60, "Nm_PessoaEmitente")
        command.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        ' NSU is declared as BigInt here and in the delete command, while the lookup methods bind
        ' @NoNsu as Int.
        command.Parameters.Add("@No_Nsu", SqlDbType.BigInt, 15, "No_Nsu")
        command.Parameters.Add("@No_SituacaoNfe", SqlDbType.Int, 10, "No_SituacaoNfe")
        command.Parameters.Add("@No_TipoEvento", SqlDbType.Int, 10, "No_TipoEvento")
        command.Parameters.Add("@No_TipoOperacao", SqlDbType.Int, 10, "No_TipoOperacao")
        ' The two Decimal parameters are given a size but no precision or scale.
        command.Parameters.Add("@No_VersaoLeiaute", SqlDbType.Decimal, 15, "No_VersaoLeiaute")
        command.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        Return command
    End Function

    ''' <summary>
    ''' Builds the update command with the same parameter list as _consultarComandoIncluir. Both
    ''' lists must change together, because _alterar and _incluir assign the same names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String = ManifestacaoNFeDALSQL._consultarSQLUpdate()
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, conexao)
        command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        command.Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
        command.Parameters.Add("@Ds_CnpjOuCpf", SqlDbType.VarChar, 18, "Ds_CnpjOuCpf")
        command.Parameters.Add("@Ds_DigestValue", SqlDbType.VarChar, 28, "Ds_DigestValue")
        command.Parameters.Add("@Ds_InscricaoEstadual", SqlDbType.VarChar, 14, "Ds_InscricaoEstadual")
        command.Parameters.Add("@Ds_Justificativa", SqlDbType.VarChar, 1000, "Ds_Justificativa")
        command.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        command.Parameters.Add("@Ds_Protocolo", SqlDbType.VarChar, 15, "Ds_Protocolo")
        command.Parameters.Add("@Hr_Autorizacao", SqlDbType.DateTime, 10, "Hr_Autorizacao")
        command.Parameters.Add("@Hr_Emissao", SqlDbType.DateTime, 10, "Hr_Emissao")
        command.Parameters.Add("@Ic_FoiBaixadoXml", SqlDbType.Bit, 6, "Ic_FoiBaixadoXml")
        command.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        command.Parameters.Add("@Nm_PessoaEmitente", SqlDbType.VarChar, 60, "Nm_PessoaEmitente")
        command.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
        command.Parameters.Add("@No_Nsu", SqlDbType.BigInt, 15, "No_Nsu")
        command.Parameters.Add("@No_SituacaoNfe", SqlDbType.Int, 10, "No_SituacaoNfe")
        command.Parameters.Add("@No_TipoEvento", SqlDbType.Int, 10, "No_TipoEvento")
        command.Parameters.Add("@No_TipoOperacao", SqlDbType.Int, 10, "No_TipoOperacao")
        command.Parameters.Add("@No_VersaoLeiaute", SqlDbType.Decimal, 15, "No_VersaoLeiaute")
        command.Parameters.Add("@Vl_Total", SqlDbType.Decimal, 15, "Vl_Total")
        Return command
    End Function

    ''' <summary>
    ''' Builds the delete command with only the two key parameters, declared but without values.
    ''' _excluir sets both values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection,
                                              ByRef CdPessoaUsuaria As Integer,
                                              ByRef NoNsu As Integer) As System.Data.Common.DbCommand

        Dim strSQL As String = ManifestacaoNFeDALSQL._consultarSQLDelete()
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, conexao)
        ' The key values are not set here; _excluir assigns them to these two parameters after
        ' this call.
        command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        command.Parameters.Add("@No_Nsu", SqlDbType.BigInt, 15, "No_Nsu")
        Return command

    End Function

    ''' <summary>
    ''' Builds the per-record checksum update command with the user-code and access-key parameters
    ''' that _atualizarCheckSumDeRegistroPAF fills in.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String = ManifestacaoNFeDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, conexao)
        command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        command.Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
        Return command
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update command, which declares no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String = ManifestacaoNFeDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim command As New System.Data.SqlClient.SqlCommand(strSQL, conexao)
        Return command
    End Function

End Class
