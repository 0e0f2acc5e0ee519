' Data access for the ConferenciaDeColetaDeSangria entity on SQL Server, exposed through
' IConferenciaDeColetaDeSangriaDAL. Every method takes SQL text from
' ConferenciaDeColetaDeSangriaDALSQL, runs it on the open connection in BancoDeDados.Conexao, and
' binds its integer and field values as parameters instead of placing them in the text. Queries
' return an open reader, a scalar or a Boolean. Include, update, delete and checksum updates go
' through private factories in the Comandos region, which declare each parameter before the caller
' fills in values. Any SqlException is rethrown as ExecuteSqlException, carrying text built from
' the command and the error.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient

''' <summary>
''' The public surface is the interface; the members are Private and can be reached only through an
''' IConferenciaDeColetaDeSangriaDAL reference. The class keeps no fields, so all state comes from
''' the BancoDeDados argument.
''' </summary>
Public Class ConferenciaDeColetaDeSangriaDALSqlServer
Implements IConferenciaDeColetaDeSangriaDAL

#Region "Consultar"

    ''' <summary>
    ''' Consulta os dados da entidade ConferenciaDeColetaDeSangria
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Integer</param>
    ''' <param name="NoColetaDeSangria">Integer</param>
    Private Function _consultar(ByRef BDados As BancoDeDados _
                                , Optional ByVal CdPessoaUsuaria As Integer = 0 _
                                , Optional ByVal NoColetaDeSangria As Integer = 0 _
                                ) As System.Data.Common.DbDataReader Implements IConferenciaDeColetaDeSangriaDAL._consultar
        ' The SQL text is built from the same two values that decide, below, which parameters get
        ' added. The text and the parameter list must therefore stay in step: a placeholder in the
        ' text with no added parameter makes SQL Server raise an error.
        Dim strSQL As String = ConferenciaDeColetaDeSangriaDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoColetaDeSangria)
        Dim cmm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        ' A zero key means "not given". No @CdPessoaUsuaria parameter is added in that case. For
        ' example, a call with (0, 15) binds only @NoColetaDeSangria = 15.
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' Same rule as above for the second key. Query parameters here are named without the
        ' underscore used by the insert, update and delete commands (@No_ColetaDeSangria).
        If NoColetaDeSangria <> 0 Then
            With cmm
                .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
                .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
            End With
        End If


        Dim dtrRetorno As SqlClient.SqlDataReader

        Try
            ' The reader is returned open and the caller owns it. By default, SqlClient allows
            ' only one open reader per connection, so the caller must close it before running
            ' another command on BDados.Conexao.
            dtrRetorno = cmm.ExecuteReader()
            Return dtrRetorno
        Catch ex As SqlException
            ' The SqlException is wrapped with a message built from the command and the error, and
            ' the original is kept as the inner exception.
            Throw New ExecuteSqlException(Global.BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Consulta os dados da entidade ConferenciaDeColetaDeSangria
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados _
                                , ByRef CdPessoaUsuaria As Integer _
                                , ByRef NoColetaDeSangria As Integer _
                                ) As System.Data.Common.DbDataReader Implements IConferenciaDeColetaDeSangriaDAL._obter
        ' Works like _consultar, but with the SQL from _obterSQLSelect. Its keys are not optional,
        ' yet a zero key is still left unbound, exactly as in _consultar.
        Dim strSQL As String = ConferenciaDeColetaDeSangriaDALSQL._obterSQLSelect(CdPessoaUsuaria, NoColetaDeSangria)
        Dim cmm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoColetaDeSangria <> 0 Then
            With cmm
                .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
                .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
            End With
        End If


        Dim dtrRetorno As SqlClient.SqlDataReader

        Try
            ' As in _consultar, the open reader belongs to the caller, who must close it.
            dtrRetorno = cmm.ExecuteReader()
            Return dtrRetorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Global.BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Manipulações"

    ''' <summary>
    ''' Inclui os dados da entidade ConferenciaDeColetaDeSangria
    ''' </summary>
    ''' <param name="ConferenciaDeColetaDeSangriaBO">ConferenciaDeColetaDeSangriaBO</param>
    Private Sub _incluir(ByRef BDados As BancoDeDados _
                        , ByRef ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO) Implements IConferenciaDeColetaDeSangriaDAL._incluir
        ' The factory returns a command with all six parameters declared and no values. Every
        ' parameter must receive a value below before ExecuteNonQuery runs.
        Dim cmm As System.Data.Common.DbCommand
        cmm = _consultarComandoIncluir(BDados.Conexao)

        ' Each field is mapped to its parameter, and a "blank" value is stored as NULL. Zero
        ' counts as blank for integers, Nothing for the text and Date.MinValue for the date. For
        ' example, NoLanCcBancaria = 0 is written as NULL, not as 0.
        With ConferenciaDeColetaDeSangriaBO
            If .CdPessoaUsuaria <> 0 Then cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmm.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            If Not .DsObservacao Is Nothing Then cmm.Parameters("@Ds_Observacao").Value = .DsObservacao Else cmm.Parameters("@Ds_Observacao").Value = DBNull.Value
            If .DtConferenciaDeColetaDeSangria <> Date.MinValue Then cmm.Parameters("@Dt_ConferenciaDeColetaDeSangria").Value = .DtConferenciaDeColetaDeSangria Else cmm.Parameters("@Dt_ConferenciaDeColetaDeSangria").Value = DBNull.Value
            ' Only a DBNull value is sent as NULL here; any other value of IcSincronizado is
            ' passed through as it is.
            If Not IsDBNull(.IcSincronizado) Then cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmm.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            If .NoColetaDeSangria <> 0 Then cmm.Parameters("@No_ColetaDeSangria").Value = .NoColetaDeSangria Else cmm.Parameters("@No_ColetaDeSangria").Value = DBNull.Value
            If .NoLanCcBancaria <> 0 Then cmm.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria Else cmm.Parameters("@No_LanCcBancaria").Value = DBNull.Value
        End With

        ' No result is read. The effect of the insert depends entirely on the SQL text from
        ' _consultarSQLInsert.
        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Global.BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Altera os dados da entidade ConferenciaDeColetaDeSangria
    ''' </summary>
    ''' <param name="ConferenciaDeColetaDeSangriaBO">ConferenciaDeColetaDeSangriaBO</param>
    Private Sub _alterar(ByRef BDados As BancoDeDados _
                            , ByRef ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO) Implements IConferenciaDeColetaDeSangriaDAL._alterar
        ' Same six parameters and the same blank-to-NULL mapping as _incluir. Which of them act as
        ' keys and which as new values depends on the text from _consultarSQLUpdate.
        Dim cmm As System.Data.Common.DbCommand
        cmm = _consultarComandoAtualizar(BDados.Conexao)

        ' The key fields CdPessoaUsuaria and NoColetaDeSangria follow the same rule, so a zero key
        ' is sent as NULL.
        With ConferenciaDeColetaDeSangriaBO
            If .CdPessoaUsuaria <> 0 Then cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmm.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            If Not .DsObservacao Is Nothing Then cmm.Parameters("@Ds_Observacao").Value = .DsObservacao Else cmm.Parameters("@Ds_Observacao").Value = DBNull.Value
            If .DtConferenciaDeColetaDeSangria <> Date.MinValue Then cmm.Parameters("@Dt_ConferenciaDeColetaDeSangria").Value = .DtConferenciaDeColetaDeSangria Else cmm.Parameters("@Dt_ConferenciaDeColetaDeSangria").Value = DBNull.Value
            If Not IsDBNull(.IcSincronizado) Then cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado Else cmm.Parameters("@Ic_Sincronizado").Value = DBNull.Value
            If .NoColetaDeSangria <> 0 Then cmm.Parameters("@No_ColetaDeSangria").Value = .NoColetaDeSangria Else cmm.Parameters("@No_ColetaDeSangria").Value = DBNull.Value
            If .NoLanCcBancaria <> 0 Then cmm.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria Else cmm.Parameters("@No_LanCcBancaria").Value = DBNull.Value
        End With

        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Global.BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Exclui os dados da entidade ConferenciaDeColetaDeSangria
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Integer</param>
    ''' <param name="NoColetaDeSangria">Integer</param>
    Private Sub _excluir(ByRef BDados As BancoDeDados _
                            , ByRef CdPessoaUsuaria As Integer _
                            , ByRef NoColetaDeSangria As Integer _
                            ) Implements IConferenciaDeColetaDeSangriaDAL._excluir
        Dim cmm As System.Data.Common.DbCommand

        ' The two key values are passed to the factory, but the factory only declares the
        ' parameters. The values are assigned on the next lines.
        cmm = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoColetaDeSangria)
        ' Unlike include and update, zero is not turned into NULL here. A zero key is sent as the
        ' integer 0.
        cmm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmm.Parameters("@No_ColetaDeSangria").Value = NoColetaDeSangria

        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Global.BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

#Region "Existe"

    ''' <summary>
    ''' Verifica se o objeto existe
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Integer</param>
    ''' <param name="NoColetaDeSangria">Integer</param>
    ''' <returns>Boolean</returns>
    Private Function _existe(ByRef BDados As BancoDeDados _
                            , ByRef CdPessoaUsuaria As Integer _
                            , ByRef NoColetaDeSangria As Integer _
                            ) As Boolean Implements IConferenciaDeColetaDeSangriaDAL._existe
        ' Same binding rule as _consultar: a key is added as a parameter only when it is nonzero.
        Dim strSQL As String = ConferenciaDeColetaDeSangriaDALSQL._existeSQLSelect(CdPessoaUsuaria, NoColetaDeSangria)
        Dim cmm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoColetaDeSangria <> 0 Then
            With cmm
                .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
                .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
            End With
        End If

        ' The scalar is converted to String. When the query returns no row, ExecuteScalar gives
        ' Nothing, and VB string comparison treats Nothing as equal to String.Empty, so the result
        ' is False.
        Dim strRetorno As String

        Try
            strRetorno = cmm.ExecuteScalar()
            ' Any non-empty first column of the first row counts as "exists". For example, a
            ' returned 1 becomes "1" and gives True.
            If strRetorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Global.BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Obter Auto-Incremento"

    ''' <summary>
    ''' Consulta o auto-incremento da tabela referente a entidade ConferenciaDeColetaDeSangria
    ''' </summary>
    ''' <returns>Int32</returns>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IConferenciaDeColetaDeSangriaDAL._consultarIdentificador
        ' The command takes no parameters. The scalar it returns is implicitly converted to
        ' Integer on return.
        Dim strSQL As String = ConferenciaDeColetaDeSangriaDALSQL._consultarSQLSelectIdentificador()
        Dim cmm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        Try
            Return cmm.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Global.BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "checkSum Fiscal"

    ''' <summary>
    ''' Consulta o checksum vinculado à entidade ConferenciaDeColetaDeSangria
    ''' </summary>
    ''' <returns>Int32</returns>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados _
                                    , ByRef CdPessoaUsuaria As Integer _
                                    , ByRef NoColetaDeSangria As Integer _
                                    ) As Integer Implements IConferenciaDeColetaDeSangriaDAL._obterNoCheckSum

        ' A zero key is left unbound, as in the query methods. The scalar is then read as the
        ' stored checksum.
        Dim strSQL As String = ConferenciaDeColetaDeSangriaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoColetaDeSangria)
        Dim cmm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoColetaDeSangria <> 0 Then
            With cmm
                .Parameters.Add("@NoColetaDeSangria", SqlDbType.Int)
                .Parameters("@NoColetaDeSangria").Value = NoColetaDeSangria
            End With
        End If

        Try
            ' A NULL checksum is reported as 0. Any other value is converted to Integer, so
            ' callers cannot tell a NULL checksum from a stored 0.
            If IsDBNull(cmm.ExecuteScalar()) Then
                Return 0
            Else
                Return cmm.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(Global.BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Faz update no checksum vinculado à entidade ConferenciaDeColetaDeSangria
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados _
                                            , ByRef ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO _
                                            ) Implements IConferenciaDeColetaDeSangriaDAL._atualizarCheckSumDeRegistroPAF

        ' Only the two key parameters are declared, and the BO's other fields are ignored. A zero
        ' key is sent as NULL, as in _incluir.
        Dim cmm As System.Data.Common.DbCommand
        cmm = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ConferenciaDeColetaDeSangriaBO
            If .CdPessoaUsuaria <> 0 Then cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria Else cmm.Parameters("@Cd_PessoaUsuaria").Value = DBNull.Value
            If .NoColetaDeSangria <> 0 Then cmm.Parameters("@No_ColetaDeSangria").Value = .NoColetaDeSangria Else cmm.Parameters("@No_ColetaDeSangria").Value = DBNull.Value
        End With

        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Global.BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Faz update no checksum vinculado à tabela CheckSum, onde é gravado o checksum de todas as tabelas que contém registro PAF
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IConferenciaDeColetaDeSangriaDAL._atualizarCheckSumDeTabelaPAF
        ' Runs the table-level checksum update with no parameters. It shares the connection and
        ' any transaction that BDados holds.
        Dim cmm As System.Data.Common.DbCommand
        cmm = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Global.BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Faz validação do checksum da tabela vinculada à entidade ConferenciaDeColetaDeSangria
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IConferenciaDeColetaDeSangriaDAL._validarCheckSumDeTabelaPAF
        ' _validaChekSum starts as False. Only a scalar equal to 0 turns it True, so any other
        ' number gives False.
        Dim strSQL As String = ConferenciaDeColetaDeSangriaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)
        Dim _validaChekSum As Boolean = False

        Try
            ' The scalar is compared late-bound with 0. A result of 0 is read as "checksum
            ' matches".
            If cmm.ExecuteScalar() = 0 Then
                _validaChekSum = True
            End If
            Return _validaChekSum
        Catch ex As SqlException
            Throw New ExecuteSqlException(Global.BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Faz validação do checksum do registro vinculado à entidade ConferenciaDeColetaDeSangria
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados _
                                                    , ByRef ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO _
                                                    ) As Boolean Implements IConferenciaDeColetaDeSangriaDAL._validarCheckSumDeRegistroPAF
        ' The per-record check uses the underscore-style parameter names. A zero key is simply not
        ' added, so the SQL text must cope with a missing parameter or it will fail.
        Dim strSQL As String = ConferenciaDeColetaDeSangriaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmm As SqlCommand = New SqlCommand(strSQL, BDados.Conexao)
        Dim _validaChekSum As Boolean

        With ConferenciaDeColetaDeSangriaBO
            If .CdPessoaUsuaria <> 0 Then cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = .CdPessoaUsuaria
            If .NoColetaDeSangria <> 0 Then cmm.Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int).Value = .NoColetaDeSangria
        End With

        Try
            ' The same rule as the table check: a scalar of 0 means valid. Otherwise the Boolean
            ' keeps its default of False.
            If cmm.ExecuteScalar() = 0 Then
                _validaChekSum = True
            End If
            Return _validaChekSum
        Catch ex As SqlException
            Throw New ExecuteSqlException(Global.BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmm, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Comandos"

    ''' <summary>
    ''' Builds the insert command with the six parameters declared but without values. The fourth
    ''' argument of each Add is the source column name, which is used when the command is bound to
    ''' rows of a DataTable.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String = ConferenciaDeColetaDeSangriaDALSQL._consultarSQLInsert()
        Dim cmm As SqlCommand = New SqlCommand(strSQL, conexao)

        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' Ds_Observacao is declared as VarChar with length 100. The sizes given for the Int,
        ' DateTime and Bit parameters have no effect on those fixed-size types.
        cmm.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 100, "Ds_Observacao")
        cmm.Parameters.Add("@Dt_ConferenciaDeColetaDeSangria", SqlDbType.DateTime, 10, "Dt_ConferenciaDeColetaDeSangria")
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmm.Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int, 10, "No_ColetaDeSangria")
        cmm.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")

        Return cmm
    End Function

    ''' <summary>
    ''' Declares the same six parameters as the insert factory. Both lists must match the
    ''' placeholders in their SQL texts, and the fill-in code in _incluir and _alterar must match
    ''' these names.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String = ConferenciaDeColetaDeSangriaDALSQL._consultarSQLUpdate()
        Dim cmm As SqlCommand = New SqlCommand(strSQL, conexao)

        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 100, "Ds_Observacao")
        cmm.Parameters.Add("@Dt_ConferenciaDeColetaDeSangria", SqlDbType.DateTime, 10, "Dt_ConferenciaDeColetaDeSangria")
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmm.Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int, 10, "No_ColetaDeSangria")
        cmm.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")

        Return cmm
    End Function

    ''' <summary>
    ''' The two key arguments are not used here; only the parameter declarations are built, and
    ''' _excluir assigns the values.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection _
                                            , ByRef CdPessoaUsuaria As Integer _
                                            , ByRef NoColetaDeSangria As Integer _
                                            ) As System.Data.Common.DbCommand
        Dim strSQL As String = ConferenciaDeColetaDeSangriaDALSQL._consultarSQLDelete()
        Dim cmm As SqlCommand = New SqlCommand(strSQL, conexao)

        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int, 10, "No_ColetaDeSangria")

        Return cmm
    End Function

    ''' <summary>
    ''' Declares only the two key parameters for the per-record checksum update.
    ''' _atualizarCheckSumDeRegistroPAF fills them in.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String = ConferenciaDeColetaDeSangriaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cmm As SqlCommand = New SqlCommand(strSQL, conexao)

        cmm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmm.Parameters.Add("@No_ColetaDeSangria", SqlDbType.Int, 10, "No_ColetaDeSangria")

        Return cmm
    End Function

    ''' <summary>
    ''' Returns the table-level checksum update command without parameters. The SQL text from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL must therefore have no placeholders.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim strSQL As String = ConferenciaDeColetaDeSangriaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim cmm As SqlCommand = New SqlCommand(strSQL, conexao)

        Return cmm
    End Function

#End Region

End Class
