' Maps pump-model records between a ModeloBombaBO object and a SQL Server database for reading,
' inserting, updating, deleting, checking existence, getting an identifier, and keeping per-record
' and per-table checksums. Every public operation runs on the connection held by the BancoDeDados
' object, which must be a SqlConnection, because each method casts it with DirectCast. SQL text
' always comes from ModeloBombaDALSQL; this class only creates commands, binds parameters and
' executes them. Private builder functions create the insert, update, delete and checksum commands
' with their parameters declared, and the callers fill in the values. Every execution turns a
' SqlException into an ExecuteSqlException whose message is built from the failing command and the
' exception.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class ModeloBombaDALSqlServer
    Implements IModeloBombaDAL

#Region " Métodos "

#Region " _consultar "

    ''' <summary>
    ''' Returns an open data reader over the rows selected by ModeloBombaDALSQL, and the caller owns
    ''' the reader and must close it. A code of 0 is the same as the Nothing default for Int32, so
    ''' in that case no parameter is bound.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdModeloBomba As Int32 = Nothing) As Common.DbDataReader Implements IModeloBombaDAL._consultar
        Dim istrSQL As String = ModeloBombaDALSQL._consultarSQLSelect(CdModeloBomba)

        ''Cria um comando SQL e associa com a conexão passada
        Dim cmd As New SqlCommand(istrSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' Cria parametros para o comando SQL, caso seja preciso
        If CdModeloBomba <> Nothing Then
            With cmd
                .Parameters.Add("@CdModeloBomba", SqlDbType.Int)
                .Parameters("@CdModeloBomba").Value = CdModeloBomba
            End With
        End If

        Try
            ' retorna um datareader com os registros
            Return cmd.ExecuteReader
        Catch ex As SqlException
            ' The SqlException is kept as the inner exception, and the message combines the
            ' command text and its parameters, so the caller sees which statement failed.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " _obter "

    ''' <summary>
    ''' Works like _consultar but takes its SQL from _obterSQLSelect. The code is passed ByRef but
    ''' is never written back.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdModeloBomba As Int32) As Common.DbDataReader Implements IModeloBombaDAL._obter
        Dim istrSQL As String = ModeloBombaDALSQL._obterSQLSelect(CdModeloBomba)

        Dim cmd As New SqlCommand(istrSQL, DirectCast(BDados.Conexao, SqlConnection))


        If CdModeloBomba <> Nothing Then
            With cmd
                .Parameters.Add("@CdModeloBomba", SqlDbType.Int)
                .Parameters("@CdModeloBomba").Value = CdModeloBomba
            End With
        End If

        Try
            ' retorna um datareader com os registros
            Return cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " _incluir "

    ''' <summary>
    ''' Copies each property of ModeloBombaBO into a parameter of the insert command built by
    ''' _consultarComandoIncluir, then runs the command with no result.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ModeloBombaBO As ModeloBombaBO) Implements IModeloBombaDAL._incluir
        ' Cria o comando de incluir passando a conexão
        Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ModeloBombaBO
            ' Faz o De -> Para, entre propriedades da classe BO com os parametros do comando
            If .CdFabricanteBomba <> Nothing Then
                cmd.Parameters("@Cd_FabricanteBomba").Value = .CdFabricanteBomba
            Else
                cmd.Parameters("@Cd_FabricanteBomba").Value = Convert.DBNull
            End If
            If .CdModeloBomba <> Nothing Then
                cmd.Parameters("@Cd_ModeloBomba").Value = .CdModeloBomba
            Else
                cmd.Parameters("@Cd_ModeloBomba").Value = Convert.DBNull
            End If
            ' A description that is Nothing becomes NULL, while an empty string is sent as an
            ' empty string.
            If .DsModeloBomba IsNot Nothing Then
                cmd.Parameters("@Ds_ModeloBomba").Value = .DsModeloBomba
            Else
                cmd.Parameters("@Ds_ModeloBomba").Value = Convert.DBNull
            End If
            ' These two properties are tested with IsDBNull and not against Nothing, so they
            ' become NULL only when they hold DBNull.Value, and a False or a 0 is sent as it is.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoBomba) Then
                cmd.Parameters("@No_TipoBomba").Value = .NoTipoBomba
            Else
                cmd.Parameters("@No_TipoBomba").Value = Convert.DBNull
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

#End Region

#Region " _alterar "

    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ModeloBombaBO As ModeloBombaBO) Implements IModeloBombaDAL._alterar

        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ModeloBombaBO
            If .CdFabricanteBomba <> Nothing Then
                cmd.Parameters("@Cd_FabricanteBomba").Value = .CdFabricanteBomba
            Else
                cmd.Parameters("@Cd_FabricanteBomba").Value = Convert.DBNull
            End If
            If .CdModeloBomba <> Nothing Then
                cmd.Parameters("@Cd_ModeloBomba").Value = .CdModeloBomba
            Else
                cmd.Parameters("@Cd_ModeloBomba").Value = Convert.DBNull
            End If
            If .DsModeloBomba IsNot Nothing Then
                cmd.Parameters("@Ds_ModeloBomba").Value = .DsModeloBomba
            Else
                cmd.Parameters("@Ds_ModeloBomba").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoBomba) Then
                cmd.Parameters("@No_TipoBomba").Value = .NoTipoBomba
            Else
                cmd.Parameters("@No_TipoBomba").Value = Convert.DBNull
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

#End Region

#Region " _excluir "

    ''' <summary>
    ''' Deletes through the command from _consultarComandoExcluir. The value is assigned here after
    ''' the builder has declared the parameter, and unlike insert and update a code of 0 is sent as
    ''' 0, not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdModeloBomba As Int32) Implements IModeloBombaDAL._excluir

        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdModeloBomba)

        ' Passa os valores dos parametros
        cmd.Parameters("@Cd_ModeloBomba").Value = CdModeloBomba

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region " _existe "

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdModeloBomba As Int32) As Boolean Implements IModeloBombaDAL._existe

        Dim istrSQL As String = ModeloBombaDALSQL._existeSQLSelect(CdModeloBomba)

        ''Cria um comando SQL e associa com a conexão passada
        Dim cmd As New SqlCommand(istrSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' Cria parametros para o comando SQL, caso seja preciso
        If CdModeloBomba <> Nothing Then
            With cmd
                .Parameters.Add("@CdModeloBomba", SqlDbType.Int)
                .Parameters("@CdModeloBomba").Value = CdModeloBomba
            End With
        End If

        ' The scalar result is converted to String. For example, a result of 7 becomes "7" and
        ' gives True, while no row gives Nothing, which VB compares as equal to String.Empty, so
        ' the function returns False.
        Dim result As String

        Try
            result = cmd.ExecuteScalar
            If result <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " _consultarIdentificador "

    ''' <summary>
    ''' Returns the first column of the first row of the identifier query, converted implicitly to
    ''' Int32. The command takes no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IModeloBombaDAL._consultarIdentificador

        Dim istrSQL As String = ModeloBombaDALSQL._consultarSQLSelectIdentificador

        Dim cmd As New SqlCommand(istrSQL, DirectCast(BDados.Conexao, SqlConnection))

        Try
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " _obterNoCheckSum "

    ''' <summary>
    ''' Reads the stored checksum for one pump model and returns 0 when the database value is NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdModeloBomba As Int32) As Int32 Implements IModeloBombaDAL._obterNoCheckSum

        Dim istrSQL As String = ModeloBombaDALSQL._obterNoCheckSumSQLSelect(CdModeloBomba)

        ''Cria um comando SQL e associa com a conexão passada
        Dim cmd As New SqlCommand(istrSQL, DirectCast(BDados.Conexao, SqlConnection))

        ' Cria parametros para o comando SQL, caso seja preciso
        If CdModeloBomba <> Nothing Then
            With cmd
                .Parameters.Add("@CdModeloBomba", SqlDbType.Int)
                .Parameters("@CdModeloBomba").Value = CdModeloBomba
            End With
        End If

        ' The query runs twice, once to test for NULL and once to get the value. For example, a
        ' NULL checksum returns 0 after one run, and a checksum of 12345 is read again by the
        ' second run and returned as 12345.
        Try
            If IsDBNull(cmd.ExecuteScalar) = True Then
                Return 0
            End If
            Return cmd.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " _atualizarCheckSumDeRegistroPAF "

    ''' <summary>
    ''' Runs the per-record checksum update for the model code of ModeloBombaBO. As elsewhere, a
    ''' code of 0 is bound as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ModeloBombaBO As ModeloBombaBO) Implements IModeloBombaDAL._atualizarCheckSumDeRegistroPAF
        ' Cria o comando de atualização do checksum passando a conexão
        Dim cmd As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ModeloBombaBO
            ' Faz o De -> Para, entre propriedades da classe BO com os parametros do comando
            If .CdModeloBomba <> Nothing Then
                cmd.Parameters("@Cd_ModeloBomba").Value = .CdModeloBomba
            Else
                cmd.Parameters("@Cd_ModeloBomba").Value = Convert.DBNull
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

#End Region

#Region " _atualizarCheckSumDeTabelaPAF "

    ''' <summary>
    ''' Runs the table-wide checksum update, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IModeloBombaDAL._atualizarCheckSumDeTabelaPAF
        ' Cria o comando de atualização do checksum passando a conexão
        Dim cmd As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " _validarCheckSumDeTabelaPAF "

    ''' <summary>
    ''' Treats the table as valid only when the validation query returns 0. Any other number, for
    ''' example 3, leaves Valido False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IModeloBombaDAL._validarCheckSumDeTabelaPAF

        Dim istrSQL As String = ModeloBombaDALSQL._selectValidarCheckSumDeTabelaPAFSQL

        ''Cria um comando SQL e associa com a conexão passada
        Dim cmd As New SqlCommand(istrSQL, DirectCast(BDados.Conexao, SqlConnection))


        Dim Valido As Boolean = False

        Try
            If cmd.ExecuteScalar = 0 Then
                Valido = True
            End If
            Return Valido
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " _validarCheckSumDeRegistroPAF "

    ''' <summary>
    ''' Per-record version of the checksum check. The parameter is declared here, not by a builder,
    ''' using the same underscored name as the insert and delete commands.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ModeloBombaBO As ModeloBombaBO) As Boolean Implements IModeloBombaDAL._validarCheckSumDeRegistroPAF

        Dim istrSQL As String = ModeloBombaDALSQL._selectValidarCheckSumDeRegistroPAFSQL

        ''Cria um comando SQL e associa com a conexão passada
        Dim cmd As New SqlCommand(istrSQL, DirectCast(BDados.Conexao, SqlConnection))


        ' Cria parametros para o comando SQL, caso seja preciso
        cmd.Parameters.Add("@Cd_ModeloBomba", SqlDbType.Int, 10, "Cd_ModeloBomba")
        With ModeloBombaBO
            ' Faz o De -> Para, entre propriedades da classe BO com os parametros do comando
            If .CdModeloBomba <> Nothing Then
                cmd.Parameters("@Cd_ModeloBomba").Value = .CdModeloBomba
            Else
                cmd.Parameters("@Cd_ModeloBomba").Value = Convert.DBNull
            End If

        End With

        ' Without an explicit value a Boolean starts as False, so any scalar other than 0 returns
        ' False.
        Dim Valido As Boolean

        Try
            If cmd.ExecuteScalar = 0 Then
                Valido = True
            End If
            Return Valido
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " _consultarComandoIncluir "

    ''' <summary>
    ''' Builds the insert command with every parameter declared and no value set, and _incluir must
    ''' fill all five before running it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim istrSQL As String = ModeloBombaDALSQL._consultarSQLInsert

        'cria um comando de insert
        Dim cmd As New SqlCommand(istrSQL, DirectCast(conexao, SqlConnection))

        ' Cria parametros para o comando SQL
        With cmd
            .Parameters.Add("@Cd_FabricanteBomba", SqlDbType.Int, 10, "Cd_FabricanteBomba")
            .Parameters.Add("@Cd_ModeloBomba", SqlDbType.Int, 10, "Cd_ModeloBomba")
            ' With a declared size of 30, SqlClient sends at most 30 characters of a longer
            ' description.
            .Parameters.Add("@Ds_ModeloBomba", SqlDbType.VarChar, 30, "Ds_ModeloBomba")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_TipoBomba", SqlDbType.Int, 10, "No_TipoBomba")
        End With

        Return cmd

    End Function

#End Region

#Region " _consultarComandoAtualizar "

    ''' <summary>
    ''' Declares the same five parameters as the insert builder, so _alterar can use the same
    ''' property-to-parameter mapping.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim istrSQL As String = ModeloBombaDALSQL._consultarSQLUpdate

        'cria um comando de update
        Dim cmd As New SqlCommand(istrSQL, DirectCast(conexao, SqlConnection))

        ' Cria parametros para o comando SQL
        With cmd
            .Parameters.Add("@Cd_FabricanteBomba", SqlDbType.Int, 10, "Cd_FabricanteBomba")
            .Parameters.Add("@Cd_ModeloBomba", SqlDbType.Int, 10, "Cd_ModeloBomba")
            .Parameters.Add("@Ds_ModeloBomba", SqlDbType.VarChar, 30, "Ds_ModeloBomba")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_TipoBomba", SqlDbType.Int, 10, "No_TipoBomba")
        End With

        Return cmd

    End Function

#End Region

#Region " _consultarComandoExcluir "

    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdModeloBomba As Int32) As Common.DbCommand
        Dim istrSQL As String = ModeloBombaDALSQL._consultarSQLDelete

        'cria um comando de delete
        Dim cmd As New SqlCommand(istrSQL, DirectCast(conexao, SqlConnection))

        ' Cria parametros para o comando SQL
        With cmd
            .Parameters.Add("@Cd_ModeloBomba", SqlDbType.Int, 10, "Cd_ModeloBomba")
        End With

        Return cmd

    End Function

#End Region

#Region " _obterComandoCheckSumDeRegistroPAF "

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim istrSQL As String = ModeloBombaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

        'cria um comando de update do checksum
        Dim cmd As New SqlCommand(istrSQL, DirectCast(conexao, SqlConnection))

        ' Cria parametros para o comando SQL
        With cmd
            .Parameters.Add("@Cd_ModeloBomba", SqlDbType.Int, 10, "Cd_ModeloBomba")
        End With

        Return cmd

    End Function

#End Region

#Region " _obterComandoAtualizarCheckSumDeTabelaPAF "

    ''' <summary>
    ''' Returns the table-wide checksum update command with no parameters, because the statement
    ''' acts on the whole table.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim istrSQL As String = ModeloBombaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

        'cria um comando de update do checksum
        Dim cmd As New SqlCommand(istrSQL, DirectCast(conexao, SqlConnection))

        Return cmd

    End Function

#End Region

#End Region
End Class
