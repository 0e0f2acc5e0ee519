' Provides the SQL Server data access for city records. Each method builds an SqlCommand on the
' connection held by BancoDeDados, using SQL text from CidadeDALSQL, binds its parameters and runs
' it. Any SqlException is wrapped in ExecuteSqlException, together with the text that
' MergeSqlEParametro builds from the command. The query methods return the open data reader
' without closing it, so the caller must read and close it. Insert and update share one set of
' eight parameters, declared by the helper functions at the end; the mapping from CidadeBO is
' repeated in _incluir and _alterar, and both must change together.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class CidadeDALSqlServer
    Implements ICidadeDAL

#Region " Implementação do DAL "

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCidade As Integer = 0, Optional ByVal NmCidade As String = "") As System.Data.Common.DbDataReader Implements ICidadeDAL._consultar

        Dim sql As String = CidadeDALSQL._consultarSQLSelect(CdCidade, NmCidade)

        Dim comando As New SqlCommand(sql, BDados.Conexao)

        ' Bind @CdCidade only when a code is given, under the same rule the SQL builder received,
        ' so the declared parameters match the placeholders in the text.
        If CdCidade <> 0 Then
            With comando
                .Parameters.Add("@CdCidade", SqlDbType.Int)
                .Parameters("@CdCidade").Value = CdCidade
            End With
        End If

        ' In Visual Basic, Nothing compares equal to String.Empty, so a NmCidade of Nothing also
        ' skips this parameter.
        If NmCidade <> String.Empty Then
            With comando
                .Parameters.Add("@NmCidade", SqlDbType.VarChar)
                .Parameters("@NmCidade").Value = NmCidade
            End With
        End If

        ' Only SQL errors are wrapped with the command's parameter details. Other exceptions pass
        ' through.
        Try
            Return comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer) As System.Data.Common.DbDataReader Implements ICidadeDAL._obter

        ' --- Monta uma consulta SQL
        Dim sql As String = CidadeDALSQL._obterSQLSelect(CdCidade)

        ' --- Prepara o comando SQL
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If CdCidade <> 0 Then
            With comando
                .Parameters.Add("@CdCidade", SqlDbType.Int)
                .Parameters("@CdCidade").Value = CdCidade
            End With
        End If

        Try
            ' --- Executa o comando sql
            Return comando.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO) Implements ICidadeDAL._incluir
        ' --- Prepara o comando SQL
        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With CidadeBO
            If (.CdCidade <> 0) Then
                comando.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
            End If
            ' IsDBNull tests whether the property holds DBNull.Value; any other value, including
            ' 0, is passed through unchanged.
            If Not (IsDBNull(.CdCidadeIBGE)) Then
                comando.Parameters("@Cd_CidadeIBGE").Value = .CdCidadeIBGE
            Else
                comando.Parameters("@Cd_CidadeIBGE").Value = Convert.DBNull
            End If
            If (Not .CdEpFinal Is Nothing) Then
                comando.Parameters("@Cd_EpFinal").Value = .CdEpFinal
            Else
                comando.Parameters("@Cd_EpFinal").Value = String.Empty
            End If
            If (Not .CdEpInicial Is Nothing) Then
                comando.Parameters("@Cd_EpInicial").Value = .CdEpInicial
            Else
                comando.Parameters("@Cd_EpInicial").Value = String.Empty
            End If
            If (.CdUF <> 0) Then
                comando.Parameters("@Cd_UF").Value = .CdUF
            Else
                comando.Parameters("@Cd_UF").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcSincronizado)) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (Not .NmCidade Is Nothing) Then
                comando.Parameters("@Nm_Cidade").Value = .NmCidade
            Else
                comando.Parameters("@Nm_Cidade").Value = String.Empty
            End If
            If Not (IsDBNull(.NoBDFezAtualizacao)) Then
                comando.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                comando.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If
        End With

        ' The affected-row count from ExecuteNonQuery is not checked, so an insert that changes no
        ' rows returns normally.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same property-to-parameter mapping as _incluir, but on the update command.
    ''' Parameter names and null handling must stay identical to the insert so that both statements
    ''' see the same values for the same CidadeBO.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CidadeBO As CidadeBO) Implements ICidadeDAL._alterar
        ' --- Prepara o comando SQL
        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With CidadeBO
            If (.CdCidade <> 0) Then
                comando.Parameters("@Cd_Cidade").Value = .CdCidade
            Else
                comando.Parameters("@Cd_Cidade").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.CdCidadeIBGE)) Then
                comando.Parameters("@Cd_CidadeIBGE").Value = .CdCidadeIBGE
            Else
                comando.Parameters("@Cd_CidadeIBGE").Value = Convert.DBNull
            End If
            If (Not .CdEpFinal Is Nothing) Then
                comando.Parameters("@Cd_EpFinal").Value = .CdEpFinal
            Else
                comando.Parameters("@Cd_EpFinal").Value = String.Empty
            End If
            If (Not .CdEpInicial Is Nothing) Then
                comando.Parameters("@Cd_EpInicial").Value = .CdEpInicial
            Else
                comando.Parameters("@Cd_EpInicial").Value = String.Empty
            End If
            If (.CdUF <> 0) Then
                comando.Parameters("@Cd_UF").Value = .CdUF
            Else
                comando.Parameters("@Cd_UF").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcSincronizado)) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (Not .NmCidade Is Nothing) Then
                comando.Parameters("@Nm_Cidade").Value = .NmCidade
            Else
                comando.Parameters("@Nm_Cidade").Value = String.Empty
            End If
            If Not (IsDBNull(.NoBDFezAtualizacao)) Then
                comando.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                comando.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If
        End With

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer) Implements ICidadeDAL._excluir
        ' --- Prepara o comando SQL
        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCidade)
        ' There is no zero check here, unlike the query methods, so a code of 0 is sent as 0
        ' rather than NULL.
        comando.Parameters("@Cd_Cidade").Value = CdCidade

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns whether the existence query yields a non-empty first value. ExecuteScalar gives
    ''' Nothing when there are no rows; CStr keeps it Nothing, and Visual Basic compares Nothing as
    ''' equal to String.Empty, so the result is False. A row whose first column is 12 gives "12" and
    ''' so True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer) As Boolean Implements ICidadeDAL._existe

        ' --- Monta uma consulta SQL
        Dim sql As String = CidadeDALSQL._existeSQLSelect(CdCidade)

        ' --- Prepara o comando SQL
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        If CdCidade <> 0 Then
            With comando
                .Parameters.Add("@CdCidade", SqlDbType.Int)
                .Parameters("@CdCidade").Value = CdCidade
            End With
        End If


        ' --- Executa o comando sql
        Dim cdRetorno As String

        Try
            cdRetorno = CStr(comando.ExecuteScalar)
            If cdRetorno <> String.Empty Then Return True
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the identifier query and converts its scalar with CInt. If the query returns no rows,
    ''' CInt(Nothing) yields 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICidadeDAL._consultarIdentificador
        ' --- Monta uma consulta SQL
        Dim sql As String = CidadeDALSQL._consultarSQLSelectIdentificador()

        ' --- Prepara o comando SQL
        Dim comando As New SqlCommand(sql, BDados.Conexao)

        ' --- Executa o comando sql
        Dim retorno As Integer

        Try
            retorno = CInt(comando.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return retorno
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCidade As Integer) As Integer Implements ICidadeDAL._obterNoCheckSum

    End Function

#End Region

#Region " Métodos utilitários para geração dos objetos Command "

    ''' <summary>
    ''' Declares every parameter the insert statement expects, with its SQL type, size and source
    ''' column name. The values are left unset for _incluir to fill. For VarChar parameters,
    ''' SqlParameter cuts input longer than the declared size, so a 45-character name reaches the
    ''' database as its first 40 characters.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = CidadeDALSQL._consultarSQLInsert()

        Dim comando As New SqlCommand(sql, conexao)

        comando.Parameters.Add("@Cd_Cidade", System.Data.SqlDbType.Int, 10, "Cd_Cidade")
        comando.Parameters.Add("@Cd_CidadeIBGE", System.Data.SqlDbType.Int, 10, "Cd_CidadeIBGE")
        comando.Parameters.Add("@Cd_EpFinal", System.Data.SqlDbType.VarChar, 9, "Cd_EpFinal")
        comando.Parameters.Add("@Cd_EpInicial", System.Data.SqlDbType.VarChar, 9, "Cd_EpInicial")
        comando.Parameters.Add("@Cd_UF", System.Data.SqlDbType.Int, 10, "Cd_UF")
        comando.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_Cidade", System.Data.SqlDbType.VarChar, 40, "Nm_Cidade")
        comando.Parameters.Add("@No_BDFezAtualizacao", System.Data.SqlDbType.Int, 10, "No_BDFezAtualizacao")

        Return comando
    End Function

    ''' <summary>
    ''' Declares the same eight parameters as the insert helper, with the same types and sizes, for
    ''' the update SQL. _alterar fills them by name, so renaming one here requires the same change
    ''' there and in the SQL text.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = CidadeDALSQL._consultarSQLUpdate()

        Dim comando As New SqlCommand(sql, conexao)

        comando.Parameters.Add("@Cd_Cidade", System.Data.SqlDbType.Int, 10, "Cd_Cidade")
        comando.Parameters.Add("@Cd_CidadeIBGE", System.Data.SqlDbType.Int, 10, "Cd_CidadeIBGE")
        comando.Parameters.Add("@Cd_EpFinal", System.Data.SqlDbType.VarChar, 9, "Cd_EpFinal")
        comando.Parameters.Add("@Cd_EpInicial", System.Data.SqlDbType.VarChar, 9, "Cd_EpInicial")
        comando.Parameters.Add("@Cd_UF", System.Data.SqlDbType.Int, 10, "Cd_UF")
        comando.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_Cidade", System.Data.SqlDbType.VarChar, 40, "Nm_Cidade")
        comando.Parameters.Add("@No_BDFezAtualizacao", System.Data.SqlDbType.Int, 10, "No_BDFezAtualizacao")

        Return comando
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdCidade As Integer) As DbCommand
        Dim sql As String = CidadeDALSQL._consultarSQLDelete()

        Dim comando As New SqlCommand(sql, conexao)

        comando.Parameters.Add("@Cd_Cidade", System.Data.SqlDbType.Int, 10, "Cd_Cidade")
        Return comando
    End Function

#End Region

End Class
