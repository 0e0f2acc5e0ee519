' Reads and writes sale rows in a Firebird database for IVenda callers. Each write follows the
' same path: a private factory gets SQL text from VendaDALSQLFirebird and declares every named
' parameter. The calling method then fills those parameters from its arguments or from a
' VendaIntegracaoVO, attaches the caller's transaction, runs the statement and disposes the
' command. The query instead binds only the filters that were supplied and hands back an open
' FbDataReader. The connection, the transaction and the returned reader all belong to the caller,
' which must open the connection first, and later commit or roll back and close the reader.
Imports BriviLio.Valor.Comum.Conversor
Imports FirebirdSql.Data.FirebirdClient

''' <summary>
''' All members are Private and implement IVenda, so they can only be reached through an IVenda
''' reference; a caller holding a VendaDALFirebird variable must cast it to IVenda first.
''' </summary>
Public Class VendaDALFirebird
    Implements IVenda

    ''' <summary>
    ''' Builds the query text from the filter values, binds those same values as parameters and runs
    ''' it, returning a reader positioned before the first row. The caller must keep Conexao open
    ''' and close the reader when done. CdTipoKardex is passed only to _consultarSQL and is never
    ''' bound as a parameter here.
    ''' </summary>
    Private Function [_consultar](ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, CdTipoKardex As Integer) As FirebirdSql.Data.FirebirdClient.FbDataReader Implements IVenda._consultar
        'Monta Sql
        Dim SQL As String = VendaDALSQLFirebird._consultarSQL(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, CdTipoKardex)

        'Monta o comando
        Dim FbCommand = New FirebirdSql.Data.FirebirdClient.FbCommand(SQL, Conexao)

        ' A filter is bound only when it differs from its type's default, so 0 means no filter.
        ' For example, CdPessoaUsuaria = 0 adds no @CdPessoaUsuaria parameter, while 57 adds one
        ' with the value 57.
        If [CdPessoaUsuaria] <> Nothing Then
            With FbCommand
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = [CdPessoaUsuaria]
            End With
        End If
        ' For a Date, comparing with Nothing means comparing with Date.MinValue. An unset
        ' DtEmissao therefore binds nothing, and any other value is bound as it is, time of day
        ' included.
        If [DtEmissao] <> Nothing Then
            With FbCommand
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = [DtEmissao]
            End With
        End If
        ' The same rule holds for the coupon number: a search for coupon 0 is impossible, because
        ' 0 cannot be told apart from leaving the filter out.
        If [NoCupomFiscal] <> Nothing Then
            With FbCommand
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = [NoCupomFiscal]
            End With
        End If
        ' NoImpressora is a Byte, so it ranges from 0 to 255, and 0 again means no filter; printer
        ' 0 can never be selected by this method.
        If [NoImpressora] <> Nothing Then
            With FbCommand
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = [NoImpressora]
            End With
        End If

        Try
            'Chama o DataReader
            Dim _ClstVendaDataReader As FirebirdSql.Data.FirebirdClient.FbDataReader
            ' The statement runs on Conexao, which must already be open; nothing in this method
            ' opens it.
            _ClstVendaDataReader = FbCommand.ExecuteReader

            ' The command is not disposed here, so the reader stays usable; closing the reader is
            ' the caller's job.
            Return _ClstVendaDataReader
        Catch SQLex As SqlClient.SqlException
            ' A SqlClient.SqlException is wrapped in an ExecuteSqlException whose message merges
            ' the command text with the parameter values, and the original stays as the inner
            ' exception; any other exception is rethrown as it is.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(FbCommand, SQLex), SQLex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one sale row from VendaIntegracaoVO inside FbTransacao. The command comes fully
    ''' declared from _consultarComandoIncluir, so this method only assigns values; the row becomes
    ''' permanent only when the caller commits the transaction.
    ''' </summary>
    Private Sub _incluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef VendaIntegracaoVO As Comum.VendaIntegracaoVO) Implements IVenda._incluir

        'Monta o comando
        Dim cmd As FbCommand = _consultarComandoIncluir(Conexao)

        ' Each field is copied into its parameter unless it equals Nothing, in which case DBNull
        ' is sent. Under VB comparison rules, that makes the default of the field's type count as
        ' missing: 0 for a number, an empty string for a String. For example, NroCupom = 0 is
        ' stored as null, not 0.
        With VendaIntegracaoVO

            'Seta os dados
            If .CodVendas <> Nothing Then cmd.Parameters("@CODVENDAS").Value = .CodVendas Else cmd.Parameters("@CODVENDAS").Value = Convert.DBNull
            If .NroPedido <> Nothing Then cmd.Parameters("@NROPEDIDO").Value = .NroPedido Else cmd.Parameters("@NROPEDIDO").Value = Convert.DBNull
            If .NroSerie <> Nothing Then cmd.Parameters("@NROSERIE").Value = .NroSerie Else cmd.Parameters("@NROSERIE").Value = Convert.DBNull
            If .NroCupom <> Nothing Then cmd.Parameters("@NROCUPOM").Value = .NroCupom Else cmd.Parameters("@NROCUPOM").Value = Convert.DBNull
            If .CodProduto <> Nothing Then cmd.Parameters("@CODPRODUTO").Value = .CodProduto Else cmd.Parameters("@CODPRODUTO").Value = Convert.DBNull
            If .IdEmpresa <> Nothing Then cmd.Parameters("@IDEMPRESA").Value = .IdEmpresa Else cmd.Parameters("@IDEMPRESA").Value = Convert.DBNull
            If .VrCusto <> Nothing Then cmd.Parameters("@VRCUSTO").Value = .VrCusto Else cmd.Parameters("@VRCUSTO").Value = Convert.DBNull
            ' If VrVenda and QtDe hold numbers, a price or quantity of 0 reaches the database as
            ' null rather than 0.
            If .VrVenda <> Nothing Then cmd.Parameters("@VRVENDA").Value = .VrVenda Else cmd.Parameters("@VRVENDA").Value = Convert.DBNull
            If .QtDe <> Nothing Then cmd.Parameters("@QTDE").Value = .QtDe Else cmd.Parameters("@QTDE").Value = Convert.DBNull
            ' Only Promocao, Descricao and Razao are trimmed. A string of spaces is not equal to
            ' Nothing, so it passes the check and is stored as an empty string, while an empty
            ' string is stored as null. For example, "  A " becomes "A" and "   " becomes "".
            If .Promocao <> Nothing Then cmd.Parameters("@PROMOCAO").Value = .Promocao.Trim Else cmd.Parameters("@PROMOCAO").Value = Convert.DBNull
            If .Descricao <> Nothing Then cmd.Parameters("@DESCRICAO").Value = .Descricao.Trim Else cmd.Parameters("@DESCRICAO").Value = Convert.DBNull
            If .Unidade <> Nothing Then cmd.Parameters("@UNIDADE").Value = .Unidade Else cmd.Parameters("@UNIDADE").Value = Convert.DBNull
            If .Aliquota <> Nothing Then cmd.Parameters("@ALIQUOTA").Value = .Aliquota Else cmd.Parameters("@ALIQUOTA").Value = Convert.DBNull
            ' An unset DtVenda equals Date.MinValue and becomes null; any other value is sent with
            ' its time of day.
            If .DtVenda <> Nothing Then cmd.Parameters("@DTVENDA").Value = .DtVenda Else cmd.Parameters("@DTVENDA").Value = Convert.DBNull
            If .Operador <> Nothing Then cmd.Parameters("@OPERADOR").Value = .Operador Else cmd.Parameters("@OPERADOR").Value = Convert.DBNull
            If .NroItem <> Nothing Then cmd.Parameters("@NROITEM").Value = .NroItem Else cmd.Parameters("@NROITEM").Value = Convert.DBNull
            If .CodDpto <> Nothing Then cmd.Parameters("@CODDPTO").Value = .CodDpto Else cmd.Parameters("@CODDPTO").Value = Convert.DBNull
            If .CodGrupo <> Nothing Then cmd.Parameters("@CODGRUPO").Value = .CodGrupo Else cmd.Parameters("@CODGRUPO").Value = Convert.DBNull
            If .CodSubGrupo <> Nothing Then cmd.Parameters("@CODSUBGRUPO").Value = .CodSubGrupo Else cmd.Parameters("@CODSUBGRUPO").Value = Convert.DBNull
            If .Comissao <> Nothing Then cmd.Parameters("@COMISSAO").Value = .Comissao Else cmd.Parameters("@COMISSAO").Value = Convert.DBNull
            If .CodVendedor <> Nothing Then cmd.Parameters("@CODVENDEDOR").Value = .CodVendedor Else cmd.Parameters("@CODVENDEDOR").Value = Convert.DBNull
            If .DescAcre <> Nothing Then cmd.Parameters("@DESC_ACRE").Value = .DescAcre Else cmd.Parameters("@DESC_ACRE").Value = Convert.DBNull
            If .Pis <> Nothing Then cmd.Parameters("@PIS").Value = .Pis Else cmd.Parameters("@PIS").Value = Convert.DBNull
            ' CodParceiro is tested with IsDBNull instead of Nothing, so only a DBNull value leads
            ' to null here; a 0 or a Nothing value is assigned to the parameter unchanged.
            If Not IsDBNull(.CodParceiro) Then cmd.Parameters("@CODPARCEIRO").Value = .CodParceiro Else cmd.Parameters("@CODPARCEIRO").Value = Convert.DBNull
            If .State <> Nothing Then cmd.Parameters("@STATE").Value = .State Else cmd.Parameters("@STATE").Value = Convert.DBNull
            If .Ccf <> Nothing Then cmd.Parameters("@CCF").Value = .Ccf Else cmd.Parameters("@CCF").Value = Convert.DBNull
            If .Cancelado <> Nothing Then cmd.Parameters("@CANCELADO").Value = .Cancelado Else cmd.Parameters("@CANCELADO").Value = Convert.DBNull
            If .TipoCanc <> Nothing Then cmd.Parameters("@TIPOCANC").Value = .TipoCanc Else cmd.Parameters("@TIPOCANC").Value = Convert.DBNull
            If .Razao <> Nothing Then cmd.Parameters("@RAZAO").Value = .Razao.Trim Else cmd.Parameters("@RAZAO").Value = Convert.DBNull
            If .IdPisCofins <> Nothing Then cmd.Parameters("@IDPISCOFINS").Value = .IdPisCofins Else cmd.Parameters("@IDPISCOFINS").Value = Convert.DBNull
            If .MargemComissao <> Nothing Then cmd.Parameters("@MARGEM_COMISSAO").Value = .MargemComissao Else cmd.Parameters("@MARGEM_COMISSAO").Value = Convert.DBNull
            If .QtDelibAmbev <> Nothing Then cmd.Parameters("@QTDELIBAMBEV").Value = .QtDelibAmbev Else cmd.Parameters("@QTDELIBAMBEV").Value = Convert.DBNull
            If .DesclibAmbev <> Nothing Then cmd.Parameters("@DESCLIBAMBEV").Value = .DesclibAmbev Else cmd.Parameters("@DESCLIBAMBEV").Value = Convert.DBNull
            If .CnpjCpf <> Nothing Then cmd.Parameters("@CNPJ_CPF").Value = .CnpjCpf Else cmd.Parameters("@CNPJ_CPF").Value = Convert.DBNull
            If .NroComanda <> Nothing Then cmd.Parameters("@NROCOMANDA").Value = .NroComanda Else cmd.Parameters("@NROCOMANDA").Value = Convert.DBNull
            If .VrCustoRep <> Nothing Then cmd.Parameters("@VRCUSTOREP").Value = .VrCustoRep Else cmd.Parameters("@VRCUSTOREP").Value = Convert.DBNull
            If .IAT <> Nothing Then cmd.Parameters("@IAT").Value = .IAT Else cmd.Parameters("@IAT").Value = Convert.DBNull
            If .DescAcreMedio <> Nothing Then cmd.Parameters("@DESC_ACRE_MEDIO").Value = .DescAcreMedio Else cmd.Parameters("@DESC_ACRE_MEDIO").Value = Convert.DBNull
            If .DescAcreItem <> Nothing Then cmd.Parameters("@DESC_ACRE_ITEM").Value = .DescAcreItem Else cmd.Parameters("@DESC_ACRE_ITEM").Value = Convert.DBNull
            If .VendaNFC <> Nothing Then cmd.Parameters("@VENDA_NFC").Value = .VendaNFC Else cmd.Parameters("@VENDA_NFC").Value = Convert.DBNull
            If .Chave <> Nothing Then cmd.Parameters("@CHAVE").Value = .Chave Else cmd.Parameters("@CHAVE").Value = Convert.DBNull

        End With

        'Executa a instrução SQL
        Try
            ' Attaching the caller's transaction makes the insert part of that unit of work;
            ' FbTransacao must belong to the same connection the command was built on.
            cmd.Transaction = FbTransacao
            cmd.ExecuteNonQuery()

        Catch FbEx As FbException
            ' Provider errors are wrapped with the SQL and the parameter values merged into the
            ' message, which shows the exact row that failed; the FbException stays available as
            ' the inner exception.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, FbEx), FbEx)
        Catch ex As Exception
            Throw ex
        Finally
            ' Each call builds a fresh command, so it is disposed here whether the insert
            ' succeeded or failed; the connection and the transaction are left untouched for the
            ' caller.
            cmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Updates a sale row using the same field-to-parameter rules as _incluir, including null for
    ''' default values, trimming of the three text fields and the IsDBNull test for CodParceiro. The
    ''' two assignment blocks are identical, field by field.
    ''' </summary>
    Private Sub _alterar(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef VendaIntegracaoVO As Comum.VendaIntegracaoVO) Implements IVenda._alterar

        'Monta o comando
        Dim cmd As FbCommand = _consultarComandoAtualizar(Conexao)

        ' As in _incluir, a field equal to its type's default is sent as DBNull. An update
        ' therefore cannot set a column to 0 or to an empty string; it writes null instead.
        With VendaIntegracaoVO

            'Seta os dados
            If .CodVendas <> Nothing Then cmd.Parameters("@CODVENDAS").Value = .CodVendas Else cmd.Parameters("@CODVENDAS").Value = Convert.DBNull
            If .NroPedido <> Nothing Then cmd.Parameters("@NROPEDIDO").Value = .NroPedido Else cmd.Parameters("@NROPEDIDO").Value = Convert.DBNull
            If .NroSerie <> Nothing Then cmd.Parameters("@NROSERIE").Value = .NroSerie Else cmd.Parameters("@NROSERIE").Value = Convert.DBNull
            If .NroCupom <> Nothing Then cmd.Parameters("@NROCUPOM").Value = .NroCupom Else cmd.Parameters("@NROCUPOM").Value = Convert.DBNull
            If .CodProduto <> Nothing Then cmd.Parameters("@CODPRODUTO").Value = .CodProduto Else cmd.Parameters("@CODPRODUTO").Value = Convert.DBNull
            If .IdEmpresa <> Nothing Then cmd.Parameters("@IDEMPRESA").Value = .IdEmpresa Else cmd.Parameters("@IDEMPRESA").Value = Convert.DBNull
            If .VrCusto <> Nothing Then cmd.Parameters("@VRCUSTO").Value = .VrCusto Else cmd.Parameters("@VRCUSTO").Value = Convert.DBNull
            If .VrVenda <> Nothing Then cmd.Parameters("@VRVENDA").Value = .VrVenda Else cmd.Parameters("@VRVENDA").Value = Convert.DBNull
            If .QtDe <> Nothing Then cmd.Parameters("@QTDE").Value = .QtDe Else cmd.Parameters("@QTDE").Value = Convert.DBNull
            ' Trimming matches _incluir: a whitespace-only Promocao becomes an empty string, while
            ' an empty one becomes null.
            If .Promocao <> Nothing Then cmd.Parameters("@PROMOCAO").Value = .Promocao.Trim Else cmd.Parameters("@PROMOCAO").Value = Convert.DBNull
            If .Descricao <> Nothing Then cmd.Parameters("@DESCRICAO").Value = .Descricao.Trim Else cmd.Parameters("@DESCRICAO").Value = Convert.DBNull
            If .Unidade <> Nothing Then cmd.Parameters("@UNIDADE").Value = .Unidade Else cmd.Parameters("@UNIDADE").Value = Convert.DBNull
            If .Aliquota <> Nothing Then cmd.Parameters("@ALIQUOTA").Value = .Aliquota Else cmd.Parameters("@ALIQUOTA").Value = Convert.DBNull
            If .DtVenda <> Nothing Then cmd.Parameters("@DTVENDA").Value = .DtVenda Else cmd.Parameters("@DTVENDA").Value = Convert.DBNull
            If .Operador <> Nothing Then cmd.Parameters("@OPERADOR").Value = .Operador Else cmd.Parameters("@OPERADOR").Value = Convert.DBNull
            If .NroItem <> Nothing Then cmd.Parameters("@NROITEM").Value = .NroItem Else cmd.Parameters("@NROITEM").Value = Convert.DBNull
            If .CodDpto <> Nothing Then cmd.Parameters("@CODDPTO").Value = .CodDpto Else cmd.Parameters("@CODDPTO").Value = Convert.DBNull
            If .CodGrupo <> Nothing Then cmd.Parameters("@CODGRUPO").Value = .CodGrupo Else cmd.Parameters("@CODGRUPO").Value = Convert.DBNull
            If .CodSubGrupo <> Nothing Then cmd.Parameters("@CODSUBGRUPO").Value = .CodSubGrupo Else cmd.Parameters("@CODSUBGRUPO").Value = Convert.DBNull
            If .Comissao <> Nothing Then cmd.Parameters("@COMISSAO").Value = .Comissao Else cmd.Parameters("@COMISSAO").Value = Convert.DBNull
            If .CodVendedor <> Nothing Then cmd.Parameters("@CODVENDEDOR").Value = .CodVendedor Else cmd.Parameters("@CODVENDEDOR").Value = Convert.DBNull
            If .DescAcre <> Nothing Then cmd.Parameters("@DESC_ACRE").Value = .DescAcre Else cmd.Parameters("@DESC_ACRE").Value = Convert.DBNull
            If .Pis <> Nothing Then cmd.Parameters("@PIS").Value = .Pis Else cmd.Parameters("@PIS").Value = Convert.DBNull
            ' This is the same IsDBNull test as in _incluir: only DBNull becomes null for
            ' CodParceiro.
            If Not IsDBNull(.CodParceiro) Then cmd.Parameters("@CODPARCEIRO").Value = .CodParceiro Else cmd.Parameters("@CODPARCEIRO").Value = Convert.DBNull
            If .State <> Nothing Then cmd.Parameters("@STATE").Value = .State Else cmd.Parameters("@STATE").Value = Convert.DBNull
            If .Ccf <> Nothing Then cmd.Parameters("@CCF").Value = .Ccf Else cmd.Parameters("@CCF").Value = Convert.DBNull
            If .Cancelado <> Nothing Then cmd.Parameters("@CANCELADO").Value = .Cancelado Else cmd.Parameters("@CANCELADO").Value = Convert.DBNull
            If .TipoCanc <> Nothing Then cmd.Parameters("@TIPOCANC").Value = .TipoCanc Else cmd.Parameters("@TIPOCANC").Value = Convert.DBNull
            If .Razao <> Nothing Then cmd.Parameters("@RAZAO").Value = .Razao.Trim Else cmd.Parameters("@RAZAO").Value = Convert.DBNull
            If .IdPisCofins <> Nothing Then cmd.Parameters("@IDPISCOFINS").Value = .IdPisCofins Else cmd.Parameters("@IDPISCOFINS").Value = Convert.DBNull
            If .MargemComissao <> Nothing Then cmd.Parameters("@MARGEM_COMISSAO").Value = .MargemComissao Else cmd.Parameters("@MARGEM_COMISSAO").Value = Convert.DBNull
            If .QtDelibAmbev <> Nothing Then cmd.Parameters("@QTDELIBAMBEV").Value = .QtDelibAmbev Else cmd.Parameters("@QTDELIBAMBEV").Value = Convert.DBNull
            If .DesclibAmbev <> Nothing Then cmd.Parameters("@DESCLIBAMBEV").Value = .DesclibAmbev Else cmd.Parameters("@DESCLIBAMBEV").Value = Convert.DBNull
            If .CnpjCpf <> Nothing Then cmd.Parameters("@CNPJ_CPF").Value = .CnpjCpf Else cmd.Parameters("@CNPJ_CPF").Value = Convert.DBNull
            If .NroComanda <> Nothing Then cmd.Parameters("@NROCOMANDA").Value = .NroComanda Else cmd.Parameters("@NROCOMANDA").Value = Convert.DBNull
            If .VrCustoRep <> Nothing Then cmd.Parameters("@VRCUSTOREP").Value = .VrCustoRep Else cmd.Parameters("@VRCUSTOREP").Value = Convert.DBNull
            If .IAT <> Nothing Then cmd.Parameters("@IAT").Value = .IAT Else cmd.Parameters("@IAT").Value = Convert.DBNull
            If .DescAcreMedio <> Nothing Then cmd.Parameters("@DESC_ACRE_MEDIO").Value = .DescAcreMedio Else cmd.Parameters("@DESC_ACRE_MEDIO").Value = Convert.DBNull
            If .DescAcreItem <> Nothing Then cmd.Parameters("@DESC_ACRE_ITEM").Value = .DescAcreItem Else cmd.Parameters("@DESC_ACRE_ITEM").Value = Convert.DBNull
            If .VendaNFC <> Nothing Then cmd.Parameters("@VENDA_NFC").Value = .VendaNFC Else cmd.Parameters("@VENDA_NFC").Value = Convert.DBNull
            If .Chave <> Nothing Then cmd.Parameters("@CHAVE").Value = .Chave Else cmd.Parameters("@CHAVE").Value = Convert.DBNull

        End With

        'Executa a instrução SQL
        Try
            ' The update runs inside FbTransacao and is undone if the caller rolls back.
            cmd.Transaction = FbTransacao
            cmd.ExecuteNonQuery()

        Catch FbEx As FbException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, FbEx), FbEx)
        Catch ex As Exception
            Throw ex
        Finally
            ' Disposal in Finally runs whether ExecuteNonQuery succeeded or threw.
            cmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the sale identified by user, emission date, coupon number and printer within
    ''' FbTransacao. Unlike _consultar, every key value is bound as given, so 0 or Date.MinValue is
    ''' sent literally instead of being skipped.
    ''' </summary>
    Private Sub _excluir(ByRef Conexao As FbConnection, ByRef FbTransacao As FbTransaction, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) Implements IVenda._excluir

        'Monta o comando
        Dim cmd As FbCommand = _consultarComandoExcluir(Conexao, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)

        'Seta os dados
        With cmd
            ' These names carry underscores (@Cd_PessoaUsuaria), unlike those in _consultar. They
            ' must match exactly what _consultarComandoExcluir declares, because each parameter is
            ' looked up by name.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Dt_Emissao").Value = DtEmissao
            .Parameters("@No_CupomFiscal").Value = NoCupomFiscal
            .Parameters("@No_Impressora").Value = NoImpressora
        End With

        'Executa a instrução SQL
        Try
            ' The delete becomes permanent only when the caller commits FbTransacao.
            cmd.Transaction = FbTransacao
            cmd.ExecuteNonQuery()

        Catch FbEx As FbException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(cmd, FbEx), FbEx)
        Catch ex As Exception
            Throw ex
        Finally
            cmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Creates a new insert command on Conexao with every parameter declared but no values set; the
    ''' caller must assign every value, attach a transaction and dispose the command.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection) As FirebirdSql.Data.FirebirdClient.FbCommand
        'Monta Sql
        Dim SQL As String = VendaDALSQLFirebird._consultarSQLInsert()

        'Monta o comando
        Dim FbCommand = New FirebirdSql.Data.FirebirdClient.FbCommand(SQL, Conexao)

        With FbCommand
            ' Each Add gives the name, the type code, a size and the source column. The source
            ' column matters only when a data adapter drives the command; here the values are
            ' assigned by hand.
            .Parameters.Add("@CODVENDAS", SqlDbType.BigInt, 15, "CODVENDAS")
            .Parameters.Add("@NROPEDIDO", SqlDbType.NVarChar, 100, "NROPEDIDO")
            .Parameters.Add("@NROSERIE", SqlDbType.NVarChar, 100, "NROSERIE")
            .Parameters.Add("@NROCUPOM", SqlDbType.Int, 10, "NROCUPOM")
            .Parameters.Add("@CODPRODUTO", SqlDbType.Int, 10, "CODPRODUTO")
            .Parameters.Add("@IDEMPRESA", SqlDbType.Int, 10, "IDEMPRESA")
            .Parameters.Add("@VRCUSTO", SqlDbType.Decimal, 15, "VRCUSTO")
            .Parameters.Add("@VRCUSTOREP", SqlDbType.Decimal, 15, "VRCUSTOREP")
            .Parameters.Add("@VRVENDA", SqlDbType.Decimal, 15, "VRVENDA")
            .Parameters.Add("@QTDE", SqlDbType.Decimal, 15, "QTDE")
            ' The names declared here are the same set that _incluir assigns, in a different
            ' order. Order does not matter there, since each name is looked up, but a name added
            ' to _incluir without being declared here would fail at that lookup.
            .Parameters.Add("@PROMOCAO", SqlDbType.NVarChar, 1, "PROMOCAO")
            .Parameters.Add("@DESCRICAO", SqlDbType.NVarChar, 150, "DESCRICAO")
            .Parameters.Add("@UNIDADE", SqlDbType.NVarChar, 2, "UNIDADE")
            .Parameters.Add("@ALIQUOTA", SqlDbType.NVarChar, 3, "ALIQUOTA")
            .Parameters.Add("@DTVENDA", SqlDbType.DateTime, 20, "DTVENDA")
            .Parameters.Add("@OPERADOR", SqlDbType.Int, 10, "OPERADOR")
            .Parameters.Add("@NROITEM", SqlDbType.Int, 10, "NROITEM")
            .Parameters.Add("@CODDPTO", SqlDbType.Int, 10, "CODDPTO")
            .Parameters.Add("@CODGRUPO", SqlDbType.Int, 10, "CODGRUPO")
            .Parameters.Add("@CODSUBGRUPO", SqlDbType.Int, 10, "CODSUBGRUPO")
            .Parameters.Add("@COMISSAO", SqlDbType.Decimal, 15, "COMISSAO")
            .Parameters.Add("@CODVENDEDOR", SqlDbType.Int, 10, "CODVENDEDOR")
            .Parameters.Add("@DESC_ACRE", SqlDbType.Decimal, 10, "DESC_ACRE")
            .Parameters.Add("@PIS", SqlDbType.NVarChar, 1, "PIS")
            .Parameters.Add("@CODPARCEIRO", SqlDbType.Int, 10, "CODPARCEIRO")
            .Parameters.Add("@STATE", SqlDbType.NVarChar, 1, "STATE")
            .Parameters.Add("@CCF", SqlDbType.Int, 10, "CCF")
            .Parameters.Add("@CANCELADO", SqlDbType.NVarChar, 1, "CANCELADO")
            .Parameters.Add("@TIPOCANC", SqlDbType.NVarChar, 1, "TIPOCANC")
            .Parameters.Add("@RAZAO", SqlDbType.NVarChar, 150, "RAZAO")
            .Parameters.Add("@IDPISCOFINS", SqlDbType.Int, 10, "IDPISCOFINS")
            .Parameters.Add("@MARGEM_COMISSAO", SqlDbType.Decimal, 15, "MARGEM_COMISSAO")
            .Parameters.Add("@QTDELIBAMBEV", SqlDbType.Decimal, 15, "QTDELIBAMBEV")
            .Parameters.Add("@DESCLIBAMBEV", SqlDbType.Int, 10, "DESCLIBAMBEV")
            .Parameters.Add("@CNPJ_CPF", SqlDbType.NVarChar, 30, "CNPJ_CPF")
            .Parameters.Add("@NROCOMANDA", SqlDbType.NVarChar, 30, "NROCOMANDA")
            .Parameters.Add("@IAT", SqlDbType.NVarChar, 1, "IAT")
            .Parameters.Add("@DESC_ACRE_MEDIO", SqlDbType.Decimal, 15, "DESC_ACRE_MEDIO")
            .Parameters.Add("@DESC_ACRE_ITEM", SqlDbType.Decimal, 15, "DESC_ACRE_ITEM")
            .Parameters.Add("@VENDA_NFC", SqlDbType.NVarChar, 1, "VENDA_NFC")
            ' Declaration order is the same in the insert and update commands, except for
            ' @ID_CUPOM, which the update command places between @NROCOMANDA and @IAT.
            .Parameters.Add("@CHAVE", SqlDbType.NVarChar, 14, "CHAVE")

        End With

        ' Ownership of the command passes to the caller, which disposes it after executing.
        Return FbCommand
    End Function

    Private Function _consultarComandoAtualizar(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection) As FirebirdSql.Data.FirebirdClient.FbCommand
        'Monta Sql
        Dim SQL As String = VendaDALSQLFirebird._consultarSQLUpdate()

        'Monta o comando
        Dim FbCommand = New FirebirdSql.Data.FirebirdClient.FbCommand(SQL, Conexao)

        With FbCommand
            .Parameters.Add("@CODVENDAS", SqlDbType.BigInt, 15, "CODVENDAS")
            .Parameters.Add("@NROPEDIDO", SqlDbType.NVarChar, 100, "NROPEDIDO")
            .Parameters.Add("@NROSERIE", SqlDbType.NVarChar, 100, "NROSERIE")
            .Parameters.Add("@NROCUPOM", SqlDbType.Int, 10, "NROCUPOM")
            .Parameters.Add("@CODPRODUTO", SqlDbType.Int, 10, "CODPRODUTO")
            .Parameters.Add("@IDEMPRESA", SqlDbType.Int, 10, "IDEMPRESA")
            .Parameters.Add("@VRCUSTO", SqlDbType.Decimal, 15, "VRCUSTO")
            .Parameters.Add("@VRCUSTOREP", SqlDbType.Decimal, 15, "VRCUSTOREP")
            .Parameters.Add("@VRVENDA", SqlDbType.Decimal, 15, "VRVENDA")
            .Parameters.Add("@QTDE", SqlDbType.Decimal, 15, "QTDE")
            .Parameters.Add("@PROMOCAO", SqlDbType.NVarChar, 1, "PROMOCAO")
            .Parameters.Add("@DESCRICAO", SqlDbType.NVarChar, 150, "DESCRICAO")
            .Parameters.Add("@UNIDADE", SqlDbType.NVarChar, 2, "UNIDADE")
            .Parameters.Add("@ALIQUOTA", SqlDbType.NVarChar, 3, "ALIQUOTA")
            .Parameters.Add("@DTVENDA", SqlDbType.DateTime, 20, "DTVENDA")
            .Parameters.Add("@OPERADOR", SqlDbType.Int, 10, "OPERADOR")
            .Parameters.Add("@NROITEM", SqlDbType.Int, 10, "NROITEM")
            .Parameters.Add("@CODDPTO", SqlDbType.Int, 10, "CODDPTO")
            .Parameters.Add("@CODGRUPO", SqlDbType.Int, 10, "CODGRUPO")
            .Parameters.Add("@CODSUBGRUPO", SqlDbType.Int, 10, "CODSUBGRUPO")
            .Parameters.Add("@COMISSAO", SqlDbType.Decimal, 15, "COMISSAO")
            .Parameters.Add("@CODVENDEDOR", SqlDbType.Int, 10, "CODVENDEDOR")
            .Parameters.Add("@DESC_ACRE", SqlDbType.Decimal, 10, "DESC_ACRE")
            .Parameters.Add("@PIS", SqlDbType.NVarChar, 1, "PIS")
            .Parameters.Add("@CODPARCEIRO", SqlDbType.Int, 10, "CODPARCEIRO")
            .Parameters.Add("@STATE", SqlDbType.NVarChar, 1, "STATE")
            .Parameters.Add("@CCF", SqlDbType.Int, 10, "CCF")
            .Parameters.Add("@CANCELADO", SqlDbType.NVarChar, 1, "CANCELADO")
            .Parameters.Add("@TIPOCANC", SqlDbType.NVarChar, 1, "TIPOCANC")
            .Parameters.Add("@RAZAO", SqlDbType.NVarChar, 150, "RAZAO")
            .Parameters.Add("@IDPISCOFINS", SqlDbType.Int, 10, "IDPISCOFINS")
            .Parameters.Add("@MARGEM_COMISSAO", SqlDbType.Decimal, 15, "MARGEM_COMISSAO")
            .Parameters.Add("@QTDELIBAMBEV", SqlDbType.Decimal, 15, "QTDELIBAMBEV")
            .Parameters.Add("@DESCLIBAMBEV", SqlDbType.Int, 10, "DESCLIBAMBEV")
            .Parameters.Add("@CNPJ_CPF", SqlDbType.NVarChar, 30, "CNPJ_CPF")
            .Parameters.Add("@NROCOMANDA", SqlDbType.NVarChar, 30, "NROCOMANDA")
            ' @ID_CUPOM exists only in the update command; the insert command has no such
            ' parameter.
            .Parameters.Add("@ID_CUPOM", SqlDbType.Int, 10, "ID_CUPOM")
            .Parameters.Add("@IAT", SqlDbType.NVarChar, 1, "IAT")
            .Parameters.Add("@DESC_ACRE_MEDIO", SqlDbType.Decimal, 15, "DESC_ACRE_MEDIO")
            .Parameters.Add("@DESC_ACRE_ITEM", SqlDbType.Decimal, 15, "DESC_ACRE_ITEM")
            .Parameters.Add("@VENDA_NFC", SqlDbType.NVarChar, 1, "VENDA_NFC")
            .Parameters.Add("@CHAVE", SqlDbType.NVarChar, 14, "CHAVE")

        End With

        Return FbCommand
    End Function

    ''' <summary>
    ''' Builds the delete command with four key parameters and no values; _excluir assigns the
    ''' values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As FirebirdSql.Data.FirebirdClient.FbCommand
        'Monta Sql
        Dim SQL As String = VendaDALSQLFirebird._consultarSQLDelete()

        'Monta o comando
        Dim FbCommand = New FirebirdSql.Data.FirebirdClient.FbCommand(SQL, Conexao)

        With FbCommand
            ' The underscored names declared here are the ones _excluir looks up; renaming one
            ' requires the same change in both places.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
            .Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")

        End With

        ' _excluir fills these parameters, runs the command and disposes it.
        Return FbCommand
    End Function

End Class
