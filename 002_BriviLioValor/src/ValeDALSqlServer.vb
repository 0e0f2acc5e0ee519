' Implements the IValeDAL data-access contract against SQL Server for vale records. Each method
' takes the connection held by a BancoDeDados, gets its statement text from ValeDALSQL, binds
' parameters and runs the statement as a reader, a scalar or a non-query. Insert, update, delete
' and the per-record checksum update get commands from the private builder functions at the end of
' the class, which declare the parameters; the calling method then fills the values from a ValeBO
' or from key arguments. Readers are returned open, so the caller must consume and close them.
' Every SqlException is rethrown as ExecuteSqlException, whose message is built from the failing
' command.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Holds no state: each call builds a fresh SqlCommand on BDados.Conexao. The cast to SqlConnection
''' means the connection must be a SqlConnection, and it must already be open for any Execute call
''' to succeed.
''' </summary>
Public Class ValeDALSqlServer
    Implements IValeDAL

    ''' <summary>
    ''' Returns an open reader over vales, filtered by whichever optional arguments are set; a zero
    ''' code or an empty client name means "no filter on that column", so calling with only BDados
    ''' applies none of the four filters.
    ''' </summary>
    Private Overloads Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdVale As Integer = 0, Optional CdCaixa As Integer = 0, Optional NmCliente As String = "") As Common.DbDataReader _
                Implements IValeDAL._consultar
        ' The builder gets the same four values, and the parameters below are added under matching
        ' tests, so the text and the parameter set stay in step for each combination of filters.
        Dim sql As String = ValeDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdVale, CdCaixa, NmCliente)

        Dim cmdConsultar As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        ' The parameter is attached only for a nonzero value, so a zero code never reaches the
        ' database as a value; CdPessoaUsuaria = 0 means neither the parameter nor, presumably,
        ' its filter is present.
        If CdPessoaUsuaria <> 0 Then
            With cmdConsultar
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdVale <> 0 Then
            With cmdConsultar
                .Parameters.Add("@CdVale", SqlDbType.Int)
                .Parameters("@CdVale").Value = CdVale
            End With
        End If

        If CdCaixa <> 0 Then
            With cmdConsultar
                .Parameters.Add("@CdCaixa", SqlDbType.Int)
                .Parameters("@CdCaixa").Value = CdCaixa
            End With
        End If

        ' VarChar is added with no size, so SqlClient infers the length from the string actually
        ' passed.
        If NmCliente <> String.Empty Then
            With cmdConsultar
                .Parameters.Add("@NmCliente", SqlDbType.VarChar)
                .Parameters("@NmCliente").Value = NmCliente
            End With
        End If

        ' The reader is handed back still open; until the caller closes it, the same connection
        ' cannot run another command unless it allows multiple active result sets.
        Try
            Return cmdConsultar.ExecuteReader()


        Catch ex As SqlException
            ' The SqlException is kept as the inner exception, and the message is merged from the
            ' command and the error by ParaString.MergeSqlEParametro, so callers catch
            ' ExecuteSqlException to see which statement failed.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdConsultar, ex), ex)

        Catch ex As Exception
            ' Any non-SQL failure, such as calling ExecuteReader on a closed connection, is passed
            ' on unchanged in type.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads one vale by its two-part key. The ByRef arguments are only read here, never assigned,
    ''' so the caller's variables are not changed.
    ''' </summary>
    Private Overloads Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) As Common.DbDataReader _
               Implements IValeDAL._obter
        ' As in _consultar, a zero key part adds no parameter, and the same values drive the text
        ' the builder returns.
        Dim sql As String = ValeDALSQL._obterSQLSelect(CdPessoaUsuaria, CdVale)

        Dim cmdObter As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With cmdObter
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdVale <> 0 Then
            With cmdObter
                .Parameters.Add("@CdVale", SqlDbType.Int)
                .Parameters("@CdVale").Value = CdVale
            End With
        End If
        Try
            Return cmdObter.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdObter, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one vale from a ValeBO. A field equal to its type's default is written as NULL, so
    ''' zero integers, a DateTime.MinValue date and Nothing strings all become NULL in the row.
    ''' </summary>
    Private Overloads Sub _incluir(ByRef BDados As BancoDeDados, ByRef ValeBO As ValeBO) _
                Implements IValeDAL._incluir
        ' The builder only declares the fifteen parameters with types and sizes; their values are
        ' assigned below, and every one is assigned on every path, so none goes out unset.
        Dim cmdIncluir As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With cmdIncluir
            With ValeBO
                ' For integer codes, comparing with Nothing is comparing with 0: CdCaixa = 0 sends
                ' NULL, CdCaixa = 7 sends 7. A real code of 0 therefore cannot be stored.
                If .CdCaixa <> Nothing Then
                    cmdIncluir.Parameters("@Cd_Caixa").Value = .CdCaixa
                Else
                    cmdIncluir.Parameters("@Cd_Caixa").Value = Convert.DBNull
                End If

                If .CdCliente <> Nothing Then
                    cmdIncluir.Parameters("@Cd_Cliente").Value = .CdCliente
                Else
                    cmdIncluir.Parameters("@Cd_Cliente").Value = Convert.DBNull
                End If

                If .CdContaAReceber <> Nothing Then
                    cmdIncluir.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
                Else
                    cmdIncluir.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> Nothing Then
                    cmdIncluir.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmdIncluir.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdVale <> Nothing Then
                    cmdIncluir.Parameters("@Cd_Vale").Value = .CdVale
                Else
                    cmdIncluir.Parameters("@Cd_Vale").Value = Convert.DBNull
                End If

                ' String fields use IsNot Nothing, so only a Nothing reference becomes NULL; an
                ' empty string "" is sent as an empty string, not NULL.
                If .CdVeiculo IsNot Nothing Then
                    cmdIncluir.Parameters("@Cd_Veiculo").Value = .CdVeiculo
                Else
                    cmdIncluir.Parameters("@Cd_Veiculo").Value = Convert.DBNull
                End If

                If .DsCargo IsNot Nothing Then
                    cmdIncluir.Parameters("@Ds_Cargo").Value = .DsCargo
                Else
                    cmdIncluir.Parameters("@Ds_Cargo").Value = Convert.DBNull
                End If

                If .DsVale IsNot Nothing Then
                    cmdIncluir.Parameters("@Ds_Vale").Value = .DsVale
                Else
                    cmdIncluir.Parameters("@Ds_Vale").Value = Convert.DBNull
                End If

                ' Nothing for a DateTime is DateTime.MinValue, so an unset DtVale is written as
                ' NULL rather than as that minimum date.
                If .DtVale <> Nothing Then
                    cmdIncluir.Parameters("@Dt_Vale").Value = .DtVale
                Else
                    cmdIncluir.Parameters("@Dt_Vale").Value = Convert.DBNull
                End If

                ' Here only a value that is DBNull itself is turned into NULL; a False or zero
                ' IcSincronizado is sent as is, unlike the integer fields above.
                If IsDBNull(.IcSincronizado) = False Then
                    cmdIncluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmdIncluir.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If .NmMotorista IsNot Nothing Then
                    cmdIncluir.Parameters("@Nm_Motorista").Value = .NmMotorista
                Else
                    cmdIncluir.Parameters("@Nm_Motorista").Value = Convert.DBNull
                End If

                If .NmPessoaAutorizou IsNot Nothing Then
                    cmdIncluir.Parameters("@Nm_PessoaAutorizou").Value = .NmPessoaAutorizou
                Else
                    cmdIncluir.Parameters("@Nm_PessoaAutorizou").Value = Convert.DBNull
                End If

                If .NoRecebimentoContrapartida <> Nothing Then
                    cmdIncluir.Parameters("@No_RecebimentoContrapartida").Value = .NoRecebimentoContrapartida
                Else
                    cmdIncluir.Parameters("@No_RecebimentoContrapartida").Value = Convert.DBNull
                End If

                ' VlVale follows the same DBNull test, so a value of 0 is stored as 0, not as
                ' NULL.
                If Not IsDBNull(.VlVale) Then
                    cmdIncluir.Parameters("@Vl_Vale").Value = .VlVale
                Else
                    cmdIncluir.Parameters("@Vl_Vale").Value = Convert.DBNull
                End If

                ' CdCaixaOrigem uses the zero-means-NULL rule like the other integer codes.
                If .CdCaixaOrigem <> Nothing Then
                    cmdIncluir.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
                Else
                    cmdIncluir.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
                End If

            End With

            Try
                ' The count of affected rows is discarded; an insert that touches no row raises no
                ' error here.
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdIncluir, ex), ex)

            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Updates a vale by filling the same fifteen parameters, under the same NULL rules, as
    ''' _incluir. Which row changes depends only on these bound values, so a zero CdVale or
    ''' CdPessoaUsuaria is sent as NULL as a key too.
    ''' </summary>
    Private Overloads Sub _alterar(ByRef BDados As BancoDeDados, ByRef ValeBO As ValeBO) _
                Implements IValeDAL._alterar
        Dim cmdAlterar As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With cmdAlterar
            With ValeBO
                ' These blocks mirror _incluir one for one; a field added to one method must be
                ' added to both and to both command builders, or the statement will reference a
                ' parameter that has no value.
                If .CdCaixa <> Nothing Then
                    cmdAlterar.Parameters("@Cd_Caixa").Value = .CdCaixa
                Else
                    cmdAlterar.Parameters("@Cd_Caixa").Value = Convert.DBNull
                End If

                If .CdCliente <> Nothing Then
                    cmdAlterar.Parameters("@Cd_Cliente").Value = .CdCliente
                Else
                    cmdAlterar.Parameters("@Cd_Cliente").Value = Convert.DBNull
                End If

                If .CdContaAReceber <> Nothing Then
                    cmdAlterar.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
                Else
                    cmdAlterar.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
                End If

                If .CdPessoaUsuaria <> Nothing Then
                    cmdAlterar.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmdAlterar.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdVale <> Nothing Then
                    cmdAlterar.Parameters("@Cd_Vale").Value = .CdVale
                Else
                    cmdAlterar.Parameters("@Cd_Vale").Value = Convert.DBNull
                End If

                If .CdVeiculo IsNot Nothing Then
                    cmdAlterar.Parameters("@Cd_Veiculo").Value = .CdVeiculo
                Else
                    cmdAlterar.Parameters("@Cd_Veiculo").Value = Convert.DBNull
                End If

                If .DsCargo IsNot Nothing Then
                    cmdAlterar.Parameters("@Ds_Cargo").Value = .DsCargo
                Else
                    cmdAlterar.Parameters("@Ds_Cargo").Value = Convert.DBNull
                End If

                If .DsVale IsNot Nothing Then
                    cmdAlterar.Parameters("@Ds_Vale").Value = .DsVale
                Else
                    cmdAlterar.Parameters("@Ds_Vale").Value = Convert.DBNull
                End If

                If .DtVale <> Nothing Then
                    cmdAlterar.Parameters("@Dt_Vale").Value = .DtVale
                Else
                    cmdAlterar.Parameters("@Dt_Vale").Value = Convert.DBNull
                End If

                If IsDBNull(.IcSincronizado) = False Then
                    cmdAlterar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmdAlterar.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If .NmMotorista IsNot Nothing Then
                    cmdAlterar.Parameters("@Nm_Motorista").Value = .NmMotorista
                Else
                    cmdAlterar.Parameters("@Nm_Motorista").Value = Convert.DBNull
                End If

                If .NmPessoaAutorizou IsNot Nothing Then
                    cmdAlterar.Parameters("@Nm_PessoaAutorizou").Value = .NmPessoaAutorizou
                Else
                    cmdAlterar.Parameters("@Nm_PessoaAutorizou").Value = Convert.DBNull
                End If

                If .NoRecebimentoContrapartida <> Nothing Then
                    cmdAlterar.Parameters("@No_RecebimentoContrapartida").Value = .NoRecebimentoContrapartida
                Else
                    cmdAlterar.Parameters("@No_RecebimentoContrapartida").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlVale) Then
                    cmdAlterar.Parameters("@Vl_Vale").Value = .VlVale
                Else
                    cmdAlterar.Parameters("@Vl_Vale").Value = Convert.DBNull
                End If

                If .CdCaixaOrigem <> Nothing Then
                    cmdAlterar.Parameters("@Cd_CaixaOrigem").Value = .CdCaixaOrigem
                Else
                    cmdAlterar.Parameters("@Cd_CaixaOrigem").Value = Convert.DBNull
                End If

            End With

            Try
                ' As with the insert, the number of rows updated is not checked, so an update that
                ' matches no row passes silently.
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdAlterar, ex), ex)

            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes one vale by its two-part key, using a command whose parameters are declared by
    ''' _consultarComandoExcluir.
    ''' </summary>
    Private Overloads Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) _
            Implements IValeDAL._excluir
        Dim cmdExcluir As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdVale)

        With cmdExcluir
            ' Unlike the insert and update paths, the keys are assigned directly without a zero
            ' test, so 0 is sent as the value 0 and not as NULL.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_Vale").Value = CdVale

            Try
                .ExecuteNonQuery()

            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdExcluir, ex), ex)

            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports whether a vale with the given key exists by reading the first column of the first
    ''' row returned by the existence query.
    ''' </summary>
    Private Overloads Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) As Boolean _
                Implements IValeDAL._existe
        Dim sql As String = ValeDALSQL._existeSQLSelect(CdPessoaUsuaria, CdVale)

        Dim cmdExiste As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        ' A zero key part adds no parameter, mirroring the values passed to _existeSQLSelect.
        If CdPessoaUsuaria <> 0 Then
            With cmdExiste
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdVale <> 0 Then
            With cmdExiste
                .Parameters.Add("@CdVale", SqlDbType.Int)
                .Parameters("@CdVale").Value = CdVale
            End With
        End If

        Try
            ' ExecuteScalar returns Nothing when there is no row; VB string comparison treats
            ' Nothing as equal to String.Empty, so no row gives False and any non-empty first
            ' value gives True.
            Dim data As String = CType(cmdExiste.ExecuteScalar(), String)

            If data <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdExiste, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer produced by the identifier query, which takes no parameters; the result
    ''' is whatever the first column of the first row holds.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer _
            Implements IValeDAL._consultarIdentificador
        Dim sql As String = ValeDALSQL._consultarSQLSelectIdentificador()

        Dim cmdIdentificador As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Try
            ' CType of Nothing to Integer yields 0, so a query that returns no row gives 0.
            Return CType(cmdIdentificador.ExecuteScalar(), Integer)

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdIdentificador, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum number for one vale, or 0 when the query yields NULL.
    ''' </summary>
    Private Overloads Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) As Integer _
                Implements IValeDAL._obterNoCheckSum
        Dim sql As String = ValeDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdVale)

        Dim cmdConsultar As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        ' Same optional key binding as _obter: each nonzero part becomes a parameter, a zero part
        ' is left out.
        If CdPessoaUsuaria <> 0 Then
            With cmdConsultar
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdVale <> 0 Then
            With cmdConsultar
                .Parameters.Add("@CdVale", SqlDbType.Int)
                .Parameters("@CdVale").Value = CdVale
            End With
        End If

        Try
            ' The query runs once to test for DBNull and, when the value is not NULL, a second
            ' time to read and convert it, so both runs must see the same data for the result to
            ' match the test.
            If IsDBNull(cmdConsultar.ExecuteScalar()) Then
                Return 0
            Else
                Return CType(cmdConsultar.ExecuteScalar(), Integer)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdConsultar, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw scalar so the caller decides what it means: Nothing when the query returns
    ''' no row, DBNull when the first column is NULL, otherwise the value itself.
    ''' </summary>
    Private Function _validarAlteracaoExclusaoDaContaAReceber(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdContaAReceber As Integer) As Object _
            Implements IValeDAL._validarAlteracaoExclusaoDaContaAReceber
        Dim sql As String = ValeDALSQL.ValidarAlteracaoExclusaoDaContaAReceberSQL

        Dim cmdChecagem As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        ' Both parameters are always attached, even when zero, because this statement text is
        ' fixed and does not depend on the arguments.
        With cmdChecagem
            .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
            .Parameters("@CdContaAReceber").Value = CdContaAReceber
        End With

        Try
            Return cmdChecagem.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdChecagem, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the checksum of one record. Only the two key fields of the ValeBO are used, each
    ''' following the zero-means-NULL rule of the insert.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ValeBO As ValeBO) Implements IValeDAL._atualizarCheckSumDeRegistroPAF
        Dim cmdAtualizar As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With cmdAtualizar
            With ValeBO
                ' CdPessoaUsuaria = 0 goes out as NULL, so a ValeBO without its key filled matches
                ' no row by equality.
                If .CdPessoaUsuaria <> Nothing Then
                    cmdAtualizar.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmdAtualizar.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If .CdVale <> Nothing Then
                    cmdAtualizar.Parameters("@Cd_Vale").Value = .CdVale
                Else
                    cmdAtualizar.Parameters("@Cd_Vale").Value = Convert.DBNull
                End If

            End With
            Try
                ' No row count is checked, so a key that matches nothing completes without error.
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdAtualizar, ex), ex)

            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Recomputes the checksum for the whole table; the command carries no parameters, so the
    ''' statement acts on the table as a whole.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IValeDAL._atualizarCheckSumDeTabelaPAF
        Dim cmdAtualizar As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        With cmdAtualizar

            Try
                .ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdAtualizar, ex), ex)

            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Validates the table checksum: the query's single value is compared with 0, and only a result
    ''' equal to 0 counts as valid.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IValeDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = ValeDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmdChecagem As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        ' Starts as False, so any nonzero result leaves the method returning False.
        Dim IcCheckSumValido As Boolean = False

        Try
            'Executar a consulta
            If cmdChecagem.ExecuteScalar() = 0 Then
                IcCheckSumValido = True
            End If

            Return IcCheckSumValido

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdChecagem, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validates one record's checksum with the same rule as the table check: True only when the
    ''' query's value equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ValeBO As ValeBO) As Boolean Implements IValeDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = ValeDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmdChecagem As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        ' The two parameters are declared here rather than through a builder; the source-column
        ' names only matter to data adapters, since values are set directly below.
        cmdChecagem.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmdChecagem.Parameters.Add("@Cd_Vale", SqlDbType.Int, 10, "Cd_Vale")

        With ValeBO

            ' Keys follow the zero-means-NULL rule of _atualizarCheckSumDeRegistroPAF, so
            ' validating and updating bind the same values for the same ValeBO.
            If ValeBO.CdPessoaUsuaria <> Nothing Then
                cmdChecagem.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmdChecagem.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdVale <> Nothing Then
                cmdChecagem.Parameters("@Cd_Vale").Value = .CdVale
            Else
                cmdChecagem.Parameters("@Cd_Vale").Value = Convert.DBNull
            End If

        End With

        ' A Boolean local defaults to False, so the method returns False unless the comparison
        ' below succeeds.
        Dim IcCheckSumValido As Boolean

        Try
            'Executar a consulta
            If cmdChecagem.ExecuteScalar() = 0 Then
                IcCheckSumValido = True
            End If

            Return IcCheckSumValido

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdChecagem, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Returns an open reader over the vales to be invoiced for a client, optionally narrowed by
    ''' caixa and vale codes that default to 0.
    ''' </summary>
    Private Function _consultarValeAFaturar(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdCliente As Integer, Optional CdCaixa As Integer = 0, Optional CdVale As Integer = 0) As Common.DbDataReader Implements IValeDAL._consultarValeAFaturar
        Dim sql As String = ValeDALSQL._consultarValeAFaturarSQL(CdPessoaUsuaria, CdCliente, CdCaixa, CdVale)

        ' No parameters are attached: all four values reach the database only through the text
        ' _consultarValeAFaturarSQL returns.
        Dim cmdValeAFaturar As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        ' The reader stays open for the caller, with the same one-reader-per-connection limit as
        ' _consultar.
        Try
            'Executa a consulta
            Return cmdValeAFaturar.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdValeAFaturar, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Marks a set of vales as invoiced under a receivable. DsListCdVales is handed to the builder
    ''' unchanged, so its format is whatever _alterarValeparaFaturado expects.
    ''' </summary>
    Private Function _alterarValeParaFaturado(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdContaReceber As Integer, ByRef DsListCdVales As String) As Common.DbDataReader Implements IValeDAL._alterarValeParaFaturado
        Dim sql As String = ValeDALSQL._alterarValeparaFaturado(CdPessoaUsuaria, CdContaReceber, DsListCdVales)

        ' As with _consultarValeAFaturar, the values are part of the statement text and no
        ' parameters are bound.
        Dim cmdValeFaturado As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Try
            'Executar a consulta
            Return cmdValeFaturado.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdValeFaturado, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reverses the invoiced mark for the vales of one receivable, with the key values placed into
    ''' the text by the builder and no parameters bound.
    ''' </summary>
    Private Function _alterarValeParaNaoFaturado(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdContaReceber As Integer) As Common.DbDataReader Implements IValeDAL._alterarValeParaNaoFaturado
        Dim sql As String = ValeDALSQL._alterarValeparaNAOFaturado(CdPessoaUsuaria, CdContaReceber)

        Dim cmdValeNaoFaturado As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        Try
            'Executar a consulta
            Return cmdValeNaoFaturado.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdValeNaoFaturado, ex), ex)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with every parameter declared but unvalued; _incluir must assign
    ''' all fifteen before executing it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ValeDALSQL._consultarSQLInsert

        Dim cmdIncluir As New SqlCommand(sql, CType(conexao, SqlConnection))

        With cmdIncluir

            ' The third argument is the size. For the VarChar parameters it caps the length sent,
            ' so for example a Ds_Cargo longer than 40 characters is cut to 40; for Int, DateTime
            ' and Bit the size does not change what is sent.
            .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
            .Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Vale", SqlDbType.Int, 10, "Cd_Vale")
            .Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
            .Parameters.Add("@Ds_Cargo", SqlDbType.VarChar, 40, "Ds_Cargo")
            .Parameters.Add("@Ds_Vale", SqlDbType.VarChar, 300, "Ds_Vale")
            .Parameters.Add("@Dt_Vale", SqlDbType.DateTime, 10, "Dt_Vale")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Motorista", SqlDbType.VarChar, 40, "Nm_Motorista")
            .Parameters.Add("@Nm_PessoaAutorizou", SqlDbType.VarChar, 50, "Nm_PessoaAutorizou")
            .Parameters.Add("@No_RecebimentoContrapartida", SqlDbType.Int, 10, "No_RecebimentoContrapartida")
            .Parameters.Add("@Vl_Vale", SqlDbType.Decimal, 15, "Vl_Vale")
            .Parameters.Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")

        End With

        Return cmdIncluir
    End Function

    ''' <summary>
    ''' Declares the same fifteen parameters with the same types and sizes as
    ''' _consultarComandoIncluir, so _alterar can reuse the insert's value mapping unchanged.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ValeDALSQL._consultarSQLUpdate

        Dim cmdAtualizar As New SqlCommand(sql, CType(conexao, SqlConnection))

        With cmdAtualizar

            .Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
            .Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
            .Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Vale", SqlDbType.Int, 10, "Cd_Vale")
            .Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
            .Parameters.Add("@Ds_Cargo", SqlDbType.VarChar, 40, "Ds_Cargo")
            .Parameters.Add("@Ds_Vale", SqlDbType.VarChar, 300, "Ds_Vale")
            .Parameters.Add("@Dt_Vale", SqlDbType.DateTime, 10, "Dt_Vale")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Motorista", SqlDbType.VarChar, 40, "Nm_Motorista")
            .Parameters.Add("@Nm_PessoaAutorizou", SqlDbType.VarChar, 50, "Nm_PessoaAutorizou")
            .Parameters.Add("@No_RecebimentoContrapartida", SqlDbType.Int, 10, "No_RecebimentoContrapartida")
            .Parameters.Add("@Vl_Vale", SqlDbType.Decimal, 15, "Vl_Vale")
            .Parameters.Add("@Cd_CaixaOrigem", SqlDbType.Int, 10, "Cd_CaixaOrigem")

        End With

        Return cmdAtualizar
    End Function

    ''' <summary>
    ''' Declares the two key parameters of the delete statement without values; _excluir assigns
    ''' them after receiving the command.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdVale As Integer) As Common.DbCommand
        Dim sql As String = ValeDALSQL._consultarSQLDelete

        Dim cmdExcluir As New SqlCommand(sql, CType(conexao, SqlConnection))

        With cmdExcluir
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Vale", SqlDbType.Int, 10, "Cd_Vale")
        End With

        Return cmdExcluir
    End Function

    ''' <summary>
    ''' Declares the key parameters for the per-record checksum update;
    ''' _atualizarCheckSumDeRegistroPAF fills them from the ValeBO.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ValeDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cmdExcluir As New SqlCommand(sql, CType(conexao, SqlConnection))

        With cmdExcluir
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Vale", SqlDbType.Int, 10, "Cd_Vale")
        End With

        Return cmdExcluir
    End Function

    ''' <summary>
    ''' Returns the table-wide checksum update with no parameters, ready to execute as is.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim sql As String = ValeDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim cmdExcluir As New SqlCommand(sql, CType(conexao, SqlConnection))

        Return cmdExcluir
    End Function

End Class
