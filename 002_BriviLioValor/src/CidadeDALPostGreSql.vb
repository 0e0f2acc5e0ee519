' Runs the city data-access operations against PostgreSQL through Npgsql, on the connection held
' by the BancoDeDados argument. Each interface member takes SQL text from CidadeDALSQL (or, for
' the identifier query, from CidadeDALSQLPostGreSql), wraps it in an NpgsqlCommand, binds
' parameters and executes it as a reader, a scalar or a non-query. Insert, update, delete and the
' checksum updates get their commands from the private builder functions at the end. Those
' builders declare typed parameters, and the calling method then assigns the values by name. Every
' execution turns a DataException into an ExecuteSqlException carrying the merged SQL and
' parameter text, and rethrows anything else.
Imports System.Data.Common

Public Class CidadeDALPostGreSql
    Implements ICidadeDAL

    Private Function _consultarSQLSelect(ByRef BDados As BancoDeDados, Optional ByVal CdCidade As Int32 = 0, Optional ByVal CdUF As Int32 = 0, Optional ByVal NmCidade As String = "", Optional ByVal DsSiglaUF As String = "") As System.Data.Common.DbDataReader Implements ICidadeDAL._consultar
        Dim sql = CidadeDALSQL._consultarSQLSelect(CdCidade, CdUF, NmCidade, DsSiglaUF)

        Dim comando As New Npgsql.NpgsqlCommand(sql, BDados.Conexao)

        If CdCidade <> 0 Then
            With comando
                .Parameters.Add("@CdCidade", SqlDbType.Int)
                .Parameters("@CdCidade").Value = CdCidade
            End With
        End If
        If CdUF <> 0 Then
            With comando
                .Parameters.Add("@CdUF", SqlDbType.Int)
                .Parameters("@CdUF").Value = CdUF
            End With
        End If
        ' Trim is used only for the test; the untrimmed name is what gets bound, so leading or
        ' trailing spaces reach the query.
        If NmCidade.Trim <> "" Then
            With comando
                .Parameters.Add("@NmCidade", SqlDbType.VarChar)
                .Parameters("@NmCidade").Value = NmCidade
            End With
        End If
        If DsSiglaUF.Trim <> "" Then
            With comando
                .Parameters.Add("@DsSiglaUF", SqlDbType.VarChar)
                .Parameters("@DsSiglaUF").Value = DsSiglaUF
            End With
        End If

        Dim dados As IDataReader

        ' The reader is returned open on BDados.Conexao and is not closed here; the caller owns it
        ' and must close it.
        Try
            dados = comando.ExecuteReader()
            Return CType(dados, DbDataReader)
        Catch exc As DataException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Private Function _obterSQLSelect(ByRef BDados As BancoDeDados, ByRef CdCidade As Int32) As System.Data.Common.DbDataReader Implements ICidadeDAL._obter

        Dim sql As String = CidadeDALSQL._obterSQLSelect(CdCidade)

        Dim comando As New Npgsql.NpgsqlCommand(sql, BDados.Conexao)

        If CdCidade <> 0 Then
            With comando
                .Parameters.Add("@CdCidade", SqlDbType.Int)
                .Parameters("@CdCidade").Value = CdCidade
            End With
        End If

        Dim dados As IDataReader

        Try
            dados = comando.ExecuteReader()
            Return CType(dados, DbDataReader)
        Catch exc As DataException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts a city from CidadeBO using the command from _consultarComandoIncluir. Each of the
    ''' seven parameters is assigned under the name declared there, and an unset property goes in as
    ''' DBNull so the column receives NULL.
    ''' </summary>
    Private Sub _incluirSQLInsert(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO) Implements ICidadeDAL._incluir

        Dim ComandoSql As Npgsql.NpgsqlCommand = _consultarComandoIncluir(BDados.Conexao)


        With CidadeBO

            ' Comparing a numeric property with Nothing compares it with zero, so a city code of 0
            ' is written as NULL rather than 0.
            If .CdCidade <> Nothing Then
                ComandoSql.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                ComandoSql.Parameters("@Cd_Cidade").Value = Convert.DBNull
            End If

            ' Only an actual DBNull.Value in the property counts as missing here; a zero or False
            ' value is bound as it is.
            If Not IsDBNull(.CdCidadeIBGE) Then
                ComandoSql.Parameters("@Cd_CidadeIBGE").Value = .CdCidadeIBGE
            Else
                ComandoSql.Parameters("@Cd_CidadeIBGE").Value = Convert.DBNull
            End If

            ' String properties are tested with IsNot Nothing, so an empty string is still bound
            ' as an empty value, not as NULL.
            If .CdEpFinal IsNot Nothing Then
                ComandoSql.Parameters("@Cd_EpFinal").Value = .CdEpFinal
            Else
                ComandoSql.Parameters("@Cd_EpFinal").Value = Convert.DBNull
            End If

            If .CdEpInicial IsNot Nothing Then
                ComandoSql.Parameters("@Cd_EpInicial").Value = .CdEpInicial
            Else
                ComandoSql.Parameters("@Cd_EpInicial").Value = Convert.DBNull
            End If

            ' As with the city code, a state code of 0 becomes NULL.
            If .CdUF <> Nothing Then
                ComandoSql.Parameters("@Cd_UF").Value = .CdUF
            Else
                ComandoSql.Parameters("@Cd_UF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                ComandoSql.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ComandoSql.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NmCidade IsNot Nothing Then
                ComandoSql.Parameters("@Nm_Cidade").Value = .NmCidade
            Else
                ComandoSql.Parameters("@Nm_Cidade").Value = Convert.DBNull
            End If

        End With


        ' The affected-row count from ExecuteNonQuery is discarded, so a statement that changes no
        ' row raises nothing.
        Try
            ComandoSql.ExecuteNonQuery()
        Catch exc As DataException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Updates a city with the same per-property binding rules as the insert, against the command
    ''' from _consultarComandoAtualizar. When a column is added, both methods and both builders
    ''' change together.
    ''' </summary>
    Private Sub _alterarSQLUpdate(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO) Implements ICidadeDAL._alterar

        Dim ComandoSql As Npgsql.NpgsqlCommand = _consultarComandoAtualizar(BDados.Conexao)


        With CidadeBO

            If .CdCidade <> Nothing Then
                ComandoSql.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                ComandoSql.Parameters("@Cd_Cidade").Value = Convert.DBNull
            End If

            If Not IsDBNull(.CdCidadeIBGE) Then
                ComandoSql.Parameters("@Cd_CidadeIBGE").Value = .CdCidadeIBGE
            Else
                ComandoSql.Parameters("@Cd_CidadeIBGE").Value = Convert.DBNull
            End If

            If .CdEpFinal IsNot Nothing Then
                ComandoSql.Parameters("@Cd_EpFinal").Value = .CdEpFinal
            Else
                ComandoSql.Parameters("@Cd_EpFinal").Value = Convert.DBNull
            End If

            If .CdEpInicial IsNot Nothing Then
                ComandoSql.Parameters("@Cd_EpInicial").Value = .CdEpInicial
            Else
                ComandoSql.Parameters("@Cd_EpInicial").Value = Convert.DBNull
            End If

            If .CdUF <> Nothing Then
                ComandoSql.Parameters("@Cd_UF").Value = .CdUF
            Else
                ComandoSql.Parameters("@Cd_UF").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                ComandoSql.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ComandoSql.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NmCidade IsNot Nothing Then
                ComandoSql.Parameters("@Nm_Cidade").Value = .NmCidade
            Else
                ComandoSql.Parameters("@Nm_Cidade").Value = Convert.DBNull
            End If

        End With


        Try
            ComandoSql.ExecuteNonQuery()
        Catch exc As DataException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by city code. The parameter is bound even for zero, unlike the read methods, which
    ''' skip a zero code.
    ''' </summary>
    Private Sub _excluirSQLDelete(ByRef BDados As BancoDeDados, ByRef CdCidade As Int32) Implements ICidadeDAL._excluir

        Dim ComandoSql As Npgsql.NpgsqlCommand = _consultarComandoExcluir(BDados.Conexao, CdCidade)

        ' The Int32 code goes into a parameter that the builder declared as Double.
        ComandoSql.Parameters("@Cd_Cidade").Value = CdCidade

        Try
            ComandoSql.ExecuteNonQuery()

        Catch exc As DataException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a city code exists by running a scalar query.
    ''' </summary>
    Private Function _existeSQLSelect(ByRef BDados As BancoDeDados, ByRef CdCidade As Int32) As Boolean Implements ICidadeDAL._existe

        Dim sql As String = CidadeDALSQL._existeSQLSelect(CdCidade)

        Dim comando As New Npgsql.NpgsqlCommand(sql, BDados.Conexao)

        If CdCidade <> 0 Then
            With comando
                .Parameters.Add("@CdCidade", SqlDbType.Int)
                .Parameters("@CdCidade").Value = CdCidade
            End With
        End If

        ' ExecuteScalar returns Object, and assigning it to a String converts it. When no row
        ' comes back the result is Nothing, and VB string comparison treats Nothing as equal to
        ' String.Empty, so the method returns False. A returned value such as 1 becomes "1" and
        ' gives True.
        Dim Retorno As String

        Try
            Retorno = comando.ExecuteScalar
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch exc As DataException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the integer from the identifier query, whose text comes from the PostgreSQL-specific
    ''' builder rather than CidadeDALSQL. CType accepts any numeric scalar, so a bigint 12 becomes
    ''' 12. A DBNull result cannot be converted and raises InvalidCastException, which is not a
    ''' DataException and is rethrown unwrapped.
    ''' </summary>
    Private Function _consultarIdentificadorSQLSelect(ByRef BDados As BancoDeDados) As Integer Implements ICidadeDAL._consultarIdentificador
        Dim sql As String = CidadeDALSQLPostGreSql._consultarSQLSelectIdentificador()

        Dim comando As New Npgsql.NpgsqlCommand(sql, BDados.Conexao)

        Try
            Return CType(comando.ExecuteScalar(), Integer)
        Catch exc As DataException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar of the checksum query for one city, mapping DBNull to 0.
    ''' </summary>
    Private Function _obterNoCheckSumSQLSelect(ByRef BDados As BancoDeDados, ByRef CdCidade As Int32) As Integer Implements ICidadeDAL._obterNoCheckSum
        Dim sql As String = CidadeDALSQL._obterNoCheckSumSQLSelect(CdCidade)

        Dim comando As New Npgsql.NpgsqlCommand(sql, BDados.Conexao)
        If CdCidade <> 0 Then
            With comando
                .Parameters.Add("@CdCidade", SqlDbType.Int)
                .Parameters("@CdCidade").Value = CdCidade
            End With

        End If

        Try
            ' The scalar query runs once for the DBNull test and again to read the value, so each
            ' call executes it twice. When no row matches, ExecuteScalar returns Nothing, which is
            ' not DBNull, and CType turns Nothing into 0, so that case also yields 0.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return CType(comando.ExecuteScalar, Integer)
            End If
        Catch exc As DataException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the city in CidadeBO. Only its code is bound, and 0
    ''' maps to NULL as in the insert.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAFSQLUpdate(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO) Implements ICidadeDAL._atualizarCheckSumDeRegistroPAF

        Dim ComandoSql As Npgsql.NpgsqlCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With CidadeBO

            If .CdCidade <> Nothing Then
                ComandoSql.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                ComandoSql.Parameters("@Cd_Cidade").Value = Convert.DBNull
            End If

        End With


        Try
            ComandoSql.ExecuteNonQuery()
        Catch exc As DataException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update; its command carries no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAFSQLUpdate(ByRef BDados As BancoDeDados) Implements ICidadeDAL._atualizarCheckSumDeTabelaPAF
        Dim ComandoSql As Npgsql.NpgsqlCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            ComandoSql.ExecuteNonQuery()
        Catch exc As DataException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(ComandoSql, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports the table as valid only when the validation scalar equals 0; for example, a scalar
    ''' of 3 leaves valido False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAFSQLFunction(ByRef BDados As BancoDeDados) As Boolean Implements ICidadeDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = CidadeDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim comando As New Npgsql.NpgsqlCommand(sql, BDados.Conexao)
        Dim valido As Boolean = False

        Try
            If comando.ExecuteScalar = 0 Then
                valido = True
            End If
            Return valido
        Catch exc As DataException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAFSQLFunction(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO) As Boolean Implements ICidadeDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = CidadeDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim comando As New Npgsql.NpgsqlCommand(sql, BDados.Conexao)
        ' valido starts as False by default, so only a scalar of zero turns it True.
        Dim valido As Boolean
        comando.Parameters.Add("@Cd_Cidade", NpgsqlTypes.NpgsqlDbType.Double, 10, "Cd_Cidade")
        With CidadeBO
            If .CdCidade <> Nothing Then
                comando.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
            End If
        End With

        Try
            If comando.ExecuteScalar = 0 Then
                valido = True
            End If
            Return valido
        Catch exc As DataException
            Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a new insert command with all seven parameters declared but with no values; each
    ''' carries a size and a source column name. The caller assigns every value before executing.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.IDbConnection) As System.Data.IDbCommand

        Dim sql = CidadeDALSQL._consultarSQLInsert()


        Dim comando As New Npgsql.NpgsqlCommand(sql, conexao)

        With comando.Parameters

            ' These names are the keys that _incluirSQLInsert looks up, so renaming one needs the
            ' matching change there, or the lookup by name throws.
            .Add("@Cd_Cidade", NpgsqlTypes.NpgsqlDbType.Double, 10, "Cd_Cidade")
            .Add("@Cd_CidadeIBGE", NpgsqlTypes.NpgsqlDbType.Double, 10, "Cd_CidadeIBGE")
            .Add("@Cd_EpFinal", NpgsqlTypes.NpgsqlDbType.Varchar, 9, "Cd_EpFinal")
            .Add("@Cd_EpInicial", NpgsqlTypes.NpgsqlDbType.Varchar, 9, "Cd_EpInicial")
            .Add("@Cd_UF", NpgsqlTypes.NpgsqlDbType.Double, 10, "Cd_UF")
            .Add("@Ic_Sincronizado", NpgsqlTypes.NpgsqlDbType.Boolean, 6, "Ic_Sincronizado")
            .Add("@Nm_Cidade", NpgsqlTypes.NpgsqlDbType.Varchar, 40, "Nm_Cidade")

        End With

        Return comando
    End Function
    ''' <summary>
    ''' Same parameter set as the insert builder, paired with the update SQL. _alterarSQLUpdate
    ''' binds all seven names, so the two lists have to stay identical.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.IDbConnection) As System.Data.IDbCommand

        Dim sql = CidadeDALSQL._consultarSQLUpdate()


        Dim comando As New Npgsql.NpgsqlCommand(sql, conexao)

        With comando.Parameters

            .Add("@Cd_Cidade", NpgsqlTypes.NpgsqlDbType.Double, 10, "Cd_Cidade")
            .Add("@Cd_CidadeIBGE", NpgsqlTypes.NpgsqlDbType.Double, 10, "Cd_CidadeIBGE")
            .Add("@Cd_EpFinal", NpgsqlTypes.NpgsqlDbType.Varchar, 9, "Cd_EpFinal")
            .Add("@Cd_EpInicial", NpgsqlTypes.NpgsqlDbType.Varchar, 9, "Cd_EpInicial")
            .Add("@Cd_UF", NpgsqlTypes.NpgsqlDbType.Double, 10, "Cd_UF")
            .Add("@Ic_Sincronizado", NpgsqlTypes.NpgsqlDbType.Boolean, 6, "Ic_Sincronizado")
            .Add("@Nm_Cidade", NpgsqlTypes.NpgsqlDbType.Varchar, 40, "Nm_Cidade")

        End With

        Return comando
    End Function
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.IDbConnection, ByRef CdCidade As Int32) As System.Data.IDbCommand

        Dim sql As String = CidadeDALSQL._consultarSQLDelete()

        Dim comando As New Npgsql.NpgsqlCommand(sql, conexao)

        With comando.Parameters

            .Add("@Cd_Cidade", NpgsqlTypes.NpgsqlDbType.Double, 10, "Cd_Cidade")

        End With

        Return comando
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.IDbConnection) As System.Data.IDbCommand

        Dim sql As String = CidadeDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim comando As New Npgsql.NpgsqlCommand(sql, conexao)

        With comando.Parameters

            .Add("@Cd_Cidade", NpgsqlTypes.NpgsqlDbType.Double, 10, "Cd_Cidade")
        End With

        Return comando
    End Function

    ''' <summary>
    ''' Wraps the table checksum update SQL in a command with no parameters, ready to execute as it
    ''' is.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.IDbConnection) As System.Data.IDbCommand

        Dim sql As String = CidadeDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim comando As New Npgsql.NpgsqlCommand(sql, conexao)

        Return comando
    End Function


End Class
