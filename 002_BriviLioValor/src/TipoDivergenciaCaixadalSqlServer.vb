' Implements ITipoDivergenciaCaixaDAL against SQL Server. Every method takes its SQL text from
' TipoDivergenciaCaixaDALSQL, builds a SqlCommand on BDados.Conexao, binds values and executes it.
' The read methods return an open DbDataReader or a scalar. The write and checksum methods take a
' command from the private builders at the end of the class, which declare the parameters by name,
' and then copy values from the TipoDivergenciaCaixaBO into them. A SqlException is rethrown as
' ExecuteSqlException, with the command's parameters merged into the message by
' ParaString.MergeSqlEParametro; any other exception is rethrown. Parameter names must match the
' placeholders that the SQL builder emits: the lookup queries use @CdTipoDivergenciaCaixa, while
' the write and checksum commands use @Cd_TipoDivergenciaCaixa.
#Region " Imports "

Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

#End Region

Public Class TipoDivergenciaCaixaDALSqlServer : Implements ITipoDivergenciaCaixaDAL

#Region " Métodos "

#Region " Generico "

    Private Function _consultar(ByRef BDados As BancoDeDados _
                                , Optional ByVal CdTipoDivergenciaCaixa As Int32 = 0 _
                                , Optional ByVal DsDivergenciaCaixa As String = "" _
                                , Optional ByVal NoNaturezaDivergencia As Int32 = 0 _
                            ) As DbDataReader Implements ITipoDivergenciaCaixaDAL._consultar

        Dim strSQL As String = TipoDivergenciaCaixaDALSQL._consultarSQLSelect(CdTipoDivergenciaCaixa, DsDivergenciaCaixa, NoNaturezaDivergencia)

        Dim dbComando As New SqlCommand(strSQL, BDados.Conexao)
        If CdTipoDivergenciaCaixa <> 0 Then
            With dbComando
                .Parameters.Add("@CdTipoDivergenciaCaixa", SqlDbType.Int)
                .Parameters("@CdTipoDivergenciaCaixa").Value = CdTipoDivergenciaCaixa
            End With
        End If
        ' VB string comparison treats Nothing as equal to String.Empty, so a Nothing description
        ' is also skipped here.
        If DsDivergenciaCaixa <> String.Empty Then
            With dbComando
                .Parameters.Add("@DsDivergenciaCaixa", SqlDbType.VarChar)
                .Parameters("@DsDivergenciaCaixa").Value = DsDivergenciaCaixa
            End With
        End If
        If NoNaturezaDivergencia <> 0 Then
            With dbComando
                .Parameters.Add("@NoNaturezaDivergencia", SqlDbType.Int)
                .Parameters("@NoNaturezaDivergencia").Value = NoNaturezaDivergencia
            End With
        End If

        ' The reader is returned still open on the shared connection, so the caller must read it
        ' and close it before issuing another command on that connection.
        Try
            Return dbComando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Single-key lookup. A code of 0 binds no parameter, matching whatever the SQL builder
    ''' produces for 0.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados _
                            , ByRef CdTipoDivergenciaCaixa As Int32 _
                        ) As DbDataReader Implements ITipoDivergenciaCaixaDAL._obter

        Dim strSQL As String = TipoDivergenciaCaixaDALSQL._obterSQLSelect(CdTipoDivergenciaCaixa)

        Dim dbComando As New SqlCommand(strSQL, BDados.Conexao)
        If CdTipoDivergenciaCaixa <> 0 Then
            With dbComando
                .Parameters.Add("@CdTipoDivergenciaCaixa", SqlDbType.Int)
                .Parameters("@CdTipoDivergenciaCaixa").Value = CdTipoDivergenciaCaixa
            End With
        End If

        Try
            Return dbComando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Insert. The builder has already declared all four parameters, so every one of them must get
    ''' a value here, even if that value is DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados _
                            , ByRef TipoDivergenciaCaixaBO As TipoDivergenciaCaixaBO _
                        ) Implements ITipoDivergenciaCaixaDAL._incluir

        Dim dbComando As DbCommand = Me._consultarComandoIncluir(BDados.Conexao)

        With TipoDivergenciaCaixaBO
            ' Comparing with Nothing tests for the type's default value, so a numeric code of 0 is
            ' stored as NULL rather than 0.
            If .CdTipoDivergenciaCaixa <> Nothing Then
                dbComando.Parameters("@Cd_TipoDivergenciaCaixa").Value = .CdTipoDivergenciaCaixa
            Else
                dbComando.Parameters("@Cd_TipoDivergenciaCaixa").Value = DBNull.Value
            End If

            If .DsDivergenciaCaixa IsNot Nothing Then
                dbComando.Parameters("@Ds_DivergenciaCaixa").Value = .DsDivergenciaCaixa
            Else
                dbComando.Parameters("@Ds_DivergenciaCaixa").Value = DBNull.Value
            End If

            ' IsDBNull is true only when the property holds DBNull.Value. Any other value,
            ' including 0 or False, is sent unchanged.
            If Not IsDBNull(.IcSincronizado) Then
                dbComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                dbComando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoNaturezaDivergencia) Then
                dbComando.Parameters("@No_NaturezaDivergencia").Value = .NoNaturezaDivergencia
            Else
                dbComando.Parameters("@No_NaturezaDivergencia").Value = DBNull.Value
            End If

        End With

        Try
            dbComando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Update. It binds values exactly as _incluir does, so the insert and update builders must
    ''' declare the same four parameter names.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados _
                            , ByRef TipoDivergenciaCaixaBO As TipoDivergenciaCaixaBO _
                        ) Implements ITipoDivergenciaCaixaDAL._alterar

        Dim dbComando As DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)

        With TipoDivergenciaCaixaBO
            If .CdTipoDivergenciaCaixa <> Nothing Then
                dbComando.Parameters("@Cd_TipoDivergenciaCaixa").Value = .CdTipoDivergenciaCaixa
            Else
                dbComando.Parameters("@Cd_TipoDivergenciaCaixa").Value = DBNull.Value
            End If

            If .DsDivergenciaCaixa IsNot Nothing Then
                dbComando.Parameters("@Ds_DivergenciaCaixa").Value = .DsDivergenciaCaixa
            Else
                dbComando.Parameters("@Ds_DivergenciaCaixa").Value = DBNull.Value
            End If

            If Not IsDBNull(.IcSincronizado) Then
                dbComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                dbComando.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            End If

            If Not IsDBNull(.NoNaturezaDivergencia) Then
                dbComando.Parameters("@No_NaturezaDivergencia").Value = .NoNaturezaDivergencia
            Else
                dbComando.Parameters("@No_NaturezaDivergencia").Value = DBNull.Value
            End If

        End With

        Try
            dbComando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _excluir(ByRef BDados As BancoDeDados _
                            , ByRef CdTipoDivergenciaCaixa As Int32 _
                    ) Implements ITipoDivergenciaCaixaDAL._excluir

        Dim dbComando As DbCommand = Me._consultarComandoExcluir(BDados.Conexao, CdTipoDivergenciaCaixa)

        dbComando.Parameters("@Cd_TipoDivergenciaCaixa").Value = CdTipoDivergenciaCaixa

        Try
            dbComando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Existence check done with ExecuteScalar. The first column of the first row is converted to
    ''' String.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados _
                                , ByRef CdTipoDivergenciaCaixa As Int32 _
                            ) As Boolean Implements ITipoDivergenciaCaixaDAL._existe

        Dim strSQL As String = TipoDivergenciaCaixaDALSQL._existeSQLSelect(CdTipoDivergenciaCaixa)

        Dim dbComando As New SqlCommand(strSQL, BDados.Conexao)
        If CdTipoDivergenciaCaixa <> 0 Then
            With dbComando
                .Parameters.Add("@CdTipoDivergenciaCaixa", SqlDbType.Int)
                .Parameters("@CdTipoDivergenciaCaixa").Value = CdTipoDivergenciaCaixa
            End With
        End If

        Try
            Dim result As String = CType(dbComando.ExecuteScalar(), String)
            ' When no row is found, ExecuteScalar returns Nothing, which VB compares as equal to
            ' String.Empty, so the result is False. A row whose first column is an empty string
            ' also gives False.
            If result <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from the identifier query, implicitly converted to Int32. A Nothing
    ''' result converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 _
            Implements ITipoDivergenciaCaixaDAL._consultarIdentificador

        Dim strSQL As String = TipoDivergenciaCaixaDALSQL._consultarSQLSelectIdentificador()

        Dim dbCommand As New SqlCommand(strSQL, BDados.Conexao)

        Try
            Return dbCommand.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for one code. A database NULL is reported as 0.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados _
                                            , ByRef CdTipoDivergenciaCaixa As Int32 _
                                        ) As Int32 Implements ITipoDivergenciaCaixaDAL._obterNoCheckSum

        Dim strSQL As String = TipoDivergenciaCaixaDALSQL._obterNoCheckSumSQLSelect(CdTipoDivergenciaCaixa)

        Dim dbCommand As New SqlCommand(strSQL, BDados.Conexao)
        If CdTipoDivergenciaCaixa <> 0 Then
            With dbCommand
                .Parameters.Add("@CdTipoDivergenciaCaixa", SqlDbType.Int)
                .Parameters("@CdTipoDivergenciaCaixa").Value = CdTipoDivergenciaCaixa
            End With
        End If

        Try
            ' ExecuteScalar runs twice here: once for the DBNull test and again for the value that
            ' is returned.
            If IsDBNull(dbCommand.ExecuteScalar) Then
                Return 0
            Else
                Return dbCommand.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the stored checksum for the record identified by the BO's code. The same rule as
    ''' in _incluir applies: a code equal to Nothing is sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoDivergenciaCaixaBO As TipoDivergenciaCaixaBO) Implements ITipoDivergenciaCaixaDAL._atualizarCheckSumDeRegistroPAF

        Dim dbComando As DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With TipoDivergenciaCaixaBO
            If .CdTipoDivergenciaCaixa <> Nothing Then
                dbComando.Parameters("@Cd_TipoDivergenciaCaixa").Value = .CdTipoDivergenciaCaixa
            Else
                dbComando.Parameters("@Cd_TipoDivergenciaCaixa").Value = DBNull.Value
            End If
        End With
        Try
            dbComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Table-wide checksum update. It needs no parameters, so it only executes the command from its
    ''' builder.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoDivergenciaCaixaDAL._atualizarCheckSumDeTabelaPAF
        Dim dbComando As DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            dbComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbComando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. Any other count, for example
    ''' 3, gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoDivergenciaCaixaDAL._validarCheckSumDeTabelaPAF

        Dim strSQL As String = TipoDivergenciaCaixaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim dbCommand As New SqlCommand(strSQL, BDados.Conexao)

        Dim _valida As Boolean = False
        Try
            ' The scalar is compared as Object against 0 through late-bound conversion, so the
            ' query must return a number.
            If dbCommand.ExecuteScalar() = 0 Then
                _valida = True
            End If
            Return _valida
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Per-record validation. Unlike the other write paths, it builds and parameterises its command
    ''' inline instead of using a private builder.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoDivergenciaCaixaBO As TipoDivergenciaCaixaBO) As Boolean Implements ITipoDivergenciaCaixaDAL._validarCheckSumDeRegistroPAF

        Dim strSQL As String = TipoDivergenciaCaixaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim dbCommand As New SqlCommand(strSQL, BDados.Conexao)
        dbCommand.Parameters.Add("@Cd_TipoDivergenciaCaixa", SqlDbType.Int, 10, "Cd_TipoDivergenciaCaixa")
        With TipoDivergenciaCaixaBO

            If .CdTipoDivergenciaCaixa <> Nothing Then
                dbCommand.Parameters("@Cd_TipoDivergenciaCaixa").Value = .CdTipoDivergenciaCaixa
            Else
                dbCommand.Parameters("@Cd_TipoDivergenciaCaixa").Value = DBNull.Value
            End If
        End With

        Dim _existeRegistro As Boolean
        Try
            ' The flag starts False and is set only when the scalar is 0, so any non-zero result
            ' returns False.
            If dbCommand.ExecuteScalar() = 0 Then
                _existeRegistro = True

            End If
            Return _existeRegistro
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dbCommand, ex), ex)
        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region

    ''' <summary>
    ''' Command builders declare each parameter's name, SQL type, size and source column, and leave
    ''' the values unset for the caller to fill. The description parameter is sized 40 and typed
    ''' VarChar, so its declared size and type must stay aligned with the column.
    ''' </summary>
    Private Function _consultarComandoIncluir( _
                                                ByRef conexao As DbConnection _
                                    ) As DbCommand

        Dim strSQL As String = TipoDivergenciaCaixaDALSQL._consultarSQLInsert()

        Dim dbCommand As New SqlCommand(strSQL, conexao)
        dbCommand.Parameters.Add("@Cd_TipoDivergenciaCaixa", SqlDbType.Int, 10, "Cd_TipoDivergenciaCaixa")
        dbCommand.Parameters.Add("@Ds_DivergenciaCaixa", SqlDbType.VarChar, 40, "Ds_DivergenciaCaixa")
        dbCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        dbCommand.Parameters.Add("@No_NaturezaDivergencia", SqlDbType.Int, 10, "No_NaturezaDivergencia")
        Return dbCommand

    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert builder, because _alterar fills it exactly as
    ''' _incluir does.
    ''' </summary>
    Private Function _consultarComandoAtualizar( _
                ByRef conexao As DbConnection _
                ) As DbCommand

        Dim strSQL As String = TipoDivergenciaCaixaDALSQL._consultarSQLUpdate()

        Dim dbCommand As New SqlCommand(strSQL, conexao)
        dbCommand.Parameters.Add("@Cd_TipoDivergenciaCaixa", SqlDbType.Int, 10, "Cd_TipoDivergenciaCaixa")
        dbCommand.Parameters.Add("@Ds_DivergenciaCaixa", SqlDbType.VarChar, 40, "Ds_DivergenciaCaixa")
        dbCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        dbCommand.Parameters.Add("@No_NaturezaDivergencia", SqlDbType.Int, 10, "No_NaturezaDivergencia")
        Return dbCommand

    End Function

    ''' <summary>
    ''' Declares only the key parameter. _excluir assigns its value after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir( _
        ByRef conexao As DbConnection _
            , ByRef CdTipoDivergenciaCaixa As Int32 _
            ) As DbCommand

        Dim strSQL As String = TipoDivergenciaCaixaDALSQL._consultarSQLDelete()

        Dim dbCommand As New SqlCommand(strSQL, conexao)
        dbCommand.Parameters.Add("@Cd_TipoDivergenciaCaixa", SqlDbType.Int, 10, "Cd_TipoDivergenciaCaixa")
        Return dbCommand
    End Function

    ''' <summary>
    ''' Builds the per-record checksum update command with only the key parameter.
    ''' _atualizarCheckSumDeRegistroPAF sets its value.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = TipoDivergenciaCaixaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim dbCommand As New SqlCommand(strSQL, conexao)
        dbCommand.Parameters.Add("@Cd_TipoDivergenciaCaixa", SqlDbType.Int, 10, "Cd_TipoDivergenciaCaixa")
        Return dbCommand
    End Function

    ''' <summary>
    ''' The table checksum SQL takes no parameters, so the command is returned without any.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = TipoDivergenciaCaixaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Return New SqlCommand(strSQL, conexao)
    End Function

#End Region

End Class
