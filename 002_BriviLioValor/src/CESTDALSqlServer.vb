' Reads and writes CEST records in SQL Server through the open connection held by a BancoDeDados.
' Each method gets its SQL text from CESTDALSQL, binds parameters and runs the command, returning
' a reader, a value derived from a scalar, or nothing. Insert, update, delete and the per-record
' checksum update take their command from a private builder in this class, which declares typed
' parameters for the caller to fill. Every SqlException is wrapped in an ExecuteSqlException whose
' message ParaString.MergeSqlEParametro builds from the command and the error. Readers from
' _consultar and _obter are returned still open on the shared connection.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor


Public Class CESTDALSqlServer
    Implements ICESTDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCEST As String = "", Optional ByVal DsCEST As String = "") As DbDataReader _
                                                                         Implements ICESTDAL._consultar
        Dim sql As String = CESTDALSQL._consultarSQLSelect(CdCEST, DsCEST)

        Dim comando As New SqlCommand(sql,
                                      BDados.Conexao)

        If CdCEST.Trim <> "" Then
            With comando
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        If DsCEST.Trim <> "" Then
            With comando
                .Parameters.Add("@DsCEST", SqlDbType.VarChar)
                .Parameters("@DsCEST").Value = DsCEST
            End With
        End If

        Try
            ' The reader stays open on BDados.Conexao, so the caller owns it and must close it.
            Return comando.ExecuteReader()
        Catch nex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, nex), nex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados,
                             ByRef CdCEST As String) As DbDataReader _
                             Implements ICESTDAL._obter

        Dim sql As String = CESTDALSQL._obterSQLSelect(CdCEST)

        Dim comando As New SqlCommand(sql,
                                      BDados.Conexao)

        If CdCEST.Trim <> "" Then
            With comando
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        Try
            Return comando.ExecuteReader()
        Catch nex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, nex), nex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the builder's three parameters from the CESTBO and runs the insert. In VB a Nothing
    ''' string compares equal to String.Empty, so both an empty and a Nothing CdCEST are sent as
    ''' NULL. DsCEST becomes NULL only when it is Nothing; an empty description is sent as "".
    ''' Ic_Sincronizado becomes NULL only when the property holds DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CESTBO As CESTBO) Implements ICESTDAL._incluir

        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With CESTBO
            If .CdCEST <> String.Empty Then
                comando.Parameters("@Cd_CEST").Value = .CdCEST
            Else
                comando.Parameters("@Cd_CEST").Value = Convert.DBNull
            End If

            If Not .DsCEST Is Nothing Then
                comando.Parameters("@Ds_CEST").Value = .DsCEST
            Else
                comando.Parameters("@Ds_CEST").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        Try
            comando.ExecuteNonQuery()
        Catch nex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, nex), nex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Binds values exactly as _incluir does. Which row is changed, and which columns are set, is
    ''' decided by the SQL text from CESTDALSQL._consultarSQLUpdate.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CESTBO As CESTBO) Implements ICESTDAL._alterar

        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With CESTBO
            If .CdCEST <> String.Empty Then
                comando.Parameters("@Cd_CEST").Value = .CdCEST
            Else
                comando.Parameters("@Cd_CEST").Value = Convert.DBNull
            End If

            If Not .DsCEST Is Nothing Then
                comando.Parameters("@Ds_CEST").Value = .DsCEST
            Else
                comando.Parameters("@Ds_CEST").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        Try
            comando.ExecuteNonQuery()
        Catch nex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, nex), nex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCEST As String) Implements ICESTDAL._excluir

        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCEST)

        comando.Parameters("@Cd_CEST").Value = CdCEST

        Try
            comando.ExecuteNonQuery()
        Catch nex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, nex), nex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row, or Nothing when there is no row.
    ''' Because Nothing &lt;&gt; String.Empty is False in VB, both "no row" and an empty string give
    ''' False; any other text gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados,
                             ByRef CdCEST As String) As Boolean _
                             Implements ICESTDAL._existe

        Dim sql As String = CESTDALSQL._existeSQLSelect(CdCEST)

        Dim comando As New SqlCommand(sql,
                                      BDados.Conexao)

        If CdCEST.Trim <> "" Then
            With comando
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        Dim obj As String

        Try
            obj = CType(comando.ExecuteScalar, String)

            If obj <> String.Empty Then Return True

            Return False

        Catch nex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, nex), nex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes no parameters and converts the query's single scalar result to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICESTDAL._consultarIdentificador

        Dim sql As String = CESTDALSQL._consultarSQLSelectIdentificador()

        Dim comando As SqlCommand = New SqlCommand(sql, BDados.Conexao)

        Try
            Return CType(comando.ExecuteScalar(), Integer)
        Catch nex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, nex), nex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                      ByRef CdCEST As String) As Integer _
                                      Implements ICESTDAL._obterNoCheckSum
        'Essa rotina busca o último NoCheckSum com base na entrada do CdCEST.
        'Caso o NoCheckSum retornado seja zero, é, porque nunca o registro referente ao código digitado foi sincronizado com o SII 
        Dim sql As String = CESTDALSQL._obterNoCheckSumSQLSelect(CdCEST)

        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If CdCEST.Trim <> "" Then
            With comando
                .Parameters.Add("@CdCEST", SqlDbType.VarChar)
                .Parameters("@CdCEST").Value = CdCEST
            End With
        End If

        ' The result is 0 when the scalar is DBNull, which is the "never synchronized" case
        ' described above. Otherwise the command is executed a second time and that result is
        ' converted with CInt. If no row comes back, ExecuteScalar yields Nothing, which is not
        ' DBNull, and CInt(Nothing) is 0, so that case also returns 0.
        Try
            Dim resultado As Integer
            If IsDBNull(comando.ExecuteScalar()) Then
                resultado = 0
            Else
                resultado = CInt(comando.ExecuteScalar())
            End If

            Return resultado

        Catch nex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, nex), nex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Only the record key is bound; an empty or Nothing CdCEST is sent as NULL. What checksum is
    ''' written is decided by the SQL from _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CESTBO As CESTBO) Implements ICESTDAL._atualizarCheckSumDeRegistroPAF

        Dim comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With CESTBO
            If .CdCEST <> String.Empty Then
                comando.Parameters("@Cd_CEST").Value = .CdCEST
            Else
                comando.Parameters("@Cd_CEST").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()
        Catch nex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, nex), nex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Table-wide update with no parameters; the builder supplies the SQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICESTDAL._atualizarCheckSumDeTabelaPAF

        Dim comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch nex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, nex), nex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICESTDAL._validarCheckSumDeTabelaPAF

        Dim sql As String = CESTDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(sql,
                                      BDados.Conexao)

        Dim resultado As Boolean = False

        Try
            ' The scalar is compared late-bound with 0. A result of exactly zero means the table
            ' checksum is valid; any other value leaves resultado False.
            If comando.ExecuteScalar = 0 Then resultado = True

            Return resultado

        Catch nex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, nex), nex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CESTBO As CESTBO) As Boolean Implements ICESTDAL._validarCheckSumDeRegistroPAF

        ' resultado starts as False, so only a scalar equal to 0 turns it True.
        Dim sql As String = CESTDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(sql,
                                      BDados.Conexao)
        Dim resultado As Boolean

        With CESTBO
            ' @Cd_CEST is added only when CdCEST is non-empty. The SQL must not require it when no
            ' code is given, or execution raises a SqlException.
            If .CdCEST <> String.Empty Then
                comando.Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
                comando.Parameters("@Cd_CEST").Value = .CdCEST
            End If
        End With

        Try
            If comando.ExecuteScalar = 0 Then resultado = True

            Return resultado

        Catch nex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, nex), nex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with parameters declared but not yet valued. Cd_CEST is a varchar
    ''' of size 7 and Ds_CEST a varchar of size 300. _incluir looks these parameters up by name, so
    ''' the names here must match the ones it uses.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = CESTDALSQL._consultarSQLInsert()

        Dim comando As New SqlCommand(sql, conexao)

        With comando
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
            .Parameters.Add("@Ds_CEST", SqlDbType.VarChar, 300, "Ds_CEST")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        Return comando
    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert builder, with the same names and sizes,
    ''' because _alterar fills them with identical code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = CESTDALSQL._consultarSQLUpdate()

        Dim comando As New SqlCommand(sql, conexao)

        With comando
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
            .Parameters.Add("@Ds_CEST", SqlDbType.VarChar, 300, "Ds_CEST")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        Return comando
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdCEST As String) As DbCommand

        Dim sql As String = CESTDALSQL._consultarSQLDelete()

        Dim comando As New SqlCommand(sql, conexao)

        With comando
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
        End With

        Return comando

    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = CESTDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim comando As New SqlCommand(sql, conexao)

        With comando
            .Parameters.Add("@Cd_CEST", SqlDbType.VarChar, 7, "Cd_CEST")
        End With

        Return comando
    End Function

    ''' <summary>
    ''' Returns the table-checksum update command with no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = CESTDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(sql, conexao)

        Return comando
    End Function

End Class
