' Reads and writes TipoNF records on SQL Server through SqlClient commands bound to the connection
' held by a BancoDeDados object. Each ITipoNFDAL operation follows the same steps: get SQL text
' from TipoNFDALSQL, attach typed parameters, execute, and wrap any SqlException in an
' ExecuteSqlException whose message is built from the failing command. The query methods add a
' parameter only when its filter value is set, so the SQL text and the parameter list both come
' from the same arguments. The write methods take every value from a TipoNFBO and send an unset
' value as DBNull. The private helpers at the end declare the full parameter lists for insert,
' update, delete and checksum commands, and the public methods then fill in the values.
#Region " Imports "

Imports BriviLio.Valor.Comum

#End Region

''' <summary>
''' Implements ITipoNFDAL through private methods, so callers reach these members only through the
''' interface. The class holds no fields. Every method builds a new command on BDados.Conexao and
''' never opens, closes or otherwise manages that connection, so its state is the caller's
''' responsibility.
''' </summary>
Public Class TipoNFDALSqlServer
    Implements ITipoNFDAL

#Region " Consultar "

    ''' <summary>
    ''' Returns an open reader over the rows selected for the given filters. A code of 0 and a flag
    ''' of -1 mean the filter is not applied, so no parameter is added for it. The caller owns the
    ''' reader and must close it. While the reader is open, other commands on the same connection
    ''' fail unless the connection allows multiple active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
                                Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                Optional ByVal CdTipoNF As Byte = 0, _
                                Optional ByVal IcDisponivelNaSaida As Integer = -1, _
                                Optional ByVal IcDisponivelNaEntrada As Integer = -1) As System.Data.Common.DbDataReader Implements ITipoNFDAL._consultar

        ' The same four arguments go to the SQL builder, so the text and the parameter blocks
        ' below must agree on which filters are present. If the text references a variable that
        ' was not added here, the server rejects it as an undeclared scalar variable.
        Dim strSql As String = TipoNFDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdTipoNF, IcDisponivelNaSaida, IcDisponivelNaEntrada)

        Dim dbCommand As New SqlClient.SqlCommand(strSql, BDados.Conexao)

        ' Filter parameters are spelled without an underscore (@CdPessoaUsuaria), unlike the write
        ' commands further down (@Cd_PessoaUsuaria). The text from TipoNFDALSQL must use the
        ' matching spelling for each kind of command.
        If CdPessoaUsuaria <> 0 Then
            With dbCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' CdTipoNF is a Byte and 0 means unset, so an applied filter lies in 1 to 255. It is still
        ' sent as an Int parameter.
        If CdTipoNF <> 0 Then
            With dbCommand
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If


        ' Flags use -1 as "not filtered" because 0 is a real value. Passing 0 adds the parameter
        ' with 0, passing 1 adds it with 1, and the default -1 adds nothing.
        If IcDisponivelNaSaida <> -1 Then
            With dbCommand
                .Parameters.Add("@IcDisponivelNaSaida", SqlDbType.Int)
                .Parameters("@IcDisponivelNaSaida").Value = IcDisponivelNaSaida
            End With
        End If

        ' Same rule for the entry flag. Both flags can be combined, for example
        ' IcDisponivelNaSaida = 1 with IcDisponivelNaEntrada = 0 sends two parameters.
        If IcDisponivelNaEntrada <> -1 Then
            With dbCommand
                .Parameters.Add("@IcDisponivelNaEntrada", SqlDbType.Int)
                .Parameters("@IcDisponivelNaEntrada").Value = IcDisponivelNaEntrada
            End With
        End If


        ' ExecuteReader needs BDados.Conexao to be open already. Nothing in this class opens it.
        Try

            Return dbCommand.ExecuteReader

        Catch sqlException As SqlClient.SqlException
            ' The SqlException becomes the inner exception of an ExecuteSqlException, whose
            ' message is built from the command and the error, so the server's details stay
            ' reachable to callers.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbCommand, sqlException), sqlException)

        Catch Exception As Exception
            ' Any other exception is passed on to the caller without wrapping.
            Throw Exception

        End Try

    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, _
                            ByRef CdPessoaUsuaria As Integer, _
                            ByRef CdTipoNF As Byte) As System.Data.Common.DbDataReader Implements ITipoNFDAL._obter

        ' The codes go to the SQL builder so the text can match the parameters added below.
        Dim strSql As String = TipoNFDALSQL._obterSQLSelect(CdPessoaUsuaria, CdTipoNF)

        Dim dbCommand As New SqlClient.SqlCommand(strSql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With dbCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The Byte range 1 to 255 applies here as in _consultar; 0 leaves the code out of the
        ' command.
        If CdTipoNF <> 0 Then
            With dbCommand
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        Try

            ' The reader is returned open and the command stays attached to it. The caller reads
            ' the reader and closes it.
            Return dbCommand.ExecuteReader

        Catch sqlException As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbCommand, sqlException), sqlException)

        Catch Exception As Exception
            Throw Exception

        End Try

    End Function

#End Region

#Region " Incluir "

    ''' <summary>
    ''' Inserts the TipoNFBO as a new row. The command comes from _consultarComandoIncluir with all
    ''' thirty parameters declared but empty, so each block below only assigns a Value. Every field
    ''' has an explicit DBNull branch because a declared parameter with no value is rejected by the
    ''' server at execution.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, _
                         ByRef TipoNFBO As TipoNFBO) Implements ITipoNFDAL._incluir

        With TipoNFBO

            ' Parameter names here carry an underscore. They must match both the helper that
            ' declares them and the insert text; indexing a name the helper did not declare throws
            ' before anything is sent.
            Dim dbCommand As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)


            ' Codes use 0 as "not set": CdPessoaUsuaria = 0 is written as NULL, and 7 is written
            ' as 7.
            If .CdPessoaUsuaria <> 0 Then
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            ' For fields tested with IsDBNull, DBNull is the "not set" marker rather than 0. A
            ' value of 0 or False is therefore written as given.
            If Not IsDBNull(.CdSubSerie) Then
                dbCommand.Parameters("@Cd_SubSerie").Value = .CdSubSerie
            Else
                dbCommand.Parameters("@Cd_SubSerie").Value = DBNull.Value
            End If

            ' A CdTipoNF of 0 reaches the insert text as NULL, so a code must be set on the object
            ' if the row is to carry one.
            If .CdTipoNF <> 0 Then
                dbCommand.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                dbCommand.Parameters("@Cd_TipoNF").Value = DBNull.Value
            End If

            ' Strings use Nothing as "not set". An empty string is not Nothing and is written as
            ' an empty string.
            If Not .DsModeloNF Is Nothing Then
                dbCommand.Parameters("@Ds_ModeloNF").Value = .DsModeloNF
            Else
                dbCommand.Parameters("@Ds_ModeloNF").Value = DBNull.Value
            End If

            ' DsSerie is tested for both DBNull and Nothing, so either marker becomes NULL.
            If Not IsDBNull(.DsSerie) AndAlso Not .DsSerie Is Nothing Then
                dbCommand.Parameters("@Ds_Serie").Value = .DsSerie
            Else
                dbCommand.Parameters("@Ds_Serie").Value = DBNull.Value
            End If

            If Not .DsTipoNF Is Nothing Then
                dbCommand.Parameters("@Ds_TipoNF").Value = .DsTipoNF
            Else
                dbCommand.Parameters("@Ds_TipoNF").Value = DBNull.Value
            End If

            ' Flags become Bit parameters, so a value such as True or 1 is converted by SqlClient
            ' when the command executes.
            If Not IsDBNull(.IcDisponivelNaEntrada) Then
                dbCommand.Parameters("@Ic_DisponivelNaEntrada").Value = .IcDisponivelNaEntrada
            Else
                dbCommand.Parameters("@Ic_DisponivelNaEntrada").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcDisponivelNaSaida) Then
                dbCommand.Parameters("@Ic_DisponivelNaSaida").Value = .IcDisponivelNaSaida
            Else
                dbCommand.Parameters("@Ic_DisponivelNaSaida").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcObrigatorioDigPessoa) Then
                dbCommand.Parameters("@Ic_ObrigatorioDigPessoa").Value = .IcObrigatorioDigPessoa
            Else
                dbCommand.Parameters("@Ic_ObrigatorioDigPessoa").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirBonificacaoDoacaoBrinde) Then
                dbCommand.Parameters("@Ic_PermitirBonificacaoDoacaoBrinde").Value = .IcPermitirBonificacaoDoacaoBrinde
            Else
                dbCommand.Parameters("@Ic_PermitirBonificacaoDoacaoBrinde").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirCompra) Then
                dbCommand.Parameters("@Ic_PermitirCompra").Value = .IcPermitirCompra
            Else
                dbCommand.Parameters("@Ic_PermitirCompra").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirDevolucaoComodato) Then
                dbCommand.Parameters("@Ic_PermitirDevolucaoComodato").Value = .IcPermitirDevolucaoComodato
            Else
                dbCommand.Parameters("@Ic_PermitirDevolucaoComodato").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirDevolucaoCompra) Then
                dbCommand.Parameters("@Ic_PermitirDevolucaoCompra").Value = .IcPermitirDevolucaoCompra
            Else
                dbCommand.Parameters("@Ic_PermitirDevolucaoCompra").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirDevolucaoDemonstracao) Then
                dbCommand.Parameters("@Ic_PermitirDevolucaoDemonstracao").Value = .IcPermitirDevolucaoDemonstracao
            Else
                dbCommand.Parameters("@Ic_PermitirDevolucaoDemonstracao").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirDevolucaoGarantia) Then
                dbCommand.Parameters("@Ic_PermitirDevolucaoGarantia").Value = .IcPermitirDevolucaoGarantia
            Else
                dbCommand.Parameters("@Ic_PermitirDevolucaoGarantia").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirNotaDeCupom) Then
                dbCommand.Parameters("@Ic_PermitirNotaDeCupom").Value = .IcPermitirNotaDeCupom
            Else
                dbCommand.Parameters("@Ic_PermitirNotaDeCupom").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirOutrasSaida) Then
                dbCommand.Parameters("@Ic_PermitirOutrasSaida").Value = .IcPermitirOutrasSaida
            Else
                dbCommand.Parameters("@Ic_PermitirOutrasSaida").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirPerdaRouboOuDeterioracao) Then
                dbCommand.Parameters("@Ic_PermitirPerdaRouboOuDeterioracao").Value = .IcPermitirPerdaRouboOuDeterioracao
            Else
                dbCommand.Parameters("@Ic_PermitirPerdaRouboOuDeterioracao").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirReclamacaoGarantia) Then
                dbCommand.Parameters("@Ic_PermitirReclamacaoGarantia").Value = .IcPermitirReclamacaoGarantia
            Else
                dbCommand.Parameters("@Ic_PermitirReclamacaoGarantia").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirRemessaConserto) Then
                dbCommand.Parameters("@Ic_PermitirRemessaConserto").Value = .IcPermitirRemessaConserto
            Else
                dbCommand.Parameters("@Ic_PermitirRemessaConserto").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirTransferenciaEntreFiliais) Then
                dbCommand.Parameters("@Ic_PermitirTransferenciaEntreFiliais").Value = .IcPermitirTransferenciaEntreFiliais
            Else
                dbCommand.Parameters("@Ic_PermitirTransferenciaEntreFiliais").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirVendaAntecipada) Then
                dbCommand.Parameters("@Ic_PermitirVendaAntecipada").Value = .IcPermitirVendaAntecipada
            Else
                dbCommand.Parameters("@Ic_PermitirVendaAntecipada").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirVendaComercializacao) Then
                dbCommand.Parameters("@Ic_PermitirVendaComercializacao").Value = .IcPermitirVendaComercializacao
            Else
                dbCommand.Parameters("@Ic_PermitirVendaComercializacao").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirVendaImobilizado) Then
                dbCommand.Parameters("@Ic_PermitirVendaImobilizado").Value = .IcPermitirVendaImobilizado
            Else
                dbCommand.Parameters("@Ic_PermitirVendaImobilizado").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                dbCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                dbCommand.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcUtilizado) Then
                dbCommand.Parameters("@Ic_Utilizado").Value = .IcUtilizado
            Else
                dbCommand.Parameters("@Ic_Utilizado").Value = DBNull.Value
            End If

            ' No_LayOutNF, No_Sequencial, Tp_Emissao and Tp_Numeracao are Int parameters, so each
            ' value that is not DBNull must convert to an integer or execution fails.
            If Not IsDBNull(.NoLayOutNF) Then
                dbCommand.Parameters("@No_LayOutNF").Value = .NoLayOutNF
            Else
                dbCommand.Parameters("@No_LayOutNF").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoSequencial) Then
                dbCommand.Parameters("@No_Sequencial").Value = .NoSequencial
            Else
                dbCommand.Parameters("@No_Sequencial").Value = DBNull.Value
            End If

            If Not IsDBNull(.TpEmissao) Then
                dbCommand.Parameters("@Tp_Emissao").Value = .TpEmissao
            Else
                dbCommand.Parameters("@Tp_Emissao").Value = DBNull.Value
            End If

            If Not IsDBNull(.TpNumeracao) Then
                dbCommand.Parameters("@Tp_Numeracao").Value = .TpNumeracao
            Else
                dbCommand.Parameters("@Tp_Numeracao").Value = DBNull.Value
            End If

            Try

                ' The affected-row count is discarded, so a failed insert surfaces only as an
                ' exception.
                dbCommand.ExecuteNonQuery()

            Catch sqlException As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbCommand, sqlException), sqlException)

            Catch Exception As Exception
                Throw Exception

            End Try

        End With

    End Sub

#End Region

#Region " Alterar "

    ''' <summary>
    ''' Updates a TipoNF row from TipoNFBO using the same value mapping as _incluir, field for
    ''' field. The update text from TipoNFDALSQL receives every parameter, including the two codes,
    ''' and decides which row changes. When a field is added or removed, both methods, both helpers
    ''' and both SQL texts must change together.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
                         ByRef TipoNFBO As TipoNFBO) Implements ITipoNFDAL._alterar

        With TipoNFBO

            ' The update helper declares the same thirty parameters, in the same order, as the
            ' insert helper.
            Dim dbCommand As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

            ' Same 0-to-NULL rule as _incluir for both codes.
            If .CdPessoaUsuaria <> 0 Then
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If Not IsDBNull(.CdSubSerie) Then
                dbCommand.Parameters("@Cd_SubSerie").Value = .CdSubSerie
            Else
                dbCommand.Parameters("@Cd_SubSerie").Value = DBNull.Value
            End If

            If .CdTipoNF <> 0 Then
                dbCommand.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                dbCommand.Parameters("@Cd_TipoNF").Value = DBNull.Value
            End If

            If Not .DsModeloNF Is Nothing Then
                dbCommand.Parameters("@Ds_ModeloNF").Value = .DsModeloNF
            Else
                dbCommand.Parameters("@Ds_ModeloNF").Value = DBNull.Value
            End If

            ' Same double test as in _incluir: either DBNull or Nothing is sent as NULL.
            If Not IsDBNull(.DsSerie) AndAlso Not .DsSerie Is Nothing Then
                dbCommand.Parameters("@Ds_Serie").Value = .DsSerie
            Else
                dbCommand.Parameters("@Ds_Serie").Value = DBNull.Value
            End If

            If Not .DsTipoNF Is Nothing Then
                dbCommand.Parameters("@Ds_TipoNF").Value = .DsTipoNF
            Else
                dbCommand.Parameters("@Ds_TipoNF").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcDisponivelNaEntrada) Then
                dbCommand.Parameters("@Ic_DisponivelNaEntrada").Value = .IcDisponivelNaEntrada
            Else
                dbCommand.Parameters("@Ic_DisponivelNaEntrada").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcDisponivelNaSaida) Then
                dbCommand.Parameters("@Ic_DisponivelNaSaida").Value = .IcDisponivelNaSaida
            Else
                dbCommand.Parameters("@Ic_DisponivelNaSaida").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcObrigatorioDigPessoa) Then
                dbCommand.Parameters("@Ic_ObrigatorioDigPessoa").Value = .IcObrigatorioDigPessoa
            Else
                dbCommand.Parameters("@Ic_ObrigatorioDigPessoa").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirBonificacaoDoacaoBrinde) Then
                dbCommand.Parameters("@Ic_PermitirBonificacaoDoacaoBrinde").Value = .IcPermitirBonificacaoDoacaoBrinde
            Else
                dbCommand.Parameters("@Ic_PermitirBonificacaoDoacaoBrinde").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirCompra) Then
                dbCommand.Parameters("@Ic_PermitirCompra").Value = .IcPermitirCompra
            Else
                dbCommand.Parameters("@Ic_PermitirCompra").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirDevolucaoComodato) Then
                dbCommand.Parameters("@Ic_PermitirDevolucaoComodato").Value = .IcPermitirDevolucaoComodato
            Else
                dbCommand.Parameters("@Ic_PermitirDevolucaoComodato").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirDevolucaoCompra) Then
                dbCommand.Parameters("@Ic_PermitirDevolucaoCompra").Value = .IcPermitirDevolucaoCompra
            Else
                dbCommand.Parameters("@Ic_PermitirDevolucaoCompra").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirDevolucaoDemonstracao) Then
                dbCommand.Parameters("@Ic_PermitirDevolucaoDemonstracao").Value = .IcPermitirDevolucaoDemonstracao
            Else
                dbCommand.Parameters("@Ic_PermitirDevolucaoDemonstracao").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirDevolucaoGarantia) Then
                dbCommand.Parameters("@Ic_PermitirDevolucaoGarantia").Value = .IcPermitirDevolucaoGarantia
            Else
                dbCommand.Parameters("@Ic_PermitirDevolucaoGarantia").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirNotaDeCupom) Then
                dbCommand.Parameters("@Ic_PermitirNotaDeCupom").Value = .IcPermitirNotaDeCupom
            Else
                dbCommand.Parameters("@Ic_PermitirNotaDeCupom").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirOutrasSaida) Then
                dbCommand.Parameters("@Ic_PermitirOutrasSaida").Value = .IcPermitirOutrasSaida
            Else
                dbCommand.Parameters("@Ic_PermitirOutrasSaida").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirPerdaRouboOuDeterioracao) Then
                dbCommand.Parameters("@Ic_PermitirPerdaRouboOuDeterioracao").Value = .IcPermitirPerdaRouboOuDeterioracao
            Else
                dbCommand.Parameters("@Ic_PermitirPerdaRouboOuDeterioracao").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirReclamacaoGarantia) Then
                dbCommand.Parameters("@Ic_PermitirReclamacaoGarantia").Value = .IcPermitirReclamacaoGarantia
            Else
                dbCommand.Parameters("@Ic_PermitirReclamacaoGarantia").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirRemessaConserto) Then
                dbCommand.Parameters("@Ic_PermitirRemessaConserto").Value = .IcPermitirRemessaConserto
            Else
                dbCommand.Parameters("@Ic_PermitirRemessaConserto").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirTransferenciaEntreFiliais) Then
                dbCommand.Parameters("@Ic_PermitirTransferenciaEntreFiliais").Value = .IcPermitirTransferenciaEntreFiliais
            Else
                dbCommand.Parameters("@Ic_PermitirTransferenciaEntreFiliais").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirVendaAntecipada) Then
                dbCommand.Parameters("@Ic_PermitirVendaAntecipada").Value = .IcPermitirVendaAntecipada
            Else
                dbCommand.Parameters("@Ic_PermitirVendaAntecipada").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirVendaComercializacao) Then
                dbCommand.Parameters("@Ic_PermitirVendaComercializacao").Value = .IcPermitirVendaComercializacao
            Else
                dbCommand.Parameters("@Ic_PermitirVendaComercializacao").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcPermitirVendaImobilizado) Then
                dbCommand.Parameters("@Ic_PermitirVendaImobilizado").Value = .IcPermitirVendaImobilizado
            Else
                dbCommand.Parameters("@Ic_PermitirVendaImobilizado").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                dbCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                dbCommand.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcUtilizado) Then
                dbCommand.Parameters("@Ic_Utilizado").Value = .IcUtilizado
            Else
                dbCommand.Parameters("@Ic_Utilizado").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoLayOutNF) Then
                dbCommand.Parameters("@No_LayOutNF").Value = .NoLayOutNF
            Else
                dbCommand.Parameters("@No_LayOutNF").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoSequencial) Then
                dbCommand.Parameters("@No_Sequencial").Value = .NoSequencial
            Else
                dbCommand.Parameters("@No_Sequencial").Value = DBNull.Value
            End If

            If Not IsDBNull(.TpEmissao) Then
                dbCommand.Parameters("@Tp_Emissao").Value = .TpEmissao
            Else
                dbCommand.Parameters("@Tp_Emissao").Value = DBNull.Value
            End If

            If Not IsDBNull(.TpNumeracao) Then
                dbCommand.Parameters("@Tp_Numeracao").Value = .TpNumeracao
            Else
                dbCommand.Parameters("@Tp_Numeracao").Value = DBNull.Value
            End If

            Try
                ' The row count is not checked, so an update that matches no row returns normally.
                dbCommand.ExecuteNonQuery()

            Catch sqlException As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbCommand, sqlException), sqlException)

            Catch Exception As Exception
                Throw Exception

            End Try

        End With

    End Sub

#End Region

#Region " Excluir "

    ''' <summary>
    ''' Deletes the TipoNF identified by the two codes. Unlike insert and update, the codes are
    ''' always sent as given, so 0 is written as 0 rather than NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef CdTipoNF As Byte) Implements ITipoNFDAL._excluir

        ' The helper declares the two key parameters; their values are set on the next two lines.
        Dim dbCommand As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTipoNF)

        dbCommand.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        dbCommand.Parameters("@Cd_TipoNF").Value = CdTipoNF

        Try
            ' Deleting a row that is absent returns without error, since the row count is not
            ' read.
            dbCommand.ExecuteNonQuery()

        Catch sqlException As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbCommand, sqlException), sqlException)

        Catch Exception As Exception
            Throw Exception

        End Try

    End Sub

#End Region

#Region " Existe "

    ''' <summary>
    ''' Reports whether the lookup from _existeSQLSelect yields a value. ExecuteScalar returns the
    ''' first column of the first row, or Nothing when there is no row. Uses the same
    ''' optional-parameter rule as _consultar, so a code of 0 adds no parameter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef CdTipoNF As Byte) As Boolean Implements ITipoNFDAL._existe

        Dim strSql As String = TipoNFDALSQL._existeSQLSelect(CdPessoaUsuaria, CdTipoNF)

        Dim dbCommand As New SqlClient.SqlCommand(strSql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With dbCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> 0 Then
            With dbCommand
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        ' Declared as String, so the scalar is converted to text before the comparison. A numeric
        ' 1 becomes "1" and counts as existing.
        Dim varRetorno As String

        Try
            varRetorno = dbCommand.ExecuteScalar

            ' In Visual Basic, a String holding Nothing compares equal to String.Empty. So no row
            ' gives False, and an empty-string column also gives False.
            If varRetorno <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch sqlException As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbCommand, sqlException), sqlException)

        Catch Exception As Exception
            Throw Exception

        End Try

    End Function

#End Region

#Region " ConsultarIdentificador "

    ''' <summary>
    ''' Runs the parameterless scalar query from _consultarSQLSelectIdentificador and returns its
    ''' result converted to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoNFDAL._consultarIdentificador

        Dim strSql As String = TipoNFDALSQL._consultarSQLSelectIdentificador()

        Dim dbCommand As New SqlClient.SqlCommand(strSql, BDados.Conexao)
        Try

            ' If the query yields no row, the scalar is Nothing, which converts to 0 for the
            ' Integer return.
            Return dbCommand.ExecuteScalar

        Catch sqlException As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbCommand, sqlException), sqlException)

        Catch Exception As Exception
            Throw Exception

        End Try

    End Function

#End Region

#Region " CheckSUM "

    ''' <summary>
    ''' Returns the scalar from _obterNoCheckSumSQLSelect for the given codes as an Integer. Uses
    ''' the same optional-parameter rule as _consultar: a code of 0 adds no parameter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                          ByRef CdPessoaUsuaria As Integer, _
                          ByRef CdTipoNF As Byte) As Integer Implements ITipoNFDAL._obterNoCheckSum

        Dim strSql As String = TipoNFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoNF)

        Dim dbCommand As New SqlClient.SqlCommand(strSql, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With dbCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdTipoNF <> 0 Then
            With dbCommand
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        Try
            ' A NULL column value returns 0. Otherwise the query runs a second time and that
            ' result is returned. With no row at all, the scalar is Nothing, which is not DBNull,
            ' so the second call's Nothing converts to 0 as well.
            If IsDBNull(dbCommand.ExecuteScalar) Then
                Return 0
            Else
                Return dbCommand.ExecuteScalar
            End If

        Catch sqlException As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbCommand, sqlException), sqlException)

        Catch Exception As Exception
            Throw Exception

        End Try

    End Function

#Region " AtualizarCheckSumDeRegistroPAF "

    ''' <summary>
    ''' Runs the row-level checksum update for the TipoNF keyed by the object's two codes. Only
    ''' CdPessoaUsuaria and CdTipoNF are read from TipoNFBO, so other fields have no effect. It
    ''' pairs with _validarCheckSumDeRegistroPAF, which takes the same object and the same two
    ''' parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                                ByRef TipoNFBO As TipoNFBO) Implements ITipoNFDAL._atualizarCheckSumDeRegistroPAF

        With TipoNFBO

            ' The helper supplies the text _selectUpDateCheckSumDeRegistroPAFSQL with both key
            ' parameters declared but empty.
            Dim dbCommand As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

            ' Same 0-to-NULL rule as in the insert for both codes.
            If .CdPessoaUsuaria <> 0 Then
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .CdTipoNF <> 0 Then
                dbCommand.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                dbCommand.Parameters("@Cd_TipoNF").Value = DBNull.Value
            End If

            Try
                dbCommand.ExecuteNonQuery()

            Catch sqlException As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbCommand, sqlException), sqlException)

            Catch Exception As Exception
                Throw Exception

            End Try

        End With

    End Sub

#End Region

#Region " AtualizarCheckSumDeTabelaPAF "

    ''' <summary>
    ''' Runs the table-level checksum update with no parameters; the whole statement comes from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoNFDAL._atualizarCheckSumDeTabelaPAF

        Dim dbCommand As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            ' Nothing is returned. A failure surfaces only as an ExecuteSqlException or the
            ' original exception.
            dbCommand.ExecuteNonQuery()

        Catch sqlException As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbCommand, sqlException), sqlException)

        Catch Exception As Exception
            Throw Exception

        End Try

    End Sub

#End Region

#Region " ValidarCheckSumDeTabelaPAF "

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. For example, a result of 0
    ''' gives True and 5 gives False. ExecuteScalar returns Object, which is compared to 0 with
    ''' Visual Basic's late-bound rules, so a numeric result is compared by value.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoNFDAL._validarCheckSumDeTabelaPAF

        ' The text is a fixed value that takes no arguments, so no parameters are attached.
        Dim strSql As String = TipoNFDALSQL._selectValidarCheckSumDeTabelaPAFSQL

        Dim dbCommand As New SqlClient.SqlCommand(strSql, BDados.Conexao)

        ' Starts as False, so any nonzero result leaves it False.
        Dim varRetorno As Boolean = False

        Try
            If dbCommand.ExecuteScalar = 0 Then
                varRetorno = True
            End If

            Return varRetorno

        Catch sqlException As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbCommand, sqlException), sqlException)

        Catch Exception As Exception
            Throw Exception

        End Try

    End Function

#End Region

#Region " ValidarCheckSumDeRegistroPAF "

    ''' <summary>
    ''' Row-level counterpart of _validarCheckSumDeTabelaPAF. It uses the same rule, where a scalar
    ''' of 0 means True, for the row keyed by the object's two codes.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                                   ByRef TipoNFBO As TipoNFBO) As Boolean Implements ITipoNFDAL._validarCheckSumDeRegistroPAF

        Dim strSql As String = TipoNFDALSQL._selectValidarCheckSumDeRegistroPAFSQL

        Dim dbCommand As New SqlClient.SqlCommand(strSql, BDados.Conexao)

        With TipoNFBO

            ' Unlike the other query methods, this one declares both parameters unconditionally.
            ' The SQL text is a fixed value not built from the codes, so it always references both
            ' parameters, and a code of 0 is sent as NULL.
            dbCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            dbCommand.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")

            If .CdPessoaUsuaria <> 0 Then
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .CdTipoNF <> 0 Then
                dbCommand.Parameters("@Cd_TipoNF").Value = .CdTipoNF
            Else
                dbCommand.Parameters("@Cd_TipoNF").Value = DBNull.Value
            End If

            ' A Boolean local starts as False, so a nonzero scalar returns False.
            Dim varRetorno As Boolean

            Try
                If dbCommand.ExecuteScalar = 0 Then
                    varRetorno = True
                End If

                Return varRetorno

            Catch sqlException As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbCommand, sqlException), sqlException)

            Catch Exception As Exception
                Throw Exception

            End Try

        End With

    End Function

#End Region

#End Region

#Region " Funções Privadas "

#Region " _consultarComandoIncluir "

    ''' <summary>
    ''' Builds the insert command with all thirty parameters declared and no values; _incluir fills
    ''' every one before executing. This list, the names used in _incluir and the insert text must
    ''' agree. A name set in _incluir but missing here throws when indexed, and one declared here
    ''' but left without a value is rejected by the server.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strSql As String = TipoNFDALSQL._consultarSQLInsert

        Dim dbCommand As New SqlClient.SqlCommand(strSql, conexao)

        With dbCommand
            ' The fourth argument is the source column name. This class assigns each Value
            ' directly rather than reading from a DataRow.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_SubSerie", SqlDbType.Int, 10, "Cd_SubSerie")
            .Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
            ' Variable-length strings declare a size: Ds_ModeloNF 2, Ds_Serie 3 and Ds_TipoNF 30
            ' characters. SqlClient sends at most that many characters of a longer value.
            .Parameters.Add("@Ds_ModeloNF", SqlDbType.VarChar, 2, "Ds_ModeloNF")
            .Parameters.Add("@Ds_Serie", SqlDbType.VarChar, 3, "Ds_Serie")
            .Parameters.Add("@Ds_TipoNF", SqlDbType.VarChar, 30, "Ds_TipoNF")
            ' Each flag is declared as a Bit parameter.
            .Parameters.Add("@Ic_DisponivelNaEntrada", SqlDbType.Bit, 6, "Ic_DisponivelNaEntrada")
            .Parameters.Add("@Ic_DisponivelNaSaida", SqlDbType.Bit, 6, "Ic_DisponivelNaSaida")
            .Parameters.Add("@Ic_ObrigatorioDigPessoa", SqlDbType.Bit, 6, "Ic_ObrigatorioDigPessoa")
            .Parameters.Add("@Ic_PermitirBonificacaoDoacaoBrinde", SqlDbType.Bit, 6, "Ic_PermitirBonificacaoDoacaoBrinde")
            .Parameters.Add("@Ic_PermitirCompra", SqlDbType.Bit, 6, "Ic_PermitirCompra")
            .Parameters.Add("@Ic_PermitirDevolucaoComodato", SqlDbType.Bit, 6, "Ic_PermitirDevolucaoComodato")
            .Parameters.Add("@Ic_PermitirDevolucaoCompra", SqlDbType.Bit, 6, "Ic_PermitirDevolucaoCompra")
            .Parameters.Add("@Ic_PermitirDevolucaoDemonstracao", SqlDbType.Bit, 6, "Ic_PermitirDevolucaoDemonstracao")
            .Parameters.Add("@Ic_PermitirDevolucaoGarantia", SqlDbType.Bit, 6, "Ic_PermitirDevolucaoGarantia")
            .Parameters.Add("@Ic_PermitirNotaDeCupom", SqlDbType.Bit, 6, "Ic_PermitirNotaDeCupom")
            .Parameters.Add("@Ic_PermitirOutrasSaida", SqlDbType.Bit, 6, "Ic_PermitirOutrasSaida")
            .Parameters.Add("@Ic_PermitirPerdaRouboOuDeterioracao", SqlDbType.Bit, 6, "Ic_PermitirPerdaRouboOuDeterioracao")
            .Parameters.Add("@Ic_PermitirReclamacaoGarantia", SqlDbType.Bit, 6, "Ic_PermitirReclamacaoGarantia")
            .Parameters.Add("@Ic_PermitirRemessaConserto", SqlDbType.Bit, 6, "Ic_PermitirRemessaConserto")
            .Parameters.Add("@Ic_PermitirTransferenciaEntreFiliais", SqlDbType.Bit, 6, "Ic_PermitirTransferenciaEntreFiliais")
            .Parameters.Add("@Ic_PermitirVendaAntecipada", SqlDbType.Bit, 6, "Ic_PermitirVendaAntecipada")
            .Parameters.Add("@Ic_PermitirVendaComercializacao", SqlDbType.Bit, 6, "Ic_PermitirVendaComercializacao")
            .Parameters.Add("@Ic_PermitirVendaImobilizado", SqlDbType.Bit, 6, "Ic_PermitirVendaImobilizado")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Ic_Utilizado", SqlDbType.Bit, 6, "Ic_Utilizado")
            ' Layout and sequence numbers and the two type codes are Int parameters.
            .Parameters.Add("@No_LayOutNF", SqlDbType.Int, 10, "No_LayOutNF")
            .Parameters.Add("@No_Sequencial", SqlDbType.Int, 10, "No_Sequencial")
            .Parameters.Add("@Tp_Emissao", SqlDbType.Int, 10, "Tp_Emissao")
            .Parameters.Add("@Tp_Numeracao", SqlDbType.Int, 10, "Tp_Numeracao")
        End With

        Return dbCommand

    End Function

#End Region

#Region " _consultarComandoAtualizar "

    ''' <summary>
    ''' Builds the update command with the same thirty parameters, in the same order, as the insert
    ''' helper. Only the SQL text differs, so a new field must be added to both helpers.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strSql As String = TipoNFDALSQL._consultarSQLUpdate

        Dim dbCommand As New SqlClient.SqlCommand(strSql, conexao)

        With dbCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_SubSerie", SqlDbType.Int, 10, "Cd_SubSerie")
            .Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
            .Parameters.Add("@Ds_ModeloNF", SqlDbType.VarChar, 2, "Ds_ModeloNF")
            .Parameters.Add("@Ds_Serie", SqlDbType.VarChar, 3, "Ds_Serie")
            .Parameters.Add("@Ds_TipoNF", SqlDbType.VarChar, 30, "Ds_TipoNF")
            .Parameters.Add("@Ic_DisponivelNaEntrada", SqlDbType.Bit, 6, "Ic_DisponivelNaEntrada")
            .Parameters.Add("@Ic_DisponivelNaSaida", SqlDbType.Bit, 6, "Ic_DisponivelNaSaida")
            .Parameters.Add("@Ic_ObrigatorioDigPessoa", SqlDbType.Bit, 6, "Ic_ObrigatorioDigPessoa")
            .Parameters.Add("@Ic_PermitirBonificacaoDoacaoBrinde", SqlDbType.Bit, 6, "Ic_PermitirBonificacaoDoacaoBrinde")
            .Parameters.Add("@Ic_PermitirCompra", SqlDbType.Bit, 6, "Ic_PermitirCompra")
            .Parameters.Add("@Ic_PermitirDevolucaoComodato", SqlDbType.Bit, 6, "Ic_PermitirDevolucaoComodato")
            .Parameters.Add("@Ic_PermitirDevolucaoCompra", SqlDbType.Bit, 6, "Ic_PermitirDevolucaoCompra")
            .Parameters.Add("@Ic_PermitirDevolucaoDemonstracao", SqlDbType.Bit, 6, "Ic_PermitirDevolucaoDemonstracao")
            .Parameters.Add("@Ic_PermitirDevolucaoGarantia", SqlDbType.Bit, 6, "Ic_PermitirDevolucaoGarantia")
            .Parameters.Add("@Ic_PermitirNotaDeCupom", SqlDbType.Bit, 6, "Ic_PermitirNotaDeCupom")
            .Parameters.Add("@Ic_PermitirOutrasSaida", SqlDbType.Bit, 6, "Ic_PermitirOutrasSaida")
            .Parameters.Add("@Ic_PermitirPerdaRouboOuDeterioracao", SqlDbType.Bit, 6, "Ic_PermitirPerdaRouboOuDeterioracao")
            .Parameters.Add("@Ic_PermitirReclamacaoGarantia", SqlDbType.Bit, 6, "Ic_PermitirReclamacaoGarantia")
            .Parameters.Add("@Ic_PermitirRemessaConserto", SqlDbType.Bit, 6, "Ic_PermitirRemessaConserto")
            .Parameters.Add("@Ic_PermitirTransferenciaEntreFiliais", SqlDbType.Bit, 6, "Ic_PermitirTransferenciaEntreFiliais")
            .Parameters.Add("@Ic_PermitirVendaAntecipada", SqlDbType.Bit, 6, "Ic_PermitirVendaAntecipada")
            .Parameters.Add("@Ic_PermitirVendaComercializacao", SqlDbType.Bit, 6, "Ic_PermitirVendaComercializacao")
            .Parameters.Add("@Ic_PermitirVendaImobilizado", SqlDbType.Bit, 6, "Ic_PermitirVendaImobilizado")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Ic_Utilizado", SqlDbType.Bit, 6, "Ic_Utilizado")
            .Parameters.Add("@No_LayOutNF", SqlDbType.Int, 10, "No_LayOutNF")
            .Parameters.Add("@No_Sequencial", SqlDbType.Int, 10, "No_Sequencial")
            .Parameters.Add("@Tp_Emissao", SqlDbType.Int, 10, "Tp_Emissao")
            .Parameters.Add("@Tp_Numeracao", SqlDbType.Int, 10, "Tp_Numeracao")
        End With

        Return dbCommand

    End Function

#End Region

#Region " _consultarComandoExcluir "

    ''' <summary>
    ''' Builds the delete command with only the two key parameters declared. _excluir sets their
    ''' values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte) As System.Data.Common.DbCommand

        Dim strSql As String = TipoNFDALSQL._consultarSQLDelete

        Dim dbCommand As New SqlClient.SqlCommand(strSql, conexao)

        With dbCommand
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
        End With

        Return dbCommand

    End Function

#End Region


#Region " _obterComandoCheckSumDeRegistroPAF "

    ''' <summary>
    ''' Builds the row-checksum update command with the two key parameters, which
    ''' _atualizarCheckSumDeRegistroPAF fills from the object.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strSql As String = TipoNFDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        Dim dbCommand As New SqlClient.SqlCommand(strSql, conexao)

        With dbCommand

            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")

        End With

        Return dbCommand

    End Function

#End Region

#Region " _obterComandoAtualizarCheckSumDeTabelaPAF "

    ''' <summary>
    ''' Builds the table-checksum update command. Its text takes no parameters, so none are
    ''' declared.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim strSql As String = TipoNFDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        Dim dbCommand As New SqlClient.SqlCommand(strSql, conexao)

        Return dbCommand

    End Function

#End Region

#End Region


End Class
