' Reads and writes vehicle rows in SQL Server on behalf of IVeiculoDAL callers. Every method takes
' its SQL text from VeiculoDALSQL and builds a SqlCommand on the connection held by the caller's
' BancoDeDados. The class never opens, closes or disposes that connection, so connection lifetime
' and any transaction belong to the caller. Writes go through shared helper methods that declare
' the fixed parameter set for each statement, which the public-facing method then fills from a
' VeiculoBO. Every method turns a SqlException into an ExecuteSqlException whose message comes
' from ParaString.MergeSqlEParametro, built from the failed command and the error; other
' exceptions reach the caller unwrapped.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Stateless: there are no fields, and every call builds its own command from the arguments.
''' </summary>
Public Class VeiculoDALSqlServer
    Implements IVeiculoDAL

#Region "consultar"
    ''' <summary>
    ''' Returns an open reader over the rows that match whichever filters are set; the caller must
    ''' read and close it before running another command on the same connection. A filter left at
    ''' its default (0 or blank) adds no parameter, and the select text is built from the same
    ''' arguments.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdCliente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdVeiculo As String = "", Optional NoSituacaoCredito As Integer = 0, Optional NmCliente As String = "") As System.Data.Common.DbDataReader Implements IVeiculoDAL._consultar
        Dim strSqlSelect As String = VeiculoDALSQL._consultarSQLSelect(CdCliente, CdPessoaUsuaria, CdVeiculo, NoSituacaoCredito, NmCliente)
        Dim dbCommand As New SqlCommand(strSqlSelect, BDados.Conexao)

        If CdCliente <> 0 Then
            With dbCommand
                .Parameters.Add("@CdCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With dbCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' CdVeiculo must not be Nothing here, because Trim is called on it; a code of only spaces
        ' counts as absent.
        If CdVeiculo.Trim() <> "" Then
            With dbCommand
                .Parameters.Add("@CdVeiculo", System.Data.SqlDbType.VarChar)
                .Parameters("@CdVeiculo").Value = CdVeiculo
            End With
        End If

        If NoSituacaoCredito <> 0 Then
            With dbCommand
                .Parameters.Add("@NoSituacaoCredito", System.Data.SqlDbType.Int)
                .Parameters("@NoSituacaoCredito").Value = NoSituacaoCredito
            End With
        End If

        ' In Visual Basic, Nothing compares equal to String.Empty, so a missing name and an empty
        ' name both skip this parameter.
        If NmCliente <> String.Empty Then
            With dbCommand
                .Parameters.Add("@NmCliente", System.Data.SqlDbType.VarChar)
                .Parameters("@NmCliente").Value = NmCliente
            End With
        End If

        Try
            ' The reader is handed straight back, so the command stays tied to it until the caller
            ' closes it.
            Return dbCommand.ExecuteReader()
        Catch ex As SqlException
            ' Wrapping keeps the original SqlException as the inner exception and adds the command
            ' text and parameters to the message.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region


#Region "obter"
    ''' <summary>
    ''' Looks up one vehicle by user and code, using the same rule as _consultar: a zero user or
    ''' blank code sends no parameter. Returns an open reader that the caller must close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVeiculo As String) As System.Data.Common.DbDataReader Implements IVeiculoDAL._obter
        Dim strSqlSelect As String = VeiculoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdVeiculo)
        Dim dbCommand As New SqlCommand(strSqlSelect, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With dbCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdVeiculo.Trim() <> "" Then
            With dbCommand
                .Parameters.Add("@CdVeiculo", System.Data.SqlDbType.VarChar)
                .Parameters("@CdVeiculo").Value = CdVeiculo
            End With
        End If

        Try
            Return dbCommand.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "incluir"
    ''' <summary>
    ''' Inserts a vehicle from VeiculoBO. A zero code becomes NULL, a string that is Nothing becomes
    ''' NULL, and values checked with IsDBNull pass through unless they hold DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef VeiculoBO As VeiculoBO) Implements IVeiculoDAL._incluir
        ' The helper declares all fourteen parameters with no values, so each one must be given a
        ' value below before the command runs.
        Dim dbCommand As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With VeiculoBO

            If .CdCliente <> 0 Then
                dbCommand.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                dbCommand.Parameters("@Cd_Cliente").Value = DBNull.Value
            End If

            If .CdPessoaUsuaria <> 0 Then
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            ' The code is normalised before storing: a value that already has a hyphen is kept as
            ' it is. Otherwise a hyphen is inserted after the third character, so "ABC1234"
            ' becomes "ABC-1234" (8 characters, the declared size of @Cd_Veiculo). Values shorter
            ' than 3 characters are stored as they are, and an empty code becomes NULL.
            If .CdVeiculo <> String.Empty Then
                If .CdVeiculo.IndexOf("-") <> -1 Then
                    dbCommand.Parameters("@Cd_Veiculo").Value = .CdVeiculo
                Else
                    If .CdVeiculo.Length >= 3 Then
                        ' Insert(3, "-") needs the length to be at least 3, which the test above
                        ' guarantees. With exactly 3 characters, "ABC" becomes "ABC-".
                        Dim cdVeiculoAux As String = .CdVeiculo.Insert(3, "-")
                        dbCommand.Parameters("@Cd_Veiculo").Value = cdVeiculoAux
                    Else
                        dbCommand.Parameters("@Cd_Veiculo").Value = .CdVeiculo
                    End If

                End If
            Else
                dbCommand.Parameters("@Cd_Veiculo").Value = DBNull.Value
            End If

            ' An empty string is not Nothing, so it is stored as an empty string rather than NULL.
            If Not .DsSituacaoCredito Is Nothing Then
                dbCommand.Parameters("@Ds_SituacaoCredito").Value = .DsSituacaoCredito
            Else
                dbCommand.Parameters("@Ds_SituacaoCredito").Value = DBNull.Value
            End If

            If Not IsDBNull(.FlAbastecerSomento1VezDia) Then
                dbCommand.Parameters("@Fl_AbastecerSomento1VezDia").Value = .FlAbastecerSomento1VezDia
            Else
                dbCommand.Parameters("@Fl_AbastecerSomento1VezDia").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                dbCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                dbCommand.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If Not .NmCor Is Nothing Then
                dbCommand.Parameters("@Nm_Cor").Value = .NmCor
            Else
                dbCommand.Parameters("@Nm_Cor").Value = DBNull.Value
            End If

            If Not .NmIdCliente Is Nothing Then
                dbCommand.Parameters("@Nm_IdCliente").Value = .NmIdCliente
            Else
                dbCommand.Parameters("@Nm_IdCliente").Value = DBNull.Value
            End If

            If Not .NmInfFreAba Is Nothing Then
                dbCommand.Parameters("@Nm_InfFreAba").Value = .NmInfFreAba
            Else
                dbCommand.Parameters("@Nm_InfFreAba").Value = DBNull.Value
            End If

            If Not .NmMarca Is Nothing Then
                dbCommand.Parameters("@Nm_Marca").Value = .NmMarca
            Else
                dbCommand.Parameters("@Nm_Marca").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoSituacaoCredito) Then
                dbCommand.Parameters("@No_SituacaoCredito").Value = .NoSituacaoCredito
            Else
                dbCommand.Parameters("@No_SituacaoCredito").Value = DBNull.Value
            End If

            If Not IsDBNull(.TxDesPag) Then
                dbCommand.Parameters("@Tx_DesPag").Value = .TxDesPag
            Else
                dbCommand.Parameters("@Tx_DesPag").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlLimite) Then
                dbCommand.Parameters("@Vl_Limite").Value = .VlLimite
            Else
                dbCommand.Parameters("@Vl_Limite").Value = DBNull.Value
            End If

            ' A cost-centre code of 0 means "none" and is stored as NULL, the same rule used for
            ' the client and user codes.
            If .CdCentroDeCustoCliente <> 0 Then
                dbCommand.Parameters("@Cd_CentroDeCustoCliente").Value = .CdCentroDeCustoCliente
            Else
                dbCommand.Parameters("@Cd_CentroDeCustoCliente").Value = DBNull.Value
            End If

        End With

        Try
            ' Nothing is returned or checked, so an insert that affects no rows does not signal
            ' anything here.
            dbCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region


#Region "alterar"
    ''' <summary>
    ''' Updates a vehicle from VeiculoBO with the same null rules as _incluir, filling the same
    ''' fourteen parameters declared by _consultarComandoAtualizar.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef VeiculoBO As VeiculoBO) Implements IVeiculoDAL._alterar
        Dim dbCommand As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With VeiculoBO

            If .CdCliente <> 0 Then
                dbCommand.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                dbCommand.Parameters("@Cd_Cliente").Value = DBNull.Value
            End If

            If .CdPessoaUsuaria <> 0 Then
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            ' Unlike _incluir, the code is sent exactly as given with no hyphen inserted.
            ' "ABC1234" stays "ABC1234", so it only matches a stored row if the stored form is the
            ' same.
            If .CdVeiculo <> String.Empty Then
                dbCommand.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                dbCommand.Parameters("@Cd_Veiculo").Value = DBNull.Value
            End If

            If Not .DsSituacaoCredito Is Nothing Then
                dbCommand.Parameters("@Ds_SituacaoCredito").Value = .DsSituacaoCredito
            Else
                dbCommand.Parameters("@Ds_SituacaoCredito").Value = DBNull.Value
            End If

            If Not IsDBNull(.FlAbastecerSomento1VezDia) Then
                dbCommand.Parameters("@Fl_AbastecerSomento1VezDia").Value = .FlAbastecerSomento1VezDia
            Else
                dbCommand.Parameters("@Fl_AbastecerSomento1VezDia").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                dbCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                dbCommand.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If Not .NmCor Is Nothing Then
                dbCommand.Parameters("@Nm_Cor").Value = .NmCor
            Else
                dbCommand.Parameters("@Nm_Cor").Value = DBNull.Value
            End If

            If Not .NmIdCliente Is Nothing Then
                dbCommand.Parameters("@Nm_IdCliente").Value = .NmIdCliente
            Else
                dbCommand.Parameters("@Nm_IdCliente").Value = DBNull.Value
            End If

            If Not .NmInfFreAba Is Nothing Then
                dbCommand.Parameters("@Nm_InfFreAba").Value = .NmInfFreAba
            Else
                dbCommand.Parameters("@Nm_InfFreAba").Value = DBNull.Value
            End If

            If Not .NmMarca Is Nothing Then
                dbCommand.Parameters("@Nm_Marca").Value = .NmMarca
            Else
                dbCommand.Parameters("@Nm_Marca").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoSituacaoCredito) Then
                dbCommand.Parameters("@No_SituacaoCredito").Value = .NoSituacaoCredito
            Else
                dbCommand.Parameters("@No_SituacaoCredito").Value = DBNull.Value
            End If

            If Not IsDBNull(.TxDesPag) Then
                dbCommand.Parameters("@Tx_DesPag").Value = .TxDesPag
            Else
                dbCommand.Parameters("@Tx_DesPag").Value = DBNull.Value
            End If

            If Not IsDBNull(.VlLimite) Then
                dbCommand.Parameters("@Vl_Limite").Value = .VlLimite
            Else
                dbCommand.Parameters("@Vl_Limite").Value = DBNull.Value
            End If

            If .CdCentroDeCustoCliente <> 0 Then
                dbCommand.Parameters("@Cd_CentroDeCustoCliente").Value = .CdCentroDeCustoCliente
            Else
                dbCommand.Parameters("@Cd_CentroDeCustoCliente").Value = DBNull.Value
            End If

        End With

        Try
            ' The affected-row count is discarded, so an update that matches no row completes
            ' silently.
            dbCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "excluir"
    ''' <summary>
    ''' Deletes by user and vehicle code. Both values are always bound, so 0 and an empty code are
    ''' sent as values, never as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVeiculo As String) Implements IVeiculoDAL._excluir
        ' The helper only declares the two parameters; the values are assigned just below.
        Dim dbCommand As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdVeiculo)

        With dbCommand
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Cd_Veiculo").Value = CdVeiculo
        End With

        Try
            dbCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "existe"
    ''' <summary>
    ''' Reports whether a matching row exists by reading the first column of the first row from the
    ''' existence query. Filters follow the same zero-or-blank rule as _obter.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVeiculo As String) As Boolean Implements IVeiculoDAL._existe
        Dim strSqlSelect As String = VeiculoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdVeiculo)
        Dim dbCommand As New SqlCommand(strSqlSelect, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With dbCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdVeiculo.Trim() <> "" Then
            With dbCommand
                .Parameters.Add("@CdVeiculo", System.Data.SqlDbType.VarChar)
                .Parameters("@CdVeiculo").Value = CdVeiculo
            End With
        End If

        Try
            ' When no row matches, ExecuteScalar returns Nothing. Nothing compares equal to
            ' String.Empty in Visual Basic, so that case returns False.
            Dim resultado As String = dbCommand.ExecuteScalar()

            If resultado <> String.Empty Then
                Return True
            End If

            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region


#Region "consultaOUltimoIdentificador"
    ''' <summary>
    ''' Returns the single integer from the identifier query with no parameters. If ExecuteScalar
    ''' returns Nothing because there is no row, CInt gives 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IVeiculoDAL._consultarIdentificador
        Dim strSqlSelect As String = VeiculoDALSQL._consultarSQLSelectIdentificador()
        Dim dbCommand As New SqlCommand(strSqlSelect, BDados.Conexao)

        Try
            Return CInt(dbCommand.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "obterNoCheckSum"
    ''' <summary>
    ''' Returns the stored checksum number for one vehicle, or 0 when the query yields DBNull.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdVeiculo As String) As Integer Implements IVeiculoDAL._obterNoCheckSum
        Dim SqlSelect As String = VeiculoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdVeiculo)
        Dim dbCommand As New SqlCommand(SqlSelect, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With dbCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdVeiculo.Trim() <> "" Then
            With dbCommand
                .Parameters.Add("@CdVeiculo", System.Data.SqlDbType.VarChar)
                .Parameters("@CdVeiculo").Value = CdVeiculo
            End With
        End If


        Try
            ' The scalar query is executed here to test for DBNull, then executed again below to
            ' produce the returned value, so the query runs twice on the non-null path.
            If IsDBNull(dbCommand.ExecuteScalar()) Then
                Return 0
            Else
                ' The Object result is converted implicitly to the Integer return type.
                Return dbCommand.ExecuteScalar()
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region


#Region "atualizarCheckSumDeRegistroPAF"
    ''' <summary>
    ''' Runs the statement that recomputes the checksum of one vehicle row, keyed by user and code.
    ''' A zero user or a code that is Nothing is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef VeiculoBO As VeiculoBO) Implements IVeiculoDAL._atualizarCheckSumDeRegistroPAF
        Dim dbCommand As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With VeiculoBO
            If .CdPessoaUsuaria <> 0 Then
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            ' Only Nothing becomes NULL here; an empty code is sent as an empty string, unlike
            ' _incluir where it becomes NULL.
            If Not .CdVeiculo Is Nothing Then
                dbCommand.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                dbCommand.Parameters("@Cd_Veiculo").Value = DBNull.Value
            End If
        End With

        Try
            dbCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "atualizarCheckSumDeTabelaPAF"
    ''' <summary>
    ''' Runs the table-level checksum statement, which takes no parameters, so it acts on whatever
    ''' the SQL text from VeiculoDALSQL covers.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IVeiculoDAL._atualizarCheckSumDeTabelaPAF
        Dim dbCommand As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            dbCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "validarCheckSumDeTabelaPAF"
    ''' <summary>
    ''' Returns True only when the validation query's scalar result equals 0; any other value gives
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IVeiculoDAL._validarCheckSumDeTabelaPAF
        Dim strSqlSelect As String = VeiculoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim dbCommand As New SqlCommand(strSqlSelect, BDados.Conexao)
        Dim validacao As Boolean = False

        Try
            ' ExecuteScalar is compared to 0 through late binding on its Object result.
            If dbCommand.ExecuteScalar = 0 Then
                validacao = True
            End If

            Return validacao
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "validarCheckSumDeRegistroPAF"
    ''' <summary>
    ''' Validates the checksum of one vehicle row and returns True only when the query's scalar
    ''' result equals 0. The two key parameters are declared here with the same types and sizes as
    ''' in the write helpers.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef VeiculoBO As VeiculoBO) As Boolean Implements IVeiculoDAL._validarCheckSumDeRegistroPAF
        Dim strSqlSelect As String = VeiculoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim dbCommand As New SqlCommand(strSqlSelect, BDados.Conexao)
        ' A Boolean starts as False, so any nonzero result leaves validacao False.
        Dim validacao As Boolean

        dbCommand.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        dbCommand.Parameters.Add("@Cd_Veiculo", System.Data.SqlDbType.VarChar, 8, "Cd_Veiculo")

        With VeiculoBO
            ' A zero user becomes NULL, and only a code that is Nothing becomes NULL; an empty
            ' code is sent as an empty string.
            If .CdPessoaUsuaria <> 0 Then
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dbCommand.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            End If

            If Not .CdVeiculo Is Nothing Then
                dbCommand.Parameters("@Cd_Veiculo").Value = .CdVeiculo
            Else
                dbCommand.Parameters("@Cd_Veiculo").Value = DBNull.Value
            End If
        End With

        Try
            If dbCommand.ExecuteScalar() = 0 Then
                validacao = True
            End If

            Return validacao
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Reassigns the client of one vehicle. Unlike the filter methods, all three parameters are
    ''' always added, so a zero client or user and an empty code are sent as values, never omitted
    ''' or sent as NULL.
    ''' </summary>
    Private Sub _atualizarClienteNoVeiculo(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCliente As Integer, CdVeiculo As String) Implements IVeiculoDAL._atualizarClienteNoVeiculo
        Dim strSqlSelect As String = VeiculoDALSQL._atualizarClienteNoVeiculoSQL()
        Dim dbCommand As New SqlCommand(strSqlSelect, BDados.Conexao)

        With dbCommand
            .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
            .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
        End With

        With dbCommand
            .Parameters.Add("@CdCliente", System.Data.SqlDbType.Int)
            .Parameters("@CdCliente").Value = CdCliente
        End With

        With dbCommand
            .Parameters.Add("@CdVeiculo", System.Data.SqlDbType.VarChar)
            .Parameters("@CdVeiculo").Value = CdVeiculo
        End With

        Try
            ' The affected-row count is ignored, so a vehicle that does not match changes nothing
            ' without an error.
            dbCommand.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


#Region "MOB-418"
    ''' <summary>
    ''' Returns the permitted quantity for the vehicle's cost centre and product as a Decimal. Each
    ''' filter is added only when it is nonzero or non-empty. An empty scalar result (Nothing)
    ''' converts to 0.
    ''' </summary>
    Private Function _consultarQtPermitidaPorCentroDeCusto(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCliente As Integer, CdVeiculo As String, CdProduto As Integer) As Decimal Implements IVeiculoDAL._consultarQtPermitidaPorCentroDeCusto
        Dim strSqlSelect As String = VeiculoDALSQL._consultarQtPermitidaPorCentroDeCustoSQL()
        Dim dbCommand As New SqlCommand(strSqlSelect, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With dbCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCliente <> 0 Then
            With dbCommand
                .Parameters.Add("@CdCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        ' Compared with String.Empty rather than trimmed, so a code of spaces is still sent, and a
        ' code that is Nothing is skipped.
        If CdVeiculo <> String.Empty Then
            With dbCommand
                .Parameters.Add("@CdVeiculo", System.Data.SqlDbType.VarChar)
                .Parameters("@CdVeiculo").Value = CdVeiculo
            End With
        End If

        If CdProduto <> 0 Then
            With dbCommand
                .Parameters.Add("@CdProduto", System.Data.SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            Return dbCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the accumulated amount for the vehicle as a Decimal, with the same conditional
    ''' filters plus an optional due date.
    ''' </summary>
    Private Function _obterAcumulo(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCliente As Integer, CdVeiculo As String, DtVencimento As Date) As Decimal Implements IVeiculoDAL._obterAcumulo
        Dim strSqlSelect As String = VeiculoDALSQL._obterAcumuloSQL()
        Dim dbCommand As New SqlCommand(strSqlSelect, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With dbCommand
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdCliente <> 0 Then
            With dbCommand
                .Parameters.Add("@CdCliente", System.Data.SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If

        If CdVeiculo <> String.Empty Then
            With dbCommand
                .Parameters.Add("@CdVeiculo", System.Data.SqlDbType.VarChar)
                .Parameters("@CdVeiculo").Value = CdVeiculo
            End With
        End If

        ' For a Date, Nothing is the default value 1/1/0001 at midnight, so only a date the caller
        ' actually set adds @DtVencimento.
        If DtVencimento <> Nothing Then
            With dbCommand
                ' SqlDbType.Date sends only the date part, so any time of day in DtVencimento does
                ' not reach the query.
                .Parameters.Add("@DtVencimento", System.Data.SqlDbType.Date)
                .Parameters("@DtVencimento").Value = DtVencimento
            End With
        End If

        Try
            Return dbCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "métodosPrivados"

#Region "consultaComando..."
    ''' <summary>
    ''' Declares the insert parameters with their types, sizes and source column names, leaving
    ''' every value unset for _incluir to fill. Adding a parameter here also needs a matching
    ''' assignment in _incluir and a placeholder in the insert text.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strComando As String = VeiculoDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(strComando, conexao)

        ' The third argument is the size, which matters for VarChar values; the fourth is the
        ' source column name used when the command is bound to a DataSet.
        comando.Parameters.Add("@Cd_Cliente", System.Data.SqlDbType.Int, 10, "Cd_Cliente")
        comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Size 8 fits a hyphenated code such as "ABC-1234" exactly.
        comando.Parameters.Add("@Cd_Veiculo", System.Data.SqlDbType.VarChar, 8, "Cd_Veiculo")
        comando.Parameters.Add("@Ds_SituacaoCredito", System.Data.SqlDbType.VarChar, 50, "Ds_SituacaoCredito")
        comando.Parameters.Add("@Fl_AbastecerSomento1VezDia", System.Data.SqlDbType.Int, 10, "Fl_AbastecerSomento1VezDia")
        comando.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_Cor", System.Data.SqlDbType.VarChar, 30, "Nm_Cor")
        comando.Parameters.Add("@Nm_IdCliente", System.Data.SqlDbType.VarChar, 30, "Nm_IdCliente")
        comando.Parameters.Add("@Nm_InfFreAba", System.Data.SqlDbType.VarChar, 64, "Nm_InfFreAba")
        comando.Parameters.Add("@Nm_Marca", System.Data.SqlDbType.VarChar, 30, "Nm_Marca")
        comando.Parameters.Add("@No_SituacaoCredito", System.Data.SqlDbType.Int, 10, "No_SituacaoCredito")
        ' Decimal parameters are declared with size 15 only; precision and scale are not set here.
        comando.Parameters.Add("@Tx_DesPag", System.Data.SqlDbType.Decimal, 15, "Tx_DesPag")
        comando.Parameters.Add("@Vl_Limite", System.Data.SqlDbType.Decimal, 15, "Vl_Limite")
        comando.Parameters.Add("@Cd_CentroDeCustoCliente", System.Data.SqlDbType.Int, 10, "Cd_CentroDeCustoCliente")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the same fourteen parameters as the insert helper, in the same order, for the
    ''' update text; _alterar fills every one of them.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strComando As String = VeiculoDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(strComando, conexao)

        comando.Parameters.Add("@Cd_Cliente", System.Data.SqlDbType.Int, 10, "Cd_Cliente")
        comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Veiculo", System.Data.SqlDbType.VarChar, 8, "Cd_Veiculo")
        comando.Parameters.Add("@Ds_SituacaoCredito", System.Data.SqlDbType.VarChar, 50, "Ds_SituacaoCredito")
        comando.Parameters.Add("@Fl_AbastecerSomento1VezDia", System.Data.SqlDbType.Int, 10, "Fl_AbastecerSomento1VezDia")
        comando.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_Cor", System.Data.SqlDbType.VarChar, 30, "Nm_Cor")
        comando.Parameters.Add("@Nm_IdCliente", System.Data.SqlDbType.VarChar, 30, "Nm_IdCliente")
        comando.Parameters.Add("@Nm_InfFreAba", System.Data.SqlDbType.VarChar, 64, "Nm_InfFreAba")
        comando.Parameters.Add("@Nm_Marca", System.Data.SqlDbType.VarChar, 30, "Nm_Marca")
        comando.Parameters.Add("@No_SituacaoCredito", System.Data.SqlDbType.Int, 10, "No_SituacaoCredito")
        comando.Parameters.Add("@Tx_DesPag", System.Data.SqlDbType.Decimal, 15, "Tx_DesPag")
        comando.Parameters.Add("@Vl_Limite", System.Data.SqlDbType.Decimal, 15, "Vl_Limite")
        comando.Parameters.Add("@Cd_CentroDeCustoCliente", System.Data.SqlDbType.Int, 10, "Cd_CentroDeCustoCliente")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the two delete-key parameters; the values are assigned by _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdVeiculo As String) As System.Data.Common.DbCommand
        Dim strComando As String = VeiculoDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(strComando, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Veiculo", System.Data.SqlDbType.VarChar, 8, "Cd_Veiculo")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the user and vehicle-code parameters for the per-row checksum statement;
    ''' _atualizarCheckSumDeRegistroPAF assigns both values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strComando As String = VeiculoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(strComando, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Cd_Veiculo", System.Data.SqlDbType.VarChar, 8, "Cd_Veiculo")

        Return comando
    End Function

    ''' <summary>
    ''' Wraps the table-wide checksum statement in a command with no parameters, ready for
    ''' _atualizarCheckSumDeTabelaPAF to run.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strComando As String = VeiculoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(strComando, conexao)

        Return comando
    End Function
#End Region
#End Region
End Class
