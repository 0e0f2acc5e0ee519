' Reads and writes loyalty accumulation records in SQL Server for the
' IAcumuloFidelidadeAdministradoraDAL interface. Each method takes SQL text from
' AcumuloFidelidadeAdministradoraDALSQL, builds a SqlCommand on the open connection in
' BancoDeDados.Conexao, binds only the values that were supplied, and runs it. Inserts, updates
' and deletes use private builder functions that declare the whole parameter list first; the
' calling method then fills every value before running it. Any SqlException is rethrown as
' ExecuteSqlException, with a message built from the command and the error, and the original kept
' as the inner exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Every member is Private and implements an interface member, so outside code can reach this class
''' only through an IAcumuloFidelidadeAdministradoraDAL reference.
''' </summary>
Public Class AcumuloFidelidadeAdministradoraDALSqlServer
    Implements IAcumuloFidelidadeAdministradoraDAL

    ''' <summary>
    ''' Runs a filtered select and returns an open reader. The same optional arguments go to
    ''' _consultarSQLSelect, and each parameter below is added under the test that marks its
    ''' argument as supplied, so the placeholders in the text and the parameter collection are meant
    ''' to match. An Int32 filter of 0 or a string filter of String.Empty adds no parameter. For
    ''' example, calling it with only CdPessoaUsuaria = 5 and DsCPFCliente set gives a command with
    ''' exactly two parameters.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProgramaFidelidadeAdministradora As Int32 = 0, Optional ByVal CdAcumuloFidelidadeAdministradora As Int32 = 0, Optional ByVal DsCPFCliente As String = "", Optional ByVal CdTipoNF As Int32 = 0, Optional ByVal NoNota As Int32 = 0, Optional ByVal NoAndamento As Int32 = 0, Optional ByVal DsIdentificacaoVenda As String = "", Optional ByVal DtInicial As Date = Nothing, Optional ByVal DtFinal As Date = Nothing) As System.Data.Common.DbDataReader Implements IAcumuloFidelidadeAdministradoraDAL._consultar
        Dim strSql As String
        strSql = AcumuloFidelidadeAdministradoraDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, CdAcumuloFidelidadeAdministradora, DsCPFCliente, CdTipoNF, NoNota, NoAndamento, DsIdentificacaoVenda, DtInicial, DtFinal)
        Dim command As SqlCommand = New SqlCommand(strSql, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProgramaFidelidadeAdministradora <> 0 Then
            With command
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If

        If CdAcumuloFidelidadeAdministradora <> 0 Then
            With command
                .Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
            End With
        End If

        ' String filters count as supplied only when they differ from String.Empty. In Visual
        ' Basic a Nothing string compares equal to String.Empty, so Nothing is skipped the same
        ' way.
        If DsCPFCliente <> String.Empty Then
            With command
                .Parameters.Add("@DsCPFCliente", SqlDbType.VarChar)
                .Parameters("@DsCPFCliente").Value = DsCPFCliente
            End With
        End If

        If CdTipoNF <> 0 Then
            With command
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If NoNota <> 0 Then
            With command
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If NoAndamento <> 0 Then
            With command
                .Parameters.Add("@NoAndamento", SqlDbType.Int)
                .Parameters("@NoAndamento").Value = NoAndamento
            End With
        End If

        If DsIdentificacaoVenda <> String.Empty Then
            With command
                .Parameters.Add("@DsIdentificacaoVenda", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoVenda").Value = DsIdentificacaoVenda
            End With
        End If

        ' The date range is bound only when both ends are set. A Date left at Nothing equals
        ' Date.MinValue, and if only one end is given, neither date parameter is added. Both are
        ' typed SqlDbType.Date, so the time part is not sent.
        If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
            With command
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial
                .Parameters.Add("@DtFinal", SqlDbType.Date)
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If

        ' The caller owns the returned reader and must close it. While it is open, the connection
        ' stays busy with this result set.
        Try
            Return command.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches one record by its key pair and returns an open reader that the caller must close.
    ''' Each key is bound only when nonzero, the same rule _obterSQLSelect receives through its
    ''' arguments.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbDataReader Implements IAcumuloFidelidadeAdministradoraDAL._obter
        Dim strSql As String
        strSql = AcumuloFidelidadeAdministradoraDALSQL._obterSQLSelect(CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)
        Dim command As SqlCommand = New SqlCommand(strSql, BDados.Conexao)

        If CdAcumuloFidelidadeAdministradora <> 0 Then
            With command
                .Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return command.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts the record held by the BO. The parameter set comes from _consultarComandoIncluir,
    ''' and every value is assigned here before execution, because a declared parameter left without
    ''' a value would fail at execution.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO) Implements IAcumuloFidelidadeAdministradoraDAL._incluir
        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)
        With AcumuloFidelidadeAdministradoraBO
            ' Integer keys use 0 to mean "not set" and are sent as SQL NULL. A real key value of 0
            ' therefore cannot be stored through this method.
            If .CdAcumuloFidelidadeAdministradora <> 0 Then cmd.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = .CdAcumuloFidelidadeAdministradora Else cmd.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = Convert.DBNull
            If .CdPessoaUsuaria <> 0 Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdProgramaFidelidadeAdministradora <> 0 Then cmd.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = .CdProgramaFidelidadeAdministradora Else cmd.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = Convert.DBNull
            ' A Nothing CPF or sale identification is sent as an empty string, not NULL, so these
            ' two columns receive '' when the BO leaves them unset.
            If .DsCPFCliente IsNot Nothing Then cmd.Parameters("@Ds_CPFCliente").Value = .DsCPFCliente Else cmd.Parameters("@Ds_CPFCliente").Value = String.Empty
            If .DsIdentificacaoVenda IsNot Nothing Then cmd.Parameters("@Ds_IdentificacaoVenda").Value = .DsIdentificacaoVenda Else cmd.Parameters("@Ds_IdentificacaoVenda").Value = String.Empty
            ' Date fields are compared with Nothing, which for Date means Date.MinValue. A date
            ' left at its default becomes NULL, and any other date is sent as a DateTime.
            If .DtAcumuloFidelidadeAdministradora <> Nothing Then cmd.Parameters("@Dt_AcumuloFidelidadeAdministradora").Value = .DtAcumuloFidelidadeAdministradora Else cmd.Parameters("@Dt_AcumuloFidelidadeAdministradora").Value = Convert.DBNull
            If .DtFechamento <> Nothing Then cmd.Parameters("@Dt_Fechamento").Value = .DtFechamento Else cmd.Parameters("@Dt_Fechamento").Value = Convert.DBNull
            If .DtVencimento <> Nothing Then cmd.Parameters("@Dt_Vencimento").Value = .DtVencimento Else cmd.Parameters("@Dt_Vencimento").Value = Convert.DBNull
            ' The test is false only when the property holds DBNull.Value, so values such as False
            ' or 0 pass through as ordinary values rather than becoming NULL.
            If Not IsDBNull(.IcFechada) Then cmd.Parameters("@Ic_Fechada").Value = .IcFechada Else cmd.Parameters("@Ic_Fechada").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not IsDBNull(.NoAndamento) Then cmd.Parameters("@No_Andamento").Value = .NoAndamento Else cmd.Parameters("@No_Andamento").Value = Convert.DBNull
            If Not IsDBNull(.NoBDFezAtualizacao) Then cmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao Else cmd.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            ' Unlike the flags and counters above, NoContasAPagar uses the zero test, so 0 here is
            ' stored as NULL.
            If .NoContasAPagar <> 0 Then cmd.Parameters("@No_ContasAPagar").Value = .NoContasAPagar Else cmd.Parameters("@No_ContasAPagar").Value = Convert.DBNull
            If Not IsDBNull(.VlCompra) Then cmd.Parameters("@Vl_Compra").Value = .VlCompra Else cmd.Parameters("@Vl_Compra").Value = Convert.DBNull
            If Not IsDBNull(.VlCustoAcumuloFidelidadeAdministradora) Then cmd.Parameters("@Vl_CustoAcumuloFidelidadeAdministradora").Value = .VlCustoAcumuloFidelidadeAdministradora Else cmd.Parameters("@Vl_CustoAcumuloFidelidadeAdministradora").Value = Convert.DBNull
            ' User name and JSON become NULL when Nothing. This differs from the CPF and sale
            ' identification, which become an empty string instead.
            If .NmUsuario IsNot Nothing Then cmd.Parameters("@Nm_Usuario").Value = .NmUsuario Else cmd.Parameters("@Nm_Usuario").Value = Convert.DBNull
            If .DsJson IsNot Nothing Then cmd.Parameters("@Ds_Json").Value = .DsJson Else cmd.Parameters("@Ds_Json").Value = Convert.DBNull
        End With
        ' The affected-row count from ExecuteNonQuery is discarded, so an insert that affects no
        ' rows raises no error here.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates the record with the same value mapping as _incluir, including the zero-to-NULL and
    ''' Nothing-to-empty-string rules. A change to one mapping needs the matching change in the
    ''' other. The command comes from _consultarComandoAtualizar, which declares the same seventeen
    ''' parameters.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO) Implements IAcumuloFidelidadeAdministradoraDAL._alterar
        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoAtualizar(BDados.Conexao)
        With AcumuloFidelidadeAdministradoraBO
            If .CdAcumuloFidelidadeAdministradora <> 0 Then cmd.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = .CdAcumuloFidelidadeAdministradora Else cmd.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = Convert.DBNull
            If .CdPessoaUsuaria <> 0 Then cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            If .CdProgramaFidelidadeAdministradora <> 0 Then cmd.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = .CdProgramaFidelidadeAdministradora Else cmd.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = Convert.DBNull
            If .DsCPFCliente IsNot Nothing Then cmd.Parameters("@Ds_CPFCliente").Value = .DsCPFCliente Else cmd.Parameters("@Ds_CPFCliente").Value = String.Empty
            If .DsIdentificacaoVenda IsNot Nothing Then cmd.Parameters("@Ds_IdentificacaoVenda").Value = .DsIdentificacaoVenda Else cmd.Parameters("@Ds_IdentificacaoVenda").Value = String.Empty
            If .DtAcumuloFidelidadeAdministradora <> Nothing Then cmd.Parameters("@Dt_AcumuloFidelidadeAdministradora").Value = .DtAcumuloFidelidadeAdministradora Else cmd.Parameters("@Dt_AcumuloFidelidadeAdministradora").Value = Convert.DBNull
            If .DtFechamento <> Nothing Then cmd.Parameters("@Dt_Fechamento").Value = .DtFechamento Else cmd.Parameters("@Dt_Fechamento").Value = Convert.DBNull
            If .DtVencimento <> Nothing Then cmd.Parameters("@Dt_Vencimento").Value = .DtVencimento Else cmd.Parameters("@Dt_Vencimento").Value = Convert.DBNull
            If Not IsDBNull(.IcFechada) Then cmd.Parameters("@Ic_Fechada").Value = .IcFechada Else cmd.Parameters("@Ic_Fechada").Value = Convert.DBNull
            If Not IsDBNull(.IcSincronizado) Then cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            If Not IsDBNull(.NoAndamento) Then cmd.Parameters("@No_Andamento").Value = .NoAndamento Else cmd.Parameters("@No_Andamento").Value = Convert.DBNull
            If Not IsDBNull(.NoBDFezAtualizacao) Then cmd.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao Else cmd.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            If .NoContasAPagar <> 0 Then cmd.Parameters("@No_ContasAPagar").Value = .NoContasAPagar Else cmd.Parameters("@No_ContasAPagar").Value = Convert.DBNull
            If Not IsDBNull(.VlCompra) Then cmd.Parameters("@Vl_Compra").Value = .VlCompra Else cmd.Parameters("@Vl_Compra").Value = Convert.DBNull
            If Not IsDBNull(.VlCustoAcumuloFidelidadeAdministradora) Then cmd.Parameters("@Vl_CustoAcumuloFidelidadeAdministradora").Value = .VlCustoAcumuloFidelidadeAdministradora Else cmd.Parameters("@Vl_CustoAcumuloFidelidadeAdministradora").Value = Convert.DBNull
            If .NmUsuario IsNot Nothing Then cmd.Parameters("@Nm_Usuario").Value = .NmUsuario Else cmd.Parameters("@Nm_Usuario").Value = Convert.DBNull
            If .DsJson IsNot Nothing Then cmd.Parameters("@Ds_Json").Value = .DsJson Else cmd.Parameters("@Ds_Json").Value = Convert.DBNull
        End With
        Try
            ' As with the insert, the row count is ignored, so updating a key pair that matches no
            ' row completes without error.
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the key pair. Unlike the read methods, both keys are always bound, so a 0 is sent
    ''' as the value 0 rather than dropping the condition.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32) Implements IAcumuloFidelidadeAdministradoraDAL._excluir
        Dim cmd As System.Data.Common.DbCommand
        ' The builder only declares the two parameters; their values are set on the next two
        ' lines.
        cmd = _consultarComandoExcluir(BDados.Conexao, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)
        cmd.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a record exists by running the scalar query from _existeSQLSelect. Each key
    ''' is bound only when nonzero, and the first column of the first row is read as a String.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements IAcumuloFidelidadeAdministradoraDAL._existe
        Dim strSql As String
        strSql = AcumuloFidelidadeAdministradoraDALSQL._existeSQLSelect(CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)
        Dim command As SqlCommand = New SqlCommand(strSql, BDados.Conexao)

        If CdAcumuloFidelidadeAdministradora <> 0 Then
            With command
                .Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' When the query returns no row, ExecuteScalar gives Nothing. Nothing converts to a
            ' Nothing string, which compares equal to String.Empty, so the method returns False. A
            ' non-empty text value returns True.
            Dim nome As String = CType(command.ExecuteScalar(), String)
            If nome <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer scalar from _consultarSQLSelectIdentificador. The query takes no
    ''' parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IAcumuloFidelidadeAdministradoraDAL._consultarIdentificador
        Dim strSql As String
        strSql = AcumuloFidelidadeAdministradoraDALSQL._consultarSQLSelectIdentificador()
        Dim command As SqlCommand = New SqlCommand(strSql, BDados.Conexao)

        Try
            ' If the query yields no row, ExecuteScalar returns Nothing, and CType(Nothing, Int32)
            ' gives 0.
            Return CType(command.ExecuteScalar(), Int32)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer scalar from _obterNoCheckSumSQLSelect for a key pair. Keys are bound
    ''' only when nonzero, following the same rule as _obter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAcumuloFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32) As Int32 Implements IAcumuloFidelidadeAdministradoraDAL._obterNoCheckSum
        Dim strSql As String
        strSql = AcumuloFidelidadeAdministradoraDALSQL._obterNoCheckSumSQLSelect(CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)
        Dim command As SqlCommand = New SqlCommand(strSql, BDados.Conexao)

        If CdAcumuloFidelidadeAdministradora <> 0 Then
            With command
                .Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With command
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' A NULL scalar yields 0. Only a non-NULL result reaches the conversion on the next
            ' line, which runs the query again to get the value it converts.
            If IsDBNull(command.ExecuteScalar) Then Return 0
            Return CType(command.ExecuteScalar(), Int32)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns an integer total for one CPF. IcIncluirDia selects which SQL text
    ''' _obterAcumuloPorMesOuDiaPorCPFSQL produces. The CPF and date are bound only when supplied, a
    ''' Date equal to Date.MinValue counting as not supplied.
    ''' </summary>
    Private Function _obterAcumuloPorMesOuDiaPorCPF(ByRef BDados As BancoDeDados, DsCPFCliente As String, DtConsulta As Date, IcIncluirDia As Boolean) As Integer Implements IAcumuloFidelidadeAdministradoraDAL._obterAcumuloPorMesOuDiaPorCPF
        Dim strSql As String = AcumuloFidelidadeAdministradoraDALSQL._obterAcumuloPorMesOuDiaPorCPFSQL(IcIncluirDia)
        Dim command As SqlCommand = New SqlCommand(strSql, BDados.Conexao)

        If DsCPFCliente <> String.Empty Then
            With command
                .Parameters.Add("@DsCPFCliente", SqlDbType.VarChar)
                .Parameters("@DsCPFCliente").Value = DsCPFCliente
            End With
        End If

        ' DtConsulta is bound as SqlDbType.Date, so only its date part reaches the query.
        If DtConsulta <> Nothing Then
            With command
                .Parameters.Add("@DtConsulta", SqlDbType.Date)
                .Parameters("@DtConsulta").Value = DtConsulta
            End With
        End If

        Try
            ' A query that yields no row converts Nothing to 0.
            Return CType(command.ExecuteScalar(), Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Follows the same binding and conversion rules as _obterAcumuloPorMesOuDiaPorCPF, but takes
    ''' its SQL text from _obterRecebimentoBeBluePorMesOuDiaPorCPFSQL, chosen by IcIncluirDia.
    ''' </summary>
    Private Function _obterRecebimentoBeBluePorMesOuDiaPorCPF(ByRef BDados As BancoDeDados, DsCPFCliente As String, DtConsulta As Date, IcIncluirDia As Boolean) As Integer Implements IAcumuloFidelidadeAdministradoraDAL._obterRecebimentoBeBluePorMesOuDiaPorCPF
        Dim strSql As String = AcumuloFidelidadeAdministradoraDALSQL._obterRecebimentoBeBluePorMesOuDiaPorCPFSQL(IcIncluirDia)
        Dim command As SqlCommand = New SqlCommand(strSql, BDados.Conexao)

        If DsCPFCliente <> String.Empty Then
            With command
                .Parameters.Add("@DsCPFCliente", SqlDbType.VarChar)
                .Parameters("@DsCPFCliente").Value = DsCPFCliente
            End With
        End If

        If DtConsulta <> Nothing Then
            With command
                .Parameters.Add("@DtConsulta", SqlDbType.Date)
                .Parameters("@DtConsulta").Value = DtConsulta
            End With
        End If

        Try
            ' As in the method above, a query that yields no row converts Nothing to 0.
            Return CType(command.ExecuteScalar(), Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with every column parameter declared and no values set. The
    ''' connection is cast to SqlConnection, so passing any other DbConnection fails at this cast.
    ''' Parameter names use the underscore form, unlike the read methods, and must match the
    ''' placeholders in _consultarSQLInsert.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSql As String
        strSql = AcumuloFidelidadeAdministradoraDALSQL._consultarSQLInsert()
        Dim command As SqlCommand = New SqlCommand(strSql, CType(conexao, SqlConnection))

        With command
            ' This Add overload takes name, type, size and source column. The source column is
            ' read only when a data adapter fills the value; here _incluir assigns every value
            ' directly.
            .Parameters.Add("@Cd_AcumuloFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_AcumuloFidelidadeAdministradora")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
            ' For VarChar parameters the size caps what is sent. A string longer than the declared
            ' size, such as a CPF beyond 11 characters or JSON beyond 8000, is cut to that length
            ' before it reaches the server.
            .Parameters.Add("@Ds_CPFCliente", SqlDbType.VarChar, 11, "Ds_CPFCliente")
            .Parameters.Add("@Ds_IdentificacaoVenda", SqlDbType.VarChar, 200, "Ds_IdentificacaoVenda")
            .Parameters.Add("@Dt_AcumuloFidelidadeAdministradora", SqlDbType.DateTime, 10, "Dt_AcumuloFidelidadeAdministradora")
            .Parameters.Add("@Dt_Fechamento", SqlDbType.DateTime, 10, "Dt_Fechamento")
            .Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
            .Parameters.Add("@Ic_Fechada", SqlDbType.Bit, 6, "Ic_Fechada")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Andamento", SqlDbType.Int, 10, "No_Andamento")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
            .Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
            ' Both monetary values are declared as Decimal with a size of 15. Precision and scale
            ' are not set here.
            .Parameters.Add("@Vl_Compra", SqlDbType.Decimal, 15, "Vl_Compra")
            .Parameters.Add("@Vl_CustoAcumuloFidelidadeAdministradora", SqlDbType.Decimal, 15, "Vl_CustoAcumuloFidelidadeAdministradora")
            .Parameters.Add("@Nm_Usuario", SqlDbType.VarChar, 20, "Nm_Usuario")
            .Parameters.Add("@Ds_Json", SqlDbType.VarChar, 8000, "Ds_Json")
        End With
        Return command
    End Function

    ''' <summary>
    ''' Builds the update command with the same seventeen declared parameters as the insert builder,
    ''' in the same order, on the SQL from _consultarSQLUpdate. _alterar relies on every one of
    ''' these names existing, so a column added to one builder needs the same entry here.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSql As String
        strSql = AcumuloFidelidadeAdministradoraDALSQL._consultarSQLUpdate()
        Dim command As SqlCommand = New SqlCommand(strSql, CType(conexao, SqlConnection))

        With command
            .Parameters.Add("@Cd_AcumuloFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_AcumuloFidelidadeAdministradora")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
            .Parameters.Add("@Ds_CPFCliente", SqlDbType.VarChar, 11, "Ds_CPFCliente")
            .Parameters.Add("@Ds_IdentificacaoVenda", SqlDbType.VarChar, 200, "Ds_IdentificacaoVenda")
            .Parameters.Add("@Dt_AcumuloFidelidadeAdministradora", SqlDbType.DateTime, 10, "Dt_AcumuloFidelidadeAdministradora")
            .Parameters.Add("@Dt_Fechamento", SqlDbType.DateTime, 10, "Dt_Fechamento")
            .Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
            .Parameters.Add("@Ic_Fechada", SqlDbType.Bit, 6, "Ic_Fechada")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_Andamento", SqlDbType.Int, 10, "No_Andamento")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
            .Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
            .Parameters.Add("@Vl_Compra", SqlDbType.Decimal, 15, "Vl_Compra")
            .Parameters.Add("@Vl_CustoAcumuloFidelidadeAdministradora", SqlDbType.Decimal, 15, "Vl_CustoAcumuloFidelidadeAdministradora")
            .Parameters.Add("@Nm_Usuario", SqlDbType.VarChar, 20, "Nm_Usuario")
            .Parameters.Add("@Ds_Json", SqlDbType.VarChar, 8000, "Ds_Json")
        End With
        Return command
    End Function

    ''' <summary>
    ''' Builds the delete command on the SQL from _consultarSQLDelete and declares its two key
    ''' parameters. The key arguments are not read here; _excluir assigns their values after this
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdAcumuloFidelidadeAdministradora As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbCommand
        Dim strSql As String
        strSql = AcumuloFidelidadeAdministradoraDALSQL._consultarSQLDelete()
        Dim command As SqlCommand = New SqlCommand(strSql, CType(conexao, SqlConnection))

        With command
            .Parameters.Add("@Cd_AcumuloFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_AcumuloFidelidadeAdministradora")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With
        Return command
    End Function

End Class
