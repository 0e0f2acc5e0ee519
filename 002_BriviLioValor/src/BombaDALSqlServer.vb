' Implements the IBombaDAL data access for pump records on SQL Server: each operation takes SQL
' text from BombaDALSQL, wraps it in a SqlCommand on the connection held by BancoDeDados, binds
' values and runs it. Read operations return an open DbDataReader or a scalar, and write
' operations run ExecuteNonQuery and return nothing. Insert, update, delete and the checksum
' updates get their command from the private builder methods at the end, with parameters already
' declared, and only fill in values. Every SqlException is rethrown as ExecuteSqlException
' carrying the command details. Nothing here opens or closes the connection, so the caller must
' supply an open SqlConnection through BancoDeDados.Conexao.
Option Explicit On

Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum

''' <summary>
''' Every member is Private and reachable only through the IBombaDAL interface, so callers hold this
''' object as IBombaDAL.
''' </summary>
Public Class BombaDALSqlServer
    Implements IBombaDAL

#Region "Implementação interface membro -> IBombaDAL"

#Region "Consultar"

    Private Function _consultar(ByRef BDados As BancoDeDados, _
                                Optional CdBomba As Integer = 0, _
                                Optional CdPessoaUsuaria As Integer = 0, _
                                Optional CdModeloBomba As Integer = 0, _
                                Optional NmModeloBomba As String = "", _
                                Optional NmProduto As String = "") As DbDataReader Implements IBombaDAL._consultar

        Dim sSQL As String
        Dim cmd As SqlCommand

        '***
        '*** Obtendo sql da dao sql
        '*** de acordo com o tipo de bd
        '***
        sSQL = BombaDALSQL._consultarSQLSelect( _
                                              CdBomba, _
                                              CdPessoaUsuaria, _
                                              CdModeloBomba, _
                                              NmModeloBomba, _
                                              NmProduto _
                                              )

        ' CType throws InvalidCastException when the connection held by BDados is not a
        ' SqlConnection. The connection must already be open for ExecuteReader to work.
        cmd = New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        '***
        '*** Colocando os parâmetros na instrução
        '***
        If (CdBomba <> 0) Then
            With cmd
                .Parameters.Add("@CdBomba", SqlDbType.Int)
                .Parameters("@CdBomba").Value = CdBomba
            End With
        End If

        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If (CdModeloBomba <> 0) Then
            With cmd
                .Parameters.Add("@CdModeloBomba", SqlDbType.Int)
                .Parameters("@CdModeloBomba").Value = CdModeloBomba
            End With
        End If

        If (NmModeloBomba <> String.Empty) Then
            With cmd
                ' VarChar is added without a size, so SqlClient infers the size from the assigned
                ' value.
                .Parameters.Add("@NmModeloBomba", SqlDbType.VarChar)
                .Parameters("@NmModeloBomba").Value = NmModeloBomba
            End With
        End If

        If (NmProduto <> String.Empty) Then
            With cmd
                .Parameters.Add("@NmProduto", SqlDbType.VarChar)
                .Parameters("@NmProduto").Value = NmProduto
            End With
        End If

        ' The reader is returned still open and bound to the shared connection. The caller must
        ' read and close it. Until then the connection cannot run another command unless multiple
        ' active result sets are enabled.
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            ' A SqlException becomes an ExecuteSqlException whose message comes from
            ' MergeSqlEParametro applied to the command and the error, with the original kept as
            ' inner exception. Any other exception is rethrown with its type unchanged.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Single-record read keyed by pump code and user code, following the same rule as _consultar:
    ''' a zero key is passed to the builder and left unbound. The reader it returns follows the same
    ''' ownership rule as _consultar.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                            ByRef CdBomba As Integer, _
                            ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IBombaDAL._obter

        Dim sSQL As String
        Dim cmd As SqlCommand

        '***
        '*** Obtendo sql da dao sql
        '*** de acordo com o tipo de bd
        '***
        sSQL = BombaDALSQL._obterSQLSelect(CdBomba, CdPessoaUsuaria)

        cmd = New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        '***
        '*** Colocando os parâmetros na instrução
        '***
        If (CdBomba <> 0) Then
            With cmd
                .Parameters.Add("@CdBomba", SqlDbType.Int)
                .Parameters("@CdBomba").Value = CdBomba
            End With
        End If

        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Incluir"

    ''' <summary>
    ''' Inserts one pump row from BombaBO. _consultarComandoIncluir declares all six parameters, so
    ''' every one must receive a value here, because a parameter left without a value fails
    ''' execution. Zero codes and a Nothing serial are sent as DBNull, so 0 never reaches the
    ''' database as a code. An empty serial string is sent as an empty string, not as DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, _
                         ByRef BombaBO As BombaBO) Implements IBombaDAL._incluir

        Dim cmd As DbCommand

        With BDados
            cmd = _consultarComandoIncluir(.Conexao)

            With BombaBO
                If (.CdBomba <> 0) Then
                    cmd.Parameters("@Cd_Bomba").Value = .CdBomba
                Else
                    cmd.Parameters("@Cd_Bomba").Value = Convert.DBNull
                End If
                If (.CdModeloBomba <> 0) Then
                    cmd.Parameters("@Cd_ModeloBomba").Value = .CdModeloBomba
                Else
                    cmd.Parameters("@Cd_ModeloBomba").Value = Convert.DBNull
                End If
                If (.CdPessoaUsuaria <> 0) Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If (.DsSerieBomba IsNot Nothing) Then
                    cmd.Parameters("@Ds_SerieBomba").Value = .DsSerieBomba
                Else
                    cmd.Parameters("@Ds_SerieBomba").Value = Convert.DBNull
                End If
                ' IcSincronizado and NoChecksumPAF are tested with IsDBNull rather than against
                ' zero. False and 0 are therefore stored as real values, and only a DBNull held by
                ' the object becomes NULL.
                If (Not IsDBNull(.IcSincronizado)) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If (Not IsDBNull(.NoChecksumPAF)) Then
                    cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
                Else
                    cmd.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
                End If

            End With

            ' ExecuteNonQuery's affected-row count is discarded, so a statement that changes no
            ' rows is not reported.
            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Updates the pump row from BombaBO with the same value mapping as _incluir: zero codes and a
    ''' Nothing serial become DBNull. The SQL from BombaDALSQL._consultarSQLUpdate decides which
    ''' columns are matched and which are set. Only the values are supplied here.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, _
                         ByRef BombaBO As BombaBO) Implements IBombaDAL._alterar

        Dim cmd As DbCommand

        With BDados
            cmd = _consultarComandoAtualizar(.Conexao)

            With BombaBO
                If (.CdBomba <> 0) Then
                    cmd.Parameters("@Cd_Bomba").Value = .CdBomba
                Else
                    cmd.Parameters("@Cd_Bomba").Value = Convert.DBNull
                End If
                If (.CdModeloBomba <> 0) Then
                    cmd.Parameters("@Cd_ModeloBomba").Value = .CdModeloBomba
                Else
                    cmd.Parameters("@Cd_ModeloBomba").Value = Convert.DBNull
                End If
                If (.CdPessoaUsuaria <> 0) Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If (.DsSerieBomba IsNot Nothing) Then
                    cmd.Parameters("@Ds_SerieBomba").Value = .DsSerieBomba
                Else
                    cmd.Parameters("@Ds_SerieBomba").Value = Convert.DBNull
                End If
                If (Not IsDBNull(.IcSincronizado)) Then
                    cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If (Not IsDBNull(.NoChecksumPAF)) Then
                    cmd.Parameters("@No_ChecksumPAF").Value = .NoChecksumPAF
                Else
                    cmd.Parameters("@No_ChecksumPAF").Value = Convert.DBNull
                End If

            End With

            ' The affected-row count is discarded, so updating keys that have no row completes
            ' without error.
            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Deletes by pump code and user code. Unlike insert and update, both values are bound as
    ''' given, so zero is sent as 0 rather than DBNull. The two keys are also passed to the command
    ''' builder, which declares the parameters but does not read them.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                         ByRef CdBomba As Integer, _
                         ByRef CdPessoaUsuaria As Integer) Implements IBombaDAL._excluir

        Dim cmd As DbCommand

        With BDados
            cmd = _consultarComandoExcluir(.Conexao, CdBomba, CdPessoaUsuaria)

            cmd.Parameters("@Cd_Bomba").Value = CdBomba
            cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Reports whether a row exists for the keys, binding only the non-zero ones as _obter does.
    ''' The scalar is cast to String. In Visual Basic a Nothing string compares equal to
    ''' String.Empty, so when the query returns no row ExecuteScalar gives Nothing and the result is
    ''' False. A first value such as 1 or 0 converts to "1" or "0" and gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, _
                             ByRef CdBomba As Integer, _
                             ByRef CdPessoaUsuaria As Integer) As Boolean Implements IBombaDAL._existe

        Dim sSQL As String
        Dim sRetorno As String
        Dim cmd As SqlCommand

        '***
        '*** Obtendo sql da dao sql
        '*** de acordo com o tipo de bd
        '***
        sSQL = BombaDALSQL._existeSQLSelect(CdBomba, CdPessoaUsuaria)

        cmd = New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        '***
        '*** Colocando os parâmetros na instrução
        '***
        If (CdBomba <> 0) Then
            With cmd
                .Parameters.Add("@CdBomba", SqlDbType.Int)
                .Parameters("@CdBomba").Value = CdBomba
            End With
        End If

        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            sRetorno = CType(cmd.ExecuteScalar(), String)
            If (sRetorno <> String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the parameterless query from BombaDALSQL._consultarSQLSelectIdentificador and converts
    ''' its single scalar to Integer. The integer is returned as read, with no adjustment here.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBombaDAL._consultarIdentificador

        Dim sSQL As String
        Dim cmd As SqlCommand

        sSQL = BombaDALSQL._consultarSQLSelectIdentificador()
        cmd = New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        Try
            Return CType(cmd.ExecuteScalar(), Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for the keys, binding only the non-zero ones. A DBNull result maps
    ''' to 0, so callers cannot tell a NULL checksum from a stored 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                      ByRef CdBomba As Integer, _
                                      ByRef CdPessoaUsuaria As Integer) As Integer Implements IBombaDAL._obterNoCheckSum

        Dim sSQL As String
        Dim cmd As SqlCommand

        '***
        '*** Obtendo sql da dao sql
        '*** de acordo com o tipo de bd
        '***
        sSQL = BombaDALSQL._obterNoCheckSumSQLSelect(CdBomba, CdPessoaUsuaria)

        cmd = New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        '***
        '*** Colocando os parâmetros na instrução
        '***
        If (CdBomba <> 0) Then
            With cmd
                .Parameters.Add("@CdBomba", SqlDbType.Int)
                .Parameters("@CdBomba").Value = CdBomba
            End With
        End If

        If (CdPessoaUsuaria <> 0) Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs once for the DBNull test and again to read the value. With no
            ' matching row, ExecuteScalar returns Nothing, IsDBNull is False, and CInt(Nothing)
            ' also yields 0.
            If (IsDBNull(cmd.ExecuteScalar())) Then
                Return 0
            Else
                Return CInt(cmd.ExecuteScalar())
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the checksum of one pump row. Only the two keys are bound, with zero becoming
    ''' DBNull as in _incluir. How the checksum is computed and written lies entirely in the SQL
    ''' from _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                                ByRef BombaBO As BombaBO) Implements IBombaDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As DbCommand

        With BDados
            cmd = _obterComandoCheckSumDeRegistroPAF(.Conexao)

            With BombaBO
                If (.CdBomba <> 0) Then
                    cmd.Parameters("@Cd_Bomba").Value = .CdBomba
                Else
                    cmd.Parameters("@Cd_Bomba").Value = Convert.DBNull
                End If

                If (.CdPessoaUsuaria <> 0) Then
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

            End With
            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update with no parameters. Its whole effect lies in the SQL
    ''' returned by BombaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IBombaDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As DbCommand

        With BDados
            cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
            Catch ex As Exception
                Throw ex
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Table-wide checksum check. It returns True only when the scalar from
    ''' _selectValidarCheckSumDeTabelaPAFSQL equals 0. Since the flag starts False, any other value
    ''' returns False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IBombaDAL._validarCheckSumDeTabelaPAF

        Dim sSQL As String
        Dim cmd As SqlCommand
        Dim validarCheckSumDeTabelaPAF As Boolean = False

        sSQL = BombaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        cmd = New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        Try
            ' The Object from ExecuteScalar is compared with 0 through late binding at run time. A
            ' result of 3 leaves the flag False, and a result of 0 sets it True.
            If (cmd.ExecuteScalar() = 0) Then
                validarCheckSumDeTabelaPAF = True
            End If

            Return validarCheckSumDeTabelaPAF

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef BombaBO As BombaBO) As Boolean Implements IBombaDAL._validarCheckSumDeRegistroPAF

        Dim sSQL As String
        Dim cmd As SqlCommand
        ' Declared without an initializer. A Boolean local starts as False, which gives the same
        ' default result as the table check.
        Dim validarCheckSumDeRegistroPAF As Boolean

        sSQL = BombaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        cmd = New SqlCommand(sSQL, CType(BDados.Conexao, SqlConnection))

        With BombaBO
            If (.CdBomba <> 0) Then
                cmd.Parameters.Add("@Cd_Bomba", SqlDbType.Int)
                cmd.Parameters("@Cd_Bomba").Value = .CdBomba
            End If

            If (.CdPessoaUsuaria <> 0) Then
                cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            End If
        End With

        Try
            If (cmd.ExecuteScalar() = 0) Then
                validarCheckSumDeRegistroPAF = True
            End If

            Return validarCheckSumDeRegistroPAF
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Métodos privados para retorno do comando 'm_conexao.CreateCommand()', de acordo com Factory, inicializando parâmetros"

    ''' <summary>
    ''' Builds the insert command with all six parameters declared but no values, for _incluir to
    ''' fill. The source column names map parameters to DataTable columns for a data adapter;
    ''' ExecuteNonQuery does not use them. With size 50, a longer serial string is cut to 50
    ''' characters when sent.
    ''' </summary>
    Private Overloads Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As DbCommand

        Dim sSQL As String

        sSQL = BombaDALSQL._consultarSQLInsert()

        Dim cmdInsert As SqlCommand = New SqlCommand(sSQL, CType(conexao, SqlConnection))

        With cmdInsert
            .Parameters.Add("@Cd_Bomba", SqlDbType.Int, 10, "Cd_Bomba")
            .Parameters.Add("@Cd_ModeloBomba", SqlDbType.Int, 10, "Cd_ModeloBomba")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_SerieBomba", SqlDbType.VarChar, 50, "Ds_SerieBomba")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        End With

        Return cmdInsert

    End Function

    ''' <summary>
    ''' Builds the update command with the same six parameters as the insert command. Because the
    ''' two lists match, _alterar can fill values exactly as _incluir does.
    ''' </summary>
    Private Overloads Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As DbCommand

        Dim sSQL As String

        sSQL = BombaDALSQL._consultarSQLUpdate()

        Dim cmdUpdate As SqlCommand = New SqlCommand(sSQL, CType(conexao, SqlConnection))

        With cmdUpdate
            .Parameters.Add("@Cd_Bomba", SqlDbType.Int, 10, "Cd_Bomba")
            .Parameters.Add("@Cd_ModeloBomba", SqlDbType.Int, 10, "Cd_ModeloBomba")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_SerieBomba", SqlDbType.VarChar, 50, "Ds_SerieBomba")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        End With

        Return cmdUpdate

    End Function

    ''' <summary>
    ''' The key arguments are not read here. The method only declares the two parameters, and
    ''' _excluir sets their values.
    ''' </summary>
    Private Overloads Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, _
        ByRef CdBomba As Integer, _
        ByRef CdPessoaUsuaria As Integer) As DbCommand

        Dim sSQL As String

        sSQL = BombaDALSQL._consultarSQLDelete()

        Dim cmdDelete As SqlCommand = New SqlCommand(sSQL, CType(conexao, SqlConnection))

        With cmdDelete
            .Parameters.Add("@Cd_Bomba", SqlDbType.Int, 10, "Cd_Bomba")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return cmdDelete

    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the per-row checksum update;
    ''' _atualizarCheckSumDeRegistroPAF fills them.
    ''' </summary>
    Private Overloads Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As DbCommand
        Dim sSQL As String

        sSQL = BombaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cmdUpdate As SqlCommand = New SqlCommand(sSQL, CType(conexao, SqlConnection))

        With cmdUpdate
            .Parameters.Add("@Cd_Bomba", SqlDbType.Int, 10, "Cd_Bomba")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return cmdUpdate
    End Function

    ''' <summary>
    ''' No parameters are declared because the table-wide statement is run without any. A
    ''' placeholder added to that SQL would need a matching declaration here.
    ''' </summary>
    Private Overloads Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As DbCommand
        Dim sSQL As String

        sSQL = BombaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Return New SqlCommand(sSQL, CType(conexao, SqlConnection))
    End Function

#End Region

End Class
