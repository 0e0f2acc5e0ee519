' Reads, inserts, updates and deletes card sale records in a Firebird database through the ICartao
' interface, taking the SQL text itself from CartaoDALSQLFirebird. Each write asks a private
' builder for a fresh command whose parameters are declared by name, type and size. It then fills
' every parameter from a CartaoIntegracaoVO, sending empty strings and default values as database
' NULL, attaches the caller's transaction and executes. The caller owns both the connection and
' the transaction: nothing here opens, commits or rolls back either. Provider errors from all four
' operations are rethrown as ExecuteSqlException, built from the failing command and the original
' exception.
Imports BriviLio.Valor.Comum

''' <summary>
''' Every ICartao member is implemented by a Private method, so the four operations can be called
''' only through an ICartao reference, not through a variable typed as CartaoDALFirebird.
''' </summary>
Public Class CartaoDALFirebird
    Implements ICartao

    ''' <summary>
    ''' Runs the query for one key and returns the reader still open. The command is not disposed
    ''' here, and the reader depends on Conexao, so the caller must read and close it while the
    ''' connection stays open.
    ''' </summary>
    Private Function _consultar(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef CodVendCartao As Integer) As FirebirdSql.Data.FirebirdClient.FbDataReader Implements BriviLio.Valor.ICartao._consultar

        ' The key goes to the SQL builder and is also bound below, so the text and the parameters
        ' must agree: for CodVendCartao = 0 no value is bound, so the text returned for 0 must not
        ' reference @CodVendCartao.
        Dim sql = CartaoDALSQLFirebird._consultarSQL(CodVendCartao)
        Dim comando As FirebirdSql.Data.FirebirdClient.FbCommand = New FirebirdSql.Data.FirebirdClient.FbCommand(sql, Conexao)

        With comando
            ' For an Integer, Nothing is 0, so this test skips only a zero key. For example, 57 is
            ' bound as @CodVendCartao = 57, while 0 leaves the parameter collection empty.
            If Not CodVendCartao = Nothing Then
                .Parameters.Add("@CodVendCartao", SqlDbType.Int)
                .Parameters("@CodVendCartao").Value = CodVendCartao
            End If
        End With

        ' Only execution is guarded; a failure while building the command above propagates
        ' unchanged.
        Try
            Return comando.ExecuteReader
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            ' MergeSqlEParametro gets both the command and the provider exception, so the new
            ' ExecuteSqlException can carry the failing SQL with its parameter values and keeps
            ' the FbException as its inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Inserts one row built from the VO inside the caller's transaction. The Using block disposes
    ''' the command on every exit, including when the catch below throws.
    ''' </summary>
    Private Sub _incluir(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef FbTransacao As FirebirdSql.Data.FirebirdClient.FbTransaction, ByRef CartaoIntegracaoVO As CartaoIntegracaoVO) Implements BriviLio.Valor.ICartao._incluir
        ' The builder must declare every parameter name assigned below. Adding a column therefore
        ' means changing this method, _consultarComandoIncluir and the INSERT text in
        ' CartaoDALSQLFirebird together.
        Using Insert As FirebirdSql.Data.FirebirdClient.FbCommand = _consultarComandoIncluir(Conexao)
        With CartaoIntegracaoVO
            ' Every field follows the same rule: a value equal to its type's default (Nothing), or
            ' to String.Empty for strings, is sent as DBNull instead. For this Integer key, 0 is
            ' written as NULL, so the SQL text or the table decides what a NULL key means.
            If Not .CodVendCartao = Nothing Then
                Insert.Parameters("@CODVENDCARTAO").Value = .CodVendCartao
            Else
                Insert.Parameters("@CODVENDCARTAO").Value = Convert.DBNull
            End If
            ' In VB a Nothing string compares equal to String.Empty, so an unset NroCupom and an
            ' empty one both become NULL.
            If Not .NroCupom = String.Empty Then
                Insert.Parameters("@NROCUPOM").Value = .NroCupom
            Else
                Insert.Parameters("@NROCUPOM").Value = Convert.DBNull
            End If
            ' Valor is compared with 0, so a zero amount is stored as NULL, not 0. For example,
            ' Valor = 0 sends DBNull, while Valor = 12.5 sends 12.5.
            If Not .Valor = 0 Then
                Insert.Parameters("@Valor").Value = .Valor
            Else
                Insert.Parameters("@Valor").Value = Convert.DBNull
            End If
            ' The same rule means a NroParcela of 0 is written as NULL, so a literal zero cannot
            ' be recorded in this column.
            If Not .NroParcela = Nothing Then
                Insert.Parameters("@NROPARCELA").Value = .NroParcela
            Else
                Insert.Parameters("@NROPARCELA").Value = Convert.DBNull
            End If
            If Not .IdEmpresa = Nothing Then
                Insert.Parameters("@IDEMPRESA").Value = .IdEmpresa
            Else
                Insert.Parameters("@IDEMPRESA").Value = Convert.DBNull
            End If
            ' For a Date property, Nothing is the minimum Date value, so only an unset date is
            ' sent as NULL; any real date passes through.
            If Not .DtVenda = Nothing Then
                Insert.Parameters("@DTVENDA").Value = .DtVenda
            Else
                Insert.Parameters("@DTVENDA").Value = Convert.DBNull
            End If
            If Not .NroPedido = String.Empty Then
                Insert.Parameters("@NROPEDIDO").Value = .NroPedido
            Else
                Insert.Parameters("@NROPEDIDO").Value = Convert.DBNull
            End If
            If Not .CodOperadora = Nothing Then
                Insert.Parameters("@CODOPERADORA").Value = .CodOperadora
            Else
                Insert.Parameters("@CODOPERADORA").Value = Convert.DBNull
            End If
            If Not .CodCx = Nothing Then
                Insert.Parameters("@CODCX").Value = .CodCx
            Else
                Insert.Parameters("@CODCX").Value = Convert.DBNull
            End If
            If Not .OBS = String.Empty Then
                Insert.Parameters("@OBS").Value = .OBS
            Else
                Insert.Parameters("@OBS").Value = Convert.DBNull
            End If
            If Not .IdLote = Nothing Then
                Insert.Parameters("@IDLOTE").Value = .IdLote
            Else
                Insert.Parameters("@IDLOTE").Value = Convert.DBNull
            End If
            ' DtBaixa follows the same rule and is later sent as a TimeStamp, so its time of day
            ' is kept, unlike DTVENDA.
            If Not .DtBaixa = Nothing Then
                Insert.Parameters("@DTBAIXA").Value = .DtBaixa
            Else
                Insert.Parameters("@DTBAIXA").Value = Convert.DBNull
            End If
            If Not .Liberado = String.Empty Then
                Insert.Parameters("@LIBERADO").Value = .Liberado
            Else
                Insert.Parameters("@LIBERADO").Value = Convert.DBNull
            End If
            If Not .DtVenda = Nothing Then
                Insert.Parameters("@DTVENDA").Value = .DtVenda
            Else
                Insert.Parameters("@DTVENDA").Value = Convert.DBNull
            End If
            If Not .CodOPBX = Nothing Then
                Insert.Parameters("@CODOPBX").Value = .CodOPBX
            Else
                Insert.Parameters("@CODOPBX").Value = Convert.DBNull
            End If
            If Not .CodOperador = Nothing Then
                Insert.Parameters("@CODOPERADOR").Value = .CodOperador
            Else
                Insert.Parameters("@CODOPERADOR").Value = Convert.DBNull
            End If
            If Not .CodPDV = Nothing Then
                Insert.Parameters("@CODPDV").Value = .CodPDV
            Else
                Insert.Parameters("@CODPDV").Value = Convert.DBNull
            End If
            If Not .IdPGTO = Nothing Then
                Insert.Parameters("@IDPGTO").Value = .IdPGTO
            Else
                Insert.Parameters("@IDPGTO").Value = Convert.DBNull
            End If
            If Not .Operadora = String.Empty Then
                Insert.Parameters("@OPERADORA").Value = .Operadora
            Else
                Insert.Parameters("@OPERADORA").Value = Convert.DBNull
            End If
            If Not .NroCartao = String.Empty Then
                Insert.Parameters("@NROCARTAO").Value = .NroCartao
            Else
                Insert.Parameters("@NROCARTAO").Value = Convert.DBNull
            End If
            If Not .NSU = String.Empty Then
                Insert.Parameters("@NSU").Value = .NSU
            Else
                Insert.Parameters("@NSU").Value = Convert.DBNull
            End If
            If Not .NSUHOST = String.Empty Then
                Insert.Parameters("@NSUHOST").Value = .NSUHOST
            Else
                Insert.Parameters("@NSUHOST").Value = Convert.DBNull
            End If
            If Not .Autorizacao = String.Empty Then
                Insert.Parameters("@AUTORIZACAO").Value = .Autorizacao
            Else
                Insert.Parameters("@AUTORIZACAO").Value = Convert.DBNull
            End If
            ' Integer-like fields such as TipoCartao also treat 0 as absent, so a code of 0 cannot
            ' be told apart from an unset one once stored.
            If Not .TipoCartao = Nothing Then
                Insert.Parameters("@TIPOCARTAO").Value = .TipoCartao
            Else
                Insert.Parameters("@TIPOCARTAO").Value = Convert.DBNull
            End If
            If Not .TIpoModalidade = Nothing Then
                Insert.Parameters("@TIPOMODALIDADE").Value = .TIpoModalidade
            Else
                Insert.Parameters("@TIPOMODALIDADE").Value = Convert.DBNull
            End If
            If Not .CodRede = Nothing Then
                Insert.Parameters("@CODREDE").Value = .CodRede
            Else
                Insert.Parameters("@CODREDE").Value = Convert.DBNull
            End If
            If Not .CodBandeira = Nothing Then
                Insert.Parameters("@CODBANDEIRA").Value = .CodBandeira
            Else
                Insert.Parameters("@CODBANDEIRA").Value = Convert.DBNull
            End If
            If Not .ModalidadeOperadora = String.Empty Then
                Insert.Parameters("@MODALIDADEOPERADORA").Value = .ModalidadeOperadora
            Else
                Insert.Parameters("@MODALIDADEOPERADORA").Value = Convert.DBNull
            End If
            If Not .Chave = String.Empty Then
                Insert.Parameters("@CHAVE").Value = .Chave
            Else
                Insert.Parameters("@CHAVE").Value = Convert.DBNull
            End If
        End With
        ' Assigning the transaction before ExecuteNonQuery makes the insert part of the caller's
        ' unit of work, so the row persists only if the caller commits.
        Try
            Insert.Transaction = FbTransacao
            Insert.ExecuteNonQuery()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            ' The Using still disposes Insert after this throw, so the caller never receives a
            ' live command.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Insert, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        End Using
    End Sub
    ''' <summary>
    ''' Runs the UPDATE text with the same parameter set and the same empty-to-NULL rules as
    ''' _incluir, inside the caller's transaction. Which row changes depends on the UPDATE text from
    ''' CartaoDALSQLFirebird._consultarSQLUpdate; a zero CodVendCartao is bound as NULL here.
    ''' </summary>
    Private Sub _alterar(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef FbTransacao As FirebirdSql.Data.FirebirdClient.FbTransaction, ByRef CartaoIntegracaoVO As CartaoIntegracaoVO) Implements BriviLio.Valor.ICartao._alterar
        Using Update As FirebirdSql.Data.FirebirdClient.FbCommand = _consultarComandoAtualizar(Conexao)

        With CartaoIntegracaoVO
            ' Every parameter is bound on each call. If the UPDATE text sets a column from its
            ' parameter, a property left at its default writes NULL there rather than keeping the
            ' stored value, so callers should pass the full record.
            If Not .CodVendCartao = Nothing Then
                Update.Parameters("@CODVENDCARTAO").Value = .CodVendCartao
            Else
                Update.Parameters("@CODVENDCARTAO").Value = Convert.DBNull
            End If
            If Not .NroCupom = String.Empty Then
                Update.Parameters("@NROCUPOM").Value = .NroCupom
            Else
                Update.Parameters("@NROCUPOM").Value = Convert.DBNull
            End If
            ' As in the insert, Valor = 0 is sent as NULL, so an update can clear an amount but
            ' never set it to zero.
            If Not .Valor = 0 Then
                Update.Parameters("@Valor").Value = .Valor
            Else
                Update.Parameters("@Valor").Value = Convert.DBNull
            End If
            If Not .NroParcela = Nothing Then
                Update.Parameters("@NROPARCELA").Value = .NroParcela
            Else
                Update.Parameters("@NROPARCELA").Value = Convert.DBNull
            End If
            If Not .IdEmpresa = Nothing Then
                Update.Parameters("@IDEMPRESA").Value = .IdEmpresa
            Else
                Update.Parameters("@IDEMPRESA").Value = Convert.DBNull
            End If
            If Not .DtVenda = Nothing Then
                Update.Parameters("@DTVENDA").Value = .DtVenda
            Else
                Update.Parameters("@DTVENDA").Value = Convert.DBNull
            End If
            If Not .NroPedido = String.Empty Then
                Update.Parameters("@NROPEDIDO").Value = .NroPedido
            Else
                Update.Parameters("@NROPEDIDO").Value = Convert.DBNull
            End If
            If Not .CodOperadora = Nothing Then
                Update.Parameters("@CODOPERADORA").Value = .CodOperadora
            Else
                Update.Parameters("@CODOPERADORA").Value = Convert.DBNull
            End If
            If Not .CodCx = Nothing Then
                Update.Parameters("@CODCX").Value = .CodCx
            Else
                Update.Parameters("@CODCX").Value = Convert.DBNull
            End If
            If Not .OBS = String.Empty Then
                Update.Parameters("@OBS").Value = .OBS
            Else
                Update.Parameters("@OBS").Value = Convert.DBNull
            End If
            If Not .IdLote = Nothing Then
                Update.Parameters("@IDLOTE").Value = .IdLote
            Else
                Update.Parameters("@IDLOTE").Value = Convert.DBNull
            End If
            If Not .DtBaixa = Nothing Then
                Update.Parameters("@DTBAIXA").Value = .DtBaixa
            Else
                Update.Parameters("@DTBAIXA").Value = Convert.DBNull
            End If
            If Not .Liberado = String.Empty Then
                Update.Parameters("@LIBERADO").Value = .Liberado
            Else
                Update.Parameters("@LIBERADO").Value = Convert.DBNull
            End If
            If Not .DtVenda = Nothing Then
                Update.Parameters("@DTVENDA").Value = .DtVenda
            Else
                Update.Parameters("@DTVENDA").Value = Convert.DBNull
            End If
            If Not .CodOPBX = Nothing Then
                Update.Parameters("@CODOPBX").Value = .CodOPBX
            Else
                Update.Parameters("@CODOPBX").Value = Convert.DBNull
            End If
            If Not .CodOperador = Nothing Then
                Update.Parameters("@CODOPERADOR").Value = .CodOperador
            Else
                Update.Parameters("@CODOPERADOR").Value = Convert.DBNull
            End If
            If Not .CodPDV = Nothing Then
                Update.Parameters("@CODPDV").Value = .CodPDV
            Else
                Update.Parameters("@CODPDV").Value = Convert.DBNull
            End If
            If Not .IdPGTO = Nothing Then
                Update.Parameters("@IDPGTO").Value = .IdPGTO
            Else
                Update.Parameters("@IDPGTO").Value = Convert.DBNull
            End If
            If Not .Operadora = String.Empty Then
                Update.Parameters("@OPERADORA").Value = .Operadora
            Else
                Update.Parameters("@OPERADORA").Value = Convert.DBNull
            End If
            If Not .NroCartao = String.Empty Then
                Update.Parameters("@NROCARTAO").Value = .NroCartao
            Else
                Update.Parameters("@NROCARTAO").Value = Convert.DBNull
            End If
            If Not .NSU = String.Empty Then
                Update.Parameters("@NSU").Value = .NSU
            Else
                Update.Parameters("@NSU").Value = Convert.DBNull
            End If
            If Not .NSUHOST = String.Empty Then
                Update.Parameters("@NSUHOST").Value = .NSUHOST
            Else
                Update.Parameters("@NSUHOST").Value = Convert.DBNull
            End If
            If Not .Autorizacao = String.Empty Then
                Update.Parameters("@AUTORIZACAO").Value = .Autorizacao
            Else
                Update.Parameters("@AUTORIZACAO").Value = Convert.DBNull
            End If
            If Not .TipoCartao = Nothing Then
                Update.Parameters("@TIPOCARTAO").Value = .TipoCartao
            Else
                Update.Parameters("@TIPOCARTAO").Value = Convert.DBNull
            End If
            If Not .TIpoModalidade = Nothing Then
                Update.Parameters("@TIPOMODALIDADE").Value = .TIpoModalidade
            Else
                Update.Parameters("@TIPOMODALIDADE").Value = Convert.DBNull
            End If
            If Not .CodRede = Nothing Then
                Update.Parameters("@CODREDE").Value = .CodRede
            Else
                Update.Parameters("@CODREDE").Value = Convert.DBNull
            End If
            If Not .CodBandeira = Nothing Then
                Update.Parameters("@CODBANDEIRA").Value = .CodBandeira
            Else
                Update.Parameters("@CODBANDEIRA").Value = Convert.DBNull
            End If
            If Not .ModalidadeOperadora = String.Empty Then
                Update.Parameters("@MODALIDADEOPERADORA").Value = .ModalidadeOperadora
            Else
                Update.Parameters("@MODALIDADEOPERADORA").Value = Convert.DBNull
            End If
            If Not .Chave = String.Empty Then
                Update.Parameters("@CHAVE").Value = .Chave
            Else
                Update.Parameters("@CHAVE").Value = Convert.DBNull
            End If
        End With

        Try
            ' Binding to FbTransacao lets the caller roll this change back together with its other
            ' statements; without it the command would not share the caller's transaction.
            Update.Transaction = FbTransacao
            Update.ExecuteNonQuery()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            ' Same wrapping as the other operations; the Using disposes Update after the throw.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Update, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        End Using
    End Sub
    ''' <summary>
    ''' Deletes by key inside the caller's transaction. Unlike insert and update, no default check
    ''' is made, so a zero key is bound as 0 rather than as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef FbTransacao As FirebirdSql.Data.FirebirdClient.FbTransaction, ByRef CodVendCartao As Integer) Implements BriviLio.Valor.ICartao._excluir

        ' The key is passed to the builder, but the builder only declares the parameter; the value
        ' is assigned on the next line.
        Using Delete As FirebirdSql.Data.FirebirdClient.FbCommand = _consultarComandoExcluir(Conexao, CodVendCartao)
        With Delete
            .Parameters("@CodVendCartao").Value = CodVendCartao
        End With
        Try
            Delete.Transaction = FbTransacao
            ' The affected-row count from ExecuteNonQuery is discarded, so deleting a key that
            ' matches no row ends without error.
            Delete.ExecuteNonQuery()
        Catch ex As FirebirdSql.Data.FirebirdClient.FbException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Delete, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
        End Using
    End Sub
    ''' <summary>
    ''' Returns a new, unexecuted command on Conexao with every parameter declared but no values
    ''' set. The caller assigns the values and the transaction, and disposes the command.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection) As FirebirdSql.Data.FirebirdClient.FbCommand
        Dim sql = CartaoDALSQLFirebird._consultarSQLInsert()
        Dim insert As FirebirdSql.Data.FirebirdClient.FbCommand = New FirebirdSql.Data.FirebirdClient.FbCommand(sql, Conexao)
        With insert
            ' These locals hold the FbDbType used for each kind of parameter.
            Dim TipoInt32 As FirebirdSql.Data.FirebirdClient.FbDbType = FirebirdSql.Data.FirebirdClient.FbDbType.Integer
            Dim TipoVarChar As FirebirdSql.Data.FirebirdClient.FbDbType = FirebirdSql.Data.FirebirdClient.FbDbType.VarChar
            Dim TipoDate As FirebirdSql.Data.FirebirdClient.FbDbType = FirebirdSql.Data.FirebirdClient.FbDbType.Date
            Dim TipoDecimal As FirebirdSql.Data.FirebirdClient.FbDbType = FirebirdSql.Data.FirebirdClient.FbDbType.Decimal
            Dim TipoDateTime As FirebirdSql.Data.FirebirdClient.FbDbType = FirebirdSql.Data.FirebirdClient.FbDbType.TimeStamp
            ' The fourth argument names a source column, which ADO.NET uses only when a data
            ' adapter maps DataRow values; here each value is assigned directly by _incluir.
            .Parameters.Add("@CODVENDCARTAO", TipoInt32, 10, "CODVENDCARTAO")
            ' The size argument gives each VarChar parameter its length, from 1 for LIBERADO up to
            ' 450 for OBS.
            .Parameters.Add("@NROCUPOM", TipoVarChar, 8, "NROCUPOM")
            .Parameters.Add("@VALOR", TipoDecimal, 15, "VALOR")
            .Parameters.Add("@NROPARCELA", TipoInt32, 10, "NROPARCELA")
            .Parameters.Add("@IDEMPRESA", TipoInt32, 10, "IDEMPRESA")
            ' DTVENDA is declared as Firebird DATE, which holds no time of day, while DTBAIXA
            ' below is a TimeStamp that keeps both date and time.
            .Parameters.Add("@DTVENDA", TipoDate, 15, "DTVENDA")
            .Parameters.Add("@NROPEDIDO", TipoVarChar, 14, "NROPEDIDO")
            .Parameters.Add("@CODOPERADORA", TipoInt32, 10, "CODOPERADORA")
            .Parameters.Add("@CODCX", TipoInt32, 10, "CODCX")
            .Parameters.Add("@OBS", TipoVarChar, 450, "OBS")
            .Parameters.Add("@IDLOTE", TipoInt32, 10, "IDLOTE")
            .Parameters.Add("@DTBAIXA", TipoDateTime, 15, "DTBAIXA")
            .Parameters.Add("@LIBERADO", TipoVarChar, 1, "LIBERADO")
            .Parameters.Add("@CODOPBX", TipoInt32, 10, "CODOPBX")
            .Parameters.Add("@CODOPERADOR", TipoInt32, 10, "CODOPERADOR")
            .Parameters.Add("@CODPDV", TipoInt32, 10, "CODPDV")
            .Parameters.Add("@IDPGTO", TipoInt32, 10, "IDPGTO")
            .Parameters.Add("@OPERADORA", TipoVarChar, 50, "OPERADORA")
            .Parameters.Add("@NROCARTAO", TipoVarChar, 50, "NROCARTAO")
            .Parameters.Add("@NSU", TipoVarChar, 10, "NSU")
            .Parameters.Add("@NSUHOST", TipoVarChar, 30, "NSUHOST")
            .Parameters.Add("@AUTORIZACAO", TipoVarChar, 30, "AUTORIZACAO")
            .Parameters.Add("@TIPOCARTAO", TipoInt32, 10, "TIPOCARTAO")
            .Parameters.Add("@TIPOMODALIDADE", TipoInt32, 10, "TIPOMODALIDADE")
            .Parameters.Add("@CODREDE", TipoInt32, 10, "CODREDE")
            .Parameters.Add("@CODBANDEIRA", TipoInt32, 10, "CODBANDEIRA")
            .Parameters.Add("@MODALIDADEOPERADORA", TipoVarChar, 50, "MODALIDADEOPERADORA")
            .Parameters.Add("@CHAVE", TipoVarChar, 14, "CHAVE")
        End With
        Return insert
    End Function
    ''' <summary>
    ''' Declares the same names, types and sizes as _consultarComandoIncluir, so _alterar and
    ''' _incluir can share one assignment pattern. A change to one parameter's type or size belongs
    ''' in both builders and in both SQL texts.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection) As FirebirdSql.Data.FirebirdClient.FbCommand
        Dim sql = CartaoDALSQLFirebird._consultarSQLUpdate()
        Dim Update As FirebirdSql.Data.FirebirdClient.FbCommand = New FirebirdSql.Data.FirebirdClient.FbCommand(sql, Conexao)
        With Update
            Dim TipoInt32 As FirebirdSql.Data.FirebirdClient.FbDbType = FirebirdSql.Data.FirebirdClient.FbDbType.Integer
            Dim TipoVarChar As FirebirdSql.Data.FirebirdClient.FbDbType = FirebirdSql.Data.FirebirdClient.FbDbType.VarChar
            Dim TipoDate As FirebirdSql.Data.FirebirdClient.FbDbType = FirebirdSql.Data.FirebirdClient.FbDbType.Date
            Dim TipoDecimal As FirebirdSql.Data.FirebirdClient.FbDbType = FirebirdSql.Data.FirebirdClient.FbDbType.Decimal
            Dim TipoDateTime As FirebirdSql.Data.FirebirdClient.FbDbType = FirebirdSql.Data.FirebirdClient.FbDbType.TimeStamp
            .Parameters.Add("@CODVENDCARTAO", TipoInt32, 10, "CODVENDCARTAO")
            .Parameters.Add("@NROCUPOM", TipoVarChar, 8, "NROCUPOM")
            .Parameters.Add("@VALOR", TipoDecimal, 15, "VALOR")
            .Parameters.Add("@NROPARCELA", TipoInt32, 10, "NROPARCELA")
            .Parameters.Add("@IDEMPRESA", TipoInt32, 10, "IDEMPRESA")
            .Parameters.Add("@DTVENDA", TipoDate, 15, "DTVENDA")
            .Parameters.Add("@NROPEDIDO", TipoVarChar, 14, "NROPEDIDO")
            .Parameters.Add("@CODOPERADORA", TipoInt32, 10, "CODOPERADORA")
            .Parameters.Add("@CODCX", TipoInt32, 10, "CODCX")
            .Parameters.Add("@OBS", TipoVarChar, 450, "OBS")
            .Parameters.Add("@IDLOTE", TipoInt32, 10, "IDLOTE")
            .Parameters.Add("@DTBAIXA", TipoDateTime, 15, "DTBAIXA")
            .Parameters.Add("@LIBERADO", TipoVarChar, 1, "LIBERADO")
            .Parameters.Add("@CODOPBX", TipoInt32, 10, "CODOPBX")
            .Parameters.Add("@CODOPERADOR", TipoInt32, 10, "CODOPERADOR")
            .Parameters.Add("@CODPDV", TipoInt32, 10, "CODPDV")
            .Parameters.Add("@IDPGTO", TipoInt32, 10, "IDPGTO")
            .Parameters.Add("@OPERADORA", TipoVarChar, 50, "OPERADORA")
            .Parameters.Add("@NROCARTAO", TipoVarChar, 50, "NROCARTAO")
            .Parameters.Add("@NSU", TipoVarChar, 10, "NSU")
            .Parameters.Add("@NSUHOST", TipoVarChar, 30, "NSUHOST")
            .Parameters.Add("@AUTORIZACAO", TipoVarChar, 30, "AUTORIZACAO")
            .Parameters.Add("@TIPOCARTAO", TipoInt32, 10, "TIPOCARTAO")
            .Parameters.Add("@TIPOMODALIDADE", TipoInt32, 10, "TIPOMODALIDADE")
            .Parameters.Add("@CODREDE", TipoInt32, 10, "CODREDE")
            .Parameters.Add("@CODBANDEIRA", TipoInt32, 10, "CODBANDEIRA")
            .Parameters.Add("@MODALIDADEOPERADORA", TipoVarChar, 50, "MODALIDADEOPERADORA")
            .Parameters.Add("@CHAVE", TipoVarChar, 14, "CHAVE")
        End With
        Return Update
    End Function
    Private Function _consultarComandoExcluir(ByRef Conexao As FirebirdSql.Data.FirebirdClient.FbConnection, ByRef CodVendCartao As Integer) As FirebirdSql.Data.FirebirdClient.FbCommand
        Dim sql = CartaoDALSQLFirebird._consultarSQLDelete()
        Dim delete As FirebirdSql.Data.FirebirdClient.FbCommand = New FirebirdSql.Data.FirebirdClient.FbCommand(sql, Conexao)
        Dim TipoInt32 As FirebirdSql.Data.FirebirdClient.FbDbType = FirebirdSql.Data.FirebirdClient.FbDbType.Integer
        delete.Parameters.Add("@CodVendCartao", TipoInt32, 10, "CodVendCartao")
        Return delete
    End Function
End Class
