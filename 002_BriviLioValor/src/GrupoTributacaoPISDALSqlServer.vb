' Runs SQL Server commands for PIS tax-group records, covering lookup, existence checks, insert,
' update, delete and row-level and table-level checksum upkeep, behind IGrupoTributacaoPISDAL.
' Each method takes its SQL text from GrupoTributacaoPISDALSQL, builds a SqlCommand on the
' connection held by BancoDeDados, binds typed parameters and executes it. Write commands get
' their parameter collections from the private factory methods, and the calling method then fills
' the values from a GrupoTributacaoPISBO. Every SqlException is rethrown as ExecuteSqlException
' carrying the merged command text and parameters. BDados.Conexao must already be open before any
' call, since ExecuteReader, ExecuteScalar and ExecuteNonQuery all need an open connection.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The class has no fields, so every call builds a fresh command and no state carries over between
''' calls. Each interface member is implemented as a Private method, so callers can reach it only
''' through an IGrupoTributacaoPISDAL reference.
''' </summary>
Public Class GrupoTributacaoPISDALSqlServer
    Implements IGrupoTributacaoPISDAL

#Region "Métodos Públicos"


    ''' <summary>
    ''' Returns an open reader over the SELECT that GrupoTributacaoPISDALSQL builds for the given
    ''' code. The optional code defaults to 0, because Nothing for an Int32 is 0, and 0 is treated
    ''' as "no code given".
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoTributacaoPIS As Int32 = Nothing) As System.Data.Common.DbDataReader Implements IGrupoTributacaoPISDAL._consultar

        Dim sql As String = GrupoTributacaoPISDALSQL._consultarSQLSelect(CdGrupoTributacaoPIS)
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        ' An Int32 compared with Nothing is compared with 0, so the parameter is bound only for
        ' non-zero codes. For a code of 0, the SQL text from _consultarSQLSelect must not
        ' reference @CdGrupoTributacaoPIS, or SQL Server rejects the undeclared variable.
        If CdGrupoTributacaoPIS <> Nothing Then
            With comando
                .Parameters.Add("@CdGrupoTributacaoPIS", SqlDbType.Int)
                .Parameters.Item("@CdGrupoTributacaoPIS").Value = CdGrupoTributacaoPIS
            End With
        End If

        Try
            ' The reader is handed to the caller, who must close it. While it is open, the same
            ' connection cannot run another command unless multiple active result sets are
            ' enabled.
            Return comando.ExecuteReader
        Catch ex As SqlException
            ' The SqlException stays as the inner exception. The message combines the command and
            ' its parameter values through ParaString.MergeSqlEParametro so the failing statement
            ' can be seen.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Works like _consultar, but the code is required and the SQL comes from _obterSQLSelect. A
    ''' code of 0 still leaves the parameter unbound.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoTributacaoPIS As Int32) As System.Data.Common.DbDataReader Implements IGrupoTributacaoPISDAL._obter

        Dim sql As String = GrupoTributacaoPISDALSQL._obterSQLSelect(CdGrupoTributacaoPIS)
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If CdGrupoTributacaoPIS <> Nothing Then
            With comando
                .Parameters.Add("@CdGrupoTributacaoPIS", SqlDbType.Int)
                .Parameters.Item("@CdGrupoTributacaoPIS").Value = CdGrupoTributacaoPIS
            End With
        End If

        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Inserts one record. The parameters are declared by _consultarComandoIncluir and must exist
    ''' under these exact underscore names, or Parameters.Item throws before anything runs.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoTributacaoPISBO As GrupoTributacaoPISBO) Implements IGrupoTributacaoPISDAL._incluir

        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)
        With GrupoTributacaoPISBO
            ' An identifier of 0 is sent as NULL, not as 0. Whether that is accepted depends on
            ' the insert SQL and the table.
            If .CdGrupoTributacaoPIS <> Nothing Then
                cmd.Parameters.Item("@Cd_GrupoTributacaoPIS").Value = .CdGrupoTributacaoPIS
            Else
                cmd.Parameters.Item("@Cd_GrupoTributacaoPIS").Value = Convert.DBNull
            End If
            ' IsDBNull is true only when the property holds DBNull.Value, so any other value,
            ' including 0 or False, is sent as it is.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' A Nothing name becomes NULL, while an empty string is sent as an empty string.
            If .NmGrupoTributacaoPIS IsNot Nothing Then
                cmd.Parameters.Item("@Nm_GrupoTributacaoPIS").Value = .NmGrupoTributacaoPIS
            Else
                cmd.Parameters.Item("@Nm_GrupoTributacaoPIS").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoCstEntrada) Then
                cmd.Parameters.Item("@No_CstEntrada").Value = .NoCstEntrada
            Else
                cmd.Parameters.Item("@No_CstEntrada").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoCstSaida) Then
                cmd.Parameters.Item("@No_CstSaida").Value = .NoCstSaida
            Else
                cmd.Parameters.Item("@No_CstSaida").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNaturezaReceita) Then
                cmd.Parameters.Item("@No_NaturezaReceita").Value = .NoNaturezaReceita
            Else
                cmd.Parameters.Item("@No_NaturezaReceita").Value = Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors _incluir field by field, but uses the UPDATE command from
    ''' _consultarComandoAtualizar. Any column added to one of the two methods has to be added to
    ''' the other and to its command factory.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoTributacaoPISBO As GrupoTributacaoPISBO) Implements IGrupoTributacaoPISDAL._alterar

        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoAtualizar(BDados.Conexao)
        With GrupoTributacaoPISBO
            If .CdGrupoTributacaoPIS <> Nothing Then
                cmd.Parameters.Item("@Cd_GrupoTributacaoPIS").Value = .CdGrupoTributacaoPIS
            Else
                cmd.Parameters.Item("@Cd_GrupoTributacaoPIS").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmGrupoTributacaoPIS IsNot Nothing Then
                cmd.Parameters.Item("@Nm_GrupoTributacaoPIS").Value = .NmGrupoTributacaoPIS
            Else
                cmd.Parameters.Item("@Nm_GrupoTributacaoPIS").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoCstEntrada) Then
                cmd.Parameters.Item("@No_CstEntrada").Value = .NoCstEntrada
            Else
                cmd.Parameters.Item("@No_CstEntrada").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoCstSaida) Then
                cmd.Parameters.Item("@No_CstSaida").Value = .NoCstSaida
            Else
                cmd.Parameters.Item("@No_CstSaida").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoNaturezaReceita) Then
                cmd.Parameters.Item("@No_NaturezaReceita").Value = .NoNaturezaReceita
            Else
                cmd.Parameters.Item("@No_NaturezaReceita").Value = Convert.DBNull
            End If
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other methods, this one binds the code without a zero check, so a code of 0 is
    ''' sent as 0 rather than as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoTributacaoPIS As Integer) Implements IGrupoTributacaoPISDAL._excluir

        Dim cmd As System.Data.Common.DbCommand
        cmd = _consultarComandoExcluir(BDados.Conexao, CdGrupoTributacaoPIS)
        With cmd
            .Parameters.Item("@Cd_GrupoTributacaoPIS").Value = CdGrupoTributacaoPIS
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Runs the existence query and reads the first column of the first row as a String. If no row
    ''' comes back, ExecuteScalar yields Nothing, which Visual Basic string comparison treats as
    ''' equal to String.Empty, so the result is False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoTributacaoPIS As Integer) As Boolean Implements IGrupoTributacaoPISDAL._existe

        Dim sql As String = GrupoTributacaoPISDALSQL._existeSQLSelect(CdGrupoTributacaoPIS)
        Dim comando As New SqlCommand(sql, BDados.Conexao)
        Dim resultado As String

        If CdGrupoTributacaoPIS <> Nothing Then
            With comando
                .Parameters.Add("@CdGrupoTributacaoPIS", SqlDbType.Int)
                .Parameters.Item("@CdGrupoTributacaoPIS").Value = CdGrupoTributacaoPIS
            End With
        End If

        Try
            resultado = comando.ExecuteScalar
            If resultado <> String.Empty Then Return True
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Converts the single scalar returned by _consultarSQLSelectIdentificador to Int32. It binds
    ''' no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IGrupoTributacaoPISDAL._consultarIdentificador


        Dim sql As String = GrupoTributacaoPISDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        Try
            Return CType(comando.ExecuteScalar, Int32)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoTributacaoPIS As Integer) As Integer Implements IGrupoTributacaoPISDAL._obterNoCheckSum

        Dim sql As String = GrupoTributacaoPISDALSQL._obterNoCheckSumSQLSelect(CdGrupoTributacaoPIS)
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If CdGrupoTributacaoPIS <> Nothing Then
            With comando
                .Parameters.Add("@CdGrupoTributacaoPIS", SqlDbType.Int)
                .Parameters.Item("@CdGrupoTributacaoPIS").Value = CdGrupoTributacaoPIS
            End With
        End If

        Try
            ' A NULL checksum gives 0. Otherwise the query runs again and its scalar is converted
            ' to Int32. If no row comes back, CType(Nothing, Int32) also gives 0, so a missing
            ' record and a NULL checksum cannot be told apart.
            If IsDBNull(comando.ExecuteScalar) Then Return 0
            Return CType(comando.ExecuteScalar, Int32)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the stored checksum of one record, identified only by its code. A code of 0 is
    ''' sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoTributacaoPISBO As GrupoTributacaoPISBO) Implements IGrupoTributacaoPISDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As System.Data.Common.DbCommand
        cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With GrupoTributacaoPISBO
            If .CdGrupoTributacaoPIS <> Nothing Then
                cmd.Parameters.Item("@Cd_GrupoTributacaoPIS").Value = .CdGrupoTributacaoPIS
            Else
                cmd.Parameters.Item("@Cd_GrupoTributacaoPIS").Value = Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Recomputes the table-level checksum with a parameterless command. Its SQL comes from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IGrupoTributacaoPISDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As System.Data.Common.DbCommand
        cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IGrupoTributacaoPISDAL._validarCheckSumDeTabelaPAF

        Dim sql As String = GrupoTributacaoPISDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(sql, BDados.Conexao)
        Dim Ok As Boolean = False

        Try
            ' The validation query returns 0 when the checksum matches, so only a scalar equal to
            ' zero gives True and any other value gives False.
            If comando.ExecuteScalar = 0 Then Ok = True
            Return Ok
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoTributacaoPISBO As GrupoTributacaoPISBO) As Boolean Implements IGrupoTributacaoPISDAL._validarCheckSumDeRegistroPAF

        Dim sql As String = GrupoTributacaoPISDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(sql, BDados.Conexao)
        Dim Ok As Boolean

        ' The source-column argument only matters to a DataAdapter; here the value is set directly
        ' on the next lines.
        comando.Parameters.Add("@Cd_GrupoTributacaoPIS", SqlDbType.Int, 10, "Cd_GrupoTributacaoPIS")
        With GrupoTributacaoPISBO
            If .CdGrupoTributacaoPIS <> Nothing Then
                comando.Parameters.Item("@Cd_GrupoTributacaoPIS").Value = .CdGrupoTributacaoPIS
            Else
                comando.Parameters.Item("@Cd_GrupoTributacaoPIS").Value = Convert.DBNull
            End If
        End With

        Try
            If comando.ExecuteScalar = 0 Then Ok = True
            Return Ok
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Métodos Privados"
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = GrupoTributacaoPISDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_GrupoTributacaoPIS", SqlDbType.Int, 10, "Cd_GrupoTributacaoPIS")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' With Size set to 100, a longer name is cut before it is sent, so a 120-character name is
        ' stored as its first 100 characters.
        comando.Parameters.Add("@Nm_GrupoTributacaoPIS", SqlDbType.VarChar, 100, "Nm_GrupoTributacaoPIS")
        comando.Parameters.Add("@No_CstEntrada", SqlDbType.Int, 10, "No_CstEntrada")
        comando.Parameters.Add("@No_CstSaida", SqlDbType.Int, 10, "No_CstSaida")
        comando.Parameters.Add("@No_NaturezaReceita", SqlDbType.Int, 10, "No_NaturezaReceita")

        Return comando

    End Function

    ''' <summary>
    ''' Declares the same six parameters as the insert command, because _alterar fills them in the
    ''' same way.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = GrupoTributacaoPISDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_GrupoTributacaoPIS", SqlDbType.Int, 10, "Cd_GrupoTributacaoPIS")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_GrupoTributacaoPIS", SqlDbType.VarChar, 100, "Nm_GrupoTributacaoPIS")
        comando.Parameters.Add("@No_CstEntrada", SqlDbType.Int, 10, "No_CstEntrada")
        comando.Parameters.Add("@No_CstSaida", SqlDbType.Int, 10, "No_CstSaida")
        comando.Parameters.Add("@No_NaturezaReceita", SqlDbType.Int, 10, "No_NaturezaReceita")

        Return comando

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdGrupoTributacaoPIS As Integer) As System.Data.Common.DbCommand

        Dim sql As String = GrupoTributacaoPISDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_GrupoTributacaoPIS", SqlDbType.Int, 10, "Cd_GrupoTributacaoPIS")
        Return comando

    End Function

    ''' <summary>
    ''' Declares the single key parameter for the per-record checksum update, which
    ''' _atualizarCheckSumDeRegistroPAF then fills in.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = GrupoTributacaoPISDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(sql, conexao)
        comando.Parameters.Add("@Cd_GrupoTributacaoPIS", SqlDbType.Int, 10, "Cd_GrupoTributacaoPIS")
        Return comando

    End Function

    ''' <summary>
    ''' Needs no parameters, because the table-wide checksum statement works on the whole table.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = GrupoTributacaoPISDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(sql, conexao)
        Return comando

    End Function

#End Region

End Class
