' Reads and writes reminder rows in SQL Server on behalf of the ILembreteDAL contract, taking each
' SQL text from LembreteDALSQL and running it on the connection held by a BancoDeDados. Read
' methods build a SqlCommand with optional integer filters and return a live reader, a flag or a
' scalar. Write methods first get a command with its parameters declared by one of the private
' builders at the bottom, then fill the values from a LembreteBO and execute it. No method opens,
' closes or disposes the connection, so BDados.Conexao must already be open before any call. Each
' SqlException raised while executing is rethrown as ExecuteSqlException, with a text built by
' Conversor.ParaString.MergeSqlEParametro from the failing command and the original kept as the
' inner exception.
Imports BriviLio.Valor.Comum

''' <summary>
''' Every member is Private and is reached only through ILembreteDAL, so callers must hold an
''' instance typed as that interface.
''' </summary>
Public Class LembreteDALSqlServer
    Implements ILembreteDAL

#Region "Implements ILembreteDAL"


    Private Function _consultar(ByRef BDados As BancoDeDados, _
                                Optional ByVal CdLembrete As Integer = Nothing, _
                                Optional ByVal CdPessoa As Integer = Nothing) _
                                As Common.DbDataReader Implements ILembreteDAL._consultar
        ' The command keeps the default CommandType, so this string is executed as plain command
        ' text.
        Dim storeProducedure As String = LembreteDALSQL._consultarSQLSelect(CdLembrete, CdPessoa)
        Dim dbComando As New SqlClient.SqlCommand(storeProducedure, BDados.Conexao)
        ' Example: CdLembrete = 0 and CdPessoa = 7 add only @CdPessoa, with the value 7.
        If Not (CdLembrete = Nothing) Then
            With dbComando
                .Parameters.Add("@CdLembrete", SqlDbType.Int)
                .Parameters("@CdLembrete").Value = CdLembrete
            End With
        End If
        If Not (CdPessoa = Nothing) Then
            With dbComando
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If
        Try
            Return dbComando.ExecuteReader
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbComando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Works like _consultar, with the text taken from _obterSQLSelect. Both codes are required
    ''' arguments here, yet a 0 still drops its parameter. The caller owns the returned reader and
    ''' must close it.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                                ByRef CdLembrete As Integer, _
                                ByRef CdPessoa As Integer) _
                                As Common.DbDataReader Implements ILembreteDAL._obter
        Dim storeProducedure As String = LembreteDALSQL._obterSQLSelect(CdLembrete, CdPessoa)
        Dim dbComando As New SqlClient.SqlCommand(storeProducedure, BDados.Conexao)
        If Not (CdLembrete = Nothing) Then
            With dbComando
                .Parameters.Add("@CdLembrete", SqlDbType.Int)
                .Parameters("@CdLembrete").Value = CdLembrete
            End With
        End If
        If Not (CdPessoa = Nothing) Then
            With dbComando
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If
        Try
            Return dbComando.ExecuteReader
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbComando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the ten parameters declared by _consultarComandoIncluir from LembreteBO and runs the
    ''' insert once. Nothing is read back, so the object is not updated from the database.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LembreteBO As LembreteBO) Implements ILembreteDAL._incluir
        Dim ComandoBD As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With ComandoBD
            ' The inner With rebinds the leading dot to LembreteBO, so each parameter is reached
            ' through ComandoBD by name. After End With, .ExecuteNonQuery refers to ComandoBD
            ' again.
            With LembreteBO
                ' For integer codes, comparing with Nothing tests for 0, so a code of 0 is stored
                ' as NULL. For example, CdUsuario = 0 sends DBNull and CdUsuario = 12 sends 12.
                If Not (.CdLembrete = Nothing) Then
                    ComandoBD.Parameters("@Cd_Lembrete").Value = CType(.CdLembrete, Integer)
                Else
                    ComandoBD.Parameters("@Cd_Lembrete").Value = Convert.DBNull
                End If
                If Not (.CdPessoa = Nothing) Then
                    ComandoBD.Parameters("@Cd_Pessoa").Value = CType(.CdPessoa, Integer)
                Else
                    ComandoBD.Parameters("@Cd_Pessoa").Value = Convert.DBNull
                End If
                If Not (.CdPessoaUsuaria = Nothing) Then
                    ComandoBD.Parameters("@Cd_PessoaUsuaria").Value = CType(.CdPessoaUsuaria, Integer)
                Else
                    ComandoBD.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If Not (.CdUsuario = Nothing) Then
                    ComandoBD.Parameters("@Cd_Usuario").Value = CType(.CdUsuario, Integer)
                Else
                    ComandoBD.Parameters("@Cd_Usuario").Value = Convert.DBNull
                End If
                ' Comparing with Nothing tests for the type's default value, so an unset date is
                ' stored as NULL rather than as that default.
                If Not (.DtLembrete = Nothing) Then
                    ComandoBD.Parameters("@Dt_Lembrete").Value = CType(.DtLembrete, DateTime)
                Else
                    ComandoBD.Parameters("@Dt_Lembrete").Value = Convert.DBNull
                End If
                ' IcSincronizado, NoDocumento, NoTipoDocumento and TeLembrete become NULL only
                ' when they hold DBNull. A False or 0 is sent as is, so NoDocumento = 0 stores 0,
                ' while CdPessoa = 0 stores NULL.
                If Not (IsDBNull(.IcSincronizado)) Then
                    ComandoBD.Parameters("@Ic_Sincronizado").Value = CType(.IcSincronizado, Boolean)
                Else
                    ComandoBD.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                ' Only a Nothing subject becomes NULL; an empty string is sent as an empty string.
                If Not (.NmAssunto Is Nothing) Then
                    ComandoBD.Parameters("@Nm_Assunto").Value = CType(.NmAssunto, String)
                Else
                    ComandoBD.Parameters("@Nm_Assunto").Value = Convert.DBNull
                End If
                If Not (IsDBNull(.NoDocumento)) Then
                    ComandoBD.Parameters("@No_Documento").Value = CType(.NoDocumento, Integer)
                Else
                    ComandoBD.Parameters("@No_Documento").Value = Convert.DBNull
                End If
                If Not (IsDBNull(.NoTipoDocumento)) Then
                    ComandoBD.Parameters("@No_TipoDocumento").Value = CType(.NoTipoDocumento, Integer)
                Else
                    ComandoBD.Parameters("@No_TipoDocumento").Value = Convert.DBNull
                End If
                If Not (IsDBNull(.TeLembrete)) Then
                    ComandoBD.Parameters("@Te_Lembrete").Value = CType(.TeLembrete, String)
                Else
                    ComandoBD.Parameters("@Te_Lembrete").Value = Convert.DBNull
                End If
            End With
            Try
                ' The affected-row count is discarded, so the caller learns nothing about how many
                ' rows the text changed.
                .ExecuteNonQuery()
            Catch exc As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoBD, exc), exc)
            Catch ecxc As Exception
                Throw ecxc
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Uses the same value mapping as _incluir, on the command from _consultarComandoAtualizar:
    ''' zero codes and a default date become NULL, and the other four fields become NULL only when
    ''' they hold DBNull. The two blocks of assignments must be kept in step when a column is added.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LembreteBO As LembreteBO) Implements ILembreteDAL._alterar
        Dim ComandoBD As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With ComandoBD
            With LembreteBO
                If Not (.CdLembrete = Nothing) Then
                    ComandoBD.Parameters("@Cd_Lembrete").Value = CType(.CdLembrete, Integer)
                Else
                    ComandoBD.Parameters("@Cd_Lembrete").Value = Convert.DBNull
                End If
                If Not (.CdPessoa = Nothing) Then
                    ComandoBD.Parameters("@Cd_Pessoa").Value = CType(.CdPessoa, Integer)
                Else
                    ComandoBD.Parameters("@Cd_Pessoa").Value = Convert.DBNull
                End If
                If Not (.CdPessoaUsuaria = Nothing) Then
                    ComandoBD.Parameters("@Cd_PessoaUsuaria").Value = CType(.CdPessoaUsuaria, Integer)
                Else
                    ComandoBD.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
                If Not (.CdUsuario = Nothing) Then
                    ComandoBD.Parameters("@Cd_Usuario").Value = CType(.CdUsuario, Integer)
                Else
                    ComandoBD.Parameters("@Cd_Usuario").Value = Convert.DBNull
                End If
                If Not (.DtLembrete = Nothing) Then
                    ComandoBD.Parameters("@Dt_Lembrete").Value = CType(.DtLembrete, DateTime)
                Else
                    ComandoBD.Parameters("@Dt_Lembrete").Value = Convert.DBNull
                End If
                If Not (IsDBNull(.IcSincronizado)) Then
                    ComandoBD.Parameters("@Ic_Sincronizado").Value = CType(.IcSincronizado, Boolean)
                Else
                    ComandoBD.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
                End If
                If Not (.NmAssunto Is Nothing) Then
                    ComandoBD.Parameters("@Nm_Assunto").Value = CType(.NmAssunto, String)
                Else
                    ComandoBD.Parameters("@Nm_Assunto").Value = Convert.DBNull
                End If
                If Not (IsDBNull(.NoDocumento)) Then
                    ComandoBD.Parameters("@No_Documento").Value = CType(.NoDocumento, Integer)
                Else
                    ComandoBD.Parameters("@No_Documento").Value = Convert.DBNull
                End If
                If Not (IsDBNull(.NoTipoDocumento)) Then
                    ComandoBD.Parameters("@No_TipoDocumento").Value = CType(.NoTipoDocumento, Integer)
                Else
                    ComandoBD.Parameters("@No_TipoDocumento").Value = Convert.DBNull
                End If
                If Not (IsDBNull(.TeLembrete)) Then
                    ComandoBD.Parameters("@Te_Lembrete").Value = CType(.TeLembrete, String)
                Else
                    ComandoBD.Parameters("@Te_Lembrete").Value = Convert.DBNull
                End If
            End With
            Try
                ' The affected-row count is ignored, so an update whose key matches no row
                ' finishes without any error.
                .ExecuteNonQuery()
            Catch exc As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoBD, exc), exc)
            Catch ecxc As Exception
                Throw ecxc
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Unlike the other writers, this method assigns the codes exactly as given, with no
    ''' zero-to-NULL mapping, so CdLembrete = 0 is sent as the value 0. The builder declares the two
    ''' parameters without values, which is why they are set here.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdLembrete As Integer, ByRef CdPessoa As Integer) Implements ILembreteDAL._excluir
        Dim ComandoBD As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdLembrete, CdPessoa)
        With ComandoBD
            .Parameters("@Cd_Lembrete").Value = CdLembrete
            .Parameters("@Cd_Pessoa").Value = CdPessoa
            Try
                .ExecuteNonQuery()
            Catch exc As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoBD, exc), exc)
            Catch ecxc As Exception
                Throw ecxc
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Existence is decided from the first column of the first row of the result.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdLembrete As Integer, ByRef CdPessoa As Integer) As Boolean Implements ILembreteDAL._existe
        Dim storeProducedure As String = LembreteDALSQL._existeSQLSelect(CdLembrete, CdPessoa)
        Dim dbComando As New SqlClient.SqlCommand(storeProducedure, BDados.Conexao)
        If Not (CdLembrete = Nothing) Then
            With dbComando
                .Parameters.Add("@CdLembrete", SqlDbType.Int)
                .Parameters("@CdLembrete").Value = CdLembrete
            End With
        End If
        If Not (CdPessoa = Nothing) Then
            With dbComando
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If
        Try
            ' ExecuteScalar gives Nothing when there is no row. Implicit conversion turns that
            ' into a Nothing String, which VB's = treats as equal to String.Empty.
            Dim lstr As String = dbComando.ExecuteScalar
            ' Any non-empty text counts as found: a scalar of 0 converts to "0" and returns True.
            ' Only no row, or an empty string, returns False.
            If Not lstr = String.Empty Then
                Return True
            End If
            Return False
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbComando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the scalar from _consultarSQLSelectIdentificador, converted implicitly to Integer.
    ''' When there is no row, ExecuteScalar gives Nothing and the conversion yields 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILembreteDAL._consultarIdentificador
        Dim storeProducedure As String = LembreteDALSQL._consultarSQLSelectIdentificador()
        Dim dbComando As New SqlClient.SqlCommand(storeProducedure, BDados.Conexao)
        Try
            Return dbComando.ExecuteScalar
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbComando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The same 0-drops-parameter rule as _consultar applies to both codes here.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdLembrete As Integer, ByRef CdPessoa As Integer) As Integer Implements ILembreteDAL._obterNoCheckSum
        Dim storeProducedure As String = LembreteDALSQL._obterNoCheckSumSQLSelect(CdLembrete, CdPessoa)
        Dim dbComando As New SqlClient.SqlCommand(storeProducedure, BDados.Conexao)
        If Not (CdLembrete = Nothing) Then
            With dbComando
                .Parameters.Add("@CdLembrete", SqlDbType.Int)
                .Parameters("@CdLembrete").Value = CdLembrete
            End With
        End If
        If Not (CdPessoa = Nothing) Then
            With dbComando
                .Parameters.Add("@CdPessoa", SqlDbType.Int)
                .Parameters("@CdPessoa").Value = CdPessoa
            End With
        End If
        Try
            ' ExecuteScalar runs twice, once to test for DBNull and once to fetch the value, so
            ' each call makes two round trips. Example: a DBNull result returns 0 after the first
            ' trip, and a result of 42 returns 42 after the second.
            If IsDBNull(dbComando.ExecuteScalar) Then
                Return 0
            End If
            Return dbComando.ExecuteScalar
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbComando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends only the two codes of LembreteBO, with 0 mapped to NULL, to the command from
    ''' _obterComandoCheckSumDeRegistroPAF. No other field of the object is read.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LembreteBO As LembreteBO) Implements ILembreteDAL._atualizarCheckSumDeRegistroPAF
        Dim ComandoBD As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With ComandoBD
            With LembreteBO
                If Not (.CdLembrete = Nothing) Then
                    ComandoBD.Parameters("@Cd_Lembrete").Value = CType(.CdLembrete, Integer)
                Else
                    ComandoBD.Parameters("@Cd_Lembrete").Value = Convert.DBNull
                End If
                If Not (.CdPessoa = Nothing) Then
                    ComandoBD.Parameters("@Cd_Pessoa").Value = CType(.CdPessoa, Integer)
                Else
                    ComandoBD.Parameters("@Cd_Pessoa").Value = Convert.DBNull
                End If
            End With
            Try
                .ExecuteNonQuery()
            Catch exc As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoBD, exc), exc)
            Catch ecxc As Exception
                Throw ecxc
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs the parameterless text from _obterComandoAtualizarCheckSumDeTabelaPAF once and reads no
    ''' result.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ILembreteDAL._atualizarCheckSumDeTabelaPAF
        Dim ComandoBD As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        With ComandoBD
            Try
                .ExecuteNonQuery()
            Catch exc As SqlClient.SqlException
                Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoBD, exc), exc)
            Catch ecxc As Exception
                Throw ecxc
            End Try
        End With
    End Sub


    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILembreteDAL._validarCheckSumDeTabelaPAF
        Dim storeProducedure As String = LembreteDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim dbComando As New SqlClient.SqlCommand(storeProducedure, BDados.Conexao)
        Dim bRet As Boolean = False
        Try
            ' The scalar is compared with 0 through late binding. Only a result equal to 0 yields
            ' True, so a result of 2 returns False.
            If dbComando.ExecuteScalar = 0 Then
                bRet = True
            End If
            Return bRet
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbComando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declares the two key parameters itself instead of using a builder, then sets them from
    ''' LembreteBO with 0 mapped to NULL.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LembreteBO As LembreteBO) As Boolean Implements ILembreteDAL._validarCheckSumDeRegistroPAF
        Dim storeProducedure As String = LembreteDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim dbComando As New SqlClient.SqlCommand(storeProducedure, BDados.Conexao)
        ' bRet starts as False, so any scalar other than 0 leaves it False.
        Dim bRet As Boolean
        dbComando.Parameters.Add("@Cd_Lembrete", SqlDbType.Int, 10, "Cd_Lembrete")
        dbComando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        With LembreteBO
            If Not (.CdLembrete = Nothing) Then
                dbComando.Parameters("@Cd_Lembrete").Value = CType(.CdLembrete, Integer)
            Else
                dbComando.Parameters("@Cd_Lembrete").Value = Convert.DBNull
            End If
            If Not (.CdPessoa = Nothing) Then
                dbComando.Parameters("@Cd_Pessoa").Value = CType(.CdPessoa, Integer)
            Else
                dbComando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
            End If
        End With
        Try
            If dbComando.ExecuteScalar = 0 Then
                bRet = True
            End If
            Return bRet
        Catch exc As SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(dbComando, exc), exc)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Declares, with no values, every parameter that _incluir later fills by name. If a name is
    ''' missing here, that lookup in _incluir throws before any SQL runs. The parameter sizes limit
    ''' what is sent: Nm_Assunto is cut to 30 characters, while Te_Lembrete, sized Integer.MaxValue,
    ''' is not limited.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim storeProducedure As String = LembreteDALSQL._consultarSQLInsert
        Dim dbComando As New SqlClient.SqlCommand(storeProducedure, conexao)
        With dbComando
            .Parameters.Add("@Cd_Lembrete", SqlDbType.Int, 10, "Cd_Lembrete")
            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Usuario", SqlDbType.Int, 10, "Cd_Usuario")
            .Parameters.Add("@Dt_Lembrete", SqlDbType.DateTime, 10, "Dt_Lembrete")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Assunto", SqlDbType.VarChar, 30, "Nm_Assunto")
            .Parameters.Add("@No_Documento", SqlDbType.Int, 10, "No_Documento")
            .Parameters.Add("@No_TipoDocumento", SqlDbType.Int, 10, "No_TipoDocumento")
            .Parameters.Add("@Te_Lembrete", SqlDbType.VarChar, Integer.MaxValue, "Te_Lembrete")
        End With
        Return dbComando
    End Function

    ''' <summary>
    ''' Repeats the insert builder's list for the text from _consultarSQLUpdate. It must declare
    ''' exactly the names that _alterar assigns, so a column change needs this builder, the insert
    ''' builder and both fill blocks.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim storeProducedure As String = LembreteDALSQL._consultarSQLUpdate
        Dim dbComando As New SqlClient.SqlCommand(storeProducedure, conexao)
        With dbComando
            .Parameters.Add("@Cd_Lembrete", SqlDbType.Int, 10, "Cd_Lembrete")
            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_Usuario", SqlDbType.Int, 10, "Cd_Usuario")
            .Parameters.Add("@Dt_Lembrete", SqlDbType.DateTime, 10, "Dt_Lembrete")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_Assunto", SqlDbType.VarChar, 30, "Nm_Assunto")
            .Parameters.Add("@No_Documento", SqlDbType.Int, 10, "No_Documento")
            .Parameters.Add("@No_TipoDocumento", SqlDbType.Int, 10, "No_TipoDocumento")
            .Parameters.Add("@Te_Lembrete", SqlDbType.VarChar, Integer.MaxValue, "Te_Lembrete")
        End With
        Return dbComando
    End Function

    ''' <summary>
    ''' The CdLembrete and CdPessoa arguments do not reach the command; only the names and types are
    ''' declared, and _excluir sets the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdLembrete As Integer, ByRef CdPessoa As Integer) As Common.DbCommand
        Dim storeProducedure As String = LembreteDALSQL._consultarSQLDelete
        Dim dbComando As New SqlClient.SqlCommand(storeProducedure, conexao)
        With dbComando
            .Parameters.Add("@Cd_Lembrete", SqlDbType.Int, 10, "Cd_Lembrete")
            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        End With
        Return dbComando
    End Function

    ''' <summary>
    ''' Declares only the two key parameters that _atualizarCheckSumDeRegistroPAF fills, for the
    ''' text from _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim storeProducedure As String = LembreteDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim dbComando As New SqlClient.SqlCommand(storeProducedure, conexao)
        With dbComando
            .Parameters.Add("@Cd_Lembrete", SqlDbType.Int, 10, "Cd_Lembrete")
            .Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
        End With
        Return dbComando
    End Function

    ''' <summary>
    ''' Adds no parameters, so the text from _selectUpDateCheckSumDeTabelaPAFSQL must not reference
    ''' any.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim storeProducedure As String = LembreteDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim dbComando As New SqlClient.SqlCommand(storeProducedure, conexao)

        Return dbComando
    End Function

End Class
