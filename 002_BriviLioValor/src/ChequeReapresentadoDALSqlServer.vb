' Implements the SQL Server data access for re-presented cheque records behind
' IChequeReapresentadoDAL; every member is Private, so callers reach it only through that
' interface. Each operation takes SQL text from ChequeReapresentadoDALSQL, builds an SqlCommand on
' the connection held by the BancoDeDados argument, fills parameters and runs it. Write operations
' get their parameter lists from the helper region and fill the values from a
' ChequeReapresentadoBO, mostly sending zero or default values as NULL. Every SqlException is
' rewrapped as ExecuteSqlException carrying the command merged with its parameters; no method
' opens or closes the connection, so it must already be open.
Imports System.Data.SqlClient

Public Class ChequeReapresentadoDALSqlServer
    Implements IChequeReapresentadoDAL

    ''' <summary>
    ''' Returns an open reader over the rows matching the given filters. The caller must close it,
    ''' and while it stays open the connection cannot run another command unless multiple active
    ''' result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdDevolucao As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtDeposito As Date = Nothing, Optional ByVal VlCheque As Decimal = Nothing) As Data.Common.DbDataReader Implements IChequeReapresentadoDAL._consultar

        ' The same arguments go to the SQL builder and to the parameter checks below, so the text
        ' and the parameter list stay in step; an argument left at its default adds no parameter.
        Dim sqlCommand As String = ChequeReapresentadoDALSQL._consultarSQLSelect(CdDevolucao, CdPessoaUsuaria, DtDeposito, VlCheque)
        Dim cnx As SqlConnection = BDados.Conexao
        Dim comm As SqlCommand = New SqlCommand(sqlCommand, cnx)

        ' Read parameters are named without an underscore (@CdDevolucao), unlike the write
        ' commands' @Cd_Devolucao; each name must match the text its own SQL builder produces.
        If CdDevolucao <> 0 Then
            With comm
                .Parameters.Add("@CdDevolucao", SqlDbType.Int)
                .Parameters("@CdDevolucao").Value = CdDevolucao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' A Date's default is midnight of 1 January of year 1, so a call that omits DtDeposito
        ' adds no @DtDeposito parameter; any real date does.
        If DtDeposito <> Nothing Then
            With comm
                .Parameters.Add("@DtDeposito", SqlDbType.Date)
                .Parameters("@DtDeposito").Value = DtDeposito
            End With
        End If
        ' Nothing for a Decimal is 0D, so a cheque value of exactly 0 counts as omitted: VlCheque
        ' = 0 adds no @VlCheque parameter.
        If VlCheque <> Nothing Then
            With comm
                .Parameters.Add("@VlCheque", SqlDbType.Decimal)
                .Parameters("@VlCheque").Value = VlCheque
            End With
        End If
        Try
            Return comm.ExecuteReader()
        Catch Ex As SqlException
            ' Rewraps database errors so the message shows the executed SQL together with its
            ' parameter values, with the original exception kept as the inner exception.
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comm, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches one record by its two codes and returns an open reader that the caller must close; a
    ''' code passed as 0 gets no parameter, the same way _consultar treats defaults.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdDevolucao As Int32, ByRef CdPessoaUsuaria As Int32) As Data.Common.DbDataReader Implements IChequeReapresentadoDAL._obter

        Dim sqlCommand As String = ChequeReapresentadoDALSQL._obterSQLSelect(CdDevolucao, CdPessoaUsuaria)
        Dim cnx As SqlConnection = BDados.Conexao
        Dim comm As SqlCommand = New SqlCommand(sqlCommand, cnx)

        If CdDevolucao <> 0 Then
            With comm
                .Parameters.Add("@CdDevolucao", SqlDbType.Int)
                .Parameters("@CdDevolucao").Value = CdDevolucao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return comm.ExecuteReader()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comm, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record from the BO. The command and its twelve typed parameters come from
    ''' _consultarComandoIncluir, and this method only assigns values, so any parameter name used
    ''' here must also be declared there.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ChequeReapresentadoBO As ChequeReapresentadoBO) Implements IChequeReapresentadoDAL._incluir

        Dim comm As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ChequeReapresentadoBO
            ' A field compared with Nothing is compared with its type's default, so for a numeric
            ' property a value of 0 is stored as NULL rather than 0.
            If .CdAgencia <> Nothing Then
                comm.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                comm.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If
            If .CdBanco <> Nothing Then
                comm.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                comm.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            If .CdConta <> Nothing Then
                comm.Parameters("@Cd_Conta").Value = .CdConta
            Else
                comm.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If
            If .CdDevolucao <> Nothing Then
                comm.Parameters("@Cd_Devolucao").Value = .CdDevolucao
            Else
                comm.Parameters("@Cd_Devolucao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' An empty string is not Nothing, so it is stored as an empty string; only a missing
            ' string becomes NULL.
            If .DsHistorico IsNot Nothing Then
                comm.Parameters("@Ds_Historico").Value = .DsHistorico
            Else
                comm.Parameters("@Ds_Historico").Value = Convert.DBNull
            End If
            ' CDate(Nothing) is midnight of 1 January of year 1. A BO date still at that default
            ' becomes NULL; sent as is, it would fall below the earliest value SqlDbType.DateTime
            ' accepts.
            If .DtDebito <> CDate(Nothing) Then
                comm.Parameters("@Dt_Debito").Value = .DtDebito
            Else
                comm.Parameters("@Dt_Debito").Value = Convert.DBNull
            End If
            If .DtDeposito <> CDate(Nothing) Then
                comm.Parameters("@Dt_Deposito").Value = .DtDeposito
            Else
                comm.Parameters("@Dt_Deposito").Value = Convert.DBNull
            End If
            ' IcSincronizado and VlCheque are tested with IsDBNull instead of against Nothing, so
            ' False or 0 is written as a real value and only a DBNull value becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoLanCcBancariaDebito <> Nothing Then
                comm.Parameters("@No_LanCcBancariaDebito").Value = .NoLanCcBancariaDebito
            Else
                comm.Parameters("@No_LanCcBancariaDebito").Value = Convert.DBNull
            End If
            If .NoLanCcBancariaDeposito <> Nothing Then
                comm.Parameters("@No_LanCcBancariaDeposito").Value = .NoLanCcBancariaDeposito
            Else
                comm.Parameters("@No_LanCcBancariaDeposito").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCheque) Then
                comm.Parameters("@Vl_Cheque").Value = .VlCheque
            Else
                comm.Parameters("@Vl_Cheque").Value = Convert.DBNull
            End If
        End With

        Try
            comm.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comm, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates a record with the same field-to-parameter rules as _incluir, using the command from
    ''' _consultarComandoAtualizar. A change to either mapping usually needs the same change in the
    ''' other, or inserts and updates will store the same BO differently.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ChequeReapresentadoBO As ChequeReapresentadoBO) Implements IChequeReapresentadoDAL._alterar

        Dim comm As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ChequeReapresentadoBO
            If .CdAgencia <> Nothing Then
                comm.Parameters("@Cd_Agencia").Value = .CdAgencia
            Else
                comm.Parameters("@Cd_Agencia").Value = Convert.DBNull
            End If
            If .CdBanco <> Nothing Then
                comm.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                comm.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            If .CdConta <> Nothing Then
                comm.Parameters("@Cd_Conta").Value = .CdConta
            Else
                comm.Parameters("@Cd_Conta").Value = Convert.DBNull
            End If
            If .CdDevolucao <> Nothing Then
                comm.Parameters("@Cd_Devolucao").Value = .CdDevolucao
            Else
                comm.Parameters("@Cd_Devolucao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsHistorico IsNot Nothing Then
                comm.Parameters("@Ds_Historico").Value = .DsHistorico
            Else
                comm.Parameters("@Ds_Historico").Value = Convert.DBNull
            End If
            If .DtDebito <> CDate(Nothing) Then
                comm.Parameters("@Dt_Debito").Value = .DtDebito
            Else
                comm.Parameters("@Dt_Debito").Value = Convert.DBNull
            End If
            If .DtDeposito <> CDate(Nothing) Then
                comm.Parameters("@Dt_Deposito").Value = .DtDeposito
            Else
                comm.Parameters("@Dt_Deposito").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoLanCcBancariaDebito <> Nothing Then
                comm.Parameters("@No_LanCcBancariaDebito").Value = .NoLanCcBancariaDebito
            Else
                comm.Parameters("@No_LanCcBancariaDebito").Value = Convert.DBNull
            End If
            If .NoLanCcBancariaDeposito <> Nothing Then
                comm.Parameters("@No_LanCcBancariaDeposito").Value = .NoLanCcBancariaDeposito
            Else
                comm.Parameters("@No_LanCcBancariaDeposito").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlCheque) Then
                comm.Parameters("@Vl_Cheque").Value = .VlCheque
            Else
                comm.Parameters("@Vl_Cheque").Value = Convert.DBNull
            End If
        End With

        Try
            comm.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comm, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the two codes. The values are assigned without any default check, so a code of 0
    ''' is sent as 0, not as NULL as in _incluir and _alterar.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdDevolucao As Int32, ByRef CdPessoaUsuaria As Int32) Implements IChequeReapresentadoDAL._excluir

        ' The two codes passed to the helper set no values there; the assignments below do.
        Dim comm As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdDevolucao, CdPessoaUsuaria)

        comm.Parameters("@Cd_Devolucao").Value = CdDevolucao
        comm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            comm.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comm, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the query returns a non-empty first value. With no row, ExecuteScalar yields
    ''' Nothing, CStr keeps it Nothing, and VB string comparison treats Nothing as equal to
    ''' String.Empty, so the result is False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdDevolucao As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements IChequeReapresentadoDAL._existe
        Dim sqlCommand As String = ChequeReapresentadoDALSQL._existeSQLSelect(CdDevolucao, CdPessoaUsuaria)
        Dim cnx As SqlConnection = BDados.Conexao
        Dim comm As SqlCommand = New SqlCommand(sqlCommand, cnx)

        If CdDevolucao <> 0 Then
            With comm
                .Parameters.Add("@CdDevolucao", SqlDbType.Int)
                .Parameters("@CdDevolucao").Value = CdDevolucao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Dim dr As String
        Try
            dr = CStr(comm.ExecuteScalar)
            ' Any non-empty text counts as found: a scalar of 0 becomes "0" and still returns
            ' True.
            If dr <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch Ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comm, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the first value of the identifier query as Int32 and takes no parameters; if no row
    ''' comes back, CInt(Nothing) yields 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IChequeReapresentadoDAL._consultarIdentificador
        Dim sqlCommand As String = ChequeReapresentadoDALSQL._consultarSQLSelectIdentificador()
        Dim cnx As SqlConnection = BDados.Conexao
        Dim comm As SqlCommand = New SqlCommand(sqlCommand, cnx)
        Try
            Return CInt(comm.ExecuteScalar)
        Catch Ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comm, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for one record, or 0 when that value is NULL or no row is found.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdDevolucao As Int32, ByRef CdPessoaUsuaria As Int32) As Int32 Implements IChequeReapresentadoDAL._obterNoCheckSum

        Dim sqlCommand As String = ChequeReapresentadoDALSQL._obterNoCheckSumSQLSelect(CdDevolucao, CdPessoaUsuaria)
        Dim cnx As SqlConnection = BDados.Conexao
        Dim comm As SqlCommand = New SqlCommand(sqlCommand, cnx)

        If CdDevolucao <> 0 Then
            With comm
                .Parameters.Add("@CdDevolucao", SqlDbType.Int)
                .Parameters("@CdDevolucao").Value = CdDevolucao
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With comm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs once for the DBNull test and again to read the value, so both runs
            ' must return the same result for the outcome to be consistent. A missing row gives
            ' Nothing, which is not DBNull, and CInt(Nothing) then gives 0.
            If IsDBNull(comm.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(comm.ExecuteScalar)
            End If
        Catch Ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comm, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the BO's two codes; a code of 0 is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChequeReapresentadoBO As ChequeReapresentadoBO) Implements IChequeReapresentadoDAL._atualizarCheckSumDeRegistroPAF

        Dim comm As Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ChequeReapresentadoBO
            If .CdDevolucao <> Nothing Then
                comm.Parameters("@Cd_Devolucao").Value = .CdDevolucao
            Else
                comm.Parameters("@Cd_Devolucao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            comm.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comm, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, whose command carries no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IChequeReapresentadoDAL._atualizarCheckSumDeTabelaPAF

        Dim comm As Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comm.ExecuteNonQuery()
        Catch Ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comm, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's first value equals 0: a result of 0 gives True
    ''' and 3 gives False. The comparison of the Object result with 0 is late-bound.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IChequeReapresentadoDAL._validarCheckSumDeTabelaPAF
        Dim sqlCommand As String = ChequeReapresentadoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cnx As SqlConnection = BDados.Conexao
        Dim comm As SqlCommand = New SqlCommand(sqlCommand, cnx)

        Dim valorBool As Boolean = False

        Try
            If comm.ExecuteScalar() = 0 Then
                valorBool = True
            End If
            Return valorBool
        Catch Ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comm, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rule as _validarCheckSumDeTabelaPAF for a single record. It declares its
    ''' two parameters itself instead of through a helper, so their names must match the text from
    ''' _selectValidarCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChequeReapresentadoBO As ChequeReapresentadoBO) As Boolean Implements IChequeReapresentadoDAL._validarCheckSumDeRegistroPAF
        Dim sqlCommand As String = ChequeReapresentadoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cnx As SqlConnection = BDados.Conexao
        Dim comm As SqlCommand = New SqlCommand(sqlCommand, cnx)

        Dim valorBool As Boolean = False

        With comm
            .Parameters.Add("@Cd_Devolucao", SqlDbType.Int, 10, "Cd_Devolucao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        With ChequeReapresentadoBO
            If .CdDevolucao <> Nothing Then
                comm.Parameters("@Cd_Devolucao").Value = .CdDevolucao
            Else
                comm.Parameters("@Cd_Devolucao").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With

        Try
            If comm.ExecuteScalar() = 0 Then
                valorBool = True
            End If
            Return valorBool
        Catch Ex As SqlException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comm, Ex), Ex)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

#Region " métodos internos "

    ''' <summary>
    ''' Builds the insert command with typed parameters but no values, so callers must set every
    ''' value before executing. The fourth argument of Parameters.Add is the source column, used
    ''' only when a data adapter drives the command; the size has no effect on Int and Bit
    ''' parameters.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim sqlCommand As String = ChequeReapresentadoDALSQL._consultarSQLInsert()
        ' conexao is declared as DbConnection, but SqlCommand needs an SqlConnection; the implicit
        ' narrowing throws InvalidCastException if another provider's connection is passed.
        Dim comm As SqlCommand = New SqlCommand(sqlCommand, conexao)

        With comm
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
            .Parameters.Add("@Cd_Devolucao", SqlDbType.Int, 10, "Cd_Devolucao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' With Size 50, a longer string is cut to 50 characters when sent instead of raising
            ' an error.
            .Parameters.Add("@Ds_Historico", SqlDbType.VarChar, 50, "Ds_Historico")
            .Parameters.Add("@Dt_Debito", SqlDbType.DateTime, 10, "Dt_Debito")
            .Parameters.Add("@Dt_Deposito", SqlDbType.DateTime, 10, "Dt_Deposito")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_LanCcBancariaDebito", SqlDbType.Int, 10, "No_LanCcBancariaDebito")
            .Parameters.Add("@No_LanCcBancariaDeposito", SqlDbType.Int, 10, "No_LanCcBancariaDeposito")
            .Parameters.Add("@Vl_Cheque", SqlDbType.Decimal, 15, "Vl_Cheque")
        End With

        _consultarComandoIncluir = comm
    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert helper over the update text. The two lists
    ''' match so that _alterar can fill them with the same code as _incluir.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim sqlCommand As String = ChequeReapresentadoDALSQL._consultarSQLUpdate()
        Dim comm As SqlCommand = New SqlCommand(sqlCommand, conexao)

        With comm
            .Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
            .Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
            .Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
            .Parameters.Add("@Cd_Devolucao", SqlDbType.Int, 10, "Cd_Devolucao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_Historico", SqlDbType.VarChar, 50, "Ds_Historico")
            .Parameters.Add("@Dt_Debito", SqlDbType.DateTime, 10, "Dt_Debito")
            .Parameters.Add("@Dt_Deposito", SqlDbType.DateTime, 10, "Dt_Deposito")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_LanCcBancariaDebito", SqlDbType.Int, 10, "No_LanCcBancariaDebito")
            .Parameters.Add("@No_LanCcBancariaDeposito", SqlDbType.Int, 10, "No_LanCcBancariaDeposito")
            .Parameters.Add("@Vl_Cheque", SqlDbType.Decimal, 15, "Vl_Cheque")
        End With

        _consultarComandoAtualizar = comm
    End Function

    ''' <summary>
    ''' Declares only the two code parameters; _excluir sets their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdDevolucao As Int32, ByRef CdPessoaUsuaria As Int32) As Data.Common.DbCommand

        Dim sqlCommand As String = ChequeReapresentadoDALSQL._consultarSQLDelete()
        Dim comm As SqlCommand = New SqlCommand(sqlCommand, conexao)

        With comm
            .Parameters.Add("@Cd_Devolucao", SqlDbType.Int, 10, "Cd_Devolucao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        _consultarComandoExcluir = comm
    End Function

    ''' <summary>
    ''' Builds the per-record checksum update command with the two code parameters, which
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim sqlCommand As String = ChequeReapresentadoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comm As SqlCommand = New SqlCommand(sqlCommand, conexao)
        With comm
            .Parameters.Add("@Cd_Devolucao", SqlDbType.Int, 10, "Cd_Devolucao")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        _obterComandoCheckSumDeRegistroPAF = comm
    End Function

    ''' <summary>
    ''' Returns the table checksum command with no parameters, so its SQL text must not reference
    ''' any.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        Dim sqlCommand As String = ChequeReapresentadoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comm As SqlCommand = New SqlCommand(sqlCommand, conexao)

        _obterComandoAtualizarCheckSumDeTabelaPAF = comm
    End Function

#End Region

End Class
