' Reads and writes the ResumoDeVendaEDI table on SQL Server through an ADO.NET connection supplied
' by the caller's BancoDeDados object. The public interface members are implemented privately and
' take their SQL text from ResumoDeVendaEDIDALSQL. Insert and update each build a fully
' parameterised SqlCommand in a private factory, then fill every parameter from a
' ResumoDeVendaEDIBO object. Reads return either an open data reader or a single scalar value.
' Every database call wraps a SqlException in an ExecuteSqlException. Option Strict Off lets the
' scalar results below convert implicitly to String and Integer.
Option Strict Off
Imports Microsoft.VisualBasic
Imports System.Data.Common
Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Objeto de Acesso a Dados da tabela ResumoDeVendaEDI
''' </summary>
Public Class ResumoDeVendaEDIDALSqlServer
    Implements IResumoDeVendaEDIDAL


    ''' <summary>
    ''' Consultar dados da tabela
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
                         Optional ByVal DtCredito As String = "", _
Optional ByVal IdAdministradoraCartao As Integer = 0, _
Optional ByVal IdArquivoEDI As Integer = 0, _
Optional ByVal IdResumoDeVenda As Integer = 0, _
Optional ByVal NoAgencia As Integer = 0, _
Optional ByVal NoBanco As Integer = 0, _
Optional ByVal NoConta As Integer = 0, _
Optional ByVal NoEstabelecimento As Integer = 0, _
Optional ByVal NoResumoDeVenda As Integer = 0, _
Optional ByVal NoTipoResumoVenda As Integer = 0 _
) As Common.DbDataReader _
Implements IResumoDeVendaEDIDAL._consultar

        ' The same ten filter values go to the SQL builder and to the parameter steps below. A
        ' parameter is only added when its value differs from its default, so the placeholders in
        ' the returned text must match that rule name for name.
        Dim SQL As String = ResumoDeVendaEDIDALSQL._consultarSQLSelect(DtCredito, IdAdministradoraCartao, IdArquivoEDI, IdResumoDeVenda, NoAgencia, _
NoBanco, NoConta, NoEstabelecimento, NoResumoDeVenda, NoTipoResumoVenda)

        ' The command runs on the caller's connection, which must already be open. The reader
        ' returned below keeps that connection busy until the caller closes it.
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        ' An empty credit date, or one made only of spaces, adds no @DtCredito parameter. Callers
        ' omit this filter by passing an empty string.
        If DtCredito.Trim <> "" Then
            With cmd
                .Parameters.Add("@DtCredito", SqlDbType.VarChar)
                .Parameters("@DtCredito").Value = DtCredito
            End With
        End If

        ' Zero means "no filter" for every integer argument, so a row whose value is 0 cannot be
        ' selected by that value. For example, (BDados, "", 5) adds only @IdAdministradoraCartao =
        ' 5.
        If IdAdministradoraCartao <> 0 Then
            With cmd
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If IdArquivoEDI <> 0 Then
            With cmd
                .Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
                .Parameters("@IdArquivoEDI").Value = IdArquivoEDI
            End With
        End If

        If IdResumoDeVenda <> 0 Then
            With cmd
                .Parameters.Add("@IdResumoDeVenda", SqlDbType.Int)
                .Parameters("@IdResumoDeVenda").Value = IdResumoDeVenda
            End With
        End If

        If NoAgencia <> 0 Then
            With cmd
                .Parameters.Add("@NoAgencia", SqlDbType.Int)
                .Parameters("@NoAgencia").Value = NoAgencia
            End With
        End If

        If NoBanco <> 0 Then
            With cmd
                .Parameters.Add("@NoBanco", SqlDbType.Int)
                .Parameters("@NoBanco").Value = NoBanco
            End With
        End If

        If NoConta <> 0 Then
            With cmd
                .Parameters.Add("@NoConta", SqlDbType.Int)
                .Parameters("@NoConta").Value = NoConta
            End With
        End If

        If NoEstabelecimento <> 0 Then
            With cmd
                .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                .Parameters("@NoEstabelecimento").Value = NoEstabelecimento
            End With
        End If

        If NoResumoDeVenda <> 0 Then
            With cmd
                .Parameters.Add("@NoResumoDeVenda", SqlDbType.Int)
                .Parameters("@NoResumoDeVenda").Value = NoResumoDeVenda
            End With
        End If

        If NoTipoResumoVenda <> 0 Then
            With cmd
                .Parameters.Add("@NoTipoResumoVenda", SqlDbType.Int)
                .Parameters("@NoTipoResumoVenda").Value = NoTipoResumoVenda
            End With
        End If

        ' ExecuteReader hands an open reader to the caller, who owns it and must close it before
        ' running another command on the same connection.
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' A SqlException is rethrown as ExecuteSqlException, with the original kept as its
            ' inner exception. Other exceptions are rethrown unchanged; the same pattern ends
            ' every method that touches the database.
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Consultar todos dados da tabela
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados) As Common.DbDataReader Implements IResumoDeVendaEDIDAL._obter

        ' Takes no filter and adds no parameters, so the query text runs exactly as the SQL class
        ' returns it.
        Dim SQL As String = ResumoDeVendaEDIDALSQL._obterSQLSelect()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Incluir dados da tabela
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ResumoDeVendaEDIBO As ResumoDeVendaEDIBO) Implements IResumoDeVendaEDIDAL._incluir
        ' The factory has already declared all 23 parameters by name, and the indexer lookups
        ' below depend on them. A name set here but not declared there throws before the statement
        ' runs.
        Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ResumoDeVendaEDIBO

            ' Nullable fields are mapped in one of three ways. Most fields become NULL only when
            ' they hold DBNull itself, so a zero is stored as zero.
            If Not IsDBNull(.DtCredito) Then
                cmd.Parameters("@DtCredito").Value = .DtCredito
            Else
                cmd.Parameters("@DtCredito").Value = Convert.DBNull
            End If

            ' The credit date instead becomes NULL when it equals its type's default value
            ' (Nothing).
            If .DtResumoVenda <> Nothing Then
                cmd.Parameters("@DtResumoVenda").Value = .DtResumoVenda
            Else
                cmd.Parameters("@DtResumoVenda").Value = Convert.DBNull
            End If

            ' For IdAdministradoraCartao, IdArquivoEDI, IdBandeira and NoEstabelecimento, zero is
            ' stored as NULL. For example, IdBandeira = 0 inserts NULL, while
            ' QtComprovanteVendaAceito = 0 inserts 0.
            If .IdAdministradoraCartao <> 0 Then
                cmd.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
            Else
                cmd.Parameters("@IdAdministradoraCartao").Value = Convert.DBNull
            End If

            If .IdArquivoEDI <> 0 Then
                cmd.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI
            Else
                cmd.Parameters("@IdArquivoEDI").Value = Convert.DBNull
            End If

            If .IdBandeira <> 0 Then
                cmd.Parameters("@IdBandeira").Value = .IdBandeira
            Else
                cmd.Parameters("@IdBandeira").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IdResumoDeVenda) Then
                cmd.Parameters("@IdResumoDeVenda").Value = .IdResumoDeVenda
            Else
                cmd.Parameters("@IdResumoDeVenda").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoAgencia) Then
                cmd.Parameters("@NoAgencia").Value = .NoAgencia
            Else
                cmd.Parameters("@NoAgencia").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBanco) Then
                cmd.Parameters("@NoBanco").Value = .NoBanco
            Else
                cmd.Parameters("@NoBanco").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoConta) Then
                cmd.Parameters("@NoConta").Value = .NoConta
            Else
                cmd.Parameters("@NoConta").Value = Convert.DBNull
            End If

            If .NoEstabelecimento <> 0 Then
                cmd.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
            Else
                cmd.Parameters("@NoEstabelecimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoResumoDeVenda) Then
                cmd.Parameters("@NoResumoDeVenda").Value = .NoResumoDeVenda
            Else
                cmd.Parameters("@NoResumoDeVenda").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoResumoVenda) Then
                cmd.Parameters("@NoTipoResumoVenda").Value = .NoTipoResumoVenda
            Else
                cmd.Parameters("@NoTipoResumoVenda").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtComprovanteVendaAceito) Then
                cmd.Parameters("@QtComprovanteVendaAceito").Value = .QtComprovanteVendaAceito
            Else
                cmd.Parameters("@QtComprovanteVendaAceito").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtComprovanteVendaRejeitado) Then
                cmd.Parameters("@QtComprovanteVendaRejeitado").Value = .QtComprovanteVendaRejeitado
            Else
                cmd.Parameters("@QtComprovanteVendaRejeitado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBruto) Then
                cmd.Parameters("@VlBruto").Value = .VlBruto
            Else
                cmd.Parameters("@VlBruto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDesconto) Then
                cmd.Parameters("@VlDesconto").Value = .VlDesconto
            Else
                cmd.Parameters("@VlDesconto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlGorjeta) Then
                cmd.Parameters("@VlGorjeta").Value = .VlGorjeta
            Else
                cmd.Parameters("@VlGorjeta").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlLiquido) Then
                cmd.Parameters("@VlLiquido").Value = .VlLiquido
            Else
                cmd.Parameters("@VlLiquido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlRejeitado) Then
                cmd.Parameters("@VlRejeitado").Value = .VlRejeitado
            Else
                cmd.Parameters("@VlRejeitado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTaxaServico) Then
                cmd.Parameters("@VlTaxaServico").Value = .VlTaxaServico
            Else
                cmd.Parameters("@VlTaxaServico").Value = Convert.DBNull
            End If

            ' The installment fields are copied as they are, with no check for a default or DBNull
            ' value.
            cmd.Parameters("@NoParcela").Value = .NoParcela
            cmd.Parameters("@QtParcela").Value = .QtParcela
            ' A Nothing identifier is sent as an empty string, so this path never writes NULL to
            ' DsIdentificadorUnico. The value is sent as varchar(50).
            cmd.Parameters("@DsIdentificadorUnico").Value = If(.DsIdentificadorUnico, String.Empty)
        End With

        ' ExecuteNonQuery's row count is discarded, so an insert that affects no rows does not
        ' raise an error here.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Alterar dados da tabela
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ResumoDeVendaEDIBO As ResumoDeVendaEDIBO) Implements IResumoDeVendaEDIDAL._alterar
        ' The update command declares only twenty parameters. The field mapping below must stay in
        ' step with that list and with the insert mapping.
        Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ResumoDeVendaEDIBO

            ' Uses the same three null rules as _incluir: DBNull becomes NULL for most fields, the
            ' type default for the sale-summary date, and zero for the four identifier fields.
            If Not IsDBNull(.DtCredito) Then
                cmd.Parameters("@DtCredito").Value = .DtCredito
            Else
                cmd.Parameters("@DtCredito").Value = Convert.DBNull
            End If

            If .DtResumoVenda <> Nothing Then
                cmd.Parameters("@DtResumoVenda").Value = .DtResumoVenda
            Else
                cmd.Parameters("@DtResumoVenda").Value = Convert.DBNull
            End If

            ' Zero is written as NULL here too, so an update cannot store an actual 0 in
            ' IdAdministradoraCartao, IdArquivoEDI, IdBandeira or NoEstabelecimento.
            If .IdAdministradoraCartao <> 0 Then
                cmd.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
            Else
                cmd.Parameters("@IdAdministradoraCartao").Value = Convert.DBNull
            End If

            If .IdArquivoEDI <> 0 Then
                cmd.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI
            Else
                cmd.Parameters("@IdArquivoEDI").Value = Convert.DBNull
            End If

            If .IdBandeira <> 0 Then
                cmd.Parameters("@IdBandeira").Value = .IdBandeira
            Else
                cmd.Parameters("@IdBandeira").Value = Convert.DBNull
            End If

            ' IdResumoDeVenda is sent like any other field, and the update text decides whether it
            ' is used to locate the row.
            If Not IsDBNull(.IdResumoDeVenda) Then
                cmd.Parameters("@IdResumoDeVenda").Value = .IdResumoDeVenda
            Else
                cmd.Parameters("@IdResumoDeVenda").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoAgencia) Then
                cmd.Parameters("@NoAgencia").Value = .NoAgencia
            Else
                cmd.Parameters("@NoAgencia").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBanco) Then
                cmd.Parameters("@NoBanco").Value = .NoBanco
            Else
                cmd.Parameters("@NoBanco").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoConta) Then
                cmd.Parameters("@NoConta").Value = .NoConta
            Else
                cmd.Parameters("@NoConta").Value = Convert.DBNull
            End If

            If .NoEstabelecimento <> 0 Then
                cmd.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
            Else
                cmd.Parameters("@NoEstabelecimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoResumoDeVenda) Then
                cmd.Parameters("@NoResumoDeVenda").Value = .NoResumoDeVenda
            Else
                cmd.Parameters("@NoResumoDeVenda").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoResumoVenda) Then
                cmd.Parameters("@NoTipoResumoVenda").Value = .NoTipoResumoVenda
            Else
                cmd.Parameters("@NoTipoResumoVenda").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtComprovanteVendaAceito) Then
                cmd.Parameters("@QtComprovanteVendaAceito").Value = .QtComprovanteVendaAceito
            Else
                cmd.Parameters("@QtComprovanteVendaAceito").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtComprovanteVendaRejeitado) Then
                cmd.Parameters("@QtComprovanteVendaRejeitado").Value = .QtComprovanteVendaRejeitado
            Else
                cmd.Parameters("@QtComprovanteVendaRejeitado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlBruto) Then
                cmd.Parameters("@VlBruto").Value = .VlBruto
            Else
                cmd.Parameters("@VlBruto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDesconto) Then
                cmd.Parameters("@VlDesconto").Value = .VlDesconto
            Else
                cmd.Parameters("@VlDesconto").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlGorjeta) Then
                cmd.Parameters("@VlGorjeta").Value = .VlGorjeta
            Else
                cmd.Parameters("@VlGorjeta").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlLiquido) Then
                cmd.Parameters("@VlLiquido").Value = .VlLiquido
            Else
                cmd.Parameters("@VlLiquido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlRejeitado) Then
                cmd.Parameters("@VlRejeitado").Value = .VlRejeitado
            Else
                cmd.Parameters("@VlRejeitado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTaxaServico) Then
                cmd.Parameters("@VlTaxaServico").Value = .VlTaxaServico
            Else
                cmd.Parameters("@VlTaxaServico").Value = Convert.DBNull
            End If

        End With

        ' As in _incluir, the number of affected rows is not checked, so an update that matches no
        ' row completes silently.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Excluir dados da tabela
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados) Implements IResumoDeVendaEDIDAL._excluir
        ' The delete command carries no parameters and no values from a business object. Whatever
        ' rows it removes are fixed by the SQL text itself.
        Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Verifica a existência dos dados da tabela
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados) As Boolean Implements IResumoDeVendaEDIDAL._existe

        ' The query is run for its first column of its first row only.
        Dim SQL As String = ResumoDeVendaEDIDALSQL._existeSQLSelect()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        Try
            ' With no rows, ExecuteScalar returns Nothing. In Visual Basic a Nothing string equals
            ' String.Empty, so the check below returns False both for no row and for an empty text
            ' value.
            Dim existe As String = cmd.ExecuteScalar()
            ' Any non-empty first value, even "0", counts as existing.
            If existe = String.Empty Then
                Return False
            End If
            Return True
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Verifica o identificador dos dados da tabela
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IResumoDeVendaEDIDAL._consultarIdentificador

        Dim SQL As String = ResumoDeVendaEDIDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        Try
            ' The scalar is converted implicitly to Integer. If there is no row, Nothing converts
            ' to 0, so a 0 result cannot be told apart from an empty result.
            Dim Identificador As Integer = cmd.ExecuteScalar()
            Return Identificador
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Obter o Checksum de todos os dados da tabela
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer Implements IResumoDeVendaEDIDAL._obterNoCheckSum

        ' The checksum query may return NULL, for example from an aggregate over no rows, and that
        ' case is reported as 0.
        Dim SQL As String = ResumoDeVendaEDIDALSQL._obterNoCheckSumSQLSelect()
        Dim cmd As New SqlCommand(SQL, BDados.Conexao)

        Try
            ' The first execution is only used to test for DBNull.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            End If
            ' The statement is executed a second time, and that second result is the one converted
            ' implicitly to Integer and returned.
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(cmd.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Define o comando de Incluir dados da tabela
    ''' </summary>
    ''' <returns>Objeto DBCommand com SQL Insert</returns>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        ' Builds the insert command with all 23 named parameters and no values. _incluir fills in
        ' every value before executing it.
        Dim SQL As String = ResumoDeVendaEDIDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(SQL, conexao)

        With cmd
            ' The fourth argument is a SourceColumn name, which is used only when the command is
            ' driven by a DbDataAdapter. Here values are always assigned explicitly.
            .Parameters.Add("@DtCredito", SqlDbType.VarChar, 18, "DtCredito")
            ' Size has no effect for fixed-length types such as DateTime, Int, BigInt and Decimal.
            ' It only limits the length of the VarChar parameters.
            .Parameters.Add("@DtResumoVenda", SqlDbType.DateTime, 10, "DtResumoVenda")
            .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
            .Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
            .Parameters.Add("@IdBandeira", SqlDbType.Int, 10, "IdBandeira")
            ' IdResumoDeVenda and NoConta are declared BigInt, while the other identifiers are
            ' Int. Values assigned to them must fit that type or conversion fails at execution.
            .Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
            .Parameters.Add("@NoAgencia", SqlDbType.Int, 10, "NoAgencia")
            .Parameters.Add("@NoBanco", SqlDbType.Int, 10, "NoBanco")
            .Parameters.Add("@NoConta", SqlDbType.BigInt, 15, "NoConta")
            .Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
            .Parameters.Add("@NoResumoDeVenda", SqlDbType.Int, 10, "NoResumoDeVenda")
            .Parameters.Add("@NoTipoResumoVenda", SqlDbType.Int, 10, "NoTipoResumoVenda")
            .Parameters.Add("@QtComprovanteVendaAceito", SqlDbType.Int, 10, "QtComprovanteVendaAceito")
            .Parameters.Add("@QtComprovanteVendaRejeitado", SqlDbType.Int, 10, "QtComprovanteVendaRejeitado")
            ' Monetary values go out as Decimal parameters with no precision or scale set on them
            ' here.
            .Parameters.Add("@VlBruto", SqlDbType.Decimal, 15, "VlBruto")
            .Parameters.Add("@VlDesconto", SqlDbType.Decimal, 15, "VlDesconto")
            .Parameters.Add("@VlGorjeta", SqlDbType.Decimal, 15, "VlGorjeta")
            .Parameters.Add("@VlLiquido", SqlDbType.Decimal, 15, "VlLiquido")
            .Parameters.Add("@VlRejeitado", SqlDbType.Decimal, 15, "VlRejeitado")
            .Parameters.Add("@VlTaxaServico", SqlDbType.Decimal, 15, "VlTaxaServico")
            .Parameters.Add("@NoParcela", SqlDbType.Int, 10, "NoParcela")
            .Parameters.Add("@QtParcela", SqlDbType.Int, 10, "QtParcela")
            ' Last of the insert parameters. Each name must also appear as a placeholder in the
            ' text from _consultarSQLInsert, or SQL Server rejects the statement.
            .Parameters.Add("@DsIdentificadorUnico", SqlDbType.VarChar, 50, "DsIdentificadorUnico")
        End With

        ' The concrete SqlCommand is returned as DbCommand. Callers use only the name indexer and
        ' the execute methods.
        Return cmd

    End Function

    ''' <summary>
    ''' Define o comando de Alterar dados da tabela
    ''' </summary>
    ''' <returns>Objeto DBCommand com SQL Update</returns>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        ' The names and types here repeat the first twenty insert declarations, so a type change
        ' to a shared field must be made in both factories.
        Dim SQL As String = ResumoDeVendaEDIDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(SQL, conexao)

        With cmd
            ' This list must hold the twenty names _alterar sets, the insert list's less NoParcela,
            ' QtParcela and DsIdentificadorUnico.
            .Parameters.Add("@DtCredito", SqlDbType.VarChar, 18, "DtCredito")
            .Parameters.Add("@DtResumoVenda", SqlDbType.DateTime, 10, "DtResumoVenda")
            .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
            .Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
            .Parameters.Add("@IdBandeira", SqlDbType.Int, 10, "IdBandeira")
            .Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
            .Parameters.Add("@NoAgencia", SqlDbType.Int, 10, "NoAgencia")
            .Parameters.Add("@NoBanco", SqlDbType.Int, 10, "NoBanco")
            .Parameters.Add("@NoConta", SqlDbType.BigInt, 15, "NoConta")
            .Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
            .Parameters.Add("@NoResumoDeVenda", SqlDbType.Int, 10, "NoResumoDeVenda")
            .Parameters.Add("@NoTipoResumoVenda", SqlDbType.Int, 10, "NoTipoResumoVenda")
            .Parameters.Add("@QtComprovanteVendaAceito", SqlDbType.Int, 10, "QtComprovanteVendaAceito")
            .Parameters.Add("@QtComprovanteVendaRejeitado", SqlDbType.Int, 10, "QtComprovanteVendaRejeitado")
            .Parameters.Add("@VlBruto", SqlDbType.Decimal, 15, "VlBruto")
            .Parameters.Add("@VlDesconto", SqlDbType.Decimal, 15, "VlDesconto")
            .Parameters.Add("@VlGorjeta", SqlDbType.Decimal, 15, "VlGorjeta")
            .Parameters.Add("@VlLiquido", SqlDbType.Decimal, 15, "VlLiquido")
            .Parameters.Add("@VlRejeitado", SqlDbType.Decimal, 15, "VlRejeitado")
            .Parameters.Add("@VlTaxaServico", SqlDbType.Decimal, 15, "VlTaxaServico")
        End With

        Return cmd

    End Function

    ''' <summary>
    ''' Define o comando de Excluir dados da tabela
    ''' </summary>
    ''' <returns>Objeto DBCommand com SQL Delete</returns>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection) As DbCommand

        ' The command is returned without parameters, so the delete text must not contain any
        ' placeholders.
        Dim SQL As String = ResumoDeVendaEDIDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(SQL, conexao)

        ' The caller runs the command on the same connection it passed in and takes no further
        ' setup step.
        Return cmd

    End Function

End Class
