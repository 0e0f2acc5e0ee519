' Implements the CEP data-access contract against SQL Server: each interface method takes the SQL
' text from CEPDALSQL, attaches typed parameters to a SqlCommand on the caller's BancoDeDados
' connection, and executes it. Reads return an open DbDataReader or a scalar; writes run
' ExecuteNonQuery. The insert, update and delete commands come from private builders that declare
' every parameter up front, and the calling method then fills the values in. Every SqlException is
' rethrown as ExecuteSqlException, with text built from the failing command and the original error
' kept as the inner exception.
Imports System.Data.SqlClient

Public Class CEPDALSqlServer
    Implements ICEPDAL

#Region "METODOS PUBLICOS - CRIADOS PARA IMPLEMENTAR INTERFACE (Obrigatório)"
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBairro As Integer = 0, Optional ByVal CdCidade As Integer = 0, Optional ByVal CdEp As String = "", Optional ByVal CdTipoLogradouro As Integer = 0, Optional ByVal NmLogradouro As String = "") As Data.Common.DbDataReader Implements ICEPDAL._consultar
        Dim cmdSQL As String
        cmdSQL = CEPDALSQL._consultarSQLSelect(CdBairro, CdCidade, CdEp, CdTipoLogradouro, NmLogradouro)
        Dim comando As New System.Data.SqlClient.SqlCommand(cmdSQL, BDados.Conexao)
        If CdBairro <> 0 Then
            With comando
                .Parameters.Add("@CdBairro", System.Data.SqlDbType.Int)
                .Parameters("@CdBairro").Value = CdBairro
            End With
        End If
        If CdCidade <> 0 Then
            With comando
                .Parameters.Add("@CdCidade", System.Data.SqlDbType.Int)
                .Parameters("@CdCidade").Value = CdCidade
            End With
        End If
        ' Trim is used only for the test; the untrimmed value is what gets sent.
        If CdEp.Trim <> "" Then
            With comando
                .Parameters.Add("@CdEp", System.Data.SqlDbType.VarChar)
                .Parameters("@CdEp").Value = CdEp
            End With
        End If
        If CdTipoLogradouro <> 0 Then
            With comando
                .Parameters.Add("@CdTipoLogradouro", System.Data.SqlDbType.Int)
                .Parameters("@CdTipoLogradouro").Value = CdTipoLogradouro
            End With
        End If
        If NmLogradouro.Trim <> "" Then
            With comando
                .Parameters.Add("@NmLogradouro", System.Data.SqlDbType.VarChar)
                .Parameters("@NmLogradouro").Value = NmLogradouro
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As Data.SqlClient.SqlException
            ' Wrapping adds the command context to the error, so a failed query can be traced to
            ' the SQL and values that caused it.
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdEp As String) As Data.Common.DbDataReader Implements ICEPDAL._obter
        Dim cmdSQL As String = CEPDALSQL._obterSQLSelect(CdEp)
        Dim comando As New System.Data.SqlClient.SqlCommand(cmdSQL, BDados.Conexao)
        If CdEp.Trim <> "" Then
            With comando
                .Parameters.Add("@CdEp", System.Data.SqlDbType.VarChar)
                .Parameters("@CdEp").Value = CdEp
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the parameters created by _consultarComandoIncluir, mapping "no value" to DBNull. A
    ''' zero code becomes NULL, so zero can never be stored in those columns.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CEPBO As CEPBO) Implements ICEPDAL._incluir
        Dim comando As Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With CEPBO
            If .CdBairro <> 0 Then
                comando.Parameters("@Cd_Bairro").Value = .CdBairro
            Else
                comando.Parameters("@Cd_Bairro").Value = Convert.DBNull
            End If
            If .CdCidade <> 0 Then
                comando.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
            End If
            ' In VB a Nothing string compares equal to String.Empty, so both Nothing and "" are
            ' stored as NULL here.
            If .CdEp <> String.Empty Then
                comando.Parameters("@Cd_Ep").Value = .CdEp
            Else
                comando.Parameters("@Cd_Ep").Value = Convert.DBNull
            End If
            If .CdTipoLogradouro <> 0 Then
                comando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
            Else
                comando.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
            End If
            ' Only an actual DBNull.Value in the property is sent as NULL; any other value is
            ' passed through as is.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' Unlike the CdEp check, this tests only for Nothing, so an empty street name is
            ' stored as an empty string rather than NULL.
            If .NmLogradouro IsNot Nothing Then
                comando.Parameters("@Nm_Logradouro").Value = .NmLogradouro
            Else
                comando.Parameters("@Nm_Logradouro").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBDFezAtualizacao) Then
                comando.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                comando.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same value mapping as _incluir, applied to the update command. All seven parameters are
    ''' always supplied, so the update SQL must use the same underscore names.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CEPBO As CEPBO) Implements ICEPDAL._alterar
        Dim comando As Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With CEPBO
            If .CdBairro <> 0 Then
                comando.Parameters("@Cd_Bairro").Value = .CdBairro
            Else
                comando.Parameters("@Cd_Bairro").Value = Convert.DBNull
            End If
            If .CdCidade <> 0 Then
                comando.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
            End If
            If .CdEp <> String.Empty Then
                comando.Parameters("@Cd_Ep").Value = .CdEp
            Else
                comando.Parameters("@Cd_Ep").Value = Convert.DBNull
            End If
            If .CdTipoLogradouro <> 0 Then
                comando.Parameters("@Cd_TipoLogradouro").Value = .CdTipoLogradouro
            Else
                comando.Parameters("@Cd_TipoLogradouro").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmLogradouro IsNot Nothing Then
                comando.Parameters("@Nm_Logradouro").Value = .NmLogradouro
            Else
                comando.Parameters("@Nm_Logradouro").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoBDFezAtualizacao) Then
                comando.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                comando.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The code is sent exactly as given: an empty string stays an empty string, not NULL as in
    ''' _incluir.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdEp As String) Implements ICEPDAL._excluir
        Dim comando As Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdEp)
        comando.Parameters("@Cd_Ep").Value = CdEp
        Try
            comando.ExecuteNonQuery()
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Interprets the scalar result. DBNull counts as found, and a non-empty value counts as found.
    ''' No row makes ExecuteScalar return Nothing, and Nothing &lt;&gt; String.Empty is False in VB,
    ''' so the method returns False.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdEp As String) As Boolean Implements ICEPDAL._existe
        Dim cmdSQL As String
        cmdSQL = CEPDALSQL._existeSQLSelect(CdEp)
        Dim comando As New System.Data.SqlClient.SqlCommand(cmdSQL, BDados.Conexao)
        Dim vleRes As String
        If CdEp.Trim <> "" Then
            With comando
                .Parameters.Add("@CdEp", System.Data.SqlDbType.VarChar)
                .Parameters("@CdEp").Value = CdEp
            End With
        End If
        Try
            Dim vleObj As Object = comando.ExecuteScalar
            If IsDBNull(vleObj) Then Return True
            ' An implicit conversion to String, so a numeric scalar such as 5 becomes "5" and
            ' yields True.
            vleRes = vleObj
            If vleRes <> String.Empty Then Return True
            Return False
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The scalar is converted implicitly to Integer on return.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICEPDAL._consultarIdentificador
        Dim cmdSelect As String = CEPDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlClient.SqlCommand(cmdSelect, BDados.Conexao)
        Try
            Return comando.ExecuteScalar
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' A NULL checksum is reported as 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdEp As String) As Integer Implements ICEPDAL._obterNoCheckSum
        Dim cmdSQL As String
        cmdSQL = CEPDALSQL._obterNoCheckSumSQLSelect(CdEp)
        Dim comando As New System.Data.SqlClient.SqlCommand(cmdSQL, BDados.Conexao)
        If CdEp.Trim <> "" Then
            With comando
                .Parameters.Add("@CdEp", System.Data.SqlDbType.VarChar)
                .Parameters("@CdEp").Value = CdEp
            End With
        End If
        Try
            ' The query runs once for the NULL test and again for the returned value, so the
            ' result comes from the second execution. No row yields Nothing rather than DBNull,
            ' which takes the Else branch.
            If IsDBNull(comando.ExecuteScalar()) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Valor.Comum.Conversor.ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "METODOS PRIVADOS"
    ''' <summary>
    ''' Declares the seven insert parameters with types and sizes but no values; _incluir must set
    ''' every one before executing. For the VarChar parameters, Size limits the value sent to 9
    ''' characters for Cd_Ep and 100 for Nm_Logradouro. For Int and Bit the size has no effect. The
    ''' source-column argument matters only if the command is used with a data adapter.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim cmdSql As String = CEPDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(cmdSql, conexao)
        comando.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
        comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        comando.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
        comando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
        comando.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        Return comando
    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert builder, because _alterar fills them
    ''' identically. A new or renamed column has to be added in both builders and in both fill
    ''' methods.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim cmdSql As String = CEPDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(cmdSql, conexao)
        comando.Parameters.Add("@Cd_Bairro", SqlDbType.Int, 10, "Cd_Bairro")
        comando.Parameters.Add("@Cd_Cidade", SqlDbType.Int, 10, "Cd_Cidade")
        comando.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
        comando.Parameters.Add("@Cd_TipoLogradouro", SqlDbType.Int, 10, "Cd_TipoLogradouro")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_Logradouro", SqlDbType.VarChar, 100, "Nm_Logradouro")
        comando.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
        Return comando
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdEp As String) As Data.Common.DbCommand
        Dim cmdSql As String = CEPDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(cmdSql, conexao)
        comando.Parameters.Add("@Cd_Ep", SqlDbType.VarChar, 9, "Cd_Ep")
        Return comando
    End Function
#End Region

End Class
