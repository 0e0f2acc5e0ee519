' Runs the delete and query operations of ILmcDAL against SQL Server, using the connection held in
' BDados.Conexao, which every method uses as given. Each method either takes a prepared command
' from a helper of this class or builds one from SQL text returned by LmcDALSQL, then binds
' parameters, executes, and converts the scalar or reader result for the caller. Across the
' methods, a zero number, the default Date or an empty string means "no value": the parameter is
' either left out or bound to DBNull. A SqlException is always rethrown as ExecuteSqlException,
' with a message that ParaString.MergeSqlEParametro builds from the failing command and the error.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports System.Data.SqlClient

Partial Public Class LmcDALSqlServer
    Implements ILmcDAL

#Region "Métodos de Exclusão"

    Private Sub ILmcDAL_excluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtLmc As Date) Implements BriviLio.Valor.ILmcDAL._excluir
        Dim _DbCommand As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProduto, DtLmc)
        With _DbCommand
            .Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters.Item("@Cd_Produto").Value = CdProduto
            .Parameters.Item("@Dt_Lmc").Value = DtLmc

            Try
                .ExecuteNonQuery()
            Catch sqlEx As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_DbCommand, sqlEx), sqlEx)
            Catch ex As Exception
                Throw ex
            End Try

        End With
    End Sub

#End Region

#Region "Métodos de Consulta"

    ''' <summary>
    ''' Tells whether a row exists for the given key by reading the first column of the query's
    ''' first row.
    ''' </summary>
    Private Function ILmcDAL_existe(ByRef _
      BDados As BriviLio.Valor.Comum.BancoDeDados, _
    ByRef CdPessoaUsuaria As Integer, _
    ByRef CdProduto As Integer, _
    ByRef DtLmc As Date) As Boolean Implements BriviLio.Valor.ILmcDAL._existe
        Dim strSQL As String
        Dim objExecute As String

        ' The SQL text is built from the same three values, and the parameters below are added
        ' under matching conditions, so the text and the parameter set have to agree. For example,
        ' with CdProduto = 0 no @CdProduto parameter is added.
        strSQL = LmcDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto, DtLmc)

        Dim cmd = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters.Item("@CdProduto").Value = CdProduto
            End With
        End If

        ' CDate(Nothing) is the default Date (01/01/0001 00:00), which stands for "no date"
        ' throughout this class.
        If DtLmc <> CDate(Nothing) Then
            With cmd
                .Parameters.Add("@DtLmc", SqlDbType.DateTime)
                .Parameters.Item("@DtLmc").Value = DtLmc
            End With
        End If


        Try
            ' The scalar is converted to String. When no row comes back, ExecuteScalar yields
            ' Nothing, which VB compares equal to String.Empty, so a missing row gives False and
            ' any non-empty first column gives True.
            objExecute = cmd.ExecuteScalar
            If objExecute = String.Empty Then
                Return False
            Else
                Return True
            End If

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads a single identifier value by running fixed SQL that takes no parameters.
    ''' </summary>
    Private Function ILmcDAL_consultarIdentificador(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Integer Implements BriviLio.Valor.ILmcDAL._consultarIdentificador
        Dim strSQL As String

        strSQL = LmcDALSQL._consultarSQLSelectIdentificador()

        Dim cmd = New SqlCommand(strSQL, BDados.Conexao)

        Try
            ' The Object result is converted to Integer implicitly, so an empty result (Nothing)
            ' comes back as 0.
            Return cmd.ExecuteScalar

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads the stored checksum number for one key. Parameters follow the same omit-when-zero rule
    ''' as _existe, so they match the text built from the same values.
    ''' </summary>
    Private Function ILmcDAL_obterNoCheckSum(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef CdPessoaUsuaria As Integer, _
                           ByRef CdProduto As Integer, ByRef DtLmc As Date) As Integer Implements BriviLio.Valor.ILmcDAL._obterNoCheckSum
        Dim strSQL As String

        strSQL = LmcDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto, DtLmc)

        Dim cmd = New SqlCommand(strSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> 0 Then
            With cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters.Item("@CdProduto").Value = CdProduto
            End With
        End If
        If DtLmc <> CDate(Nothing) Then
            With cmd
                .Parameters.Add("@DtLmc", SqlDbType.DateTime)
                .Parameters.Item("@DtLmc").Value = DtLmc
            End With
        End If


        Try
            ' The query runs once to test for DBNull and a second time to fetch the value, so it
            ' executes twice on the non-null path. A NULL value gives 0, and so does a missing
            ' row, because Nothing converts to 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the checksum of one record through the command from
    ''' _obterComandoCheckSumDeRegistroPAF. That command must already contain the three underscored
    ''' parameter names.
    ''' </summary>
    Private Sub ILmcDAL_atualizarCheckSumDeRegistroPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef LmcBO As BriviLio.Valor.LmcBO) Implements BriviLio.Valor.ILmcDAL._atualizarCheckSumDeRegistroPAF
        Dim _DbCommand As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With _DbCommand
            ' Inside this inner With, a leading dot refers to LmcBO, so the parameters are reached
            ' through _DbCommand by name. After End With, .ExecuteNonQuery refers to the command
            ' again.
            With LmcBO

                ' An Integer used as an If condition is True when it is nonzero. A key of 0 is
                ' therefore bound as NULL instead of 0; for example, CdProduto = 0 sends NULL for
                ' @Cd_Produto.
                If .CdPessoaUsuaria Then
                    _DbCommand.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    _DbCommand.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If .CdProduto Then
                    _DbCommand.Parameters.Item("@Cd_Produto").Value = .CdProduto
                Else
                    _DbCommand.Parameters.Item("@Cd_Produto").Value = Convert.DBNull
                End If
                If .DtLmc <> CDate(Nothing) Then
                    _DbCommand.Parameters.Item("@Dt_Lmc").Value = .DtLmc
                Else
                    _DbCommand.Parameters.Item("@Dt_Lmc").Value = Convert.DBNull
                End If
            End With
            Try
                .ExecuteNonQuery()
            Catch sqlEx As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_DbCommand, sqlEx), sqlEx)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Recomputes the checksum for the whole table. It binds no parameters, so the command from
    ''' _obterComandoAtualizarCheckSumDeTabelaPAF must be complete as returned.
    ''' </summary>
    Private Sub ILmcDAL_atualizarCheckSumDeTabelaPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) Implements BriviLio.Valor.ILmcDAL._atualizarCheckSumDeTabelaPAF
        Dim _DbCommand As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        With _DbCommand

            Try
                .ExecuteNonQuery()
            Catch sqlEx As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(_DbCommand, sqlEx), sqlEx)
            Catch ex As Exception
                Throw ex
            End Try

        End With
    End Sub

    ''' <summary>
    ''' Checks the table checksum by running fixed SQL and testing its single scalar result.
    ''' </summary>
    Private Function ILmcDAL_validarCheckSumDeTabelaPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados) As Boolean Implements BriviLio.Valor.ILmcDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String
        Dim objExecute As Boolean

        strSQL = LmcDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd = New SqlCommand(strSQL, BDados.Conexao)

        objExecute = False

        Try
            ' The result is True only when the scalar compares equal to 0; any other number leaves
            ' objExecute False.
            If _
                cmd.ExecuteScalar = 0 Then
                objExecute = True
            End If

            Return objExecute

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Checks the checksum of one record identified by the key fields of LmcBO.
    ''' </summary>
    Private Function ILmcDAL_validarCheckSumDeRegistroPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef LmcBO As BriviLio.Valor.LmcBO) As Boolean Implements BriviLio.Valor.ILmcDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String

        strSQL = LmcDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd = New SqlCommand(strSQL, BDados.Conexao)

        With LmcBO
            ' Unlike _existe, all three parameters are always added, with DBNull for a zero or
            ' default value, so the SQL text can name them unconditionally.
            If .CdPessoaUsuaria Then
                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = .CdPessoaUsuaria
            Else
                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = Convert.DBNull
            End If
            If .CdProduto Then
                cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int).Value = .CdProduto
            Else
                cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int).Value = Convert.DBNull
            End If
            If .DtLmc <> CDate(Nothing) Then
                cmd.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime).Value = .DtLmc
            Else
                cmd.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime).Value = Convert.DBNull
            End If
        End With

        Try
            ' A nonzero scalar leaves the Try without reaching a Return, and the function then
            ' returns the Boolean default, False.
            If _
                cmd.ExecuteScalar = 0 Then
                Return True
            End If
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one LMC term row. Each argument is bound to its own parameter, or to DBNull when it
    ''' carries no value.
    ''' </summary>
    Private Sub ILmcDAL_incluirTermoLMC(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByVal NoLivro As Integer, _
                                        ByVal QtPaginas As Integer, ByVal NoPaginaInicial As Integer, _
                                        ByVal NoPaginaFinal As Integer, ByVal NmCombustivel As String, _
                                        ByVal NmPessoa As String, ByVal DsEndereco As String, _
                                        ByVal NmCidade As String, ByVal NmUF As String, ByVal CdCgcCpf As String, _
                                        ByVal CdIEstRg As String, ByVal NmDistribuidora As String, _
                                        ByVal QtCapacidadeTanque As Decimal, ByVal DsDataAberturaExtenso As String, ByVal DsDataFechamentoExtenso As String) Implements BriviLio.Valor.ILmcDAL._incluirTermoLMC
        Dim strSQL As String
        strSQL = LmcDALSQL._incluirTermoLMCSQL()
        Dim cmd = New SqlCommand(strSQL, BDados.Conexao)

        ' A zero for any of the four page and book numbers is written as NULL, not 0.
        If NoLivro Then
            cmd.Parameters.Add("@No_Livro", SqlDbType.Int)
            cmd.Parameters.Item("@No_Livro").Value = NoLivro
        Else
            cmd.Parameters.Add("@No_Livro", SqlDbType.Int).Value = Convert.DBNull
        End If

        If QtPaginas Then
            cmd.Parameters.Add("@Qt_Paginas", SqlDbType.Int)
            cmd.Parameters.Item("@Qt_Paginas").Value = QtPaginas
        Else
            cmd.Parameters.Add("@Qt_Paginas", SqlDbType.Int).Value = Convert.DBNull
        End If

        If NoPaginaInicial Then
            cmd.Parameters.Add("@No_PaginaInicial", SqlDbType.Int)
            cmd.Parameters.Item("@No_PaginaInicial").Value = NoPaginaInicial
        Else
            cmd.Parameters.Add("@No_PaginaInicial", SqlDbType.Int).Value = Convert.DBNull
        End If

        If NoPaginaFinal Then
            cmd.Parameters.Add("@No_PaginaFinal", SqlDbType.Int)
            cmd.Parameters.Item("@No_PaginaFinal").Value = NoPaginaFinal
        Else
            cmd.Parameters.Add("@No_PaginaFinal", SqlDbType.Int).Value = Convert.DBNull
        End If

        ' For strings, <> Nothing is False for both Nothing and "", so both become NULL. Other
        ' values are right-trimmed and cut with Mid to 60, 60, 100, 50, 25, 18, 25 and 60
        ' characters for the fields in order. For example, "Diesel   " becomes "Diesel". A value
        ' of only spaces passes the check and is stored as "", not NULL.
        If NmCombustivel <> Nothing Then
            cmd.Parameters.Add("@Nm_Combustivel", SqlDbType.VarChar)
            cmd.Parameters.Item("@Nm_Combustivel").Value = Mid(CStr(RTrim(NmCombustivel)), 1, 60)
        Else
            cmd.Parameters.Add("@Nm_Combustivel", SqlDbType.VarChar).Value = Convert.DBNull
        End If

        If NmPessoa <> Nothing Then
            cmd.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar)
            cmd.Parameters.Item("@Nm_Pessoa").Value = Mid(CStr(RTrim(NmPessoa)), 1, 60)
        Else
            cmd.Parameters.Add("@Nm_Pessoa", SqlDbType.VarChar).Value = Convert.DBNull
        End If

        If DsEndereco <> Nothing Then
            cmd.Parameters.Add("@Ds_Endereco", SqlDbType.VarChar)
            cmd.Parameters.Item("@Ds_Endereco").Value = Mid(CStr(RTrim(DsEndereco)), 1, 100)
        Else
            cmd.Parameters.Add("@Ds_Endereco", SqlDbType.VarChar).Value = Convert.DBNull
        End If

        If NmCidade <> Nothing Then
            cmd.Parameters.Add("@Nm_Cidade", SqlDbType.VarChar)
            cmd.Parameters.Item("@Nm_Cidade").Value = Mid(CStr(RTrim(NmCidade)), 1, 50)
        Else
            cmd.Parameters.Add("@Nm_Cidade", SqlDbType.VarChar).Value = Convert.DBNull
        End If

        If NmUF <> Nothing Then
            cmd.Parameters.Add("@Nm_UF", SqlDbType.VarChar)
            cmd.Parameters.Item("@Nm_UF").Value = Mid(CStr(RTrim(NmUF)), 1, 25)
        Else
            cmd.Parameters.Add("@Nm_UF", SqlDbType.VarChar).Value = Convert.DBNull
        End If

        If CdCgcCpf <> Nothing Then
            cmd.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar)
            cmd.Parameters.Item("@Cd_CgcCpf").Value = Mid(CStr(RTrim(CdCgcCpf)), 1, 18)
        Else
            cmd.Parameters.Add("@Cd_CgcCpf", SqlDbType.VarChar).Value = Convert.DBNull
        End If

        If CdIEstRg <> Nothing Then
            cmd.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar)
            cmd.Parameters.Item("@Cd_IEstRg").Value = Mid(CStr(RTrim(CdIEstRg)), 1, 25)
        Else
            cmd.Parameters.Add("@Cd_IEstRg", SqlDbType.VarChar).Value = Convert.DBNull
        End If

        If NmDistribuidora <> Nothing Then
            cmd.Parameters.Add("@Nm_Distribuidora", SqlDbType.VarChar)
            cmd.Parameters.Item("@Nm_Distribuidora").Value = Mid(CStr(RTrim(NmDistribuidora)), 1, 60)
        Else
            cmd.Parameters.Add("@Nm_Distribuidora", SqlDbType.VarChar).Value = Convert.DBNull
        End If

        ' A tank capacity of 0 is stored as NULL, so 0 and "not informed" can't be told apart.
        If QtCapacidadeTanque <> 0 Then
            cmd.Parameters.Add("@Qt_CapacidadeTanque", SqlDbType.Decimal)
            cmd.Parameters.Item("@Qt_CapacidadeTanque").Value = QtCapacidadeTanque
        Else
            cmd.Parameters.Add("@Qt_CapacidadeTanque", SqlDbType.Decimal).Value = Convert.DBNull
        End If

        If DsDataAberturaExtenso <> Nothing Then
            cmd.Parameters.Add("@Ds_DataAberturaExtenso", SqlDbType.VarChar)
            ' Both date-in-words texts are only cut to 60 characters and are not right-trimmed,
            ' unlike the other strings.
            cmd.Parameters.Item("@Ds_DataAberturaExtenso").Value = Mid(DsDataAberturaExtenso, 1, 60)
        Else
            cmd.Parameters.Add("@Ds_DataAberturaExtenso", SqlDbType.VarChar).Value = Convert.DBNull
        End If

        If DsDataFechamentoExtenso <> Nothing Then
            cmd.Parameters.Add("@Ds_DataFechamentoExtenso", SqlDbType.VarChar)
            cmd.Parameters.Item("@Ds_DataFechamentoExtenso").Value = Mid(DsDataFechamentoExtenso, 1, 60)
        Else
            cmd.Parameters.Add("@Ds_DataFechamentoExtenso", SqlDbType.VarChar).Value = Convert.DBNull
        End If

        Try
            cmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the date of the user's latest LMC, or the default Date when there is none.
    ''' </summary>
    Private Function ILmcDAL_obterDataUltimoLmc(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Date Implements BriviLio.Valor.ILmcDAL._obterDataUltimoLmc
        Dim objExecute As Date
        Dim strSQL As String

        strSQL = LmcDALSQL._obterDataUltimoLmcSQL()

        Dim cmd = New SqlCommand(strSQL, BDados.Conexao)

        ' When CdPessoaUsuaria is 0, no parameter is added, while the SQL text from
        ' _obterDataUltimoLmcSQL does not depend on the arguments.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs twice when a value exists. A NULL result returns Nothing, which for
            ' Date is 01/01/0001, so callers can compare the result with CDate(Nothing). A missing
            ' row also ends up as that default after conversion.
            If Not IsDBNull(cmd.ExecuteScalar) Then
                objExecute = cmd.ExecuteScalar
                Return objExecute
            Else : Return Nothing
            End If

        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns a live reader over the stock query for one user and date. Its parameters are added
    ''' only when the values are nonzero or non-default.
    ''' </summary>
    Private Function ILmcDAL_estoqueLmcXSisTubulacao(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByVal CdPessoaUsuaria As Integer, _
                                                     ByVal DtLmc As Date) As DbDataReader Implements BriviLio.Valor.ILmcDAL._estoqueLmcXSisTubulacao
        Dim objReader As SqlDataReader
        Dim strSQL As String
        strSQL = LmcDALSQL._estoqueLmcXSisTubulacaoSQL()

        Dim cmd = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtLmc <> CDate(Nothing) Then
            With cmd
                .Parameters.Add("@DtLmc", SqlDbType.DateTime)
                .Parameters.Item("@DtLmc").Value = DtLmc
            End With
        End If

        Try
            ' The reader is returned open, and the caller owns it and must close it. While it
            ' stays open, SqlClient refuses other commands on the same connection unless Multiple
            ' Active Result Sets is enabled.
            objReader = cmd.ExecuteReader

            Return objReader
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Counts records for a user and a date, with each parameter added only when its value is
    ''' present.
    ''' </summary>
    Private Function ILmcDAL_obterQuantidadeDeRegistro(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByVal CdPessoaUsuaria As Integer, _
                                                       ByVal DtLmc As Date) As Integer Implements BriviLio.Valor.ILmcDAL._obterQuantidadeDeRegistro
        Dim strSQL As String

        strSQL = LmcDALSQL._obterQuantidadeDeRegistroSQL()

        Dim cmd = New SqlCommand(strSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtLmc <> CDate(Nothing) Then
            With cmd
                ' SqlDbType.Date sends only the calendar date, unlike the DateTime parameters
                ' elsewhere, so 15/03 at 14:30 is sent as 15/03 with no time.
                .Parameters.Add("@DtLmc", SqlDbType.Date)
                .Parameters.Item("@DtLmc").Value = DtLmc
            End With
        End If

        Try
            ' The scalar is converted to Integer on return; a missing row (Nothing) becomes 0.
            Return cmd.ExecuteScalar()
        Catch sqlEx As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, sqlEx), sqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

End Class
