' Reads and writes EDI contract rows in SQL Server, implementing IContratoEDIDAL over the
' connection held by a BancoDeDados. Each operation takes its SQL text from ContratoEDIDALSQL and
' binds values as named parameters. The query methods add a parameter only for a key that differs
' from its "no filter" sentinel. Insert, update and delete use commands from the Comando region,
' which declare a fixed parameter set that the public methods then fill. Queries return an open
' reader, a flag or a single integer, and every SqlException is rethrown as ExecuteSqlException
' with the original kept as the inner exception.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data
Imports System.Data.SqlClient

Public Class ContratoEDIDALSqlServer
    Implements IContratoEDIDAL

    ''' <summary>
    ''' Returns an open reader over the contracts that match the filters. The caller owns the reader
    ''' and must close it, and while it stays open a connection without multiple active result sets
    ''' cannot run other commands. The SQL text and the parameters are built from the same
    ''' arguments, so every placeholder in the text needs a parameter added below; a missing one
    ''' makes SQL Server raise an error, which surfaces as ExecuteSqlException.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraCartaoEDI As Integer = 0, Optional ByVal CdBandeiraCartaoEDI As Integer = -1, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtInicioUtilizacaoEDIInicial As DateTime = #12:00:00 AM#, Optional ByVal DtInicioUtilizacaoEDIFinal As DateTime = #12:00:00 AM#) As System.Data.Common.DbDataReader Implements IContratoEDIDAL._consultar
        Dim sFROM As String = ContratoEDIDALSQL._consultarSQLSelect(CdAdministradoraCartaoEDI, CdBandeiraCartaoEDI, CdPessoaUsuaria, DtInicioUtilizacaoEDIInicial, DtInicioUtilizacaoEDIFinal)

        Dim comando As New SqlClient.SqlCommand(sFROM, BDados.Conexao)
        'Validação e atribuição de valor para os parâmetro do comando
        If CdAdministradoraCartaoEDI <> 0 Then
            With comando
                .Parameters.Add("@CdAdministradoraCartaoEDI", Data.SqlDbType.Int)
                .Parameters("@CdAdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
            End With
        End If
        If CdBandeiraCartaoEDI <> -1 Then
            With comando
                .Parameters.Add("@CdBandeiraCartaoEDI", Data.SqlDbType.Int)
                .Parameters("@CdBandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' The date range is bound only when both bounds differ from Nothing (DateTime.MinValue,
        ' the default of the optional parameters), so if only one bound is given, neither is
        ' bound. And evaluates both sides, which is harmless here because both are plain
        ' comparisons.
        If DtInicioUtilizacaoEDIInicial <> Nothing And DtInicioUtilizacaoEDIFinal <> Nothing Then
            With comando
                .Parameters.Add("@DtInicioUtilizacaoEDIInicial", Data.SqlDbType.DateTime)
                .Parameters.Add("@DtInicioUtilizacaoEDIFinal", Data.SqlDbType.DateTime)
                .Parameters("@DtInicioUtilizacaoEDIInicial").Value = DtInicioUtilizacaoEDIInicial
                .Parameters("@DtInicioUtilizacaoEDIFinal").Value = DtInicioUtilizacaoEDIFinal
            End With
        End If

        Try
            ' ExecuteReader needs the connection to be open already; nothing in this class opens
            ' it.
            Return comando.ExecuteReader
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            ' Any other exception, such as the one raised for a closed connection, propagates
            ' without the ExecuteSqlException wrapper.
            Throw ex
        End Try
    End Function 'Consultar

    ''' <summary>
    ''' Looks up a contract by its three key values, using the same sentinels as _consultar (0, -1,
    ''' 0 mean "not bound"). The ByRef arguments are only read here. The returned reader must be
    ''' closed by the caller.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IContratoEDIDAL._obter
        Dim sFROM As String = ContratoEDIDALSQL._obterSQLSelect(CdAdministradoraCartaoEDI, CdBandeiraCartaoEDI, CdPessoaUsuaria)

        Dim comando As New SqlClient.SqlCommand(sFROM, BDados.Conexao)
        'Validação e atribuição de valor para os parâmetro do comando
        If CdAdministradoraCartaoEDI <> 0 Then
            With comando
                .Parameters.Add("@CdAdministradoraCartaoEDI", Data.SqlDbType.Int)
                .Parameters("@CdAdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
            End With
        End If
        ' The flag code is skipped only at -1, exactly as in _consultar.
        If CdBandeiraCartaoEDI <> -1 Then
            With comando
                .Parameters.Add("@CdBandeiraCartaoEDI", Data.SqlDbType.Int)
                .Parameters("@CdBandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return comando.ExecuteReader
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function 'Obter

    ''' <summary>
    ''' Inserts one contract from the business object. Parameters come pre-declared from
    ''' _consultarComandoIncluir, so only values are assigned here. The names must match the ones
    ''' declared there, or the by-name indexer throws before the statement runs.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ContratoEDIBO As ContratoEDIBO) Implements IContratoEDIDAL._incluir
        Dim comando As System.Data.Common.DbCommand
        comando = _consultarComandoIncluir(BDados.Conexao)

        With ContratoEDIBO
            ' Compared with Nothing, so a value equal to its type's default (0 for a number,
            ' DateTime.MinValue for a date) is written as NULL; the same rule applies to the
            ' person code and the start date below.
            If .CdAdministradoraCartaoEDI <> Nothing Then
                comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = .CdAdministradoraCartaoEDI
            Else
                comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = DBNull.Value
            End If

            ' IsDBNull matches only a DBNull value, so a 0 or False here is written as is. NULL is
            ' stored only when the property itself holds DBNull, which keeps flag code 0 a
            ' storable value, consistent with the -1 sentinel the queries use.
            If Not IsDBNull(.CdBandeiraCartaoEDI) Then
                comando.Parameters("@Cd_BandeiraCartaoEDI").Value = .CdBandeiraCartaoEDI
            Else
                comando.Parameters("@Cd_BandeiraCartaoEDI").Value = DBNull.Value
            End If

            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .DtInicioUtilizacaoEDI <> Nothing Then
                comando.Parameters("@Dt_InicioUtilizacaoEDI").Value = .DtInicioUtilizacaoEDI
            Else
                comando.Parameters("@Dt_InicioUtilizacaoEDI").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If Not IsDBNull(.TxAdministracao) Then
                comando.Parameters("@Tx_Administracao").Value = .TxAdministracao
            Else
                comando.Parameters("@Tx_Administracao").Value = DBNull.Value
            End If

        End With

        Try

            ' The affected-row count from ExecuteNonQuery is discarded, so an insert that writes
            ' no row is not reported.
            comando.ExecuteNonQuery()

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'Incluir

    ''' <summary>
    ''' Updates a contract using the same value-to-NULL mapping as _incluir, line for line. A change
    ''' to how one column becomes NULL should be made in both methods to keep inserts and updates
    ''' consistent. Which row is changed is decided by the UPDATE text from
    ''' ContratoEDIDALSQL._consultarSQLUpdate.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ContratoEDIBO As ContratoEDIBO) Implements IContratoEDIDAL._alterar
        Dim comando As System.Data.Common.DbCommand

        comando = _consultarComandoAtualizar(BDados.Conexao)

        With ContratoEDIBO
            If .CdAdministradoraCartaoEDI <> Nothing Then
                comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = .CdAdministradoraCartaoEDI
            Else
                comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = DBNull.Value
            End If

            If Not IsDBNull(.CdBandeiraCartaoEDI) Then
                comando.Parameters("@Cd_BandeiraCartaoEDI").Value = .CdBandeiraCartaoEDI
            Else
                comando.Parameters("@Cd_BandeiraCartaoEDI").Value = DBNull.Value
            End If

            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If .DtInicioUtilizacaoEDI <> Nothing Then
                comando.Parameters("@Dt_InicioUtilizacaoEDI").Value = .DtInicioUtilizacaoEDI
            Else
                comando.Parameters("@Dt_InicioUtilizacaoEDI").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If Not IsDBNull(.TxAdministracao) Then
                comando.Parameters("@Tx_Administracao").Value = .TxAdministracao
            Else
                comando.Parameters("@Tx_Administracao").Value = DBNull.Value
            End If

        End With

        Try

            ' As with the insert, the row count is not checked, so updating a contract that does
            ' not exist completes without an error.
            comando.ExecuteNonQuery()

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'Alterar

    ''' <summary>
    ''' Deletes by the three key values. Unlike the queries, this method always binds all three keys
    ''' with no sentinel skipping, so 0 or -1 is sent as a literal value.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) Implements IContratoEDIDAL._excluir
        Dim comando As System.Data.Common.DbCommand

        ' The parameter values are assigned only after this call returns the command with its
        ' parameters declared.
        comando = _consultarComandoExcluir(BDados.Conexao, CdAdministradoraCartaoEDI, CdBandeiraCartaoEDI, CdPessoaUsuaria)

        comando.Parameters("@Cd_AdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
        comando.Parameters("@Cd_BandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try

            comando.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'Excluir

    ''' <summary>
    ''' Runs a scalar query built from the key values, with the same sentinel rules as _consultar.
    ''' When no row comes back, ExecuteScalar returns Nothing, CStr turns it into an empty string,
    ''' and the method returns False. A first column that converts to non-empty text yields True.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IContratoEDIDAL._existe
        Dim sFROM As String = ContratoEDIDALSQL._existeSQLSelect(CdAdministradoraCartaoEDI, CdBandeiraCartaoEDI, CdPessoaUsuaria)

        Dim comando As New SqlClient.SqlCommand(sFROM, BDados.Conexao)
        'Validação e atribuição de valor para os parâmetro do comando
        If CdAdministradoraCartaoEDI <> 0 Then
            With comando
                .Parameters.Add("@CdAdministradoraCartaoEDI", Data.SqlDbType.Int)
                .Parameters("@CdAdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
            End With
        End If
        If CdBandeiraCartaoEDI <> -1 Then
            With comando
                .Parameters.Add("@CdBandeiraCartaoEDI", Data.SqlDbType.Int)
                .Parameters("@CdBandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' A NULL in the first cell arrives as DBNull, which CStr cannot convert; the resulting
            ' InvalidCastException leaves through the general catch below.
            Dim _resultado As String = CStr(comando.ExecuteScalar)

            If _resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function 'Existe

    ''' <summary>
    ''' Returns the single value of the identifier query, converted implicitly to Integer. A missing
    ''' row gives Nothing, which converts to 0, while a NULL value fails the conversion and
    ''' propagates through the general catch.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IContratoEDIDAL._consultarIdentificador
        Dim sFROM As String = ContratoEDIDALSQL._consultarSQLSelectIdentificador()

        Dim comando As New SqlClient.SqlCommand(sFROM, BDados.Conexao)

        Try
            Return comando.ExecuteScalar
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer produced by the query from ContratoEDIDALSQL._obterNoCheckSumSQLSelect
    ''' for the given keys, using the same sentinels as the other lookups.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IContratoEDIDAL._obterNoCheckSum
        Dim _resultado As Integer
        Dim sFROM As String = ContratoEDIDALSQL._obterNoCheckSumSQLSelect(CdAdministradoraCartaoEDI, CdBandeiraCartaoEDI, CdPessoaUsuaria)

        Dim comando As New SqlClient.SqlCommand(sFROM, BDados.Conexao)
        'Validação e atribuição de valor para os parâmetro do comando
        If CdAdministradoraCartaoEDI <> 0 Then
            With comando
                .Parameters.Add("@CdAdministradoraCartaoEDI", Data.SqlDbType.Int)
                .Parameters("@CdAdministradoraCartaoEDI").Value = CdAdministradoraCartaoEDI
            End With
        End If
        If CdBandeiraCartaoEDI <> -1 Then
            With comando
                .Parameters.Add("@CdBandeiraCartaoEDI", Data.SqlDbType.Int)
                .Parameters("@CdBandeiraCartaoEDI").Value = CdBandeiraCartaoEDI
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' A DBNull result becomes 0, so callers cannot tell a stored 0 from NULL. Otherwise
            ' the query runs a second time, and that value is converted to Integer.
            If IsDBNull(comando.ExecuteScalar) Then
                _resultado = 0
            Else
                _resultado = comando.ExecuteScalar
            End If
            Return _resultado

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, e), e)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#Region "Comando"
    ''' <summary>
    ''' Builds the INSERT command with all six parameters declared up front. The fourth argument
    ''' names the source column, which is used when the command is driven by a DataAdapter. These
    ''' names are the ones _incluir assigns values to.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sSQL As String
        Dim comando As SqlClient.SqlCommand

        sSQL = ContratoEDIDALSQL._consultarSQLInsert
        comando = New SqlClient.SqlCommand(sSQL, conexao)

        comando.Parameters.Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")
        comando.Parameters.Add("@Cd_BandeiraCartaoEDI", SqlDbType.Int, 10, "Cd_BandeiraCartaoEDI")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Dt_InicioUtilizacaoEDI", SqlDbType.DateTime, 10, "Dt_InicioUtilizacaoEDI")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Tx_Administracao", SqlDbType.Decimal, 15, "Tx_Administracao")


        Return comando
    End Function 'ConsultarComandoIncluir

    ''' <summary>
    ''' Declares the same parameter set as the insert command, against the UPDATE text; _alterar
    ''' relies on these exact names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sSQL As String
        Dim comando As SqlClient.SqlCommand

        sSQL = ContratoEDIDALSQL._consultarSQLUpdate
        comando = New SqlClient.SqlCommand(sSQL, conexao)

        comando.Parameters.Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")
        comando.Parameters.Add("@Cd_BandeiraCartaoEDI", SqlDbType.Int, 10, "Cd_BandeiraCartaoEDI")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Dt_InicioUtilizacaoEDI", SqlDbType.DateTime, 10, "Dt_InicioUtilizacaoEDI")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Tx_Administracao", SqlDbType.Decimal, 15, "Tx_Administracao")


        Return comando
    End Function 'ConsultarComandoAtualizar

    ''' <summary>
    ''' Declares only the three key parameters for the DELETE text; _excluir assigns their values
    ''' after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdAdministradoraCartaoEDI As Integer, ByRef CdBandeiraCartaoEDI As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand
        Dim sSQL As String
        Dim comando As SqlClient.SqlCommand

        sSQL = ContratoEDIDALSQL._consultarSQLDelete
        comando = New SqlClient.SqlCommand(sSQL, conexao)

        comando.Parameters.Add("@Cd_AdministradoraCartaoEDI", SqlDbType.Int, 10, "Cd_AdministradoraCartaoEDI")
        comando.Parameters.Add("@Cd_BandeiraCartaoEDI", SqlDbType.Int, 10, "Cd_BandeiraCartaoEDI")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return comando
    End Function 'ConsultarComandoExcluir
#End Region

End Class 'ContratoEDIDALSqlServer
