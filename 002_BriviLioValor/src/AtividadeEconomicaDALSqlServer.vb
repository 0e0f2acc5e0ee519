Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class AtividadeEconomicaDALSqlServer
    Implements IAtividadeEconomicaDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAtividadeEconomica As String = "") As System.Data.Common.DbDataReader Implements IAtividadeEconomicaDAL._consultar
        Dim sqlSelect As String

        sqlSelect = AtividadeEconomicaDALSQL._consultarSQLSelect(CdAtividadeEconomica)

        Dim cmd As New SqlCommand(sqlSelect, BDados.Conexao)


        If Not CdAtividadeEconomica.Trim = "" Then
            With cmd
                .Parameters.Add("@CdAtividadeEconomica", SqlDbType.VarChar)
                .Parameters("@CdAtividadeEconomica").Value = CdAtividadeEconomica
            End With
        End If

        Try
            ' The reader is returned still open on BDados.Conexao; the caller owns it and must
            ' close it before running other commands on that connection.
            Return cmd.ExecuteReader()
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as _consultar but with the code required, bound only when it is not blank.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAtividadeEconomica As String) As System.Data.Common.DbDataReader Implements IAtividadeEconomicaDAL._obter
        Dim sqlSelect As String

        sqlSelect = AtividadeEconomicaDALSQL._obterSQLSelect(CdAtividadeEconomica)

        Dim cmd As New SqlCommand(sqlSelect, BDados.Conexao)


        If Not CdAtividadeEconomica.Trim = "" Then
            With cmd
                .Parameters.Add("@CdAtividadeEconomica", SqlDbType.VarChar)
                .Parameters("@CdAtividadeEconomica").Value = CdAtividadeEconomica
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Maps the business object onto the insert parameters, turning absent values into DBNull so
    ''' the database stores NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef AtividadeEconomicaBO As AtividadeEconomicaBO) Implements IAtividadeEconomicaDAL._incluir
        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)

        With AtividadeEconomicaBO
            ' VB string equality treats Nothing as equal to "", so both Nothing and "" become NULL
            ' here, while the name below becomes NULL only for Nothing and an empty name is stored
            ' as ''.
            If Not .CdAtividadeEconomica = String.Empty Then
                cmd.Parameters("@Cd_AtividadeEconomica").Value = .CdAtividadeEconomica
            Else
                cmd.Parameters("@Cd_AtividadeEconomica").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcVendeCombustiveis) Then
                cmd.Parameters("@Ic_VendeCombustiveis").Value = .IcVendeCombustiveis
            Else
                cmd.Parameters("@Ic_VendeCombustiveis").Value = DBNull.Value
            End If
            If Not .NmAtividadeEconomica Is Nothing Then
                cmd.Parameters("@Nm_AtividadeEconomica").Value = .NmAtividadeEconomica
            Else
                cmd.Parameters("@Nm_AtividadeEconomica").Value = DBNull.Value
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same field-to-parameter mapping as _incluir, including the NULL rules, but runs the
    ''' update text from _consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef AtividadeEconomicaBO As AtividadeEconomicaBO) Implements IAtividadeEconomicaDAL._alterar
        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoAtualizar(BDados.Conexao)

        With AtividadeEconomicaBO
            If Not .CdAtividadeEconomica = String.Empty Then
                cmd.Parameters("@Cd_AtividadeEconomica").Value = .CdAtividadeEconomica
            Else
                cmd.Parameters("@Cd_AtividadeEconomica").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If
            If Not IsDBNull(.IcVendeCombustiveis) Then
                cmd.Parameters("@Ic_VendeCombustiveis").Value = .IcVendeCombustiveis
            Else
                cmd.Parameters("@Ic_VendeCombustiveis").Value = DBNull.Value
            End If
            If Not .NmAtividadeEconomica Is Nothing Then
                cmd.Parameters("@Nm_AtividadeEconomica").Value = .NmAtividadeEconomica
            Else
                cmd.Parameters("@Nm_AtividadeEconomica").Value = DBNull.Value
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The delete parameter takes the code as it stands, with no blank check, so "" is sent as an
    ''' empty string, not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAtividadeEconomica As String) Implements IAtividadeEconomicaDAL._excluir
        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoExcluir(BDados.Conexao, CdAtividadeEconomica)

        cmd.Parameters("@Cd_AtividadeEconomica").Value = CdAtividadeEconomica
        Try
            cmd.ExecuteNonQuery()
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Turns the scalar result into a Boolean: the first column of the first row is read as a
    ''' string, and a query with no rows gives Nothing, which equals String.Empty and so returns
    ''' False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAtividadeEconomica As String) As Boolean Implements IAtividadeEconomicaDAL._existe
        Dim sqlSelect As String

        sqlSelect = AtividadeEconomicaDALSQL._existeSQLSelect(CdAtividadeEconomica)

        Dim cmd As New SqlCommand(sqlSelect, BDados.Conexao)
        Dim CdAtividadeEconomicaAux As String

        If Not CdAtividadeEconomica.Trim = "" Then
            With cmd
                .Parameters.Add("@CdAtividadeEconomica", SqlDbType.VarChar)
                .Parameters("@CdAtividadeEconomica").Value = CdAtividadeEconomica
            End With
        End If

        Try
            ' Under late binding the scalar is converted to String; for example a row holding
            ' "0101" gives True, no row gives False.
            CdAtividadeEconomicaAux = cmd.ExecuteScalar()
            If Not CdAtividadeEconomicaAux = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The scalar is converted implicitly to the Integer return type; no parameters are bound, so
    ''' the SQL from _consultarSQLSelectIdentificador must take none.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAtividadeEconomicaDAL._consultarIdentificador
        Dim sqlSelect As String

        sqlSelect = AtividadeEconomicaDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(sqlSelect, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar()
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored checksum, with a database NULL reported as 0 so callers can compare it as
    ''' a plain number.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAtividadeEconomica As String) As Integer Implements IAtividadeEconomicaDAL._obterNoCheckSum
        Dim sqlSelect As String

        sqlSelect = AtividadeEconomicaDALSQL._obterNoCheckSumSQLSelect(CdAtividadeEconomica)

        Dim cmd As New SqlCommand(sqlSelect, BDados.Conexao)

        If Not CdAtividadeEconomica.Trim = "" Then
            With cmd
                .Parameters.Add("@CdAtividadeEconomica", SqlDbType.VarChar)
                .Parameters("@CdAtividadeEconomica").Value = CdAtividadeEconomica
            End With
        End If

        Try
            ' The query runs twice: once to test for NULL and again to fetch the value returned,
            ' so both runs must see the same row.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Recomputes the stored checksum for one record, identified only by its code.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AtividadeEconomicaBO As AtividadeEconomicaBO) Implements IAtividadeEconomicaDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As System.Data.Common.DbCommand
        cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With AtividadeEconomicaBO
            ' Unlike _incluir this tests Is Nothing, so an empty code is bound as '' rather than
            ' NULL.
            If Not .CdAtividadeEconomica Is Nothing Then
                cmd.Parameters("@Cd_AtividadeEconomica").Value = .CdAtividadeEconomica
            Else
                cmd.Parameters("@Cd_AtividadeEconomica").Value = DBNull.Value
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IAtividadeEconomicaDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As System.Data.Common.DbCommand

        cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)


        Try
            cmd.ExecuteNonQuery()
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the scalar equals 0; any other value, such as a count of 3, gives
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IAtividadeEconomicaDAL._validarCheckSumDeTabelaPAF
        Dim sqlSelect As String

        sqlSelect = AtividadeEconomicaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlCommand(sqlSelect, BDados.Conexao)

        Dim ValidarCheckSum As Boolean = False

        Try
            If cmd.ExecuteScalar = 0 Then
                ValidarCheckSum = True
            End If
            Return ValidarCheckSum
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Checks one record's checksum: the code is bound, NULL when Nothing, and the result is True
    ''' only when the query returns 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AtividadeEconomicaBO As AtividadeEconomicaBO) As Boolean Implements IAtividadeEconomicaDAL._validarCheckSumDeRegistroPAF
        Dim sqlSelect As String

        sqlSelect = AtividadeEconomicaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlCommand(sqlSelect, BDados.Conexao)

        ' Size 15 matches the code parameter declared by the other command builders.
        cmd.Parameters.Add("@Cd_AtividadeEconomica", SqlDbType.VarChar, 15, "Cd_AtividadeEconomica")

        With AtividadeEconomicaBO
            If Not .CdAtividadeEconomica Is Nothing Then
                cmd.Parameters("@Cd_AtividadeEconomica").Value = .CdAtividadeEconomica
            Else
                cmd.Parameters("@Cd_AtividadeEconomica").Value = DBNull.Value
            End If
        End With

        ' Left at its default False, so any scalar other than 0 returns False.
        Dim ValidarCheckSum As Boolean

        Try
            If cmd.ExecuteScalar = 0 Then
                ValidarCheckSum = True
            End If
            Return ValidarCheckSum
        Catch SqlEx As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(cmd, SqlEx), SqlEx)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Declares the insert parameters without values; _incluir sets every one before execution, and
    ''' the source-column names tie each parameter to its table column.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlInsert As String

        sqlInsert = AtividadeEconomicaDALSQL._consultarSQLInsert

        Dim cmd As New SqlCommand(sqlInsert, conexao)

        ' With an explicit Size, string values longer than the limit are cut when sent, so a
        ' 20-character code is stored as its first 15 characters and a 40-character name (below)
        ' as its first 35.
        cmd.Parameters.Add("@Cd_AtividadeEconomica", SqlDbType.VarChar, 15, "Cd_AtividadeEconomica")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Ic_VendeCombustiveis", SqlDbType.Bit, 6, "Ic_VendeCombustiveis")
        cmd.Parameters.Add("@Nm_AtividadeEconomica", SqlDbType.VarChar, 35, "Nm_AtividadeEconomica")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert builder, so _alterar can fill them with
    ''' identical mapping code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlUpdate As String

        sqlUpdate = AtividadeEconomicaDALSQL._consultarSQLUpdate

        Dim cmd As New SqlCommand(sqlUpdate, conexao)

        cmd.Parameters.Add("@Cd_AtividadeEconomica", SqlDbType.VarChar, 15, "Cd_AtividadeEconomica")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmd.Parameters.Add("@Ic_VendeCombustiveis", SqlDbType.Bit, 6, "Ic_VendeCombustiveis")
        cmd.Parameters.Add("@Nm_AtividadeEconomica", SqlDbType.VarChar, 35, "Nm_AtividadeEconomica")

        Return cmd
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdAtividadeEconomica As String) As System.Data.Common.DbCommand
        Dim sqlDelete As String
        sqlDelete = AtividadeEconomicaDALSQL._consultarSQLDelete

        Dim cmd As New SqlCommand(sqlDelete, conexao)

        cmd.Parameters.Add("@Cd_AtividadeEconomica", SqlDbType.VarChar, 15, "Cd_AtividadeEconomica")

        Return cmd
    End Function

    ''' <summary>
    ''' Builds the per-record checksum update command with the code parameter declared but unset;
    ''' _atualizarCheckSumDeRegistroPAF fills it.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlUpdate As String

        sqlUpdate = AtividadeEconomicaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlCommand(sqlUpdate, conexao)

        cmd.Parameters.Add("@Cd_AtividadeEconomica", SqlDbType.VarChar, 15, "Cd_AtividadeEconomica")

        Return cmd
    End Function

    ''' <summary>
    ''' Builds the table-wide checksum update command, which needs no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sqlUpdate As String

        sqlUpdate = AtividadeEconomicaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlCommand(sqlUpdate, conexao)

        Return cmd
    End Function

End Class
