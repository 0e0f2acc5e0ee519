' Implements the bank data-access contract against SQL Server, for lookups, existence checks,
' inserts, updates, deletes and checksum upkeep. Each method casts the shared connection in BDados
' to SqlConnection, takes its SQL text from BancoDALSQL, binds parameters and runs the command.
' Insert, update, delete and the per-record checksum update build their commands in the private
' helpers at the bottom and then fill parameter values from a BancoBO. Any SqlException is wrapped
' in ExecuteSqlException together with the command's parameters through MergeSqlEParametro.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor.ParaString

Public Class BancoDALSqlServer
    Implements IBancoDAL

#Region " Consultar "

    ''' <summary>
    ''' Returns an open reader over the matching banks, so the caller must read and close it while
    ''' the connection stays open. A zero CdBanco or an empty NmBanco means that filter is not
    ''' applied.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdBanco As Integer = 0, Optional NmBanco As String = "") As DbDataReader Implements IBancoDAL._consultar
        ' The same filter values go to the SQL builder, so the text it returns must name @CdBanco
        ' and @NmBanco exactly when the parameters below are added. A mismatch fails at execution.
        Dim _sqlComando As String = BancoDALSQL._consultarSQLSelect(CdBanco, NmBanco)

        Dim _comando = New SqlCommand(_sqlComando, CType(BDados.Conexao, SqlConnection))

        If (CdBanco <> 0) Then
            With _comando
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If

        ' In VB a Nothing string compares equal to String.Empty, so a Nothing NmBanco is treated
        ' as no filter, just like "".
        If (NmBanco <> String.Empty) Then
            With _comando
                .Parameters.Add("@NmBanco", SqlDbType.VarChar)
                .Parameters("@NmBanco").Value = NmBanco
            End With
        End If

        Try
            Return _comando.ExecuteReader()

        Catch excecao As SqlException
            ' The original exception becomes the inner exception, and the message is built from
            ' the command and its parameter values for diagnosis.
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try

    End Function

#End Region

#Region " Obter "

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdBanco As Integer) As DbDataReader Implements IBancoDAL._obter
        Dim _sqlComando As String = BancoDALSQL._obterSQLSelect(CdBanco)
        Dim _comando As New SqlCommand(_sqlComando, CType(BDados.Conexao, SqlConnection))

        If (CdBanco <> 0) Then
            With _comando
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If

        Try
            Return _comando.ExecuteReader()

        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

#End Region

#Region " Insert "

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef BancoBO As BancoBO) Implements IBancoDAL._incluir
        Dim _comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With (BancoBO)
            ' The integer is converted to Boolean, so any nonzero code is sent as is. A code of 0
            ' is sent as NULL, leaving the database to decide the key or reject the row.
            If (.CdBanco) Then
                _comando.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                _comando.Parameters("@Cd_Banco").Value = (Convert.DBNull)
            End If

            ' The flag is sent unless it holds DBNull, in which case NULL is stored.
            If (Not IsDBNull(.IcSincronizado)) Then
                _comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                _comando.Parameters("@Ic_Sincronizado").Value = (Convert.DBNull)
            End If

            ' A Nothing name becomes NULL. An empty string is sent as an empty string, not NULL.
            If (.NmBanco) IsNot Nothing Then
                _comando.Parameters("@Nm_Banco").Value = .NmBanco
            Else
                _comando.Parameters("@Nm_Banco").Value = (Convert.DBNull)
            End If

        End With

        Try
            _comando.ExecuteNonQuery()

        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

#End Region

#Region " Update "

    ''' <summary>
    ''' Uses the same value rules as _incluir. A zero CdBanco is sent as NULL, so the update's key
    ''' condition cannot match any row.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef BancoBO As BancoBO) Implements IBancoDAL._alterar
        Dim _comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With (BancoBO)
            If (.CdBanco) Then
                _comando.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                _comando.Parameters("@Cd_Banco").Value = (Convert.DBNull)
            End If

            If (Not IsDBNull(.IcSincronizado)) Then
                _comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                _comando.Parameters("@Ic_Sincronizado").Value = (Convert.DBNull)
            End If

            If (.NmBanco) IsNot Nothing Then
                _comando.Parameters("@Nm_Banco").Value = .NmBanco
            Else
                _comando.Parameters("@Nm_Banco").Value = (Convert.DBNull)
            End If

        End With

        Try
            _comando.ExecuteNonQuery()

        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

#End Region

#Region " Delete "

    ''' <summary>
    ''' The code is bound here, after the helper has created the parameter. The helper does not set
    ''' its value.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBanco As Integer) Implements IBancoDAL._excluir
        Dim _comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdBanco)
        _comando.Parameters("@Cd_Banco").Value = CdBanco

        Try
            _comando.ExecuteNonQuery()

        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

#End Region

#Region " Exist "

    ''' <summary>
    ''' Reports whether the query returns a non-empty first value for the given code.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdBanco As Integer) As Boolean Implements IBancoDAL._existe
        Dim _sqlComando As String = BancoDALSQL._existeSQLSelect(CdBanco)
        Dim _comando As New SqlCommand(_sqlComando, CType(BDados.Conexao, SqlConnection))

        If (CdBanco <> 0) Then
            With _comando
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If

        Try
            ' With no rows, ExecuteScalar gives Nothing, which becomes a Nothing string. Nothing
            ' <> String.Empty is False in VB, so the method returns False.
            Dim _executou As String = _comando.ExecuteScalar()

            If (_executou <> String.Empty) Then
                Return True
            Else
                Return False
            End If

        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

#End Region

    ''' <summary>
    ''' The scalar result is implicitly converted to Integer, so a query that returns no row
    ''' (Nothing) yields 0.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBancoDAL._consultarIdentificador
        Dim _sqlComando As String = BancoDALSQL._consultarSQLSelectIdentificador()
        Dim _comando As New SqlCommand(_sqlComando, CType(BDados.Conexao, SqlConnection))

        Try
            Dim _executou As Integer = _comando.ExecuteScalar()
            Return _executou

        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for one bank, or 0 when the query yields DBNull.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBanco As Integer) As Integer Implements IBancoDAL._obterNoCheckSum
        Dim _sqlComando As String = BancoDALSQL._obterNoCheckSumSQLSelect(CdBanco)
        Dim _comando As New SqlCommand(_sqlComando, CType(BDados.Conexao, SqlConnection))

        If (CdBanco <> 0) Then
            With _comando
                .Parameters.Add("@CdBanco", SqlDbType.Int)
                .Parameters("@CdBanco").Value = CdBanco
            End With
        End If

        Try

            ' The query runs once to test for DBNull and, when the value is not null, runs again
            ' to produce the returned value. Both calls must see the same data for the check to
            ' hold.
            If (IsDBNull(_comando.ExecuteScalar())) Then
                Return 0
            Else
                Return _comando.ExecuteScalar()
            End If

        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, excecao), excecao)

        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

#Region " Métodos APIs Download "

    ''' <summary>
    ''' Refreshes the stored checksum of a single bank record. As elsewhere, a zero CdBanco is bound
    ''' as NULL.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BancoBO As BancoBO) Implements IBancoDAL._atualizarCheckSumDeRegistroPAF
        Dim _comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With (BancoBO)
            If (.CdBanco) Then
                _comando.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                _comando.Parameters("@Cd_Banco").Value = (Convert.DBNull)
            End If
        End With

        Try
            _comando.ExecuteNonQuery()

        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the table-level checksum. The command takes no parameters.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IBancoDAL._atualizarCheckSumDeTabelaPAF
        Dim _comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            _comando.ExecuteNonQuery()

        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub

    ''' <summary>
    ''' True only when the validation query's scalar equals 0. Any other value gives False. For
    ''' example, a result of 1 leaves validor False.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IBancoDAL._validarCheckSumDeTabelaPAF
        Dim _sqlComando As String = BancoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim _comando As New SqlCommand(_sqlComando, CType(BDados.Conexao, SqlConnection))
        Dim validor As Boolean = False

        Try
            ' The scalar is compared to 0 through late-bound conversion, so a non-numeric result
            ' raises an exception rather than returning False.
            If _comando.ExecuteScalar() = 0 Then
                validor = True
            End If

            Return validor

        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the table check but limited to one bank: validor starts as False and becomes
    ''' True only when the query returns 0.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BancoBO As BancoBO) As Boolean Implements IBancoDAL._validarCheckSumDeRegistroPAF
        Dim _sqlComando As String = BancoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim _comando As New SqlCommand(_sqlComando, CType(BDados.Conexao, SqlConnection))
        Dim validor As Boolean

        ' The parameter is created inline because this command does not come from a helper. The
        ' final argument is a source-column mapping that plays no part in ExecuteScalar.
        _comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")

        With (BancoBO)
            If (.CdBanco) Then
                _comando.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                _comando.Parameters("@Cd_Banco").Value = (Convert.DBNull)
            End If
        End With

        Try
            If _comando.ExecuteScalar() = 0 Then
                validor = True
            End If

            Return validor
        Catch excecao As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, excecao), excecao)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function


    ' Methods
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        ' Builds the insert command with all three parameters declared but no values set. _incluir
        ' must fill every value before executing, or execution fails for missing values.
        Dim _sqlComando As String = BancoDALSQL._consultarSQLInsert
        Dim _comando As New SqlCommand(_sqlComando, CType(conexao, SqlConnection))

        _comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        _comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' Size 60 caps what is sent for the name, so a longer NmBanco is truncated to 60
        ' characters rather than rejected. The sizes given to the Int and Bit parameters are
        ' ignored for those fixed-size types.
        _comando.Parameters.Add("@Nm_Banco", SqlDbType.VarChar, 60, "Nm_Banco")

        Return _comando
    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert command, so _alterar can fill them with
    ''' identical rules.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim _sqlComando As String = BancoDALSQL._consultarSQLUpdate()
        Dim _comando As New SqlCommand(_sqlComando, CType(conexao, SqlConnection))

        _comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        _comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        _comando.Parameters.Add("@Nm_Banco", SqlDbType.VarChar, 60, "Nm_Banco")

        Return _comando
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdBanco As Integer) As DbCommand
        Dim _sqlComando As String = BancoDALSQL._consultarSQLDelete
        Dim _comando As New SqlCommand(_sqlComando, CType(conexao, SqlConnection))

        _comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")

        Return _comando
    End Function


    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim _sqlComando As String = BancoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim _comando As New SqlCommand(_sqlComando, CType(conexao, SqlConnection))
        _comando.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        Return _comando
    End Function

    ''' <summary>
    ''' Wraps the table checksum update SQL in a command bound to the given connection, with no
    ''' parameters to fill.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim _sqlComando As String = BancoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim _comando As New SqlCommand(_sqlComando, CType(conexao, SqlConnection))

        Return _comando
    End Function

#End Region

End Class
