' Reads and writes LanBancoHoras rows in SQL Server for the ILanBancoHorasDAL contract, identified
' by the four-part key CdFuncionario, CdPessoaUsuaria, DtLancamento and NoLancamentoBancoHoras.
' Each method takes its SQL text from LanBancoHorasDALSQL, builds a SqlCommand on the connection
' held by BDados.Conexao, binds parameters and executes it. The connection is never opened or
' closed here, so the caller must open it first and keep it open while any returned reader is in
' use. Key values equal to their type's default (0 or DateTime.MinValue) count as absent: lookups
' leave out that parameter, and writes send DBNull. Every SqlException is rethrown as
' ExecuteSqlException with a text built from the failing command.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.Common

Imports BriviLio.Valor.Comum.Conversor
Imports System.Data

''' <summary>
''' Every member is Private and reachable only through the interface methods named in its Implements
''' clause, except the command builders in the Comandos regions, which are internal helpers for the
''' write and checksum methods.
''' </summary>
Public Class LanBancoHorasDALSqlServer
    Implements BriviLio.Valor.ILanBancoHorasDAL

#Region "Consultar"
    ''' <summary>
    ''' Returns an open DbDataReader over the rows matched by the optional key values. The caller
    ''' owns the reader and must close it before running another command on the same connection,
    ''' unless that connection allows multiple active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados _
                                , Optional ByVal CdFuncionario As Int32 = Nothing _
                                , Optional ByVal CdPessoaUsuaria As Int32 = Nothing _
                                , Optional ByVal DtLancamento As DateTime = Nothing _
                                , Optional ByVal NoLancamentoBancoHoras As Int32 = 0 _
                                ) As DbDataReader Implements ILanBancoHorasDAL._consultar
        ' The SQL text is built from the same four values that decide below which parameters get
        ' bound. The text may therefore refer only to parameters for non-default values, or
        ' SqlCommand fails with an undeclared-variable error.
        Dim strSQL As String = LanBancoHorasDALSQL._consultarSQLSelect _
                            (CdFuncionario _
                            , CdPessoaUsuaria _
                            , DtLancamento _
                            , NoLancamentoBancoHoras
                            )
        ' The command is bound to the caller's connection as it is, with no Using block and no
        ' transaction assigned here.
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)

        ' For an Int32, "<> Nothing" means "<> 0". For example, CdFuncionario = 0 adds no
        ' @CdFuncionario parameter, while CdFuncionario = 15 adds it with value 15. A real key of
        ' 0 therefore cannot be used as a filter.
        If CdFuncionario <> Nothing Then
            With comando
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' For a DateTime, Nothing is DateTime.MinValue, so only an unset date is skipped. A date
        ' at midnight still counts as set and is bound.
        If DtLancamento <> Nothing Then
            With comando
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If
        If NoLancamentoBancoHoras <> Nothing Then
            With comando
                .Parameters.Add("@NoLancamentoBancoHoras", SqlDbType.Int)
                .Parameters("@NoLancamentoBancoHoras").Value = NoLancamentoBancoHoras
            End With
        End If

        ' The reader is returned while still open. Because of that, this method cannot dispose the
        ' command or close anything in Finally.
        Try
            Return comando.ExecuteReader()
        Catch ex As SqlException
            ' The text is made by ParaString.MergeSqlEParametro from the failing command and the
            ' exception. It is wrapped together with the original SqlException, which stays
            ' available as the inner exception.
            Dim strTextoSql As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(strTextoSql, ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Same binding rules as _consultar, but uses the SQL from _obterSQLSelect. The four key
    ''' arguments are ByRef for the interface only: they are read here and never changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados _
                    , ByRef CdFuncionario As Int32 _
                    , ByRef CdPessoaUsuaria As Int32 _
                    , ByRef DtLancamento As DateTime _
                    , ByRef NoLancamentoBancoHoras As Int32 _
                   ) As DbDataReader Implements ILanBancoHorasDAL._obter
        ' A zero or MinValue key is passed through to the SQL builder and also left unbound below.
        ' The two must agree on which keys count as absent.
        Dim strSQL As String = LanBancoHorasDALSQL._obterSQLSelect _
                            (CdFuncionario _
                            , CdPessoaUsuaria _
                            , DtLancamento _
                            , NoLancamentoBancoHoras _
                           )
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)

        ' The parameter names here have no underscore (@CdFuncionario), unlike the write commands
        ' further down (@Cd_Funcionario). Each set must match the SQL text it goes with.
        If CdFuncionario <> Nothing Then
            With comando
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtLancamento <> Nothing Then
            With comando
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If
        If NoLancamentoBancoHoras <> Nothing Then
            With comando
                .Parameters.Add("@NoLancamentoBancoHoras", SqlDbType.Int)
                .Parameters("@NoLancamentoBancoHoras").Value = NoLancamentoBancoHoras
            End With
        End If

        Try
            Return comando.ExecuteReader()
        Catch ex As SqlException
            Dim strTextoSql As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(strTextoSql, ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inserts one row from the business object. A fresh command from _consultarComandoIncluir
    ''' supplies all ten declared parameters, and each one gets either the property value or DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados _
                    , ByRef LanBancoHorasBO As BriviLio.Valor.LanBancoHorasBO _
                   ) Implements ILanBancoHorasDAL._incluir

        ' The command builder declares every parameter up front, so the lookups by name below
        ' cannot miss. Adding a column means adding it both there and here.
        Dim comando As DbCommand = Me._consultarComandoIncluir(BDados.Conexao)
        With LanBancoHorasBO
            ' Key properties are compared with Nothing, so 0 for integers and MinValue for the
            ' date are stored as NULL rather than as a literal zero or the minimum date.
            If Not .CdFuncionario = Nothing Then
                comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .DtLancamento = Nothing Then
                comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                comando.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If
            ' IsDBNull is true only when the property holds DBNull.Value. A zero or False value is
            ' written as it is, unlike the key fields above.
            If Not IsDBNull(.FlDigitado) Then
                comando.Parameters("@Fl_Digitado").Value = .FlDigitado
            Else
                comando.Parameters("@Fl_Digitado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' A Nothing string becomes NULL, while an empty string is sent as an empty string. The
            ' parameter is VarChar(50), so SqlParameter cuts longer text to 50 characters.
            If Not .NmHistorico Is Nothing Then
                comando.Parameters("@Nm_Historico").Value = .NmHistorico
            Else
                comando.Parameters("@Nm_Historico").Value = Convert.DBNull
            End If
            ' NoLancamentoBancoHoras = 0 is sent as NULL, which matters if this column is part of
            ' the key.
            If Not .NoLancamentoBancoHoras = Nothing Then
                comando.Parameters("@No_LancamentoBancoHoras").Value = .NoLancamentoBancoHoras
            Else
                comando.Parameters("@No_LancamentoBancoHoras").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtMinutos) Then
                comando.Parameters("@Qt_Minutos").Value = .QtMinutos
            Else
                comando.Parameters("@Qt_Minutos").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtSaldo) Then
                comando.Parameters("@Qt_Saldo").Value = .QtSaldo
            Else
                comando.Parameters("@Qt_Saldo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TpLancamento) Then
                comando.Parameters("@Tp_Lancamento").Value = .TpLancamento
            Else
                comando.Parameters("@Tp_Lancamento").Value = Convert.DBNull
            End If
        End With
        ' A plain ExecuteNonQuery is used, and the affected-row count is thrown away. An insert
        ' that adds no row raises no error here.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Dim strTextoSql As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(strTextoSql, ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Sub
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Updates one row with the same null mapping as _incluir. It uses the SQL from
    ''' _consultarSQLUpdate, whose WHERE clause is expected to use the key parameters, since the
    ''' command carries no separate original-key values.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados _
                    , ByRef LanBancoHorasBO As BriviLio.Valor.LanBancoHorasBO _
                   ) Implements ILanBancoHorasDAL._alterar

        ' The update command declares the same ten parameters as the insert command, so this block
        ' mirrors _incluir line for line and the two must be kept in step.
        Dim comando As DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
        With LanBancoHorasBO
            If Not .CdFuncionario = Nothing Then
                comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .DtLancamento = Nothing Then
                comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                comando.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigitado) Then
                comando.Parameters("@Fl_Digitado").Value = .FlDigitado
            Else
                comando.Parameters("@Fl_Digitado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmHistorico Is Nothing Then
                comando.Parameters("@Nm_Historico").Value = .NmHistorico
            Else
                comando.Parameters("@Nm_Historico").Value = Convert.DBNull
            End If
            If Not .NoLancamentoBancoHoras = Nothing Then
                comando.Parameters("@No_LancamentoBancoHoras").Value = .NoLancamentoBancoHoras
            Else
                comando.Parameters("@No_LancamentoBancoHoras").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtMinutos) Then
                comando.Parameters("@Qt_Minutos").Value = .QtMinutos
            Else
                comando.Parameters("@Qt_Minutos").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtSaldo) Then
                comando.Parameters("@Qt_Saldo").Value = .QtSaldo
            Else
                comando.Parameters("@Qt_Saldo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.TpLancamento) Then
                comando.Parameters("@Tp_Lancamento").Value = .TpLancamento
            Else
                comando.Parameters("@Tp_Lancamento").Value = Convert.DBNull
            End If
        End With
        ' The number of rows affected is not checked, so an update that matches no row completes
        ' silently.
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Dim strTextoSql As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(strTextoSql, ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes the row identified by the four key values. Unlike the other methods, it binds them
    ''' unconditionally, so a 0 or MinValue key is sent as that literal value rather than as DBNull
    ''' or left out.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados _
                    , ByRef CdFuncionario As Int32 _
                    , ByRef CdPessoaUsuaria As Int32 _
                    , ByRef DtLancamento As DateTime _
                    , ByRef NoLancamentoBancoHoras As Int32 _
                   ) Implements ILanBancoHorasDAL._excluir

        ' The builder receives the key values but only declares the parameters. The values are
        ' assigned in the With block that follows.
        Dim comando As DbCommand = Me._consultarComandoExcluir _
                    (BDados.Conexao _
                    , CdFuncionario _
                    , CdPessoaUsuaria _
                    , DtLancamento _
                    , NoLancamentoBancoHoras _
                    )
        ' All four key values must be set before execution. A parameter whose Value is never
        ' assigned is not sent to SQL Server and causes a missing-parameter error.
        With comando
            'Chave Primária
            .Parameters("@Cd_Funcionario").Value = CdFuncionario
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Dt_Lancamento").Value = DtLancamento
            .Parameters("@No_LancamentoBancoHoras").Value = NoLancamentoBancoHoras
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Dim strTextoSql As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(strTextoSql, ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Sub

#End Region

#Region "Checar Existência"
    ''' <summary>
    ''' Returns True when the existence query produces a non-empty first column. It uses the same
    ''' optional-binding rules as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados _
                    , ByRef CdFuncionario As Int32 _
                    , ByRef CdPessoaUsuaria As Int32 _
                    , ByRef DtLancamento As DateTime _
                    , ByRef NoLancamentoBancoHoras As Int32 _
                   ) As Boolean Implements ILanBancoHorasDAL._existe

        ' SQL text and parameters are derived from the same values, so a key given as 0 drops both
        ' the filter and its parameter.
        Dim strSQL As String = LanBancoHorasDALSQL._existeSQLSelect _
                            (CdFuncionario _
                            , CdPessoaUsuaria _
                            , DtLancamento _
                            , NoLancamentoBancoHoras
                            )
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)

        If CdFuncionario <> Nothing Then
            With comando
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtLancamento <> Nothing Then
            With comando
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If
        If NoLancamentoBancoHoras <> Nothing Then
            With comando
                .Parameters.Add("@NoLancamentoBancoHoras", SqlDbType.Int)
                .Parameters("@NoLancamentoBancoHoras").Value = NoLancamentoBancoHoras
            End With
        End If

        Try
            ' ExecuteScalar returns Nothing when there are no rows. Assigning that to a String
            ' keeps Nothing, and VB string comparison treats Nothing as equal to String.Empty.
            Dim existe As String = comando.ExecuteScalar()
            ' For example, no match gives Nothing and returns False, while a first column of "1"
            ' returns True. An empty-string result also returns False.
            If Not existe = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Dim strTextoSql As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(strTextoSql, ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function
#End Region

#Region "consultar Identificador"
    ''' <summary>
    ''' Runs a parameterless scalar query from _consultarSQLSelectIdentificador and returns its
    ''' first column as Int32.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados _
                   ) As Int32 Implements BriviLio.Valor.ILanBancoHorasDAL._consultarIdentificador
        Dim strSQL As String = LanBancoHorasDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)

        Try
            ' CInt applies VB conversion to whatever object ExecuteScalar returns. A decimal
            ' result is rounded to the nearest integer, with halves going to the even neighbour,
            ' and a value outside the Int32 range raises OverflowException.
            Return CInt(comando.ExecuteScalar())
        Catch ex As SqlException
            Dim strTextoSql As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(strTextoSql, ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function
#End Region

#Region "Função designada a obter o CheckSum de registro do PAF"
    ''' <summary>
    ''' Returns the stored checksum number of one row, or 0 when the query yields DBNull. It uses
    ''' the same optional-binding rules as _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados _
                    , ByRef CdFuncionario As Int32 _
                    , ByRef CdPessoaUsuaria As Int32 _
                    , ByRef DtLancamento As DateTime _
                    , ByRef NoLancamentoBancoHoras As Int32 _
                   ) As Int32 Implements ILanBancoHorasDAL._obterNoCheckSum
        Dim strSQL As String = LanBancoHorasDALSQL._obterNoCheckSumSQLSelect _
                            (CdFuncionario _
                            , CdPessoaUsuaria _
                            , DtLancamento _
                            , NoLancamentoBancoHoras
                            )
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)

        If CdFuncionario <> Nothing Then
            With comando
                .Parameters.Add("@CdFuncionario", SqlDbType.Int)
                .Parameters("@CdFuncionario").Value = CdFuncionario
            End With
        End If
        If CdPessoaUsuaria <> Nothing Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtLancamento <> Nothing Then
            With comando
                .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
                .Parameters("@DtLancamento").Value = DtLancamento
            End With
        End If
        If NoLancamentoBancoHoras <> Nothing Then
            With comando
                .Parameters.Add("@NoLancamentoBancoHoras", SqlDbType.Int)
                .Parameters("@NoLancamentoBancoHoras").Value = NoLancamentoBancoHoras
            End With
        End If

        Try
            ' The scalar query runs once for the DBNull test and a second time for the value. Each
            ' call is a separate round trip with the same parameters.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            End If
            ' If no row matches, ExecuteScalar returns Nothing rather than DBNull, so the test
            ' above does not catch it, and CInt(Nothing) yields 0.
            Return CInt(comando.ExecuteScalar())
        Catch ex As SqlException
            Dim strTextoSql As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(strTextoSql, ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function
#End Region

#Region "Função designada a atualizar o CheckSum de registro do PAF"
    ''' <summary>
    ''' Recomputes the checksum for one row. It takes only the four key properties from the business
    ''' object, using the same 0/MinValue-to-DBNull mapping as _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados _
                     , ByRef LanBancoHorasBO As BriviLio.Valor.LanBancoHorasBO _
                    ) Implements BriviLio.Valor.ILanBancoHorasDAL._atualizarCheckSumDeRegistroPAF
        ' The command carries only the four key parameters. Any other fields of the business
        ' object play no part in this update.
        Dim comando As DbCommand = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With LanBancoHorasBO
            ' A key set to its default becomes DBNull, and in SQL a comparison with NULL matches
            ' no row. A key of 0 therefore updates nothing.
            If Not .CdFuncionario = Nothing Then
                comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .DtLancamento = Nothing Then
                comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                comando.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If
            If Not .NoLancamentoBancoHoras = Nothing Then
                comando.Parameters("@No_LancamentoBancoHoras").Value = .NoLancamentoBancoHoras
            Else
                comando.Parameters("@No_LancamentoBancoHoras").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected-row count is ignored, so a key that matches no row raises no error.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Dim strTextoSql As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(strTextoSql, ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Sub
#End Region

#Region "Atualizar o CheckSum da TabelaPAF"
    ''' <summary>
    ''' Runs the table-level checksum update. It has no parameters, so its effect depends only on
    ''' the SQL from _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados _
                    ) Implements BriviLio.Valor.ILanBancoHorasDAL._atualizarCheckSumDeTabelaPAF
        ' The command comes from the matching builder at the end of the class, which only wraps
        ' the SQL text.
        Dim comando As DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Dim strTextoSql As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(strTextoSql, ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Sub
#End Region

#Region "Valida o CheckSum da TabelaPAF"
    ''' <summary>
    ''' Returns True only when the table-level validation query's scalar equals 0. Any other number
    ''' gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados _
                    ) As Boolean Implements BriviLio.Valor.ILanBancoHorasDAL._validarCheckSumDeTabelaPAF
        Dim strSQL As String = LanBancoHorasDALSQL._selectValidarCheckSumDeTabelaPAFSQL
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        Dim validar As Boolean = False
        Try
            ' ExecuteScalar returns Object, so this equality relies on late-bound comparison. For
            ' example, a result of 0 sets validar to True, and a result of 2 leaves it False.
            If comando.ExecuteScalar() = 0 Then
                validar = True
            End If
            Return validar
        Catch ex As SqlException
            Dim strTextoSql As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(strTextoSql, ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function
#End Region

#Region "Valida o check sum de um registro PAF"
    ''' <summary>
    ''' Validates the checksum of one row. It binds the four key properties, with defaults sent as
    ''' DBNull, and returns True only when the query's scalar equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados _
                           , ByRef LanBancoHorasBO As BriviLio.Valor.LanBancoHorasBO _
                          ) As Boolean Implements BriviLio.Valor.ILanBancoHorasDAL._validarCheckSumDeRegistroPAF
        Dim strSQL As String = LanBancoHorasDALSQL._selectValidarCheckSumDeRegistroPAFSQL
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        Dim validar As Boolean
        ' These declarations repeat those in _obterComandoCheckSumDeRegistroPAF but are built
        ' inline, and they must match the names used in _selectValidarCheckSumDeRegistroPAFSQL.
        comando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        comando.Parameters.Add("@No_LancamentoBancoHoras", SqlDbType.Int, 10, "No_LancamentoBancoHoras")
        With LanBancoHorasBO
            ' As in the update, a key left at 0 or MinValue is sent as NULL, and a SQL comparison
            ' against NULL matches no row.
            If Not .CdFuncionario = Nothing Then
                comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
            Else
                comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .DtLancamento = Nothing Then
                comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
            Else
                comando.Parameters("@Dt_Lancamento").Value = Convert.DBNull
            End If
            If Not .NoLancamentoBancoHoras = Nothing Then
                comando.Parameters("@No_LancamentoBancoHoras").Value = .NoLancamentoBancoHoras
            Else
                comando.Parameters("@No_LancamentoBancoHoras").Value = Convert.DBNull
            End If
        End With
        Try
            ' validar starts at the Boolean default False, so any result other than 0 returns
            ' False.
            If comando.ExecuteScalar() = 0 Then
                validar = True
            End If
            Return validar
        Catch ex As SqlException
            Dim strTextoSql As String = ParaString.MergeSqlEParametro(comando, ex)
            Throw New ExecuteSqlException(strTextoSql, ex)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function
#End Region

#Region "Comandos"
    ''' <summary>
    ''' Builds the insert command with all ten parameters declared but no values. _incluir fills
    ''' every one of them before execution.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = LanBancoHorasDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(strSQL, conexao)
        ' The fourth argument is SourceColumn, which only matters if the command is used with a
        ' data adapter. The size 10 is ignored for fixed-length types such as Int and DateTime.
        comando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        comando.Parameters.Add("@Fl_Digitado", SqlDbType.Bit, 6, "Fl_Digitado")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' Size 50 limits the string SqlParameter sends. Longer Nm_Historico values are truncated,
        ' not rejected.
        comando.Parameters.Add("@Nm_Historico", SqlDbType.VarChar, 50, "Nm_Historico")
        comando.Parameters.Add("@No_LancamentoBancoHoras", SqlDbType.Int, 10, "No_LancamentoBancoHoras")
        comando.Parameters.Add("@Qt_Minutos", SqlDbType.Int, 10, "Qt_Minutos")
        comando.Parameters.Add("@Qt_Saldo", SqlDbType.Int, 10, "Qt_Saldo")
        comando.Parameters.Add("@Tp_Lancamento", SqlDbType.Int, 10, "Tp_Lancamento")
        Return comando
    End Function

    ''' <summary>
    ''' Declares the same ten parameters as the insert builder for the update SQL. The key columns
    ''' are among them, so the WHERE clause and the SET list share the same values.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = LanBancoHorasDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(strSQL, conexao)
        'Chave Primária
        comando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        comando.Parameters.Add("@Fl_Digitado", SqlDbType.Bit, 6, "Fl_Digitado")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Nm_Historico", SqlDbType.VarChar, 50, "Nm_Historico")
        comando.Parameters.Add("@No_LancamentoBancoHoras", SqlDbType.Int, 10, "No_LancamentoBancoHoras")
        comando.Parameters.Add("@Qt_Minutos", SqlDbType.Int, 10, "Qt_Minutos")
        comando.Parameters.Add("@Qt_Saldo", SqlDbType.Int, 10, "Qt_Saldo")
        comando.Parameters.Add("@Tp_Lancamento", SqlDbType.Int, 10, "Tp_Lancamento")
        Return comando
    End Function

    ''' <summary>
    ''' Declares the four key parameters for the delete SQL. The key arguments are accepted for the
    ''' call signature, and the values are set by _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection _
                    , ByRef CdFuncionario As Int32 _
                    , ByRef CdPessoaUsuaria As Int32 _
                    , ByRef DtLancamento As DateTime _
                    , ByRef NoLancamentoBancoHoras As Int32 _
                   ) As DbCommand
        Dim strSQL As String = LanBancoHorasDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(strSQL, conexao)
        'Chave Primária
        comando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        comando.Parameters.Add("@No_LancamentoBancoHoras", SqlDbType.Int, 10, "No_LancamentoBancoHoras")
        Return comando
    End Function
#End Region

#Region "Comandos para CheckSum de registro do PAF"
    ''' <summary>
    ''' Declares the four key parameters for the row checksum update SQL.
    ''' _atualizarCheckSumDeRegistroPAF assigns their values.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = LanBancoHorasDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim comando As New SqlCommand(strSQL, conexao)
        comando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
        comando.Parameters.Add("@No_LancamentoBancoHoras", SqlDbType.Int, 10, "No_LancamentoBancoHoras")
        Return comando
    End Function
#End Region


#Region "Comandos para CheckSum da TabelaPAF"
    ''' <summary>
    ''' Wraps the table checksum update SQL in a command with no parameters, bound to the given
    ''' connection.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String = LanBancoHorasDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim comando As New SqlCommand(strSQL, conexao)
        Return comando
    End Function
#End Region

End Class
