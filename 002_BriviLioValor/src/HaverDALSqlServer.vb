' Reads and writes Haver records in SQL Server through ADO.NET, taking the SQL text from
' HaverDALSQL and running it on the SqlConnection held by the caller's BancoDeDados. The query
' methods bind a parameter only for each argument that differs from its "not given" default, then
' return a reader or a scalar. The insert, update, delete and checksum-update methods take a
' command with predeclared, empty parameters from a private factory, fill every parameter (zero
' codes and unset dates become DBNull) and execute it. The connection is used as supplied and is
' never opened or closed here, so callers must open it first and close any reader returned. Each
' SqlException is rethrown as ExecuteSqlException, with the original error kept as the inner
' exception.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data
Imports System.Data.Common
Imports BriviLio.Valor.Comum.BO
Imports BriviLio.Valor.Comum.Enumeracoes

''' <summary>
''' Implements IHaverDAL through private members bound by Implements clauses, so callers reach them
''' only through the interface; the class holds no state between calls.
''' </summary>
Public Class HaverDALSqlServer
    Implements IHaverDAL

#Region "Métodos de DAL"

    ''' <summary>
    ''' Returns an open reader over Haver rows filtered by whichever criteria were given. A value of
    ''' 0 for the codes, amount and receipt numbers, -1 for the liquidated flag and the default Date
    ''' for the dates each mean "no filter". The caller owns the reader and must close it before the
    ''' same connection runs another command, unless the connection allows multiple active result
    ''' sets.
    ''' </summary>
    Private Function _consultar( _
                                  ByRef BDados As BancoDeDados, _
                                  Optional ByVal CdHaver As Int32 = 0, _
                                  Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                                  Optional ByVal VlHaver As Decimal = 0D, _
                                  Optional ByVal DtInicial As Date = Nothing, _
                                  Optional ByVal DtFinal As Date = Nothing, _
                                  Optional ByVal IcHaverLiquidado As Int32 = -1, _
                                  Optional ByVal NoRecebimentoEmitido As Integer = 0, _
                                  Optional ByVal NoRecebimentoRecebido As Integer = 0 _
                                  ) As DbDataReader Implements IHaverDAL._consultar

        ' The same arguments go to the SQL builder, so any change to which values mean "not given"
        ' has to be made both there and in the checks below.
        Dim sql As String = HaverDALSQL._consultarSQLSelect(CdHaver, CdPessoaUsuaria, VlHaver, DtInicial, DtFinal, IcHaverLiquidado, NoRecebimentoEmitido, NoRecebimentoRecebido)

        ' BDados.Conexao must hold a SqlConnection, or this cast throws InvalidCastException
        ' before any SQL runs.
        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        With command
            If CdHaver <> 0 Then
                .Parameters.Add("@CdHaver", SqlDbType.Int)
                .Parameters("@CdHaver").Value = CdHaver
            End If

            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If

            ' A zero amount counts as absent, so this method cannot filter for Haver rows whose
            ' value is exactly 0.
            If VlHaver <> 0 Then
                .Parameters.Add("@VlHaver", SqlDbType.Decimal)
                .Parameters("@VlHaver").Value = VlHaver
            End If

            ' The range is bound only when both ends are set: a DtInicial with DtFinal left as
            ' Nothing adds neither parameter. SqlDbType.Date sends only the date part of each
            ' value.
            If DtInicial <> New DateTime AndAlso DtFinal <> New DateTime Then
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters.Add("@DtFinal", SqlDbType.Date)

                .Parameters("@DtInicial").Value = DtInicial
                .Parameters("@DtFinal").Value = DtFinal
            End If

            ' -1 is the "any" marker, so both 0 and 1 filter. The flag goes out as Int here, while
            ' _alterarSituacaoDoHaver sends it as Bit.
            If IcHaverLiquidado <> -1 Then
                .Parameters.Add("@IcHaverLiquidado", SqlDbType.Int)
                .Parameters("@IcHaverLiquidado").Value = IcHaverLiquidado
            End If

            ' Receipt numbers also treat 0 as absent, so receipt number 0 cannot be searched for.
            If NoRecebimentoEmitido <> 0 Then
                .Parameters.Add("@NoRecebimentoEmitido", SqlDbType.Int)
                .Parameters("@NoRecebimentoEmitido").Value = NoRecebimentoEmitido
            End If

            If NoRecebimentoRecebido <> 0 Then
                .Parameters.Add("@NoRecebimentoRecebido", SqlDbType.Int)
                .Parameters("@NoRecebimentoRecebido").Value = NoRecebimentoRecebido
            End If

        End With

        ' A SqlException is rethrown as ExecuteSqlException whose message
        ' ParaString.MergeSqlEParametro builds from the command and the error; any other exception
        ' passes on to the caller.
        Try
            Return command.ExecuteReader
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function

    ''' <summary>
    ''' Opens a reader for one Haver looked up by its code and user code. A zero in either skips
    ''' that parameter, and HaverDALSQL picks the SQL text from the same two values. The reader is
    ''' returned unread, and the caller must close it.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdHaver As Int32, _
                           ByRef CdPessoaUsuaria As Int32 _
                           ) As DbDataReader Implements IHaverDAL._obter


        Dim sql As String = HaverDALSQL._obterSQLSelect(CdHaver, CdPessoaUsuaria)

        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        With command
            If CdHaver <> 0 Then
                .Parameters.Add("@CdHaver", SqlDbType.Int)
                .Parameters("@CdHaver").Value = CdHaver
            End If

            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If

        End With

        Try
            Return command.ExecuteReader
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, e), e)
        Catch e As Exception
            Throw e
        End Try

    End Function

    ''' <summary>
    ''' Inserts HaverBO as a new row using the command from _consultarComandoIncluir. All nine of
    ''' that command's parameters are declared without values, so every one is assigned below before
    ''' ExecuteNonQuery. HaverBO is only read.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef HaverBO As HaverBO) Implements IHaverDAL._incluir
        With BDados
            Dim command As DbCommand = _consultarComandoIncluir(.Conexao)
            With HaverBO


                ' Zero codes and receipt numbers are stored as NULL rather than 0; for example, a
                ' CdHaver of 0 reaches the insert command as DBNull.
                If .CdHaver <> 0 Then
                    command.Parameters.Item("@Cd_Haver").Value = .CdHaver
                Else
                    command.Parameters.Item("@Cd_Haver").Value = Convert.DBNull
                End If


                If .CdPessoaUsuaria <> 0 Then
                    command.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    command.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If


                ' Nothing becomes NULL, but an empty string is sent as it is.
                If .DsHaver IsNot Nothing Then
                    command.Parameters.Item("@Ds_Haver").Value = .DsHaver
                Else
                    command.Parameters.Item("@Ds_Haver").Value = Convert.DBNull
                End If


                ' The default DateTime marks an unset date and goes out as NULL; that value is
                ' also outside the range SQL Server's DateTime type accepts.
                If .DtHaver <> New DateTime Then
                    command.Parameters.Item("@Dt_Haver").Value = .DtHaver
                Else
                    command.Parameters.Item("@Dt_Haver").Value = Convert.DBNull
                End If


                ' The flags and the amount are replaced by DBNull only when the property itself
                ' holds DBNull; otherwise they are sent as read, including 0.
                If Not IsDBNull(.IcHaverLiquidado) Then
                    command.Parameters.Item("@Ic_HaverLiquidado").Value = .IcHaverLiquidado
                Else
                    command.Parameters.Item("@Ic_HaverLiquidado").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcSincronizado) Then
                    command.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    command.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
                End If


                If .NoRecebimentoEmitido <> 0 Then
                    command.Parameters.Item("@No_RecebimentoEmitido").Value = .NoRecebimentoEmitido
                Else
                    command.Parameters.Item("@No_RecebimentoEmitido").Value = Convert.DBNull
                End If

                If .NoRecebimentoRecebido <> 0 Then
                    command.Parameters.Item("@No_RecebimentoRecebido").Value = .NoRecebimentoRecebido
                Else
                    command.Parameters.Item("@No_RecebimentoRecebido").Value = Convert.DBNull
                End If

                If Not IsDBNull(.VlHaver) Then
                    command.Parameters.Item("@Vl_Haver").Value = .VlHaver
                Else
                    command.Parameters.Item("@Vl_Haver").Value = Convert.DBNull
                End If

            End With

            ' A SqlException, such as a key violation, is rethrown as ExecuteSqlException, with
            ' the command passed as IDbCommand to the message builder.
            Try
                command.ExecuteNonQuery()
            Catch e As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DirectCast(command, IDbCommand), e), e)
            Catch e As Exception
                Throw e
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Updates the row for HaverBO using the command from _consultarComandoAtualizar, with the same
    ''' nine parameters and NULL rules as _incluir. A new column therefore has to be added to both
    ''' fill blocks and both command factories.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef HaverBO As HaverBO) Implements IHaverDAL._alterar

        With BDados
            Dim command As DbCommand = _consultarComandoAtualizar(.Conexao)
            With HaverBO

                ' The keys follow the zero-to-NULL rule too, so a HaverBO with CdHaver 0 sends
                ' NULL as its key value.
                If .CdHaver <> 0 Then
                    command.Parameters.Item("@Cd_Haver").Value = .CdHaver
                Else
                    command.Parameters.Item("@Cd_Haver").Value = Convert.DBNull
                End If


                If .CdPessoaUsuaria <> 0 Then
                    command.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    command.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If


                If .DsHaver IsNot Nothing Then
                    command.Parameters.Item("@Ds_Haver").Value = .DsHaver
                Else
                    command.Parameters.Item("@Ds_Haver").Value = Convert.DBNull
                End If


                ' As in _incluir, an unset date is sent as NULL rather than being left out of the
                ' command.
                If .DtHaver <> New DateTime Then
                    command.Parameters.Item("@Dt_Haver").Value = .DtHaver
                Else
                    command.Parameters.Item("@Dt_Haver").Value = Convert.DBNull
                End If


                If Not IsDBNull(.IcHaverLiquidado) Then
                    command.Parameters.Item("@Ic_HaverLiquidado").Value = .IcHaverLiquidado
                Else
                    command.Parameters.Item("@Ic_HaverLiquidado").Value = Convert.DBNull
                End If

                If Not IsDBNull(.IcSincronizado) Then
                    command.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
                Else
                    command.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
                End If


                If .NoRecebimentoEmitido <> 0 Then
                    command.Parameters.Item("@No_RecebimentoEmitido").Value = .NoRecebimentoEmitido
                Else
                    command.Parameters.Item("@No_RecebimentoEmitido").Value = Convert.DBNull
                End If

                If .NoRecebimentoRecebido <> 0 Then
                    command.Parameters.Item("@No_RecebimentoRecebido").Value = .NoRecebimentoRecebido
                Else
                    command.Parameters.Item("@No_RecebimentoRecebido").Value = Convert.DBNull
                End If

                ' The amount is sent as read unless it holds DBNull.
                If Not IsDBNull(.VlHaver) Then
                    command.Parameters.Item("@Vl_Haver").Value = .VlHaver
                Else
                    command.Parameters.Item("@Vl_Haver").Value = Convert.DBNull
                End If

            End With

            Try
                command.ExecuteNonQuery()
            Catch e As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DirectCast(command, IDbCommand), e), e)
            Catch e As Exception
                Throw e
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes the Haver identified by both codes. Unlike the insert and update paths, the codes
    ''' are bound directly with no zero-to-NULL step, so 0 is sent as the value 0.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, _
                         ByRef cdHaver As Int32, _
                         ByRef cdPessoaUsuaria As Int32) Implements IHaverDAL._excluir

        With BDados
            ' The factory declares the two key parameters without values; the next two lines set
            ' them before execution.
            Dim command As DbCommand = _consultarComandoExcluir(.Conexao, cdHaver, cdPessoaUsuaria)
            command.Parameters.Item("@Cd_Haver").Value = cdHaver
            command.Parameters.Item("@Cd_PessoaUsuaria").Value = cdPessoaUsuaria

            Try
                command.ExecuteNonQuery()
            Catch e As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DirectCast(command, IDbCommand), e), e)
            Catch e As Exception
                Throw e
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reports whether a Haver with the given codes exists by running HaverDALSQL's existence query
    ''' and checking its scalar. A zero code leaves its parameter out, and the SQL text is chosen
    ''' from the same values.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdHaver As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IHaverDAL._existe
        Dim sql As String = HaverDALSQL._existeSQLSelect(CdHaver, CdPessoaUsuaria)

        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

        With command
            If CdHaver <> 0 Then
                .Parameters.Add("@CdHaver", SqlDbType.Int)
                .Parameters("@CdHaver").Value = CdHaver
            End If
            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If
        End With

        ' Storing the scalar as String relies on implicit conversion. A returned 15 becomes "15"
        ' and gives True. When no row matches, ExecuteScalar returns Nothing, which VB compares as
        ' equal to String.Empty, giving False.
        Dim cdHaverReturn As String

        Try
            cdHaverReturn = command.ExecuteScalar()
            If cdHaverReturn <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Returns the single value of HaverDALSQL's identifier query, converted to Int32; the query
    ''' takes no parameters. A DBNull result cannot convert, so it reaches the caller as an
    ''' InvalidCastException rather than an ExecuteSqlException.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IHaverDAL._consultarIdentificador
        Dim sql As String = HaverDALSQL._consultarSQLSelectIdentificador()

        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

        Try
            Return command.ExecuteScalar
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum number of one Haver, returning 0 when the stored value is NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                      ByRef CdHaver As Int32, _
                                      ByRef CdPessoaUsuaria As Int32 _
                                      ) As Int32 Implements IHaverDAL._obterNoCheckSum

        Dim sql As String = HaverDALSQL._obterNoCheckSumSQLSelect(CdHaver, CdPessoaUsuaria)

        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        With command
            If CdHaver <> 0 Then
                .Parameters.Add("@CdHaver", SqlDbType.Int)
                .Parameters("@CdHaver").Value = CdHaver
            End If

            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If

        End With

        Try
            ' The scalar query is executed twice: the first result is only tested for DBNull,
            ' which maps to 0, and the second is converted to Int32 and returned.
            If IsDBNull(command.ExecuteScalar) Then
                Return 0
            Else
                Return command.ExecuteScalar
            End If
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Has the database recompute the checksum of one Haver row using the command from
    ''' _obterComandoCheckSumDeRegistroPAF. Only the two keys are bound, with zero becoming NULL as
    ''' in _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HaverBO As HaverBO) Implements IHaverDAL._atualizarCheckSumDeRegistroPAF
        With BDados
            Dim command As DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)
            With HaverBO
                If .CdHaver <> 0 Then
                    command.Parameters.Item("@Cd_Haver").Value = .CdHaver
                Else
                    command.Parameters.Item("@Cd_Haver").Value = Convert.DBNull
                End If


                If .CdPessoaUsuaria <> 0 Then
                    command.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
                Else
                    command.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
            End With

            Try
                command.ExecuteNonQuery()
            Catch e As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DirectCast(command, IDbCommand), e), e)
            Catch e As Exception
                Throw e
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update from HaverDALSQL, which takes no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IHaverDAL._atualizarCheckSumDeTabelaPAF
        With BDados
            Dim command As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)

            Try
                command.ExecuteNonQuery()
            Catch e As SqlException
                Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(DirectCast(command, IDbCommand), e), e)
            Catch e As Exception
                Throw e
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0; any other number gives False.
    ''' Database errors surface as exceptions, not as a False result.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IHaverDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = HaverDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        Dim validado As Boolean = False
        Try
            If command.ExecuteScalar = 0 Then
                validado = True
            End If
            Return validado
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, e), e)
        Catch e As Exception
            Throw (e)
        End Try
    End Function

    ''' <summary>
    ''' Validates the checksum of one row. The parameters are declared here rather than in a
    ''' factory, and zero keys become NULL. validado stays False unless the scalar equals 0, so a
    ''' result of 3 returns False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HaverBO As HaverBO) As Boolean Implements IHaverDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = HaverDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))
        Dim validado As Boolean
        command.Parameters.Add("@Cd_Haver", SqlDbType.Int)
        command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
        With HaverBO
            If .CdHaver <> 0 Then
                command.Parameters.Item("@Cd_Haver").Value = .CdHaver
            Else
                command.Parameters.Item("@Cd_Haver").Value = Convert.DBNull
            End If


            If .CdPessoaUsuaria <> 0 Then
                command.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                command.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

        End With

        Try
            If command.ExecuteScalar = 0 Then
                validado = True
            End If
            Return validado

        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Sets the liquidated flag of one Haver. Each argument is bound only when it differs from its
    ''' "not given" value: 0 for the codes and -1 for the flag. Unlike the query methods, the SQL
    ''' text is fetched without the arguments, so it does not vary with which parameters are bound.
    ''' </summary>
    Private Sub _alterarSituacaoDoHaver(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdHaver As Integer, IcHaverLiquidado As Integer) Implements IHaverDAL._alterarSituacaoDoHaver
        Dim sql As String = HaverDALSQL._alterarSituacaoDoHaverSQL()
        Dim command As New SqlCommand(sql, DirectCast(BDados.Conexao, SqlConnection))

        With command
            If CdHaver <> 0 Then
                .Parameters.Add("@CdHaver", SqlDbType.Int)
                .Parameters("@CdHaver").Value = CdHaver
            End If

            If CdPessoaUsuaria <> 0 Then
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End If

            If IcHaverLiquidado <> -1 Then
                ' The flag is bound as Bit, so 0 goes out as false and 1 as true.
                .Parameters.Add("@IcHaverLiquidado", SqlDbType.Bit)
                .Parameters("@IcHaverLiquidado").Value = IcHaverLiquidado
            End If
        End With

        Try
            command.ExecuteNonQuery()
        Catch e As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, e), e)
        Catch e As Exception
            Throw e
        End Try
    End Sub

#End Region

#Region "Métodos privados"

    ''' <summary>
    ''' Builds an insert command on the given connection without running it. All nine parameters are
    ''' declared, typed, sized and tied by SourceColumn to their column names, but none has a value;
    ''' _incluir fills every one before running it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strSql As String = HaverDALSQL._consultarSQLInsert()

        Dim command As New SqlCommand(strSql, DirectCast(conexao, SqlConnection))
        With command

            .Parameters.Add("@Cd_Haver", SqlDbType.Int, 10, "Cd_Haver")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' Ds_Haver is declared as VarChar 200, so a longer description is cut to 200
            ' characters when sent.
            .Parameters.Add("@Ds_Haver", SqlDbType.VarChar, 200, "Ds_Haver")
            .Parameters.Add("@Dt_Haver", SqlDbType.DateTime, 10, "Dt_Haver")
            .Parameters.Add("@Ic_HaverLiquidado", SqlDbType.Bit, 6, "Ic_HaverLiquidado")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_RecebimentoEmitido", SqlDbType.Int, 10, "No_RecebimentoEmitido")
            .Parameters.Add("@No_RecebimentoRecebido", SqlDbType.Int, 10, "No_RecebimentoRecebido")
            .Parameters.Add("@Vl_Haver", SqlDbType.Decimal, 15, "Vl_Haver")

        End With
        Return command
    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert factory, but over the update SQL. Keep the two
    ''' lists identical, since _alterar fills exactly these names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strSql As String = HaverDALSQL._consultarSQLUpdate()

        Dim command As New SqlCommand(strSql, DirectCast(conexao, SqlConnection))
        With command

            .Parameters.Add("@Cd_Haver", SqlDbType.Int, 10, "Cd_Haver")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_Haver", SqlDbType.VarChar, 200, "Ds_Haver")
            .Parameters.Add("@Dt_Haver", SqlDbType.DateTime, 10, "Dt_Haver")
            .Parameters.Add("@Ic_HaverLiquidado", SqlDbType.Bit, 6, "Ic_HaverLiquidado")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_RecebimentoEmitido", SqlDbType.Int, 10, "No_RecebimentoEmitido")
            .Parameters.Add("@No_RecebimentoRecebido", SqlDbType.Int, 10, "No_RecebimentoRecebido")
            .Parameters.Add("@Vl_Haver", SqlDbType.Decimal, 15, "Vl_Haver")

        End With
        Return command
    End Function

    ''' <summary>
    ''' Builds the delete command with the two key parameters declared and empty; _excluir sets
    ''' their values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdHaver As Int32, ByRef CdPessoaUsuaria As Int32) As DbCommand
        Dim strSql As String = HaverDALSQL._consultarSQLDelete()

        Dim command As New SqlCommand(strSql, DirectCast(conexao, SqlConnection))
        With command
            .Parameters.Add("@Cd_Haver", SqlDbType.Int, 10, "Cd_Haver")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With
        Return command

    End Function

    ''' <summary>
    ''' Command for the per-row checksum update, declaring only the two keys that
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim strSQl As String = HaverDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim command As New SqlCommand(strSQl, DirectCast(conexao, SqlConnection))
        With command

            .Parameters.Add("@Cd_Haver", SqlDbType.Int, 10, "Cd_Haver")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        End With
        Return command

    End Function

    ''' <summary>
    ''' Wraps HaverDALSQL's table checksum update in a command that has no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim strSQl As String = HaverDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim command As New SqlCommand(strSQl, DirectCast(conexao, SqlConnection))

        Return command

    End Function

#End Region

End Class
