' Reads and writes CFOP rows on SQL Server for the ICFOPDAL contract, always on the connection
' held by the BancoDeDados passed in. Each interface method asks CFOPDALSQL for its SQL text,
' builds a SqlCommand on that connection, binds the code or the CFOPBO fields as typed parameters,
' and runs it as a reader, a scalar or a non-query. Insert, update, delete and the checksum
' updates get their commands from private builders at the end, which declare parameters without
' values that the caller then fills. Every SqlException is rethrown as ExecuteSqlException, with a
' message built by ParaString.MergeSqlEParametro from the failing command and the original kept as
' inner exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlDbType

Public Class CFOPDALSqlServer
    Implements ICFOPDAL

    ''' <summary>
    ''' Returns an open reader over the rows chosen by the CFOPDALSQL text; the caller owns the
    ''' reader and must close it.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCfopInicial As Int32 = 0, Optional ByVal CdCfopFinal As Int32 = 0) As DbDataReader Implements ICFOPDAL._consultar

        Dim SQLTemp As String = CFOPDALSQL._consultarSQLSelect(CdCfopInicial, CdCfopFinal)
        Dim cmdTemp As New SqlCommand(SQLTemp, CType(BDados.Conexao, SqlConnection))

        ' Both bounds must be nonzero for the range to be bound; with CdCfopInicial = 5102 and
        ' CdCfopFinal = 0 no parameter is added, so the text built for those values must not
        ' expect @CdCfopInicial or @CdCfopFinal.
        If CdCfopInicial <> 0 And CdCfopFinal <> 0 Then
            With cmdTemp
                .Parameters.Add("@CdCfopInicial", SqlDbType.Int)
                .Parameters.Add("@CdCfopFinal", SqlDbType.Int)
                .Parameters("@CdCfopInicial").Value = CdCfopInicial
                .Parameters("@CdCfopFinal").Value = CdCfopFinal
            End With
        End If

        Try
            Return cmdTemp.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTemp, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCfop As Int32) As DbDataReader Implements ICFOPDAL._obter

        Dim SQLTemp As String = CFOPDALSQL._obterSQLSelect(CdCfop)
        Dim cmdTemp As New SqlCommand(SQLTemp, CType(BDados.Conexao, SqlConnection))

        If CdCfop <> 0 Then
            With cmdTemp
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If

        Try
            Return cmdTemp.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTemp, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the six parameters declared by _consultarComandoIncluir from the business object and
    ''' runs the insert.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CFOPBO As CFOPBO) Implements ICFOPDAL._incluir

        Dim cmdTemp As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With CFOPBO
            ' A code of 0 is sent as NULL, not as 0; for example a new CFOPBO with CdCfop left at
            ' 0 inserts a NULL code.
            If .CdCfop <> 0 Then
                cmdTemp.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                cmdTemp.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If
            ' Only the description is tested for Nothing; an empty string is not Nothing and is
            ' sent as it is.
            If Not .DsCfop Is Nothing Then
                cmdTemp.Parameters("@Ds_Cfop").Value = .DsCfop
            Else
                cmdTemp.Parameters("@Ds_Cfop").Value = Convert.DBNull
            End If
            ' The remaining fields are tested with IsDBNull, so each value is copied unless the
            ' property itself holds DBNull.
            If Not IsDBNull(.IcGeraCreditoIcms) Then
                cmdTemp.Parameters("@Ic_GeraCreditoIcms").Value = .IcGeraCreditoIcms
            Else
                cmdTemp.Parameters("@Ic_GeraCreditoIcms").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcGeraCreditoPisCofins) Then
                cmdTemp.Parameters("@Ic_GeraCreditoPisCofins").Value = .IcGeraCreditoPisCofins
            Else
                cmdTemp.Parameters("@Ic_GeraCreditoPisCofins").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdTemp.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdTemp.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNaturezaPisCofins) Then
                cmdTemp.Parameters("@No_NaturezaPisCofins").Value = .NoNaturezaPisCofins
            Else
                cmdTemp.Parameters("@No_NaturezaPisCofins").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected row count is discarded; success means only that no exception was
            ' raised.
            cmdTemp.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTemp, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Binds the same six values, with the same NULL rules, as _incluir but on the update command,
    ''' so any change to the field mapping has to be made in both methods.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CFOPBO As CFOPBO) Implements ICFOPDAL._alterar
        Dim cmdTemp As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With CFOPBO
            If .CdCfop <> 0 Then
                cmdTemp.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                cmdTemp.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If
            If Not .DsCfop Is Nothing Then
                cmdTemp.Parameters("@Ds_Cfop").Value = .DsCfop
            Else
                cmdTemp.Parameters("@Ds_Cfop").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcGeraCreditoIcms) Then
                cmdTemp.Parameters("@Ic_GeraCreditoIcms").Value = .IcGeraCreditoIcms
            Else
                cmdTemp.Parameters("@Ic_GeraCreditoIcms").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcGeraCreditoPisCofins) Then
                cmdTemp.Parameters("@Ic_GeraCreditoPisCofins").Value = .IcGeraCreditoPisCofins
            Else
                cmdTemp.Parameters("@Ic_GeraCreditoPisCofins").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmdTemp.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmdTemp.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNaturezaPisCofins) Then
                cmdTemp.Parameters("@No_NaturezaPisCofins").Value = .NoNaturezaPisCofins
            Else
                cmdTemp.Parameters("@No_NaturezaPisCofins").Value = Convert.DBNull
            End If
        End With
        Try
            cmdTemp.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTemp, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other methods, the code is bound as it is, so CdCfop = 0 is sent as 0 rather than
    ''' NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCfop As Int32) Implements ICFOPDAL._excluir

        Dim cmdTemp As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCfop)

        cmdTemp.Parameters("@Cd_Cfop").Value = CdCfop

        Try
            cmdTemp.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTemp, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the CFOPDALSQL query returns a non-empty first value for the code.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCfop As Int32) As Boolean Implements ICFOPDAL._existe

        Dim SQLTemp As String = CFOPDALSQL._existeSQLSelect(CdCfop)
        Dim cmdTemp As New SqlCommand(SQLTemp, CType(BDados.Conexao, SqlConnection))
        Dim Resultado As String

        If CdCfop <> 0 Then
            With cmdTemp
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If

        Try
            Resultado = cmdTemp.ExecuteScalar
            ' With no row, ExecuteScalar gives Nothing, which VB compares equal to String.Empty,
            ' so the result is False; any returned value that converts to a non-empty string, such
            ' as 1, gives True.
            If Resultado <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTemp, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The scalar is converted implicitly to Int32, so a query with no row gives Nothing, which
    ''' converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements ICFOPDAL._consultarIdentificador

        Dim SQLTemp As String = CFOPDALSQL._consultarSQLSelectIdentificador()
        Dim cmdTemp As New SqlCommand(SQLTemp, CType(BDados.Conexao, SqlConnection))

        Try
            Return cmdTemp.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTemp, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum for one code, or 0 when there is none.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCfop As Int32) As Integer Implements ICFOPDAL._obterNoCheckSum

        Dim SQLTemp As String = CFOPDALSQL._obterNoCheckSumSQLSelect(CdCfop)
        Dim cmdTemp As New SqlCommand(SQLTemp, CType(BDados.Conexao, SqlConnection))

        If CdCfop <> 0 Then
            With cmdTemp
                .Parameters.Add("@CdCfop", SqlDbType.Int)
                .Parameters("@CdCfop").Value = CdCfop
            End With
        End If

        Try
            ' The command runs once to test for DBNull and, when the value is not null, runs a
            ' second time to read it; a row-less result is Nothing, which IsDBNull rejects and
            ' CInt turns into 0.
            If IsDBNull(cmdTemp.ExecuteScalar()) Then
                Return 0
            Else
                Return CInt(cmdTemp.ExecuteScalar())
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTemp, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CFOPBO As CFOPBO) Implements ICFOPDAL._atualizarCheckSumDeRegistroPAF

        Dim cmdTemp As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With CFOPBO
            If .CdCfop <> 0 Then
                cmdTemp.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                cmdTemp.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If
        End With

        Try
            cmdTemp.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTemp, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICFOPDAL._atualizarCheckSumDeTabelaPAF
        Dim cmdTemp As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmdTemp.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTemp, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The table passes only when the scalar equals 0; any other value leaves ret False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICFOPDAL._validarCheckSumDeTabelaPAF

        Dim SQLTemp As String = CFOPDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmdTemp As New SqlCommand(SQLTemp, CType(BDados.Conexao, SqlConnection))
        Dim ret As Boolean = False

        Try

            If cmdTemp.ExecuteScalar() = 0 Then
                ret = True
            End If

            Return ret

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTemp, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Checks one record by its code; the result follows the same rule as the table check, True
    ''' only for a scalar of 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CFOPBO As CFOPBO) As Boolean Implements ICFOPDAL._validarCheckSumDeRegistroPAF

        Dim SQLTemp As String = CFOPDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmdTemp As New SqlCommand(SQLTemp, CType(BDados.Conexao, SqlConnection))
        Dim ret As Boolean

        ' The parameter is always declared here, even for code 0, where it is bound as NULL rather
        ' than left out as in _obter.
        cmdTemp.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")

        With CFOPBO
            If .CdCfop <> 0 Then
                cmdTemp.Parameters("@Cd_Cfop").Value = .CdCfop
            Else
                cmdTemp.Parameters("@Cd_Cfop").Value = Convert.DBNull
            End If
        End With

        Try

            ' ret starts as False, so any scalar other than 0 returns False.
            If cmdTemp.ExecuteScalar() = 0 Then
                ret = True
            End If

            Return ret

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdTemp, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Declares the insert parameters with type and size but no values; _incluir sets every one of
    ''' them before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQLTemp As String = CFOPDALSQL._consultarSQLInsert()

        Dim cmdTemp As New SqlCommand(SQLTemp, CType(conexao, SqlConnection))

        With cmdTemp
            .Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
            .Parameters.Add("@Ds_Cfop", SqlDbType.VarChar, 100, "Ds_Cfop")
            .Parameters.Add("@Ic_GeraCreditoIcms", SqlDbType.Bit, 6, "Ic_GeraCreditoIcms")
            .Parameters.Add("@Ic_GeraCreditoPisCofins", SqlDbType.Bit, 6, "Ic_GeraCreditoPisCofins")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_NaturezaPisCofins", SqlDbType.Int, 10, "No_NaturezaPisCofins")

        End With

        Return cmdTemp

    End Function

    ''' <summary>
    ''' Same parameter list as the insert builder, because _alterar fills both commands the same
    ''' way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQLTemp As String = CFOPDALSQL._consultarSQLUpdate()

        Dim cmdTemp As New SqlCommand(SQLTemp, CType(conexao, SqlConnection))

        With cmdTemp
            .Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
            .Parameters.Add("@Ds_Cfop", SqlDbType.VarChar, 100, "Ds_Cfop")
            .Parameters.Add("@Ic_GeraCreditoIcms", SqlDbType.Bit, 6, "Ic_GeraCreditoIcms")
            .Parameters.Add("@Ic_GeraCreditoPisCofins", SqlDbType.Bit, 6, "Ic_GeraCreditoPisCofins")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_NaturezaPisCofins", SqlDbType.Int, 10, "No_NaturezaPisCofins")

        End With

        Return cmdTemp

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdCfop As Int32) As DbCommand

        Dim SQLTemp As String = CFOPDALSQL._consultarSQLDelete()

        Dim cmdTemp As New SqlCommand(SQLTemp, CType(conexao, SqlConnection))
        cmdTemp.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")
        Return cmdTemp

    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SQLTemp As String = CFOPDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmdTemp As New SqlCommand(SQLTemp, CType(conexao, SqlConnection))
        cmdTemp.Parameters.Add("@Cd_Cfop", SqlDbType.Int, 10, "Cd_Cfop")

        Return cmdTemp

    End Function

    ''' <summary>
    ''' Command for the table-wide checksum update; it has no parameters to fill.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim SQLTemp As String = CFOPDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmdTemp As New SqlCommand(SQLTemp, CType(conexao, SqlConnection))
        Return cmdTemp
    End Function

End Class
