' Reads and writes imported XML item rows in SQL Server for IImportacaoXMLItemDAL callers. Every
' SQL text comes from ImportacaoXMLItemDALSQL, and only the parameters are bound here. Each
' operation builds a SqlCommand on the connection held by BDados, fills its parameters and runs
' it. A SqlException is wrapped in ExecuteSqlException through MergeSqlEParametro. Writes take two
' steps: a private builder declares the full parameter list, then the interface member assigns the
' values, mapping zero integers and missing keys to DBNull. The PAF checksum members pair an
' update command with a validation query whose scalar must equal zero.
Imports BriviLio.Valor.Comum.Conversor.ParaString
Imports System.Data.Common
Imports System.Data.SqlClient

Public Class ImportacaoXMLItemDALSqlServer
    Implements IImportacaoXMLItemDAL

    ''' <summary>
    ''' Runs a filtered select and returns an open reader. A filter is bound only when it carries a
    ''' value. An Int32 equal to 0 (the value of Nothing for Int32) is left out, so CdProduto = 0
    ''' filters on no product at all. Empty or whitespace strings are also left out. The same
    ''' arguments go to _consultarSQLSelect, so the parameters added here must stay in step with the
    ''' placeholders that text uses. String arguments must not be Nothing, because Trim is called on
    ''' them; the "" defaults cover omitted ones.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdProduto As Int32 = Nothing, Optional ByVal CdProdutoFornecedor As String = "", Optional ByVal DsChaveNfe As String = "", Optional ByVal NoItem As Int32 = Nothing) As DbDataReader Implements IImportacaoXMLItemDAL._consultar
        Dim vSQL As String = ImportacaoXMLItemDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto, CdProdutoFornecedor, DsChaveNfe, NoItem)
        Dim SQL As New SqlCommand(vSQL, BDados.Conexao)
        If Not CdPessoaUsuaria = Nothing Then
            With SQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If Not CdProduto = Nothing Then
            With SQL
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        ' Only the trimmed text decides whether the filter is present. The untrimmed value is what
        ' gets bound, so "  ABC " is sent with its spaces.
        If CdProdutoFornecedor.Trim <> "" Then
            With SQL
                .Parameters.Add("@CdProdutoFornecedor", SqlDbType.VarChar)
                .Parameters("@CdProdutoFornecedor").Value = CdProdutoFornecedor
            End With
        End If
        If DsChaveNfe.Trim <> "" Then
            With SQL
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If
        If Not NoItem = Nothing Then
            With SQL
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If
        ' The reader stays open on BDados.Conexao and the caller must close it. Until then, that
        ' connection cannot run another command unless it allows multiple active result sets.
        Try
            Return SQL.ExecuteReader
        Catch oExc As SqlException
            ' The failing command and the error both go to MergeSqlEParametro, and the original
            ' SqlException is kept as the inner exception. Other exceptions propagate from the
            ' next catch.
            Throw New ExecuteSqlException(MergeSqlEParametro(SQL, oExc), oExc)
        Catch oExc As Exception
            Throw oExc
        End Try
    End Function

    ''' <summary>
    ''' Uses the same omission rule as _consultar, limited to the three key values. A key of 0 or
    ''' blank text adds no parameter, and the text from _obterSQLSelect receives the same values.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DsChaveNfe As String, ByRef NoItem As Int32) As DbDataReader Implements IImportacaoXMLItemDAL._obter
        Dim vSQL As String = ImportacaoXMLItemDALSQL._obterSQLSelect(CdPessoaUsuaria, DsChaveNfe, NoItem)
        Dim SQL As New SqlCommand(vSQL, BDados.Conexao)
        If Not CdPessoaUsuaria = Nothing Then
            With SQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DsChaveNfe.Trim <> "" Then
            With SQL
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If
        If Not NoItem = Nothing Then
            With SQL
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If
        Try
            Return SQL.ExecuteReader
        Catch oExc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SQL, oExc), oExc)
        Catch oExc As Exception
            Throw oExc
        End Try
    End Function

    ''' <summary>
    ''' Inserts one item. _consultarComandoIncluir fixes the parameter list, and each of its twelve
    ''' parameters is given a value here, either the property or DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLItemBO As ImportacaoXMLItemBO) Implements IImportacaoXMLItemDAL._incluir
        Dim Comando As DbCommand
        With BDados
            Comando = _consultarComandoIncluir(.Conexao)
            With ImportacaoXMLItemBO
                ' For a numeric property, comparing with Nothing means comparing with zero. A
                ' CdCfop of 0 is therefore written as NULL, not as 0.
                If Not .CdCfop = Nothing Then
                    Comando.Parameters("@Cd_Cfop").Value = .CdCfop
                Else
                    Comando.Parameters("@Cd_Cfop").Value = Convert.DBNull
                End If
                ' IsDBNull is False for Nothing, so a property holding Nothing is passed through
                ' as Nothing rather than as DBNull.
                If Not IsDBNull(.CdOperacao) Then
                    Comando.Parameters("@Cd_Operacao").Value = .CdOperacao
                Else
                    Comando.Parameters("@Cd_Operacao").Value = Convert.DBNull
                End If
                If Not .CdPessoaUsuaria = Nothing Then
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If Not .CdProduto = Nothing Then
                    Comando.Parameters("@Cd_Produto").Value = .CdProduto
                Else
                    Comando.Parameters("@Cd_Produto").Value = Convert.DBNull
                End If
                ' The supplier code becomes NULL only when it is Nothing; an empty string is
                ' inserted as an empty string.
                If Not .CdProdutoFornecedor Is Nothing Then
                    Comando.Parameters("@Cd_ProdutoFornecedor").Value = .CdProdutoFornecedor
                Else
                    Comando.Parameters("@Cd_ProdutoFornecedor").Value = Convert.DBNull
                End If
                ' VB's <> operator treats Nothing and "" as equal, so either value in DsChaveNfe
                ' sends NULL.
                If .DsChaveNfe <> String.Empty Then
                    Comando.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
                Else
                    Comando.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If Not .NoItem = Nothing Then
                    Comando.Parameters("@No_Item").Value = .NoItem
                Else
                    Comando.Parameters("@No_Item").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TxConversao) Then
                    Comando.Parameters("@Tx_Conversao").Value = .TxConversao
                Else
                    Comando.Parameters("@Tx_Conversao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TxIcms) Then
                    Comando.Parameters("@Tx_Icms").Value = .TxIcms
                Else
                    Comando.Parameters("@Tx_Icms").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlBCIcms) Then
                    Comando.Parameters("@Vl_BCIcms").Value = .VlBCIcms
                Else
                    Comando.Parameters("@Vl_BCIcms").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlPrecoVenda) Then
                    Comando.Parameters("@Vl_PrecoVenda").Value = .VlPrecoVenda
                Else
                    Comando.Parameters("@Vl_PrecoVenda").Value = Convert.DBNull
                End If
            End With
            ' The affected-row count from ExecuteNonQuery is not read, so the caller is not told
            ' how many rows the insert touched.
            Try
                Comando.ExecuteNonQuery()
            Catch oExc As SqlException
                Throw New ExecuteSqlException(MergeSqlEParametro(Comando, oExc), oExc)
            Catch oExc As Exception
                Throw oExc
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Updates an item with the same value-to-NULL mapping as _incluir, parameter for parameter.
    ''' The text from _consultarSQLUpdate alone decides which row changes. Keep the two mappings
    ''' identical, or an update could store NULL where the insert stored a value.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLItemBO As ImportacaoXMLItemBO) Implements IImportacaoXMLItemDAL._alterar
        Dim Comando As DbCommand
        With BDados
            Comando = _consultarComandoAtualizar(.Conexao)
            With ImportacaoXMLItemBO
                If Not .CdCfop = Nothing Then
                    Comando.Parameters("@Cd_Cfop").Value = .CdCfop
                Else
                    Comando.Parameters("@Cd_Cfop").Value = Convert.DBNull
                End If
                If Not IsDBNull(.CdOperacao) Then
                    Comando.Parameters("@Cd_Operacao").Value = .CdOperacao
                Else
                    Comando.Parameters("@Cd_Operacao").Value = Convert.DBNull
                End If
                If Not .CdPessoaUsuaria = Nothing Then
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If Not .CdProduto = Nothing Then
                    Comando.Parameters("@Cd_Produto").Value = .CdProduto
                Else
                    Comando.Parameters("@Cd_Produto").Value = Convert.DBNull
                End If
                If Not .CdProdutoFornecedor Is Nothing Then
                    Comando.Parameters("@Cd_ProdutoFornecedor").Value = .CdProdutoFornecedor
                Else
                    Comando.Parameters("@Cd_ProdutoFornecedor").Value = Convert.DBNull
                End If
                ' As in _incluir, Nothing and "" both send NULL for this key.
                If .DsChaveNfe <> String.Empty Then
                    Comando.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
                Else
                    Comando.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
                End If
                If Not IsDBNull(.IcSincronizado) Then
                    Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If Not .NoItem = Nothing Then
                    Comando.Parameters("@No_Item").Value = .NoItem
                Else
                    Comando.Parameters("@No_Item").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TxConversao) Then
                    Comando.Parameters("@Tx_Conversao").Value = .TxConversao
                Else
                    Comando.Parameters("@Tx_Conversao").Value = Convert.DBNull
                End If
                If Not IsDBNull(.TxIcms) Then
                    Comando.Parameters("@Tx_Icms").Value = .TxIcms
                Else
                    Comando.Parameters("@Tx_Icms").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlBCIcms) Then
                    Comando.Parameters("@Vl_BCIcms").Value = .VlBCIcms
                Else
                    Comando.Parameters("@Vl_BCIcms").Value = Convert.DBNull
                End If
                If Not IsDBNull(.VlPrecoVenda) Then
                    Comando.Parameters("@Vl_PrecoVenda").Value = .VlPrecoVenda
                Else
                    Comando.Parameters("@Vl_PrecoVenda").Value = Convert.DBNull
                End If
            End With
            ' The row count is not read, so an update that matches no row ends without error.
            Try
                Comando.ExecuteNonQuery()
            Catch oExc As SqlException
                Throw New ExecuteSqlException(MergeSqlEParametro(Comando, oExc), oExc)
            Catch oExc As Exception
                Throw oExc
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes by the three key values. Unlike the writes above, no zero or empty check is made:
    ''' NoItem = 0 is sent as 0, and a DsChaveNfe of Nothing is assigned as Nothing.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DsChaveNfe As String, ByRef NoItem As Int32) Implements IImportacaoXMLItemDAL._excluir
        Dim Comando As DbCommand
        With BDados
            ' The key arguments go to _consultarComandoExcluir, but that builder only declares the
            ' parameters. The values are assigned on the next lines.
            Comando = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, DsChaveNfe, NoItem)
            Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            Comando.Parameters("@Ds_ChaveNfe").Value = DsChaveNfe
            Comando.Parameters("@No_Item").Value = NoItem
            Try
                Comando.ExecuteNonQuery()
            Catch oExc As SqlException
                Throw New ExecuteSqlException(MergeSqlEParametro(Comando, oExc), oExc)
            Catch oExc As Exception
                Throw oExc
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Tells whether the key matches a row by reading the first column of the first row. Parameters
    ''' use the same 0-or-blank omission rule as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DsChaveNfe As String, ByRef NoItem As Int32) As Boolean Implements IImportacaoXMLItemDAL._existe
        Dim vSQL As String = ImportacaoXMLItemDALSQL._existeSQLSelect(CdPessoaUsuaria, DsChaveNfe, NoItem)
        Dim SQL As New SqlCommand(vSQL, BDados.Conexao)
        Dim Aux As String
        If Not CdPessoaUsuaria = Nothing Then
            With SQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DsChaveNfe.Trim <> "" Then
            With SQL
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If
        If Not NoItem = Nothing Then
            With SQL
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If
        Try
            ' With no row, ExecuteScalar returns Nothing, CStr turns it into "" and the result is
            ' False. A first column of 5 becomes "5" and gives True. A value whose text is empty
            ' also counts as absent.
            Aux = CStr(SQL.ExecuteScalar)
            If Aux <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch oExc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SQL, oExc), oExc)
        Catch oExc As Exception
            Throw oExc
        End Try
    End Function

    ''' <summary>
    ''' Reads a single scalar from _consultarSQLSelectIdentificador; this command takes no
    ''' parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IImportacaoXMLItemDAL._consultarIdentificador
        Dim vSQL As String = ImportacaoXMLItemDALSQL._consultarSQLSelectIdentificador()
        Dim SQL As New SqlCommand(vSQL, BDados.Conexao)
        Try
            ' CInt(Nothing) is 0, so an empty result yields 0 instead of an error.
            Return CInt(SQL.ExecuteScalar)
        Catch oExc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SQL, oExc), oExc)
        Catch oExc As Exception
            Throw oExc
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum number for one item key, binding the keys with the same omission
    ''' rule as _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DsChaveNfe As String, ByRef NoItem As Int32) As Int32 Implements IImportacaoXMLItemDAL._obterNoCheckSum
        Dim vSQL As String = ImportacaoXMLItemDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DsChaveNfe, NoItem)
        Dim SQL As New SqlCommand(vSQL, BDados.Conexao)
        If Not CdPessoaUsuaria = Nothing Then
            With SQL
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DsChaveNfe.Trim <> "" Then
            With SQL
                .Parameters.Add("@DsChaveNfe", SqlDbType.VarChar)
                .Parameters("@DsChaveNfe").Value = DsChaveNfe
            End With
        End If
        If Not NoItem = Nothing Then
            With SQL
                .Parameters.Add("@NoItem", SqlDbType.Int)
                .Parameters("@NoItem").Value = NoItem
            End With
        End If
        Try
            ' The query runs twice. The first run only checks for DBNull, which returns 0. The
            ' number returned comes from the second run. With no row at all, the second run yields
            ' Nothing, and CInt turns it into 0.
            If IsDBNull(SQL.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(SQL.ExecuteScalar)
            End If
        Catch oExc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SQL, oExc), oExc)
        Catch oExc As Exception
            Throw oExc
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-row checksum update for the item's key. A CdPessoaUsuaria or NoItem of 0
    ''' becomes NULL. Only a DsChaveNfe of Nothing becomes NULL; unlike in _incluir, an empty string
    ''' is sent as is.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLItemBO As ImportacaoXMLItemBO) Implements IImportacaoXMLItemDAL._atualizarCheckSumDeRegistroPAF
        Dim Comando As DbCommand
        With BDados
            Comando = _obterComandoCheckSumDeRegistroPAF(.Conexao)
            With ImportacaoXMLItemBO
                If Not .CdPessoaUsuaria = Nothing Then
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If Not .DsChaveNfe Is Nothing Then
                    Comando.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
                Else
                    Comando.Parameters("@Ds_ChaveNfe").Value = Convert.DBNull
                End If
                If Not .NoItem = Nothing Then
                    Comando.Parameters("@No_Item").Value = .NoItem
                Else
                    Comando.Parameters("@No_Item").Value = Convert.DBNull
                End If
            End With
            Try
                Comando.ExecuteNonQuery()
            Catch oExc As SqlException
                Throw New ExecuteSqlException(MergeSqlEParametro(Comando, oExc), oExc)
            Catch oExc As Exception
                Throw oExc
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update. The command is built without parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IImportacaoXMLItemDAL._atualizarCheckSumDeTabelaPAF
        Dim Comando As DbCommand
        With BDados
            Comando = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
            Try
                Comando.ExecuteNonQuery()
            Catch oExc As SqlException
                Throw New ExecuteSqlException(MergeSqlEParametro(Comando, oExc), oExc)
            Catch oExc As Exception
                Throw oExc
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from the validation query equals 0; any other number gives
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IImportacaoXMLItemDAL._validarCheckSumDeTabelaPAF
        Dim selectSQL As String = ImportacaoXMLItemDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim SQL As New SqlCommand(selectSQL, BDados.Conexao)
        Dim resultado As Boolean = False
        Try
            ' The Object from ExecuteScalar is compared with 0 through late binding, which this
            ' code relies on Option Strict Off to allow.
            If SQL.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch oExc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SQL, oExc), oExc)
        Catch oExc As Exception
            Throw oExc
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLItemBO As ImportacaoXMLItemBO) As Boolean Implements IImportacaoXMLItemDAL._validarCheckSumDeRegistroPAF
        Dim selectSQL As String = ImportacaoXMLItemDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim SQL As New SqlCommand(selectSQL, BDados.Conexao)
        ' resultado starts as False by default, and only a zero scalar sets it to True.
        Dim resultado As Boolean

        With ImportacaoXMLItemBO
            If Not .CdPessoaUsuaria = Nothing Then
                SQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                SQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
            If Not .DsChaveNfe Is Nothing Then
                SQL.Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar)
                SQL.Parameters("@Ds_ChaveNfe").Value = .DsChaveNfe
            End If
            If Not .NoItem = Nothing Then
                SQL.Parameters.Add("@No_Item", SqlDbType.Int)
                SQL.Parameters("@No_Item").Value = .NoItem
            End If
        End With

        Try
            If SQL.ExecuteScalar = 0 Then
                resultado = True
            End If
            Return resultado
        Catch oExc As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(SQL, oExc), oExc)
        Catch oExc As Exception
            Throw oExc
        End Try
    End Function

    ''' <summary>
    ''' Declares the insert parameters without values, so _incluir must set every one before
    ''' executing. The calls use Add(name, type, size, sourceColumn). Sizes on Int and Bit have no
    ''' effect. The VarChar sizes of 20 and 44 truncate longer text to that length. The Decimal size
    ''' of 15 does not set precision or scale. The source column names matter only to a data
    ''' adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim vInsertSQL As String = ImportacaoXMLItemDALSQL._consultarSQLInsert()
        Dim vInsert As New SqlCommand(vInsertSQL, conexao)
        With vInsert
            .Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
            .Parameters.Add("@Cd_Operacao", SqlDbType.Int, 10, "Cd_Operacao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
            .Parameters.Add("@Cd_ProdutoFornecedor", SqlDbType.VarChar, 20, "Cd_ProdutoFornecedor")
            .Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
            .Parameters.Add("@Tx_Conversao", SqlDbType.Decimal, 15, "Tx_Conversao")
            .Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")
            .Parameters.Add("@Vl_BCIcms", SqlDbType.Decimal, 15, "Vl_BCIcms")
            .Parameters.Add("@Vl_PrecoVenda", SqlDbType.Decimal, 15, "Vl_PrecoVenda")
        End With
        Return vInsert
    End Function

    ''' <summary>
    ''' Declares the update parameters with the same names, types and sizes as
    ''' _consultarComandoIncluir; _alterar sets each value.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim vUpDateSQL As String = ImportacaoXMLItemDALSQL._consultarSQLUpdate()
        Dim vUpDate As New SqlCommand(vUpDateSQL, conexao)
        With vUpDate
            .Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
            .Parameters.Add("@Cd_Operacao", SqlDbType.Int, 10, "Cd_Operacao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
            .Parameters.Add("@Cd_ProdutoFornecedor", SqlDbType.VarChar, 20, "Cd_ProdutoFornecedor")
            .Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
            .Parameters.Add("@Tx_Conversao", SqlDbType.Decimal, 15, "Tx_Conversao")
            .Parameters.Add("@Tx_Icms", SqlDbType.Decimal, 15, "Tx_Icms")
            .Parameters.Add("@Vl_BCIcms", SqlDbType.Decimal, 15, "Vl_BCIcms")
            .Parameters.Add("@Vl_PrecoVenda", SqlDbType.Decimal, 15, "Vl_PrecoVenda")
        End With
        Return vUpDate
    End Function

    ''' <summary>
    ''' Declares only the three key parameters. The key arguments it receives are not used here, and
    ''' _excluir assigns the values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef DsChaveNfe As String, ByRef NoItem As Int32) As DbCommand
        Dim vDeleteSQL As String = ImportacaoXMLItemDALSQL._consultarSQLDelete()
        Dim vDelete As New SqlCommand(vDeleteSQL, conexao)
        With vDelete
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
            .Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
        End With
        Return vDelete
    End Function

    ''' <summary>
    ''' Declares the three key parameters of the per-row checksum update, which
    ''' _atualizarCheckSumDeRegistroPAF then fills. The VarChar size of 44 truncates a longer key.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim vUpdateSQL As String = ImportacaoXMLItemDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim vUpDate As New SqlCommand(vUpdateSQL, conexao)
        With vUpDate
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_ChaveNfe", SqlDbType.VarChar, 44, "Ds_ChaveNfe")
            .Parameters.Add("@No_Item", SqlDbType.Int, 10, "No_Item")
        End With
        Return vUpDate
    End Function

    ''' <summary>
    ''' Wraps the table-wide checksum update text in a command that has no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim vUpdateSQL As String = ImportacaoXMLItemDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim vUpDate As New SqlCommand(vUpdateSQL, conexao)
        Return vUpDate
    End Function

End Class
