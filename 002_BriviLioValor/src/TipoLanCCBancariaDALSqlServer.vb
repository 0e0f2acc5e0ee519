' Implements ITipoLanCCBancariaDAL on SQL Server. Each method takes its SQL text from
' TipoLanCCBancariaDALSQL, builds a SqlCommand on the connection held by BancoDeDados, binds
' parameters and executes it. Writes read their values from a TipoLanCCBancariaBO and turn DBNull,
' a code of 0 or a Nothing name into a database NULL. Reads return an open reader, or a scalar
' folded into a Boolean or an Integer. Every SqlException is rethrown as ExecuteSqlException, with
' the original kept as its inner exception. The class holds no state, and BDados.Conexao must be
' an open SqlConnection before any call.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' All members are Private, so outside code reaches them only through ITipoLanCCBancariaDAL; a new
''' operation needs a matching interface member and an Implements clause.
''' </summary>
Public Class TipoLanCCBancariaDALSqlServer
    Implements ITipoLanCCBancariaDAL

#Region " Select "
    ''' <summary>
    ''' Runs the select built for the given code and returns the open reader. The caller owns the
    ''' reader and must close it, since a SqlConnection without multiple active result sets accepts
    ''' no other command while a reader is open. The optional code defaults to Nothing, which for a
    ''' Byte is 0.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                   Optional ByVal CdTipoLanCCBancaria As Byte = Nothing) As _
        DbDataReader _
        Implements ITipoLanCCBancariaDAL._consultar

        Dim mvarSQLSelect As String

        ' The code also goes to the SQL builder; the parameter added below must match whatever
        ' name the returned text uses.
        mvarSQLSelect = TipoLanCCBancariaDALSQL._consultarSQLSelect(CdTipoLanCCBancaria)

        ' CType throws InvalidCastException if BDados.Conexao holds any connection other than a
        ' SqlConnection.
        Dim mvarSQLCommand As SqlCommand = _
            New SqlCommand(mvarSQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        ' Comparing a Byte with Nothing compares it with 0, so code 0 adds no parameter, and the
        ' text returned for 0 must not refer to @CdTipoLanCCBancaria or SQL Server rejects the
        ' command. Example: code 7 binds @CdTipoLanCCBancaria = 7, while code 0 binds nothing.
        If (CdTipoLanCCBancaria <> Nothing) Then
            With mvarSQLCommand
                ' Declared as Int although the value is a Byte; every Byte value from 0 to 255
                ' fits.
                .Parameters.Add("@CdTipoLanCCBancaria", SqlDbType.Int)
                .Parameters("@CdTipoLanCCBancaria").Value = CdTipoLanCCBancaria
            End With
        End If

        Try
            Dim mvarSQLDataReader As SqlDataReader

            mvarSQLDataReader = mvarSQLCommand.ExecuteReader
            Return mvarSQLDataReader
        Catch ex As SqlException
            ' The SqlException is wrapped so the caller gets text built from the command and the
            ' exception, with the SqlException kept as inner exception; other exceptions propagate
            ' as the same object.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(mvarSQLCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same flow as _consultar, but the code is required and taken ByRef, and the SQL comes from
    ''' _obterSQLSelect; the returned reader is likewise left open for the caller to read and close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados,
                                   ByRef CdTipoLanCCBancaria As Byte) As _
        DbDataReader _
        Implements ITipoLanCCBancariaDAL._obter

        Dim mvarSQLSelect As String

        mvarSQLSelect = TipoLanCCBancariaDALSQL._obterSQLSelect(CdTipoLanCCBancaria)

        Dim mvarSQLCommand As SqlCommand = _
            New SqlCommand(mvarSQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        ' A code of 0 again binds no parameter, so _obter with 0 runs the text from
        ' _obterSQLSelect(0) without parameters.
        If (CdTipoLanCCBancaria <> Nothing) Then
            With mvarSQLCommand
                .Parameters.Add("@CdTipoLanCCBancaria", SqlDbType.Int)
                .Parameters("@CdTipoLanCCBancaria").Value = CdTipoLanCCBancaria
            End With
        End If

        Try
            Dim mvarSQLDataReader As SqlDataReader

            mvarSQLDataReader = mvarSQLCommand.ExecuteReader
            Return mvarSQLDataReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(mvarSQLCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region " Insert "
    ''' <summary>
    ''' Inserts one row from the business object: it gets a command with all ten parameters
    ''' declared, fills each one from the object and executes it once.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados,
                            ByRef TipoLanCCBancariaBO As TipoLanCCBancariaBO) _
        Implements ITipoLanCCBancariaDAL._incluir

        With BDados
            ' A new command is built on every call, so parameter values from one insert never
            ' carry into the next.
            Dim mvarDBCommand As DbCommand = _consultarComandoIncluir(.Conexao)

            With TipoLanCCBancariaBO
                ' Each optional field is sent as its own value unless it holds DBNull, in which
                ' case the column receives NULL.
                If IsDBNull(.CdContaDespesa) = False Then
                    mvarDBCommand.Parameters("@Cd_ContaDespesa").Value = .CdContaDespesa
                Else
                    mvarDBCommand.Parameters("@Cd_ContaDespesa").Value = Convert.DBNull
                End If
                ' The code is tested against Nothing, that is 0, not against DBNull: code 0 is
                ' written as NULL and code 12 as 12.
                If .CdTipoLanCCBancaria <> Nothing Then
                    mvarDBCommand.Parameters("@Cd_TipoLanCCBancaria").Value = .CdTipoLanCCBancaria
                Else
                    mvarDBCommand.Parameters("@Cd_TipoLanCCBancaria").Value = Convert.DBNull
                End If
                If IsDBNull(.FlDigitarNumero) = False Then
                    mvarDBCommand.Parameters("@Fl_DigitarNumero").Value = .FlDigitarNumero
                Else
                    mvarDBCommand.Parameters("@Fl_DigitarNumero").Value = Convert.DBNull
                End If
                If IsDBNull(.FlPermitirDuplicidadeNumero) = False Then
                    mvarDBCommand.Parameters("@Fl_PermitirDuplicidadeNumero").Value = .FlPermitirDuplicidadeNumero
                Else
                    mvarDBCommand.Parameters("@Fl_PermitirDuplicidadeNumero").Value = Convert.DBNull
                End If
                If IsDBNull(.FlPermitirFavorecido) = False Then
                    mvarDBCommand.Parameters("@Fl_PermitirFavorecido").Value = .FlPermitirFavorecido
                Else
                    mvarDBCommand.Parameters("@Fl_PermitirFavorecido").Value = Convert.DBNull
                End If
                If IsDBNull(.FlPermitirNaoDigDtLanConta) = False Then
                    mvarDBCommand.Parameters("@Fl_PermitirNaoDigDt_LanConta").Value = .FlPermitirNaoDigDtLanConta
                Else
                    mvarDBCommand.Parameters("@Fl_PermitirNaoDigDt_LanConta").Value = Convert.DBNull
                End If
                If IsDBNull(.FlPermitirValorNegativo) = False Then
                    mvarDBCommand.Parameters("@Fl_PermitirValorNegativo").Value = .FlPermitirValorNegativo
                Else
                    mvarDBCommand.Parameters("@Fl_PermitirValorNegativo").Value = Convert.DBNull
                End If
                If IsDBNull(.FlPermitirValorPositivo) = False Then
                    mvarDBCommand.Parameters("@Fl_PermitirValorPositivo").Value = .FlPermitirValorPositivo
                Else
                    mvarDBCommand.Parameters("@Fl_PermitirValorPositivo").Value = Convert.DBNull
                End If
                If IsDBNull(.IcSincronizado) = False Then
                    mvarDBCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    mvarDBCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                ' The name gets a reference test: Nothing becomes NULL, while an empty string is
                ' sent as an empty string.
                If .NmTipoLanCCBancaria IsNot Nothing Then
                    mvarDBCommand.Parameters("@Nm_TipoLanCCBancaria").Value = .NmTipoLanCCBancaria
                Else
                    mvarDBCommand.Parameters("@Nm_TipoLanCCBancaria").Value = Convert.DBNull
                End If
            End With
            Try
                ' The returned row count is discarded; success here means only that no exception
                ' was raised.
                mvarDBCommand.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(mvarDBCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Builds the insert command and declares its parameters with type, size and source column,
    ''' leaving the values to _incluir. The names must match both the SQL text and the lookups in
    ''' _incluir, or the collection indexer throws.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim mvarSQLInsert As String
        mvarSQLInsert = TipoLanCCBancariaDALSQL._consultarSQLInsert
        Dim mvarSqlCommand As SqlCommand = New SqlCommand(mvarSQLInsert, CType(conexao, SqlClient.SqlConnection))

        With mvarSqlCommand
            ' SqlClient ignores Size for fixed-length types such as Int and Bit; the source column
            ' names matter only when the command is used with a data adapter.
            .Parameters.Add("@Cd_ContaDespesa", SqlDbType.Int, 10, "Cd_ContaDespesa")
            .Parameters.Add("@Cd_TipoLanCCBancaria", SqlDbType.Int, 10, "Cd_TipoLanCCBancaria")
            .Parameters.Add("@Fl_DigitarNumero", SqlDbType.Bit, 6, "Fl_DigitarNumero")
            .Parameters.Add("@Fl_PermitirDuplicidadeNumero", SqlDbType.Bit, 6, "Fl_PermitirDuplicidadeNumero")
            .Parameters.Add("@Fl_PermitirFavorecido", SqlDbType.Bit, 6, "Fl_PermitirFavorecido")
            .Parameters.Add("@Fl_PermitirNaoDigDt_LanConta", SqlDbType.Bit, 6, "Fl_PermitirNaoDigDt_LanConta")
            .Parameters.Add("@Fl_PermitirValorNegativo", SqlDbType.Bit, 6, "Fl_PermitirValorNegativo")
            .Parameters.Add("@Fl_PermitirValorPositivo", SqlDbType.Bit, 6, "Fl_PermitirValorPositivo")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' For this VarChar the size 15 caps what is sent: a longer name is truncated to 15
            ' characters rather than rejected.
            .Parameters.Add("@Nm_TipoLanCCBancaria", SqlDbType.VarChar, 15, "Nm_TipoLanCCBancaria")
        End With

        Return mvarSqlCommand

    End Function
#End Region

#Region " Update "
    ''' <summary>
    ''' Updates from the business object with the same binding rules as _incluir; only the SQL text,
    ''' from _consultarSQLUpdate, differs.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados,
                            ByRef TipoLanCCBancariaBO As TipoLanCCBancariaBO) _
        Implements ITipoLanCCBancariaDAL._alterar

        With BDados
            ' A fresh command is built on each call by _consultarComandoAtualizar, with the same
            ' ten declarations as the insert command.
            Dim mvarDBCommand As DbCommand = _consultarComandoAtualizar(.Conexao)

            With TipoLanCCBancariaBO
                If IsDBNull(.CdContaDespesa) = False Then
                    mvarDBCommand.Parameters("@Cd_ContaDespesa").Value = .CdContaDespesa
                Else
                    mvarDBCommand.Parameters("@Cd_ContaDespesa").Value = Convert.DBNull
                End If
                ' As on insert, code 0 is sent as NULL, so the update text receives NULL wherever
                ' it uses this parameter.
                If .CdTipoLanCCBancaria <> Nothing Then
                    mvarDBCommand.Parameters("@Cd_TipoLanCCBancaria").Value = .CdTipoLanCCBancaria
                Else
                    mvarDBCommand.Parameters("@Cd_TipoLanCCBancaria").Value = Convert.DBNull
                End If
                If IsDBNull(.FlDigitarNumero) = False Then
                    mvarDBCommand.Parameters("@Fl_DigitarNumero").Value = .FlDigitarNumero
                Else
                    mvarDBCommand.Parameters("@Fl_DigitarNumero").Value = Convert.DBNull
                End If
                If IsDBNull(.FlPermitirDuplicidadeNumero) = False Then
                    mvarDBCommand.Parameters("@Fl_PermitirDuplicidadeNumero").Value = .FlPermitirDuplicidadeNumero
                Else
                    mvarDBCommand.Parameters("@Fl_PermitirDuplicidadeNumero").Value = Convert.DBNull
                End If
                If IsDBNull(.FlPermitirFavorecido) = False Then
                    mvarDBCommand.Parameters("@Fl_PermitirFavorecido").Value = .FlPermitirFavorecido
                Else
                    mvarDBCommand.Parameters("@Fl_PermitirFavorecido").Value = Convert.DBNull
                End If
                If IsDBNull(.FlPermitirNaoDigDtLanConta) = False Then
                    mvarDBCommand.Parameters("@Fl_PermitirNaoDigDt_LanConta").Value = .FlPermitirNaoDigDtLanConta
                Else
                    mvarDBCommand.Parameters("@Fl_PermitirNaoDigDt_LanConta").Value = Convert.DBNull
                End If
                If IsDBNull(.FlPermitirValorNegativo) = False Then
                    mvarDBCommand.Parameters("@Fl_PermitirValorNegativo").Value = .FlPermitirValorNegativo
                Else
                    mvarDBCommand.Parameters("@Fl_PermitirValorNegativo").Value = Convert.DBNull
                End If
                If IsDBNull(.FlPermitirValorPositivo) = False Then
                    mvarDBCommand.Parameters("@Fl_PermitirValorPositivo").Value = .FlPermitirValorPositivo
                Else
                    mvarDBCommand.Parameters("@Fl_PermitirValorPositivo").Value = Convert.DBNull
                End If
                If IsDBNull(.IcSincronizado) = False Then
                    mvarDBCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    mvarDBCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If .NmTipoLanCCBancaria IsNot Nothing Then
                    mvarDBCommand.Parameters("@Nm_TipoLanCCBancaria").Value = .NmTipoLanCCBancaria
                Else
                    mvarDBCommand.Parameters("@Nm_TipoLanCCBancaria").Value = Convert.DBNull
                End If
            End With
            Try
                ' The affected-row count is discarded, so the caller cannot tell from here whether
                ' any row changed.
                mvarDBCommand.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(mvarDBCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Declarations mirror _consultarComandoIncluir one for one; a change to the column list must
    ''' be made in both helpers and both fill methods.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim mvarSQLUpdate As String
        mvarSQLUpdate = TipoLanCCBancariaDALSQL._consultarSQLUpdate
        Dim mvarSqlCommand As SqlCommand = New SqlCommand(mvarSQLUpdate, CType(conexao, SqlClient.SqlConnection))

        With mvarSqlCommand
            .Parameters.Add("@Cd_ContaDespesa", SqlDbType.Int, 10, "Cd_ContaDespesa")
            .Parameters.Add("@Cd_TipoLanCCBancaria", SqlDbType.Int, 10, "Cd_TipoLanCCBancaria")
            .Parameters.Add("@Fl_DigitarNumero", SqlDbType.Bit, 6, "Fl_DigitarNumero")
            .Parameters.Add("@Fl_PermitirDuplicidadeNumero", SqlDbType.Bit, 6, "Fl_PermitirDuplicidadeNumero")
            .Parameters.Add("@Fl_PermitirFavorecido", SqlDbType.Bit, 6, "Fl_PermitirFavorecido")
            .Parameters.Add("@Fl_PermitirNaoDigDt_LanConta", SqlDbType.Bit, 6, "Fl_PermitirNaoDigDt_LanConta")
            .Parameters.Add("@Fl_PermitirValorNegativo", SqlDbType.Bit, 6, "Fl_PermitirValorNegativo")
            .Parameters.Add("@Fl_PermitirValorPositivo", SqlDbType.Bit, 6, "Fl_PermitirValorPositivo")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_TipoLanCCBancaria", SqlDbType.VarChar, 15, "Nm_TipoLanCCBancaria")
        End With

        Return mvarSqlCommand

    End Function
#End Region

#Region " Delete "
    ''' <summary>
    ''' Deletes by code; unlike the insert and update paths, code 0 is bound as 0, not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados,
                            ByRef CdTipoLanCCBancaria As Byte) _
        Implements ITipoLanCCBancariaDAL._excluir

        With BDados
            ' The code is passed to the helper, but its value is set on the returned command
            ' below.
            Dim mvarDBCommand As DbCommand = _consultarComandoExcluir(.Conexao, CdTipoLanCCBancaria)

            With mvarDBCommand
                .Parameters("@Cd_TipoLanCCBancaria").Value = CdTipoLanCCBancaria
            End With
            Try
                mvarDBCommand.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(mvarDBCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Declares only the single key parameter used by the delete text.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
                                                ByRef CdTipoLanCCBancaria As Byte) _
        As DbCommand
        Dim mvarSQLDelete As String
        mvarSQLDelete = TipoLanCCBancariaDALSQL._consultarSQLDelete
        Dim mvarSqlCommand As SqlCommand = New SqlCommand(mvarSQLDelete, CType(conexao, SqlClient.SqlConnection))
        With mvarSqlCommand
            .Parameters.Add("@Cd_TipoLanCCBancaria", SqlDbType.Int, 10, "Cd_TipoLanCCBancaria")
        End With

        Return mvarSqlCommand

    End Function
#End Region

#Region " Exists "
    ''' <summary>
    ''' Reports whether the existence query yields a non-empty first value. Example: a first column
    ''' holding 3 gives "3" and True. With no rows, ExecuteScalar returns Nothing, CStr keeps it
    ''' Nothing, and VB treats Nothing as equal to String.Empty, giving False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                                ByRef CdTipoLanCCBancaria As Byte) As Boolean _
        Implements ITipoLanCCBancariaDAL._existe

        Dim mvarSQLSelect As String

        mvarSQLSelect = TipoLanCCBancariaDALSQL._existeSQLSelect(CdTipoLanCCBancaria)

        Dim mvarSQLCommand As SqlCommand = New SqlCommand(mvarSQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        ' Code 0 binds no parameter here either, as in _consultar.
        If (CdTipoLanCCBancaria <> Nothing) Then
            With mvarSQLCommand
                .Parameters.Add("@CdTipoLanCCBancaria", SqlDbType.Int)
                .Parameters("@CdTipoLanCCBancaria").Value = CdTipoLanCCBancaria
            End With
        End If

        Dim mvarSaida As String

        Try
            mvarSaida = CStr(mvarSQLCommand.ExecuteScalar())

            If mvarSaida <> String.Empty Then
                Return True
            End If
            Return False

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(mvarSQLCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region " SELECT's SQL "

    ''' <summary>
    ''' Returns the single Integer produced by the text from _consultarSQLSelectIdentificador; with
    ''' no rows, ExecuteScalar gives Nothing and CInt turns it into 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer _
    Implements ITipoLanCCBancariaDAL._consultarIdentificador

        Dim mvarSQLSelect As String
        mvarSQLSelect = TipoLanCCBancariaDALSQL._consultarSQLSelectIdentificador()

        Dim mvarSQLCommand As SqlCommand =
            New SqlCommand(mvarSQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        Try
            Return CInt(mvarSQLCommand.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(mvarSQLCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reads the stored checksum value for a code as an Integer, using 0 when the query yields
    ''' NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoLanCCBancaria As Byte) As Integer _
    Implements ITipoLanCCBancariaDAL._obterNoCheckSum

        Dim mvarSQLSelect As String

        mvarSQLSelect = TipoLanCCBancariaDALSQL._obterNoCheckSumSQLSelect(CdTipoLanCCBancaria)

        Dim mvarSQLCommand As SqlCommand = _
            New SqlCommand(mvarSQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        If (CdTipoLanCCBancaria <> Nothing) Then
            With mvarSQLCommand
                .Parameters.Add("@CdTipoLanCCBancaria", SqlDbType.Int)
                .Parameters("@CdTipoLanCCBancaria").Value = CdTipoLanCCBancaria
            End With
        End If

        Try
            ' The query runs twice: once to test for DBNull and again to convert. A NULL gives 0;
            ' a missing row gives Nothing, which IsDBNull does not match and CInt then turns into
            ' 0.
            If IsDBNull(mvarSQLCommand.ExecuteScalar()) Then Return 0

            Return CInt(mvarSQLCommand.ExecuteScalar())

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(mvarSQLCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " UpDate CheckSum "

    ''' <summary>
    ''' Refreshes the checksum of one record: it binds the business object's code, sending 0 as
    ''' NULL, and runs the text from _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoLanCCBancariaBO As TipoLanCCBancariaBO) Implements ITipoLanCCBancariaDAL._atualizarCheckSumDeRegistroPAF

        With BDados
            Dim mvarDBCommand As DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)

            With TipoLanCCBancariaBO
                If .CdTipoLanCCBancaria <> Nothing Then
                    mvarDBCommand.Parameters("@Cd_TipoLanCCBancaria").Value = .CdTipoLanCCBancaria
                Else
                    mvarDBCommand.Parameters("@Cd_TipoLanCCBancaria").Value = Convert.DBNull
                End If
            End With
            Try
                mvarDBCommand.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(mvarDBCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Refreshes the table-wide checksum with a command that binds no parameters; the caller
    ''' decides when to run it relative to the record writes.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoLanCCBancariaDAL._atualizarCheckSumDeTabelaPAF

        With BDados
            Dim mvarDBCommand As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)

            Try
                mvarDBCommand.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(mvarDBCommand, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Builds the per-record checksum command with the key parameter declared but unset;
    ''' _atualizarCheckSumDeRegistroPAF fills it.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim mvarSQLUpdate As String
        mvarSQLUpdate = TipoLanCCBancariaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim mvarSqlCommand As SqlCommand = New SqlCommand(mvarSQLUpdate, CType(conexao, SqlClient.SqlConnection))

        With mvarSqlCommand
            .Parameters.Add("@Cd_TipoLanCCBancaria", SqlDbType.Int, 10, "Cd_TipoLanCCBancaria")
        End With

        Return mvarSqlCommand

    End Function
    ''' <summary>
    ''' Returns the command with no parameters bound, so the table-level text must need none.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim mvarSQLUpdate As String
        mvarSQLUpdate = TipoLanCCBancariaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlCommand(mvarSQLUpdate, CType(conexao, SqlClient.SqlConnection))

    End Function

#End Region

#Region " Validar Check Sum"

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0, and False for any other
    ''' value. The Object result is compared with 0 through late binding, which depends on Option
    ''' Strict being Off.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoLanCCBancariaDAL._validarCheckSumDeTabelaPAF

        Dim mvarSQLSelect As String

        mvarSQLSelect = TipoLanCCBancariaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim mvarSQLCommand As SqlCommand = New SqlCommand(mvarSQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        ' Starts as False, so a nonzero scalar such as 4 leaves the answer False.
        Dim mvarSaida As Boolean = False

        Try
            If (mvarSQLCommand.ExecuteScalar() = 0) Then mvarSaida = True

            Return mvarSaida

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(mvarSQLCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Per-record form of _validarCheckSumDeTabelaPAF: it binds the business object's code, sending
    ''' 0 as NULL, and returns True when the scalar is 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoLanCCBancariaBO As TipoLanCCBancariaBO) As Boolean Implements ITipoLanCCBancariaDAL._validarCheckSumDeRegistroPAF

        Dim mvarSQLSelect As String

        mvarSQLSelect = TipoLanCCBancariaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim mvarSQLCommand As SqlCommand = New SqlCommand(mvarSQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

        ' Left without an initial value, which for a Boolean in VB means False, so a nonzero
        ' scalar returns False.
        Dim mvarSaida As Boolean

        ' The parameter is declared inline rather than in a helper, and its name must match the
        ' text from _selectValidarCheckSumDeRegistroPAFSQL.
        mvarSQLCommand.Parameters.Add("@Cd_TipoLanCCBancaria", SqlDbType.Int, 10, "Cd_TipoLanCCBancaria")

        With TipoLanCCBancariaBO
            If .CdTipoLanCCBancaria <> Nothing Then
                mvarSQLCommand.Parameters("@Cd_TipoLanCCBancaria").Value = .CdTipoLanCCBancaria
            Else
                mvarSQLCommand.Parameters("@Cd_TipoLanCCBancaria").Value = Convert.DBNull
            End If
        End With

        Try
            If (mvarSQLCommand.ExecuteScalar() = 0) Then mvarSaida = True

            Return mvarSaida

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(mvarSQLCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

End Class
