' Implements IRecebimentoFiscalDAL for RecebimentoFiscal rows on SQL Server. Each member takes its
' SQL text from RecebimentoFiscalDALSQL, builds a SqlClient command on the caller's
' BancoDeDados.Conexao, binds parameters and executes it. The lookups bind @CdPessoaUsuaria and
' @NoRecebimentoFiscal only when the key is nonzero. The writes fill a prebuilt command from a
' RecebimentoFiscalBO and send absent values as DBNull. The class keeps no state of its own, and
' every SqlException raised while executing is rethrown as ExecuteSqlException, with text built
' from the command and the error.
Imports BriviLio.Valor.Comum

''' <summary>
''' All members are Private and reachable only through the IRecebimentoFiscalDAL interface, so
''' callers must hold this object typed as that interface.
''' </summary>
Public Class RecebimentoFiscalDALSqlServer
    Implements IRecebimentoFiscalDAL

#Region "Consultar"
    ''' <summary>
    ''' Returns an open reader over the rows matched by the optional filters, and the caller owns
    ''' reading and closing it; zero for either argument means that key is not filtered.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                Optional ByVal CdPessoaUsuaria As Integer = 0,
                                Optional ByVal NoRecebimentoFiscal As Integer = 0) As Common.DbDataReader Implements IRecebimentoFiscalDAL._consultar

        ' The SQL builder receives the same two values, so the text it returns must reference a
        ' placeholder only for a nonzero key, matching the parameters added below.
        Dim comandoSQL As String = RecebimentoFiscalDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoRecebimentoFiscal)

        ' The command is bound to the caller's connection, which must already be open for
        ' ExecuteReader to succeed.
        Dim comando As New SqlClient.SqlCommand(comandoSQL, BDados.Conexao)

        ' Example: CdPessoaUsuaria = 5 and NoRecebimentoFiscal = 0 add only @CdPessoaUsuaria with
        ' value 5, so the SQL text must not reference @NoRecebimentoFiscal in that case.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' These lookup placeholders use no underscore (@NoRecebimentoFiscal), unlike the
        ' @No_RecebimentoFiscal used by the insert, update and delete commands, so each name must
        ' match its own SQL text.
        If NoRecebimentoFiscal <> 0 Then
            With comando
                .Parameters.Add("@NoRecebimentoFiscal", SqlDbType.Int)
                .Parameters.Item("@NoRecebimentoFiscal").Value = NoRecebimentoFiscal
            End With
        End If


        ' The reader is returned unread, so errors raised while later rows are fetched surface in
        ' the caller, outside this handler.
        Try
            Dim dr As SqlClient.SqlDataReader
            ' The reader keeps using BDados.Conexao until the caller closes it.
            dr = comando.ExecuteReader()

            Return dr
        Catch ex As SqlClient.SqlException
            ' The wrapped exception carries the failing SQL and its parameter values in its text,
            ' and the original SqlException as its inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            ' Errors other than SqlException are passed on unwrapped.
            Throw ex
        End Try

    End Function

#End Region

#Region "Obter"
    ''' <summary>
    ''' Same flow as _consultar but with SQL from _obterSQLSelect; the keys are passed ByRef yet are
    ''' only read here, and a zero key is simply left unbound.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef NoRecebimentoFiscal As Integer) As Common.DbDataReader Implements IRecebimentoFiscalDAL._obter

        ' As in _consultar, the text built here must agree with which of the two parameters are
        ' added below.
        Dim comandoSQL As String = RecebimentoFiscalDALSQL._obterSQLSelect(CdPessoaUsuaria, NoRecebimentoFiscal)

        Dim comando As New SqlClient.SqlCommand(comandoSQL, BDados.Conexao)

        ' Example: both keys nonzero (say 5 and 12) bind both placeholders; with both zero no
        ' parameter is added at all.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoRecebimentoFiscal <> 0 Then
            With comando
                .Parameters.Add("@NoRecebimentoFiscal", SqlDbType.Int)
                .Parameters.Item("@NoRecebimentoFiscal").Value = NoRecebimentoFiscal
            End With
        End If


        ' The returned reader is open on the shared connection, and the caller is responsible for
        ' closing it.
        Try
            Dim dr As SqlClient.SqlDataReader
            dr = comando.ExecuteReader()

            Return dr
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inserts one row from RecebimentoFiscalBO. Each of the 21 parameters created by
    ''' _consultarComandoIncluir is assigned, either the business object's value or DBNull, before
    ''' the single ExecuteNonQuery.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                         ByRef RecebimentoFiscalBO As RecebimentoFiscalBO) Implements IRecebimentoFiscalDAL._incluir

        ' The command arrives with every parameter already declared, so Parameters.Item lookups by
        ' name below depend on those exact names existing in _consultarComandoIncluir.
        Dim comando As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With RecebimentoFiscalBO
            ' The numeric and flag properties use an IsDBNull test to choose between their value
            ' and DBNull.
            If Not IsDBNull(.CdAgenciaRec) Then
                comando.Parameters.Item("@Cd_AgenciaRec").Value = .CdAgenciaRec
            Else
                comando.Parameters.Item("@Cd_AgenciaRec").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdBancoRec) Then
                comando.Parameters.Item("@Cd_BancoRec").Value = .CdBancoRec
            Else
                comando.Parameters.Item("@Cd_BancoRec").Value = Convert.DBNull
            End If

            ' String properties are tested against Nothing, so an empty string is still sent as an
            ' empty value and only Nothing becomes DBNull.
            If .CdCgcCpf0 IsNot Nothing Then
                comando.Parameters.Item("@Cd_CgcCpf0").Value = .CdCgcCpf0
            Else
                comando.Parameters.Item("@Cd_CgcCpf0").Value = Convert.DBNull
            End If

            If .CdCgcCpf1 IsNot Nothing Then
                comando.Parameters.Item("@Cd_CgcCpf1").Value = .CdCgcCpf1
            Else
                comando.Parameters.Item("@Cd_CgcCpf1").Value = Convert.DBNull
            End If

            If .CdCmc7Rec IsNot Nothing Then
                comando.Parameters.Item("@Cd_Cmc7Rec").Value = .CdCmc7Rec
            Else
                comando.Parameters.Item("@Cd_Cmc7Rec").Value = Convert.DBNull
            End If

            If .CdContaRec IsNot Nothing Then
                comando.Parameters.Item("@Cd_ContaRec").Value = .CdContaRec
            Else
                comando.Parameters.Item("@Cd_ContaRec").Value = Convert.DBNull
            End If

            ' The integer is used as a Boolean condition, so 0 is sent as DBNull and any nonzero
            ' value (for example 7) is sent as itself.
            If .CdPessoaUsuaria Then
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdTipo0) Then
                comando.Parameters.Item("@Cd_Tipo0").Value = .CdTipo0
            Else
                comando.Parameters.Item("@Cd_Tipo0").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdTipo1) Then
                comando.Parameters.Item("@Cd_Tipo1").Value = .CdTipo1
            Else
                comando.Parameters.Item("@Cd_Tipo1").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdTipoRecebimento) Then
                comando.Parameters.Item("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                comando.Parameters.Item("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If

            ' Comparing with Nothing tests for the type's default value, so an unset date is
            ' written as DBNull instead of that default.
            If .DtLancamento <> Nothing Then
                comando.Parameters.Item("@Dt_Lancamento").Value = .DtLancamento
            Else
                comando.Parameters.Item("@Dt_Lancamento").Value = Convert.DBNull
            End If

            If .DtRecebimento <> Nothing Then
                comando.Parameters.Item("@Dt_Recebimento").Value = .DtRecebimento
            Else
                comando.Parameters.Item("@Dt_Recebimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NmIdDocumentoRec IsNot Nothing Then
                comando.Parameters.Item("@Nm_IdDocumentoRec").Value = .NmIdDocumentoRec
            Else
                comando.Parameters.Item("@Nm_IdDocumentoRec").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBDFezAtualizacao) Then
                comando.Parameters.Item("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                comando.Parameters.Item("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If

            ' Same integer-as-condition rule as CdPessoaUsuaria: a key of 0 is written as DBNull,
            ' and any other value is written unchanged.
            If .NoRecebimentoFiscal Then
                comando.Parameters.Item("@No_RecebimentoFiscal").Value = .NoRecebimentoFiscal
            Else
                comando.Parameters.Item("@No_RecebimentoFiscal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TpOperacao) Then
                comando.Parameters.Item("@Tp_Operacao").Value = .TpOperacao
            Else
                comando.Parameters.Item("@Tp_Operacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TxMoraRec) Then
                comando.Parameters.Item("@Tx_MoraRec").Value = .TxMoraRec
            Else
                comando.Parameters.Item("@Tx_MoraRec").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlAmortizacao) Then
                comando.Parameters.Item("@Vl_Amortizacao").Value = .VlAmortizacao
            Else
                comando.Parameters.Item("@Vl_Amortizacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlJurosRec) Then
                comando.Parameters.Item("@Vl_JurosRec").Value = .VlJurosRec
            Else
                comando.Parameters.Item("@Vl_JurosRec").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlRecebimento) Then
                comando.Parameters.Item("@Vl_Recebimento").Value = .VlRecebimento
            Else
                comando.Parameters.Item("@Vl_Recebimento").Value = Convert.DBNull
            End If

        End With
        ' Executed once with all parameters set; how a duplicate key is handled depends on the
        ' INSERT text and the table.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Alterar"
    ''' <summary>
    ''' Updates the row from RecebimentoFiscalBO using the same field-to-parameter rules as
    ''' _incluir, on the command from _consultarComandoAtualizar, so a field added in one must be
    ''' mirrored in the other.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                         ByRef RecebimentoFiscalBO As RecebimentoFiscalBO) Implements IRecebimentoFiscalDAL._alterar

        ' The UPDATE text from RecebimentoFiscalDALSQL decides which parameters form the WHERE
        ' clause; every parameter is filled here regardless.
        Dim comando As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With RecebimentoFiscalBO
            If Not IsDBNull(.CdAgenciaRec) Then
                comando.Parameters.Item("@Cd_AgenciaRec").Value = .CdAgenciaRec
            Else
                comando.Parameters.Item("@Cd_AgenciaRec").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdBancoRec) Then
                comando.Parameters.Item("@Cd_BancoRec").Value = .CdBancoRec
            Else
                comando.Parameters.Item("@Cd_BancoRec").Value = Convert.DBNull
            End If

            If .CdCgcCpf0 IsNot Nothing Then
                comando.Parameters.Item("@Cd_CgcCpf0").Value = .CdCgcCpf0
            Else
                comando.Parameters.Item("@Cd_CgcCpf0").Value = Convert.DBNull
            End If

            If .CdCgcCpf1 IsNot Nothing Then
                comando.Parameters.Item("@Cd_CgcCpf1").Value = .CdCgcCpf1
            Else
                comando.Parameters.Item("@Cd_CgcCpf1").Value = Convert.DBNull
            End If

            If .CdCmc7Rec IsNot Nothing Then
                comando.Parameters.Item("@Cd_Cmc7Rec").Value = .CdCmc7Rec
            Else
                comando.Parameters.Item("@Cd_Cmc7Rec").Value = Convert.DBNull
            End If

            If .CdContaRec IsNot Nothing Then
                comando.Parameters.Item("@Cd_ContaRec").Value = .CdContaRec
            Else
                comando.Parameters.Item("@Cd_ContaRec").Value = Convert.DBNull
            End If

            ' A zero key becomes DBNull here. If the UPDATE text matches rows on this parameter,
            ' nothing will match in that case.
            If .CdPessoaUsuaria Then
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdTipo0) Then
                comando.Parameters.Item("@Cd_Tipo0").Value = .CdTipo0
            Else
                comando.Parameters.Item("@Cd_Tipo0").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdTipo1) Then
                comando.Parameters.Item("@Cd_Tipo1").Value = .CdTipo1
            Else
                comando.Parameters.Item("@Cd_Tipo1").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdTipoRecebimento) Then
                comando.Parameters.Item("@Cd_TipoRecebimento").Value = .CdTipoRecebimento
            Else
                comando.Parameters.Item("@Cd_TipoRecebimento").Value = Convert.DBNull
            End If

            ' A default date value clears the column to NULL in the update, just as in the insert.
            If .DtLancamento <> Nothing Then
                comando.Parameters.Item("@Dt_Lancamento").Value = .DtLancamento
            Else
                comando.Parameters.Item("@Dt_Lancamento").Value = Convert.DBNull
            End If

            If .DtRecebimento <> Nothing Then
                comando.Parameters.Item("@Dt_Recebimento").Value = .DtRecebimento
            Else
                comando.Parameters.Item("@Dt_Recebimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NmIdDocumentoRec IsNot Nothing Then
                comando.Parameters.Item("@Nm_IdDocumentoRec").Value = .NmIdDocumentoRec
            Else
                comando.Parameters.Item("@Nm_IdDocumentoRec").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBDFezAtualizacao) Then
                comando.Parameters.Item("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                comando.Parameters.Item("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If

            ' The record number follows the same zero-to-DBNull rule as in _incluir.
            If .NoRecebimentoFiscal Then
                comando.Parameters.Item("@No_RecebimentoFiscal").Value = .NoRecebimentoFiscal
            Else
                comando.Parameters.Item("@No_RecebimentoFiscal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TpOperacao) Then
                comando.Parameters.Item("@Tp_Operacao").Value = .TpOperacao
            Else
                comando.Parameters.Item("@Tp_Operacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.TxMoraRec) Then
                comando.Parameters.Item("@Tx_MoraRec").Value = .TxMoraRec
            Else
                comando.Parameters.Item("@Tx_MoraRec").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlAmortizacao) Then
                comando.Parameters.Item("@Vl_Amortizacao").Value = .VlAmortizacao
            Else
                comando.Parameters.Item("@Vl_Amortizacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlJurosRec) Then
                comando.Parameters.Item("@Vl_JurosRec").Value = .VlJurosRec
            Else
                comando.Parameters.Item("@Vl_JurosRec").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlRecebimento) Then
                comando.Parameters.Item("@Vl_Recebimento").Value = .VlRecebimento
            Else
                comando.Parameters.Item("@Vl_Recebimento").Value = Convert.DBNull
            End If

        End With
        ' The number of affected rows is not checked, so an update that matches no row completes
        ' without error.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes by the two keys. Unlike the lookups, both parameters are always bound, so a zero key
    ''' is sent as 0 rather than omitted or turned into NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                         ByRef CdPessoaUsuaria As Integer,
                         ByRef NoRecebimentoFiscal As Integer) Implements IRecebimentoFiscalDAL._excluir

        ' The command comes with @Cd_PessoaUsuaria and @No_RecebimentoFiscal already declared;
        ' their values are assigned on the next lines.
        Dim comando As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao,
                                                                   CdPessoaUsuaria,
                                                                   NoRecebimentoFiscal)

        comando.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        comando.Parameters.Item("@No_RecebimentoFiscal").Value = NoRecebimentoFiscal

        ' As with the update, a key that matches no row is not reported.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Existe"

    ''' <summary>
    ''' Reports whether the SQL from _existeSQLSelect yields a non-empty first value for the given
    ''' keys, binding only the nonzero keys as the other lookups do.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                             ByRef CdPessoaUsuaria As Integer,
                             ByRef NoRecebimentoFiscal As Integer) As Boolean Implements IRecebimentoFiscalDAL._existe

        ' The text must reference only the placeholders that are bound below for nonzero keys.
        Dim comandoSQL As String = RecebimentoFiscalDALSQL._existeSQLSelect(CdPessoaUsuaria, NoRecebimentoFiscal)

        Dim comando As New SqlClient.SqlCommand(comandoSQL, BDados.Conexao)

        ' Example: CdPessoaUsuaria = 0 and NoRecebimentoFiscal = 12 add only @NoRecebimentoFiscal.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoRecebimentoFiscal <> 0 Then
            With comando
                .Parameters.Add("@NoRecebimentoFiscal", SqlDbType.Int)
                .Parameters("@NoRecebimentoFiscal").Value = NoRecebimentoFiscal
            End With
        End If


        ' ExecuteScalar returns the first column of the first row, or Nothing when there is no
        ' row.
        Try
            Dim retorno As String
            retorno = comando.ExecuteScalar()
            ' In Visual Basic a Nothing string compares equal to String.Empty, so both "no row"
            ' and an empty first value give False; any other text, such as "1", gives True.
            If retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Consulta - Identificador"
    ''' <summary>
    ''' Returns the single value produced by the static SQL from _consultarSQLSelectIdentificador,
    ''' converted implicitly to Integer on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRecebimentoFiscalDAL._consultarIdentificador

        ' Busca SQL estático contido no RecebimentoFiscalDALSQL
        Dim comandoSQL As String = RecebimentoFiscalDALSQL._consultarSQLSelectIdentificador()

        Dim comando As New SqlClient.SqlCommand(comandoSQL, BDados.Conexao)

        Try
            ' No parameters are bound, so the SQL text must be self-contained.
            Return comando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Obter No_CheckSum"
    ''' <summary>
    ''' Returns the checksum value for the given keys, binding only the nonzero keys in the same way
    ''' as the other lookups.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                        ByRef CdPessoaUsuaria As Integer,
                                        ByRef NoRecebimentoFiscal As Integer) As Integer Implements IRecebimentoFiscalDAL._obterNoCheckSum

        ' The placeholders referenced by the generated text must match the nonzero keys bound
        ' below.
        Dim comandoSQL As String = RecebimentoFiscalDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoRecebimentoFiscal)

        Dim comando As New SqlClient.SqlCommand(comandoSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters.Item("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoRecebimentoFiscal <> 0 Then
            With comando
                .Parameters.Add("@NoRecebimentoFiscal", SqlDbType.Int)
                .Parameters.Item("@NoRecebimentoFiscal").Value = NoRecebimentoFiscal
            End With
        End If

        ' SqlException from either execution is wrapped in the same way as in the other members.
        Try
            ' A NULL result makes the method return Nothing, which becomes 0 for the Integer
            ' return type, so a caller cannot tell a NULL checksum from a zero one.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return Nothing
            End If

            Return comando.ExecuteScalar()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Criação dos Comandos"

    ''' <summary>
    ''' Creates the INSERT command and declares all 21 parameters by name, type and size, with a
    ''' source column for each. _incluir only assigns values, so these names must match both the SQL
    ''' text and the names used there.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' Busca SQL estático contido no RecebimentoFiscalDALSQL
        Dim comandoSQL As String = RecebimentoFiscalDALSQL._consultarSQLInsert()

        Dim comando As New SqlClient.SqlCommand(comandoSQL, conexao)
        ' For fixed-size types such as Int and DateTime, SqlClient derives the wire size from the
        ' type, so the size argument given here has no effect on them.
        comando.Parameters.Add("@Cd_AgenciaRec", SqlDbType.Int, 10, "Cd_AgenciaRec")
        comando.Parameters.Add("@Cd_BancoRec", SqlDbType.Int, 10, "Cd_BancoRec")
        ' The VarChar sizes (18, 30, 20) bound the length sent for these strings; SqlClient
        ' truncates longer values to the declared size.
        comando.Parameters.Add("@Cd_CgcCpf0", SqlDbType.VarChar, 18, "Cd_CgcCpf0")
        comando.Parameters.Add("@Cd_CgcCpf1", SqlDbType.VarChar, 18, "Cd_CgcCpf1")
        comando.Parameters.Add("@Cd_Cmc7Rec", SqlDbType.VarChar, 30, "Cd_Cmc7Rec")
        comando.Parameters.Add("@Cd_ContaRec", SqlDbType.VarChar, 20, "Cd_ContaRec")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Tipo0", SqlDbType.Int, 10, "Cd_Tipo0")
        comando.Parameters.Add("@Cd_Tipo1", SqlDbType.Int, 10, "Cd_Tipo1")
        comando.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        ' DateTime parameters carry date and time; the value is bound as given.
        comando.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        comando.Parameters.Add("@Dt_Recebimento", SqlDbType.DateTime, 10, "Dt_Recebimento")
        ' Ic_Sincronizado is sent as a Bit, so its value must convert to a Boolean or to 0/1.
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_IdDocumentoRec", SqlDbType.VarChar, 20, "Nm_IdDocumentoRec")
        comando.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        comando.Parameters.Add("@No_RecebimentoFiscal", SqlDbType.Int, 10, "No_RecebimentoFiscal")
        comando.Parameters.Add("@Tp_Operacao", SqlDbType.Int, 10, "Tp_Operacao")
        ' The decimal parameters declare a size but no precision or scale, so SqlClient infers
        ' those from each value.
        comando.Parameters.Add("@Tx_MoraRec", SqlDbType.Decimal, 15, "Tx_MoraRec")
        comando.Parameters.Add("@Vl_Amortizacao", SqlDbType.Decimal, 15, "Vl_Amortizacao")
        comando.Parameters.Add("@Vl_JurosRec", SqlDbType.Decimal, 15, "Vl_JurosRec")
        comando.Parameters.Add("@Vl_Recebimento", SqlDbType.Decimal, 15, "Vl_Recebimento")
        Return comando

    End Function

    ''' <summary>
    ''' Same parameter set as _consultarComandoIncluir, but over the UPDATE text from
    ''' _consultarSQLUpdate; _alterar relies on every one of these names being present.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' Busca SQL estático contido no RecebimentoFiscalDALSQL
        Dim comandoSQL As String = RecebimentoFiscalDALSQL._consultarSQLUpdate()

        ' The command is bound to the given connection, which is BDados.Conexao when called from
        ' _alterar.
        Dim comando As New SqlClient.SqlCommand(comandoSQL, conexao)
        comando.Parameters.Add("@Cd_AgenciaRec", SqlDbType.Int, 10, "Cd_AgenciaRec")
        comando.Parameters.Add("@Cd_BancoRec", SqlDbType.Int, 10, "Cd_BancoRec")
        comando.Parameters.Add("@Cd_CgcCpf0", SqlDbType.VarChar, 18, "Cd_CgcCpf0")
        comando.Parameters.Add("@Cd_CgcCpf1", SqlDbType.VarChar, 18, "Cd_CgcCpf1")
        comando.Parameters.Add("@Cd_Cmc7Rec", SqlDbType.VarChar, 30, "Cd_Cmc7Rec")
        comando.Parameters.Add("@Cd_ContaRec", SqlDbType.VarChar, 20, "Cd_ContaRec")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Tipo0", SqlDbType.Int, 10, "Cd_Tipo0")
        comando.Parameters.Add("@Cd_Tipo1", SqlDbType.Int, 10, "Cd_Tipo1")
        comando.Parameters.Add("@Cd_TipoRecebimento", SqlDbType.Int, 10, "Cd_TipoRecebimento")
        comando.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        comando.Parameters.Add("@Dt_Recebimento", SqlDbType.DateTime, 10, "Dt_Recebimento")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_IdDocumentoRec", SqlDbType.VarChar, 20, "Nm_IdDocumentoRec")
        comando.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        comando.Parameters.Add("@No_RecebimentoFiscal", SqlDbType.Int, 10, "No_RecebimentoFiscal")
        comando.Parameters.Add("@Tp_Operacao", SqlDbType.Int, 10, "Tp_Operacao")
        comando.Parameters.Add("@Tx_MoraRec", SqlDbType.Decimal, 15, "Tx_MoraRec")
        comando.Parameters.Add("@Vl_Amortizacao", SqlDbType.Decimal, 15, "Vl_Amortizacao")
        comando.Parameters.Add("@Vl_JurosRec", SqlDbType.Decimal, 15, "Vl_JurosRec")
        comando.Parameters.Add("@Vl_Recebimento", SqlDbType.Decimal, 15, "Vl_Recebimento")
        Return comando

    End Function

    ''' <summary>
    ''' Builds the DELETE command with the two key parameters declared but without values; _excluir
    ''' assigns both values after this call returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
                                        ByRef CdPessoaUsuaria As Integer,
                                        ByRef NoRecebimentoFiscal As Integer) As Common.DbCommand

        ' Busca SQL estático contido no RecebimentoFiscalDALSQL
        Dim comandoSQL As String = RecebimentoFiscalDALSQL._consultarSQLDelete()

        Dim comando As New SqlClient.SqlCommand(comandoSQL, conexao)
        ' These underscore names must match the placeholders in the text from _consultarSQLDelete
        ' and the names _excluir assigns.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@No_RecebimentoFiscal", SqlDbType.Int, 10, "No_RecebimentoFiscal")
        Return comando

    End Function
#End Region

End Class
