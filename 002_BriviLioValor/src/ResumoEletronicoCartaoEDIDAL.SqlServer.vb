' Reads and writes summary rows for ResumoEletronicoCartaoEDIBO objects in SQL Server through the
' IResumoEletronicoCartaoEDIDAL contract. The SQL text comes from ResumoEletronicoCartaoEDIDALSQL,
' and each command runs on the connection held by the caller's BancoDeDados. Writes take two
' steps: a builder declares every parameter with its SQL type, then the calling method copies
' values from the object, turning empty ones into NULL, and runs the command. Reads add filter
' parameters only for arguments that carry a value, and return either an open data reader or a
' single scalar. No method opens, closes or disposes the connection, and each one rewraps a
' SqlException as ExecuteSqlException with a message built from the failed command.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Contratos
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

''' <summary>
''' Each interface member is implemented as a Private method, so callers reach these methods only
''' through an IResumoEletronicoCartaoEDIDAL reference, never through this class type directly.
''' </summary>
Public Class ResumoEletronicoCartaoEDIDALSqlServer
    Implements IResumoEletronicoCartaoEDIDAL

#Region " _incluir "
    ''' <summary>
    ''' Declares the 28 insert parameters with types and sizes but no values; the fourth argument of
    ''' Add sets each parameter's SourceColumn to the matching column name. Every name declared here
    ''' must also be filled in _incluir, since values are looked up by that exact string and a
    ''' missing name fails on lookup. Each name must also match a placeholder in the insert SQL
    ''' text.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ResumoEletronicoCartaoEDIDALSQL._consultarSQLInsert
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))
        With cmd
            ' For fixed-length types such as Int, BigInt, Date and Bit the size argument does not
            ' change what is sent; only the VarChar size below affects the value.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' A string longer than 50 characters is cut to 50 by the parameter size rather than
            ' rejected by the database.
            .Parameters.Add("@Ds_TipoResumoVenda", SqlDbType.VarChar, 50, "Ds_TipoResumoVenda")
            .Parameters.Add("@Dt_CapturaTransacao", SqlDbType.Date, 10, "Dt_CapturaTransacao")
            .Parameters.Add("@Dt_Credito", SqlDbType.Date, 10, "Dt_Credito")
            .Parameters.Add("@Dt_EmissaoArquivo", SqlDbType.Date, 10, "Dt_EmissaoArquivo")
            .Parameters.Add("@Dt_ResumoVenda", SqlDbType.Date, 10, "Dt_ResumoVenda")
            .Parameters.Add("@Id_ArquivoEDI", SqlDbType.Int, 10, "Id_ArquivoEDI")
            ' The summary identifier is bound as BigInt on writes, while the read methods further
            ' down bind their identifier filters as Int.
            .Parameters.Add("@Id_ResumoEletronicoCartaoEDI", SqlDbType.BigInt, 10, "Id_ResumoEletronicoCartaoEDI")
            .Parameters.Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")
            .Parameters.Add("@Cd_BandeiraCartaoEDI", SqlDbType.Int, 10, "Cd_BandeiraCartaoEDI")
            .Parameters.Add("@No_Agencia", SqlDbType.Int, 10, "No_Agencia")
            .Parameters.Add("@No_Banco", SqlDbType.Int, 10, "No_Banco")
            .Parameters.Add("@No_Conta", SqlDbType.BigInt, 10, "No_Conta")
            .Parameters.Add("@No_Estabelecimento", SqlDbType.Int, 10, "No_Estabelecimento")
            .Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
            .Parameters.Add("@No_ResumoDeVenda", SqlDbType.BigInt, 10, "No_ResumoDeVenda")
            .Parameters.Add("@No_SequenciaArquivo", SqlDbType.Int, 10, "No_SequenciaArquivo")
            .Parameters.Add("@No_TipoResumoVenda", SqlDbType.Int, 10, "No_TipoResumoVenda")
            .Parameters.Add("@Qt_ComprovanteVendaAceito", SqlDbType.Int, 10, "Qt_ComprovanteVendaAceito")
            .Parameters.Add("@Qt_ComprovanteVendaRejeitado", SqlDbType.Int, 10, "Qt_ComprovanteVendaRejeitado")
            .Parameters.Add("@Tx_Comissao", SqlDbType.Decimal, 15, "Tx_Comissao")
            .Parameters.Add("@Tx_Garantia", SqlDbType.Decimal, 15, "Tx_Garantia")
            .Parameters.Add("@Vl_Bruto", SqlDbType.Decimal, 15, "Vl_Bruto")
            .Parameters.Add("@Vl_Desconto", SqlDbType.Decimal, 15, "Vl_Desconto")
            .Parameters.Add("@Vl_Liquido", SqlDbType.Decimal, 15, "Vl_Liquido")
            .Parameters.Add("@Vl_Rejeitado", SqlDbType.Decimal, 15, "Vl_Rejeitado")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Ic_Duplicado", SqlDbType.Bit, 6, "Ic_Duplicado")
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' Inserts one row from the business object: it builds the command on the caller's connection,
    ''' copies each property into its parameter with the NULL rules below, then runs the statement.
    ''' The connection must already be open.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ResumoEletronicoCartaoEDIBO As ResumoEletronicoCartaoEDIBO) Implements IResumoEletronicoCartaoEDIDAL._incluir
        ' The builder casts BDados.Conexao to SqlConnection, so a connection from any other
        ' provider fails at that cast before anything is sent.
        Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ResumoEletronicoCartaoEDIBO
            ' An Integer tested with a bare If acts as a Boolean: any nonzero value is written,
            ' and zero becomes NULL. For example CdPessoaUsuaria = 7 is sent as 7, while 0 is sent
            ' as NULL, so zero cannot be stored through this path.
            If .CdPessoaUsuaria Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            ' Only a Nothing string becomes NULL; an empty string is written as an empty value,
            ' not NULL.
            If .DsTipoResumoVenda IsNot Nothing Then
                cmd.Parameters("@Ds_TipoResumoVenda").Value = .DsTipoResumoVenda
            Else
                cmd.Parameters("@Ds_TipoResumoVenda").Value = Convert.DBNull
            End If

            ' Dates are compared with Nothing, the type's default value, so an unset date reaches
            ' the table as NULL rather than as that default date.
            If .DtCapturaTransacao <> Nothing Then
                cmd.Parameters("@Dt_CapturaTransacao").Value = .DtCapturaTransacao
            Else
                cmd.Parameters("@Dt_CapturaTransacao").Value = Convert.DBNull
            End If

            If .DtCredito <> Nothing Then
                cmd.Parameters("@Dt_Credito").Value = .DtCredito
            Else
                cmd.Parameters("@Dt_Credito").Value = Convert.DBNull
            End If

            If .DtEmissaoArquivo <> Nothing Then
                cmd.Parameters("@Dt_EmissaoArquivo").Value = .DtEmissaoArquivo
            Else
                cmd.Parameters("@Dt_EmissaoArquivo").Value = Convert.DBNull
            End If

            If .DtResumoVenda <> Nothing Then
                cmd.Parameters("@Dt_ResumoVenda").Value = .DtResumoVenda
            Else
                cmd.Parameters("@Dt_ResumoVenda").Value = Convert.DBNull
            End If

            ' IsDBNull is True only when the property holds DBNull.Value, so NULL is sent only in
            ' that case; zero and every other ordinary value pass through unchanged.
            If Not IsDBNull(.IdArquivoEDI) Then
                cmd.Parameters("@Id_ArquivoEDI").Value = .IdArquivoEDI
            Else
                cmd.Parameters("@Id_ArquivoEDI").Value = Convert.DBNull
            End If

            ' The identifier follows the nonzero rule: 0 is sent as NULL, any other value exactly
            ' as given.
            If .IdResumoEletronicoCartaoEDI Then
                cmd.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = .IdResumoEletronicoCartaoEDI
            Else
                cmd.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = Convert.DBNull
            End If

            ' Unlike the other IsDBNull checks, Cd_AdministradoraCartaoEDI and
            ' Cd_BandeiraCartaoEDI fall back to 0 instead of NULL, so these two columns receive a
            ' number in either branch.
            If Not IsDBNull(.CdAdministradoraCartaoEDI) Then
                cmd.Parameters("@Cd_AdministradoraCartaoEDI").Value = .CdAdministradoraCartaoEDI
            Else
                cmd.Parameters("@Cd_AdministradoraCartaoEDI").Value = 0
            End If

            If Not IsDBNull(.CdBandeiraCartaoEDI) Then
                cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = .CdBandeiraCartaoEDI
            Else
                cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = 0
            End If

            If Not IsDBNull(.NoAgencia) Then
                cmd.Parameters("@No_Agencia").Value = .NoAgencia
            Else
                cmd.Parameters("@No_Agencia").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBanco) Then
                cmd.Parameters("@No_Banco").Value = .NoBanco
            Else
                cmd.Parameters("@No_Banco").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoConta) Then
                cmd.Parameters("@No_Conta").Value = .NoConta
            Else
                cmd.Parameters("@No_Conta").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoEstabelecimento) Then
                cmd.Parameters("@No_Estabelecimento").Value = .NoEstabelecimento
            Else
                cmd.Parameters("@No_Estabelecimento").Value = Convert.DBNull
            End If

            ' No_LanCcBancaria uses the nonzero test, like CdPessoaUsuaria, so 0 is stored as
            ' NULL, whereas the neighbouring No_ fields that use IsDBNull send 0 as 0.
            If .NoLanCcBancaria Then
                cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                cmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoResumoDeVenda) Then
                cmd.Parameters("@No_ResumoDeVenda").Value = .NoResumoDeVenda
            Else
                cmd.Parameters("@No_ResumoDeVenda").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoSequenciaArquivo) Then
                cmd.Parameters("@No_SequenciaArquivo").Value = .NoSequenciaArquivo
            Else
                cmd.Parameters("@No_SequenciaArquivo").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoResumoVenda) Then
                cmd.Parameters("@No_TipoResumoVenda").Value = .NoTipoResumoVenda
            Else
                cmd.Parameters("@No_TipoResumoVenda").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtComprovanteVendaAceito) Then
                cmd.Parameters("@Qt_ComprovanteVendaAceito").Value = .QtComprovanteVendaAceito
            Else
                cmd.Parameters("@Qt_ComprovanteVendaAceito").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtComprovanteVendaRejeitado) Then
                cmd.Parameters("@Qt_ComprovanteVendaRejeitado").Value = .QtComprovanteVendaRejeitado
            Else
                cmd.Parameters("@Qt_ComprovanteVendaRejeitado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TxComissao) Then
                cmd.Parameters("@Tx_Comissao").Value = .TxComissao
            Else
                cmd.Parameters("@Tx_Comissao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TxGarantia) Then
                cmd.Parameters("@Tx_Garantia").Value = .TxGarantia
            Else
                cmd.Parameters("@Tx_Garantia").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBruto) Then
                cmd.Parameters("@Vl_Bruto").Value = .VlBruto
            Else
                cmd.Parameters("@Vl_Bruto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDesconto) Then
                cmd.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                cmd.Parameters("@Vl_Desconto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlLiquido) Then
                cmd.Parameters("@Vl_Liquido").Value = .VlLiquido
            Else
                cmd.Parameters("@Vl_Liquido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlRejeitado) Then
                cmd.Parameters("@Vl_Rejeitado").Value = .VlRejeitado
            Else
                cmd.Parameters("@Vl_Rejeitado").Value = Convert.DBNull
            End If

            ' Any value other than DBNull.Value, False included, is written as it is, so a False
            ' flag is stored as 0 and not as NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDuplicado) Then
                cmd.Parameters("@Ic_Duplicado").Value = .IcDuplicado
            Else
                cmd.Parameters("@Ic_Duplicado").Value = Convert.DBNull
            End If

        End With

        'Grava o Objeto no Banco de Dados
        Try
            ' The affected-row count returned by ExecuteNonQuery is discarded, so an insert that
            ' touches no row is not reported to the caller.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            ' The message of the new exception comes from ParaString.MergeSqlEParametro applied to
            ' the failed command and the error, and the SqlException is kept as the inner
            ' exception for callers that inspect it.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " _alterar "
    ''' <summary>
    ''' Builds the update command with the same 28 declarations as the insert builder. The two lists
    ''' are kept in step by hand, so adding a column means editing both builders and both
    ''' value-copying methods.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ResumoEletronicoCartaoEDIDALSQL._consultarSQLUpdate
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))
        With cmd
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_TipoResumoVenda", SqlDbType.VarChar, 50, "Ds_TipoResumoVenda")
            .Parameters.Add("@Dt_CapturaTransacao", SqlDbType.Date, 10, "Dt_CapturaTransacao")
            .Parameters.Add("@Dt_Credito", SqlDbType.Date, 10, "Dt_Credito")
            .Parameters.Add("@Dt_EmissaoArquivo", SqlDbType.Date, 10, "Dt_EmissaoArquivo")
            .Parameters.Add("@Dt_ResumoVenda", SqlDbType.Date, 10, "Dt_ResumoVenda")
            .Parameters.Add("@Id_ArquivoEDI", SqlDbType.Int, 10, "Id_ArquivoEDI")
            .Parameters.Add("@Id_ResumoEletronicoCartaoEDI", SqlDbType.BigInt, 10, "Id_ResumoEletronicoCartaoEDI")
            .Parameters.Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")
            .Parameters.Add("@Cd_BandeiraCartaoEDI", SqlDbType.Int, 10, "Cd_BandeiraCartaoEDI")
            .Parameters.Add("@No_Agencia", SqlDbType.Int, 10, "No_Agencia")
            .Parameters.Add("@No_Banco", SqlDbType.Int, 10, "No_Banco")
            .Parameters.Add("@No_Conta", SqlDbType.BigInt, 10, "No_Conta")
            .Parameters.Add("@No_Estabelecimento", SqlDbType.Int, 10, "No_Estabelecimento")
            .Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
            .Parameters.Add("@No_ResumoDeVenda", SqlDbType.BigInt, 10, "No_ResumoDeVenda")
            .Parameters.Add("@No_SequenciaArquivo", SqlDbType.Int, 10, "No_SequenciaArquivo")
            .Parameters.Add("@No_TipoResumoVenda", SqlDbType.Int, 10, "No_TipoResumoVenda")
            .Parameters.Add("@Qt_ComprovanteVendaAceito", SqlDbType.Int, 10, "Qt_ComprovanteVendaAceito")
            .Parameters.Add("@Qt_ComprovanteVendaRejeitado", SqlDbType.Int, 10, "Qt_ComprovanteVendaRejeitado")
            .Parameters.Add("@Tx_Comissao", SqlDbType.Decimal, 15, "Tx_Comissao")
            .Parameters.Add("@Tx_Garantia", SqlDbType.Decimal, 15, "Tx_Garantia")
            .Parameters.Add("@Vl_Bruto", SqlDbType.Decimal, 15, "Vl_Bruto")
            .Parameters.Add("@Vl_Desconto", SqlDbType.Decimal, 15, "Vl_Desconto")
            .Parameters.Add("@Vl_Liquido", SqlDbType.Decimal, 15, "Vl_Liquido")
            .Parameters.Add("@Vl_Rejeitado", SqlDbType.Decimal, 15, "Vl_Rejeitado")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Ic_Duplicado", SqlDbType.Bit, 6, "Ic_Duplicado")
        End With
        Return cmd
    End Function

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ResumoEletronicoCartaoEDIBO As ResumoEletronicoCartaoEDIBO) Implements IResumoEletronicoCartaoEDIDAL._alterar
        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ResumoEletronicoCartaoEDIBO
            ' Same nonzero rule as in the insert: CdPessoaUsuaria = 0 reaches the update as NULL.
            If .CdPessoaUsuaria Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .DsTipoResumoVenda IsNot Nothing Then
                cmd.Parameters("@Ds_TipoResumoVenda").Value = .DsTipoResumoVenda
            Else
                cmd.Parameters("@Ds_TipoResumoVenda").Value = Convert.DBNull
            End If

            If .DtCapturaTransacao <> Nothing Then
                cmd.Parameters("@Dt_CapturaTransacao").Value = .DtCapturaTransacao
            Else
                cmd.Parameters("@Dt_CapturaTransacao").Value = Convert.DBNull
            End If

            If .DtCredito <> Nothing Then
                cmd.Parameters("@Dt_Credito").Value = .DtCredito
            Else
                cmd.Parameters("@Dt_Credito").Value = Convert.DBNull
            End If

            If .DtEmissaoArquivo <> Nothing Then
                cmd.Parameters("@Dt_EmissaoArquivo").Value = .DtEmissaoArquivo
            Else
                cmd.Parameters("@Dt_EmissaoArquivo").Value = Convert.DBNull
            End If

            If .DtResumoVenda <> Nothing Then
                cmd.Parameters("@Dt_ResumoVenda").Value = .DtResumoVenda
            Else
                cmd.Parameters("@Dt_ResumoVenda").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IdArquivoEDI) Then
                cmd.Parameters("@Id_ArquivoEDI").Value = .IdArquivoEDI
            Else
                cmd.Parameters("@Id_ArquivoEDI").Value = Convert.DBNull
            End If

            If .IdResumoEletronicoCartaoEDI Then
                cmd.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = .IdResumoEletronicoCartaoEDI
            Else
                cmd.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = Convert.DBNull
            End If

            ' In an update too, these two codes become 0 rather than NULL when the property holds
            ' DBNull.Value.
            If Not IsDBNull(.CdAdministradoraCartaoEDI) Then
                cmd.Parameters("@Cd_AdministradoraCartaoEDI").Value = .CdAdministradoraCartaoEDI
            Else
                cmd.Parameters("@Cd_AdministradoraCartaoEDI").Value = 0
            End If

            If Not IsDBNull(.CdBandeiraCartaoEDI) Then
                cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = .CdBandeiraCartaoEDI
            Else
                cmd.Parameters("@Cd_BandeiraCartaoEDI").Value = 0
            End If

            If Not IsDBNull(.NoAgencia) Then
                cmd.Parameters("@No_Agencia").Value = .NoAgencia
            Else
                cmd.Parameters("@No_Agencia").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBanco) Then
                cmd.Parameters("@No_Banco").Value = .NoBanco
            Else
                cmd.Parameters("@No_Banco").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoConta) Then
                cmd.Parameters("@No_Conta").Value = .NoConta
            Else
                cmd.Parameters("@No_Conta").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoEstabelecimento) Then
                cmd.Parameters("@No_Estabelecimento").Value = .NoEstabelecimento
            Else
                cmd.Parameters("@No_Estabelecimento").Value = Convert.DBNull
            End If

            If .NoLanCcBancaria Then
                cmd.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
            Else
                cmd.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoResumoDeVenda) Then
                cmd.Parameters("@No_ResumoDeVenda").Value = .NoResumoDeVenda
            Else
                cmd.Parameters("@No_ResumoDeVenda").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoSequenciaArquivo) Then
                cmd.Parameters("@No_SequenciaArquivo").Value = .NoSequenciaArquivo
            Else
                cmd.Parameters("@No_SequenciaArquivo").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoResumoVenda) Then
                cmd.Parameters("@No_TipoResumoVenda").Value = .NoTipoResumoVenda
            Else
                cmd.Parameters("@No_TipoResumoVenda").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtComprovanteVendaAceito) Then
                cmd.Parameters("@Qt_ComprovanteVendaAceito").Value = .QtComprovanteVendaAceito
            Else
                cmd.Parameters("@Qt_ComprovanteVendaAceito").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtComprovanteVendaRejeitado) Then
                cmd.Parameters("@Qt_ComprovanteVendaRejeitado").Value = .QtComprovanteVendaRejeitado
            Else
                cmd.Parameters("@Qt_ComprovanteVendaRejeitado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TxComissao) Then
                cmd.Parameters("@Tx_Comissao").Value = .TxComissao
            Else
                cmd.Parameters("@Tx_Comissao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TxGarantia) Then
                cmd.Parameters("@Tx_Garantia").Value = .TxGarantia
            Else
                cmd.Parameters("@Tx_Garantia").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBruto) Then
                cmd.Parameters("@Vl_Bruto").Value = .VlBruto
            Else
                cmd.Parameters("@Vl_Bruto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDesconto) Then
                cmd.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                cmd.Parameters("@Vl_Desconto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlLiquido) Then
                cmd.Parameters("@Vl_Liquido").Value = .VlLiquido
            Else
                cmd.Parameters("@Vl_Liquido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlRejeitado) Then
                cmd.Parameters("@Vl_Rejeitado").Value = .VlRejeitado
            Else
                cmd.Parameters("@Vl_Rejeitado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDuplicado) Then
                cmd.Parameters("@Ic_Duplicado").Value = .IcDuplicado
            Else
                cmd.Parameters("@Ic_Duplicado").Value = Convert.DBNull
            End If
        End With

        'Atualiza o Objeto no Banco de Dados
        Try
            ' As with the insert, the row count is ignored, so when no row matches, the call still
            ' returns normally and reports nothing.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " _consultar "
    ''' <summary>
    ''' Returns an open reader over rows that match optional filters. Integer filters left at 0 and
    ''' text filters left blank add no parameter. The same values go to _consultarSQLSelect, which
    ''' builds the text, and every placeholder in that text must have a parameter added below or SQL
    ''' Server rejects the command.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
        Optional CdPessoaUsuaria As Integer = 0, _
        Optional IdArquivoEDI As Integer = 0, _
        Optional IdResumoEletronicoCartaoEDI As Integer = 0, _
		Optional NmAdministradoraCartao As String = "", _
        Optional NmBandeira As String = "", _
        Optional NoEstabelecimento As Integer = 0, _
        Optional NoLanCcBancaria As Integer = 0, _
        Optional NoResumoDeVenda As Integer = 0, _
        Optional NoTipoResumoVenda As Integer = 0 _
    ) As Common.DbDataReader Implements IResumoEletronicoCartaoEDIDAL._consultar

        Dim sql As String = ResumoEletronicoCartaoEDIDALSQL._consultarSQLSelect( _
        CdPessoaUsuaria, IdArquivoEDI, IdResumoEletronicoCartaoEDI, NmAdministradoraCartao, NmBandeira, NoEstabelecimento, NoLanCcBancaria, NoResumoDeVenda, NoTipoResumoVenda)
        ' Here BDados.Conexao goes to the SqlCommand constructor without the explicit cast the
        ' write builders use, so the object it holds must be a SqlConnection.
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        ' A bare If on an Integer is False only for 0, so a value of 0 means no filter; for
        ' example CdPessoaUsuaria = 0 adds no @CdPessoaUsuaria parameter at all.
        If CdPessoaUsuaria Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If IdArquivoEDI Then
            With cmd
                .Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
                .Parameters("@IdArquivoEDI").Value = IdArquivoEDI
            End With
        End If

        If IdResumoEletronicoCartaoEDI Then
            With cmd
                .Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
                .Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
            End With
        End If

		' A text filter is added when something remains after trimming, but the untrimmed string
		' is the value bound, so leading and trailing spaces reach the query.
		If NmAdministradoraCartao.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmAdministradoraCartao", SqlDbType.VarChar)
                .Parameters("@NmAdministradoraCartao").Value = NmAdministradoraCartao
            End With
        End If
        If NmBandeira.Trim <> "" Then
            With cmd
                .Parameters.Add("@NmBandeira", SqlDbType.VarChar)
                .Parameters("@NmBandeira").Value = NmBandeira
            End With
        End If
        If NoEstabelecimento Then
            With cmd
                .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                .Parameters("@NoEstabelecimento").Value = NoEstabelecimento
            End With
        End If

        If NoLanCcBancaria Then
            With cmd
                .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
                .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
            End With
        End If

        If NoResumoDeVenda Then
            With cmd
                .Parameters.Add("@NoResumoDeVenda", SqlDbType.Int)
                .Parameters("@NoResumoDeVenda").Value = NoResumoDeVenda
            End With
        End If

        If NoTipoResumoVenda Then
            With cmd
                .Parameters.Add("@NoTipoResumoVenda", SqlDbType.Int)
                .Parameters("@NoTipoResumoVenda").Value = NoTipoResumoVenda
            End With
        End If

        ' This second check catches strings made only of spaces. Trim leaves them blank, so the
        ' block above skipped them, yet they differ from String.Empty. For example "  " skips the
        ' first block and is added here, while "ABC" was added above and the Contains test stops a
        ' duplicate parameter.
        If NmAdministradoraCartao <> String.Empty AndAlso Not cmd.Parameters.Contains("@NmAdministradoraCartao") Then
            With cmd
                .Parameters.Add("@NmAdministradoraCartao", SqlDbType.VarChar)
                .Parameters("@NmAdministradoraCartao").Value = NmAdministradoraCartao
            End With
        End If

        ' Same rule for NmBandeira: "   " is bound here, while an empty string is never bound.
        If NmBandeira <> String.Empty AndAlso Not cmd.Parameters.Contains("@NmBandeira") Then
            With cmd
                .Parameters.Add("@NmBandeira", SqlDbType.VarChar)
                .Parameters("@NmBandeira").Value = NmBandeira
            End With
        End If

        Try
            ' The reader keeps the connection busy until it is closed. The caller owns it and must
            ' close it before running another command on the same connection, unless that
            ' connection allows multiple active result sets.
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " _obter "
    ''' <summary>
    ''' Reads one summary by user code and identifier. A key left at 0 adds no parameter, matching
    ''' the text that _obterSQLSelect builds from the same two values. The caller receives an open
    ''' reader and must close it.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As System.Data.Common.DbDataReader Implements IResumoEletronicoCartaoEDIDAL._obter
        Dim sql As String = ResumoEletronicoCartaoEDIDALSQL._obterSQLSelect(CdPessoaUsuaria, IdResumoEletronicoCartaoEDI)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        ' The ByRef arguments are only read here, so the caller's variables are never changed.
        If CdPessoaUsuaria Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If IdResumoEletronicoCartaoEDI Then
            With cmd
                .Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
                .Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
            End With
        End If

        Try
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " _obterNoCheckSum "
    ''' <summary>
    ''' Returns one integer from the query that _obterNoCheckSumSQLSelect builds for the given keys,
    ''' or 0 when the database returns NULL. Keys left at 0 add no parameter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As Integer Implements IResumoEletronicoCartaoEDIDAL._obterNoCheckSum
        Dim sql As String = ResumoEletronicoCartaoEDIDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, IdResumoEletronicoCartaoEDI)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        If CdPessoaUsuaria Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If IdResumoEletronicoCartaoEDI Then
            With cmd
                .Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
                .Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
            End With
        End If

        Try
            ' ExecuteScalar runs once for this NULL test and again to get the value returned, so
            ' the query is sent twice per call. When no row comes back the scalar is Nothing,
            ' IsDBNull is False, and the second result becomes 0 on conversion to Integer.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            End If
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region " _obterUltimoIdResumoEletronicoCartaoEDI "
    Private Function _obterUltimoIdResumoEletronicoCartaoEDI(
        ByRef BDados As BancoDeDados,
        CdPessoaUsuaria As Integer
    ) As Long Implements IResumoEletronicoCartaoEDIDAL._obterUltimoIdResumoEletronicoCartaoEDI

        Dim sql As String = ResumoEletronicoCartaoEDIDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        ' With CdPessoaUsuaria = 0 the command runs with no parameters at all.
        If CdPessoaUsuaria Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The scalar is converted to Long on return; a result with no row gives Nothing, which
            ' converts to 0.
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " _excluir "
    ''' <summary>
    ''' Declares the two key parameters for the delete with their SQL types; their values are set by
    ''' _excluir after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As Common.DbCommand
        Dim sql As String = ResumoEletronicoCartaoEDIDALSQL._consultarSQLDelete
        Dim cmd As New SqlCommand(sql, CType(conexao, SqlClient.SqlConnection))
        With cmd
            .Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Id_ResumoEletronicoCartaoEDI", System.Data.SqlDbType.BigInt, 10, "Id_ResumoEletronicoCartaoEDI")
        End With
        Return cmd
    End Function
    ''' <summary>
    ''' Deletes by user code and identifier. Both keys are bound as given, without the nonzero test
    ''' used by the read methods, so 0 is sent as 0 rather than left out or turned into NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) Implements IResumoEletronicoCartaoEDIDAL._excluir
        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, IdResumoEletronicoCartaoEDI)
        With cmd
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

            ' The parameter is BigInt, so the Integer argument widens without loss.
            .Parameters("@Id_ResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#Region " _existe "
    ''' <summary>
    ''' Reports whether the query from _existeSQLSelect returns a non-empty first value. Keys left
    ''' at 0 add no parameter, as in _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As Boolean Implements IResumoEletronicoCartaoEDIDAL._existe
        Dim sql As String = ResumoEletronicoCartaoEDIDALSQL._existeSQLSelect(CdPessoaUsuaria, IdResumoEletronicoCartaoEDI)
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        ' Holds the scalar after conversion to String, so the test below works on text, whatever
        ' column type the query returns.
        Dim strRetorno As String
        If CdPessoaUsuaria Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If IdResumoEletronicoCartaoEDI Then
            With cmd
                .Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
                .Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
            End With
        End If

        Try
            ' A numeric result such as 1 becomes "1", which is not empty, so the method returns
            ' True. With no row the scalar is Nothing, which VB string comparison treats as equal
            ' to String.Empty, so the method returns False.
            strRetorno = cmd.ExecuteScalar
            If strRetorno <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " _consultarIdentificador "
    ''' <summary>
    ''' Runs the same identifier query as _obterUltimoIdResumoEletronicoCartaoEDI with no filter
    ''' parameter, and returns the result as Integer rather than Long.
    ''' </summary>
    Private Function _consultarIdentificador(
        ByRef BDados As BancoDeDados
    ) As Integer Implements IResumoEletronicoCartaoEDIDAL._consultarIdentificador
        Dim sql As String = ResumoEletronicoCartaoEDIDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(sql, BDados.Conexao)
        Try
            ' A scalar beyond the Integer range raises OverflowException during the implicit
            ' conversion. That is not a SqlException, so it leaves through the second Catch and is
            ' not wrapped.
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

End Class
