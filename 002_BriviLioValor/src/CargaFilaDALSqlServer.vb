' Reads and writes records of a load queue on SQL Server through the ICargaFilaDAL interface, with
' SQL text taken from CargaFilaDALSQL and values taken from a CargaFilaBO or from the two key
' codes. Each operation builds a SqlCommand on BDados.Conexao, binds its parameters and runs it.
' Insert, update, delete and the per-record checksum update get commands with fixed parameter
' lists from the factory methods at the end, then fill in values; the read methods attach a
' parameter only for a nonzero key. No method opens, closes or disposes anything, so the
' connection must already be open. A SqlException is rewrapped as ExecuteSqlException; other
' exceptions are rethrown.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.SqlClient

''' <summary>
''' All members are Private and reachable only through the ICargaFilaDAL interface, so callers must
''' hold the object as ICargaFilaDAL to use it.
''' </summary>
Public Class CargaFilaDALSqlServer
    Implements ICargaFilaDAL

#Region " consultar "

    ''' <summary>
    ''' Returns an open data reader over the matching rows. The caller owns it and must close it; an
    ''' unclosed reader blocks further commands on the same connection unless MARS is enabled. A
    ''' zero for either optional code means that key is given no parameter.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCargaFila As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0) As System.Data.Common.DbDataReader Implements ICargaFilaDAL._consultar

        ' The SQL text and the parameters below come from the same two codes. Any change to when
        ' CargaFilaDALSQL puts @CdCargaFila or @CdPessoaUsuaria in the text must be matched by the
        ' nonzero tests here, or execution fails on a missing or unused parameter.
        Dim sql As String = CargaFilaDALSQL._consultarSQLSelect(CdCargaFila, CdPessoaUsuaria)
        Dim dbComandConsultar As New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' Zero stands for "not given". For example, CdCargaFila = 0 and CdPessoaUsuaria = 7 gives
        ' a command with only @CdPessoaUsuaria = 7.
        If CdCargaFila <> 0 Then
            With dbComandConsultar
                .Parameters.Add("@CdCargaFila", SqlDbType.Int)
                .Parameters("@CdCargaFila").Value = CdCargaFila
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With dbComandConsultar
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If

        ' ExecuteReader needs BDados.Conexao to be open already; this method does not open it.
        Try
            Return dbComandConsultar.ExecuteReader
        Catch ex As SqlException
            ' The new exception carries the text built by MergeSqlEParametro from the command and
            ' the failed SqlException, which is kept as the inner exception so its error number
            ' stays reachable.
            Throw New ExecuteSqlException(dbComandConsultar.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Same binding rules as _consultar, but both codes are required arguments and the SQL comes
    ''' from _obterSQLSelect. The reader is again left open for the caller to close.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCargaFila As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbDataReader Implements ICargaFilaDAL._obter

        Dim sql As String = CargaFilaDALSQL._obterSQLSelect(CdCargaFila, CdPessoaUsuaria)
        Dim dbComandObter As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdCargaFila <> 0 Then
            With dbComandObter
                .Parameters.Add("@CdCargaFila", SqlDbType.Int)
                .Parameters("@CdCargaFila").Value = CdCargaFila
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With dbComandObter
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If


        Try
            Return dbComandObter.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(dbComandObter.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try


    End Function

#End Region


#Region " incluir "

    ''' <summary>
    ''' Inserts one row from the BO. Every field is bound before execution. Numeric codes equal to
    ''' 0, text fields that are Nothing and dates equal to Nothing become SQL NULL, so 0 can never
    ''' be stored in those code columns.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef CargaFilaBO As CargaFilaBO) Implements ICargaFilaDAL._incluir

        With BDados
            ' The factory returns a command that already has all nineteen named parameters. The
            ' Item lookups below depend on those exact names, so a parameter renamed in only one
            ' place throws at runtime.
            Dim dbComand As System.Data.Common.DbCommand = Me._consultarComandoIncluir(.Conexao)
            With dbComand
                ' The local alias points to the same BO passed in; nothing is copied, and the BO
                ' is only read.
                Dim CargaFila As CargaFilaBO = CargaFilaBO

                ' An integer code of 0 is sent as DBNull, so a BO with CdCaixa = 0 inserts NULL in
                ' Cd_Caixa, not 0.
                If CargaFila.CdCaixa <> 0 Then
                    .Parameters.Item("@Cd_Caixa").Value = CargaFila.CdCaixa
                Else
                    .Parameters.Item("@Cd_Caixa").Value = Convert.DBNull
                End If

                If CargaFila.CdCargaFila <> 0 Then
                    .Parameters.Item("@Cd_CargaFila").Value = CargaFila.CdCargaFila
                Else
                    .Parameters.Item("@Cd_CargaFila").Value = Convert.DBNull
                End If

                If CargaFila.CdPessoaUsuaria <> 0 Then
                    .Parameters.Item("@Cd_PessoaUsuaria").Value = CargaFila.CdPessoaUsuaria
                Else
                    .Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If CargaFila.CdSequencialCartaFrete <> 0 Then
                    .Parameters.Item("@Cd_SequencialCartaFrete").Value = CargaFila.CdSequencialCartaFrete
                Else
                    .Parameters.Item("@Cd_SequencialCartaFrete").Value = Convert.DBNull
                End If

                If CargaFila.CdTerminalDescarga <> 0 Then
                    .Parameters.Item("@Cd_TerminalDescarga").Value = CargaFila.CdTerminalDescarga
                Else
                    .Parameters.Item("@Cd_TerminalDescarga").Value = Convert.DBNull
                End If

                If CargaFila.CdTransportadora <> 0 Then
                    .Parameters.Item("@Cd_Transportadora").Value = CargaFila.CdTransportadora
                Else
                    .Parameters.Item("@Cd_Transportadora").Value = Convert.DBNull
                End If

                ' Reference-typed fields are tested against Nothing, so an empty string ("") is
                ' still sent as a value, not as NULL.
                If CargaFila.CdVeiculo IsNot Nothing Then
                    .Parameters.Item("@Cd_Veiculo").Value = CargaFila.CdVeiculo
                Else
                    .Parameters.Item("@Cd_Veiculo").Value = Convert.DBNull
                End If

                If CargaFila.DsObervacao IsNot Nothing Then
                    .Parameters.Item("@Ds_Obervacao").Value = CargaFila.DsObervacao
                Else
                    .Parameters.Item("@Ds_Obervacao").Value = Convert.DBNull
                End If

                ' Comparing with Nothing compares with the type's default value, so an unset date
                ' is written as NULL rather than as that default.
                If CargaFila.DtChamadaDescarga <> Nothing Then
                    .Parameters.Item("@Dt_ChamadaDescarga").Value = CargaFila.DtChamadaDescarga
                Else
                    .Parameters.Item("@Dt_ChamadaDescarga").Value = Convert.DBNull
                End If

                If CargaFila.DtChegada <> Nothing Then
                    .Parameters.Item("@Dt_Chegada").Value = CargaFila.DtChegada
                Else
                    .Parameters.Item("@Dt_Chegada").Value = Convert.DBNull
                End If

                If CargaFila.DtRetorno <> Nothing Then
                    .Parameters.Item("@Dt_Retorno").Value = CargaFila.DtRetorno
                Else
                    .Parameters.Item("@Dt_Retorno").Value = Convert.DBNull
                End If

                ' These fields use IsDBNull instead of a zero test. Only a DBNull held in the
                ' property becomes NULL; 0 or False passes through as a real value, unlike the
                ' code fields above.
                If Not IsDBNull(CargaFila.IcSincronizado) Then
                    .Parameters.Item("@Ic_Sincronizado").Value = CargaFila.IcSincronizado
                Else
                    .Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.NoChamadaFila) Then
                    .Parameters.Item("@No_ChamadaFila").Value = CargaFila.NoChamadaFila
                Else
                    .Parameters.Item("@No_ChamadaFila").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.NoCtrc) Then
                    .Parameters.Item("@No_Ctrc").Value = CargaFila.NoCtrc
                Else
                    .Parameters.Item("@No_Ctrc").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.NoNotaFiscal) Then
                    .Parameters.Item("@No_NotaFiscal").Value = CargaFila.NoNotaFiscal
                Else
                    .Parameters.Item("@No_NotaFiscal").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.NoSituacao) Then
                    .Parameters.Item("@No_Situacao").Value = CargaFila.NoSituacao
                Else
                    .Parameters.Item("@No_Situacao").Value = Convert.DBNull
                End If

                ' The two weights and the merchandise value go into Decimal parameters. A value of
                ' 0 is stored as 0, because only DBNull maps to NULL here.
                If Not IsDBNull(CargaFila.QtPesoDestino) Then
                    .Parameters.Item("@Qt_PesoDestino").Value = CargaFila.QtPesoDestino
                Else
                    .Parameters.Item("@Qt_PesoDestino").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.QtPesoOrigem) Then
                    .Parameters.Item("@Qt_PesoOrigem").Value = CargaFila.QtPesoOrigem
                Else
                    .Parameters.Item("@Qt_PesoOrigem").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.VlMercadoria) Then
                    .Parameters.Item("@Vl_Mercadoria").Value = CargaFila.VlMercadoria
                Else
                    .Parameters.Item("@Vl_Mercadoria").Value = Convert.DBNull
                End If

            End With

            ' ExecuteNonQuery's affected-row count is discarded, so an insert that touches no row
            ' does not fail here.
            Try
                dbComand.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(dbComand.MergeSqlEParametro(ex), ex)
            Catch ex As Exception
                Throw (ex)
            End Try
        End With

    End Sub

#End Region

#Region " alterar "

    ''' <summary>
    ''' Updates a row with exactly the same field-to-NULL mapping as _incluir. Any change to one
    ''' mapping must be repeated in the other, or an insert followed by an update of the same BO
    ''' would store different values.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef CargaFilaBO As CargaFilaBO) Implements ICargaFilaDAL._alterar

        With BDados
            ' The update command has the same nineteen parameter names as the insert command.
            ' Which of them select the row and which are assigned depends on the SQL from
            ' _consultarSQLUpdate.
            Dim dbComand As System.Data.Common.DbCommand = Me._consultarComandoAtualizar(.Conexao)
            With dbComand
                Dim CargaFila As CargaFilaBO = CargaFilaBO

                ' As in _incluir, a zero code becomes NULL. This includes the two key codes at
                ' Cd_CargaFila and Cd_PessoaUsuaria.
                If CargaFila.CdCaixa <> 0 Then
                    .Parameters.Item("@Cd_Caixa").Value = CargaFila.CdCaixa
                Else
                    .Parameters.Item("@Cd_Caixa").Value = Convert.DBNull
                End If

                If CargaFila.CdCargaFila <> 0 Then
                    .Parameters.Item("@Cd_CargaFila").Value = CargaFila.CdCargaFila
                Else
                    .Parameters.Item("@Cd_CargaFila").Value = Convert.DBNull
                End If

                If CargaFila.CdPessoaUsuaria <> 0 Then
                    .Parameters.Item("@Cd_PessoaUsuaria").Value = CargaFila.CdPessoaUsuaria
                Else
                    .Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If

                If CargaFila.CdSequencialCartaFrete <> 0 Then
                    .Parameters.Item("@Cd_SequencialCartaFrete").Value = CargaFila.CdSequencialCartaFrete
                Else
                    .Parameters.Item("@Cd_SequencialCartaFrete").Value = Convert.DBNull
                End If

                If CargaFila.CdTerminalDescarga <> 0 Then
                    .Parameters.Item("@Cd_TerminalDescarga").Value = CargaFila.CdTerminalDescarga
                Else
                    .Parameters.Item("@Cd_TerminalDescarga").Value = Convert.DBNull
                End If

                If CargaFila.CdTransportadora <> 0 Then
                    .Parameters.Item("@Cd_Transportadora").Value = CargaFila.CdTransportadora
                Else
                    .Parameters.Item("@Cd_Transportadora").Value = Convert.DBNull
                End If

                If CargaFila.CdVeiculo IsNot Nothing Then
                    .Parameters.Item("@Cd_Veiculo").Value = CargaFila.CdVeiculo
                Else
                    .Parameters.Item("@Cd_Veiculo").Value = Convert.DBNull
                End If

                If CargaFila.DsObervacao IsNot Nothing Then
                    .Parameters.Item("@Ds_Obervacao").Value = CargaFila.DsObervacao
                Else
                    .Parameters.Item("@Ds_Obervacao").Value = Convert.DBNull
                End If

                If CargaFila.DtChamadaDescarga <> Nothing Then
                    .Parameters.Item("@Dt_ChamadaDescarga").Value = CargaFila.DtChamadaDescarga
                Else
                    .Parameters.Item("@Dt_ChamadaDescarga").Value = Convert.DBNull
                End If

                If CargaFila.DtChegada <> Nothing Then
                    .Parameters.Item("@Dt_Chegada").Value = CargaFila.DtChegada
                Else
                    .Parameters.Item("@Dt_Chegada").Value = Convert.DBNull
                End If

                If CargaFila.DtRetorno <> Nothing Then
                    .Parameters.Item("@Dt_Retorno").Value = CargaFila.DtRetorno
                Else
                    .Parameters.Item("@Dt_Retorno").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.IcSincronizado) Then
                    .Parameters.Item("@Ic_Sincronizado").Value = CargaFila.IcSincronizado
                Else
                    .Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.NoChamadaFila) Then
                    .Parameters.Item("@No_ChamadaFila").Value = CargaFila.NoChamadaFila
                Else
                    .Parameters.Item("@No_ChamadaFila").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.NoCtrc) Then
                    .Parameters.Item("@No_Ctrc").Value = CargaFila.NoCtrc
                Else
                    .Parameters.Item("@No_Ctrc").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.NoNotaFiscal) Then
                    .Parameters.Item("@No_NotaFiscal").Value = CargaFila.NoNotaFiscal
                Else
                    .Parameters.Item("@No_NotaFiscal").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.NoSituacao) Then
                    .Parameters.Item("@No_Situacao").Value = CargaFila.NoSituacao
                Else
                    .Parameters.Item("@No_Situacao").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.QtPesoDestino) Then
                    .Parameters.Item("@Qt_PesoDestino").Value = CargaFila.QtPesoDestino
                Else
                    .Parameters.Item("@Qt_PesoDestino").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.QtPesoOrigem) Then
                    .Parameters.Item("@Qt_PesoOrigem").Value = CargaFila.QtPesoOrigem
                Else
                    .Parameters.Item("@Qt_PesoOrigem").Value = Convert.DBNull
                End If

                If Not IsDBNull(CargaFila.VlMercadoria) Then
                    .Parameters.Item("@Vl_Mercadoria").Value = CargaFila.VlMercadoria
                Else
                    .Parameters.Item("@Vl_Mercadoria").Value = Convert.DBNull
                End If

            End With

            Try
                dbComand.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(dbComand.MergeSqlEParametro(ex), ex)
            Catch ex As Exception
                Throw (ex)
            End Try
        End With

    End Sub

#End Region

#Region " excluir "

    ''' <summary>
    ''' Deletes by the two key codes. Unlike insert and update, the codes are bound as given, so a 0
    ''' is sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCargaFila As Int32, ByRef CdPessoaUsuaria As Int32) Implements ICargaFilaDAL._excluir

        With BDados
            ' The two codes are passed to the factory, but the factory only declares the
            ' parameters; their values are set just below.
            Dim dbComand As System.Data.Common.DbCommand = Me._consultarComandoExcluir(.Conexao, CdCargaFila, CdPessoaUsuaria)
            With dbComand
                .Parameters.Item("@Cd_CargaFila").Value = CdCargaFila
                .Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            End With

            Try
                ' The affected-row count is not checked, so deleting a row that does not exist
                ' completes without error.
                dbComand.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(dbComand.MergeSqlEParametro(ex), ex)
            Catch ex As Exception
                Throw (ex)
            End Try
        End With

    End Sub


#End Region

#Region "existe"

    ''' <summary>
    ''' Reports whether a matching row exists by reading the first column of the first row of the
    ''' result.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCargaFila As Int32, ByRef CdPessoaUsuaria As Int32) As Boolean Implements ICargaFilaDAL._existe

        ' As in _consultar, a parameter is attached only for a nonzero code, to match the SQL text
        ' built from the same values.
        Dim sql As String = CargaFilaDALSQL._existeSQLSelect(CdCargaFila, CdPessoaUsuaria)
        Dim dbComandConsultar As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdCargaFila <> 0 Then
            With dbComandConsultar
                .Parameters.Add("@CdCargaFila", SqlDbType.Int)
                .Parameters("@CdCargaFila").Value = CdCargaFila
            End With
        End If

        If CdPessoaUsuaria <> 0 Then
            With dbComandConsultar
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If

        ' The scalar is converted to String on assignment. When the query returns no row,
        ' ExecuteScalar gives Nothing, which VB treats as equal to String.Empty.
        Dim resultado As String
        Try
            resultado = dbComandConsultar.ExecuteScalar

            ' Both an empty result and an empty string give False; any other text, for example
            ' "1", gives True.
            If resultado = String.Empty Then
                Return False
            Else
                Return True
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(dbComandConsultar.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

#End Region

#Region " consultaIdentificador "

    ''' <summary>
    ''' Returns the scalar from _consultarSQLSelectIdentificador, converted to Integer. A result of
    ''' Nothing (no row) becomes 0 in that conversion.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ICargaFilaDAL._consultarIdentificador

        Dim sql As String = CargaFilaDALSQL._consultarSQLSelectIdentificador
        Dim dbComand As New SqlClient.SqlCommand(sql, BDados.Conexao)
        Try
            ' Takes no parameters, so the SQL text must not reference any.
            Return dbComand.ExecuteScalar
        Catch ex As SqlException
            Throw New ExecuteSqlException(dbComand.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

#End Region


#Region " CheckSum "
    ''' <summary>
    ''' Returns the scalar of the checksum query for one record, or 0 when the database returns
    ''' NULL.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCargaFila As Int32, ByRef CdPessoaUsuaria As Int32) As Integer Implements ICargaFilaDAL._obterNoCheckSum

        Dim sql As String = CargaFilaDALSQL._obterNoCheckSumSQLSelect(CdCargaFila, CdPessoaUsuaria)
        Dim dbComandObter As New SqlClient.SqlCommand(sql, BDados.Conexao)

        If CdCargaFila <> 0 Then
            With dbComandObter
                .Parameters.Add("@CdCargaFila", SqlDbType.Int)
                .Parameters("@CdCargaFila").Value = CdCargaFila
            End With
        End If
        If CdPessoaUsuaria <> 0 Then
            With dbComandObter
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria

            End With
        End If
        Try
            ' The command runs once for the DBNull test, and again below to fetch the value. Both
            ' runs send the same SQL to the database.
            If IsDBNull(dbComandObter.ExecuteScalar()) Then
                Return 0
            Else
                ' With no row, ExecuteScalar returns Nothing; that is not DBNull, so control
                ' reaches this line and the Integer conversion turns Nothing into 0.
                Return dbComandObter.ExecuteScalar()
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(dbComandObter.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the row identified by the BO's two key codes. No
    ''' other BO field is read.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CargaFilaBO As CargaFilaBO) Implements ICargaFilaDAL._atualizarCheckSumDeRegistroPAF

        With BDados
            Dim dbComand As System.Data.Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(.Conexao)
            With dbComand
                Dim CargaFila As CargaFilaBO = CargaFilaBO
                ' A zero code is sent as NULL here, matching how _incluir and _alterar store zero
                ' codes.
                If CargaFila.CdCargaFila <> 0 Then
                    .Parameters.Item("@Cd_CargaFila").Value = CargaFila.CdCargaFila
                Else
                    .Parameters.Item("@Cd_CargaFila").Value = Convert.DBNull
                End If
                If CargaFila.CdPessoaUsuaria <> 0 Then
                    .Parameters.Item("@Cd_PessoaUsuaria").Value = CargaFila.CdPessoaUsuaria
                Else
                    .Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
                End If
            End With
            Try
                dbComand.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(dbComand.MergeSqlEParametro(ex), ex)
            Catch ex As Exception
                Throw (ex)
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update. The command carries no parameters, so the BO is not
    ''' involved.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ICargaFilaDAL._atualizarCheckSumDeTabelaPAF


        With BDados
            Dim dbComand As System.Data.Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
            Try
                dbComand.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New ExecuteSqlException(dbComand.MergeSqlEParametro(ex), ex)
            Catch ex As Exception
                Throw (ex)
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0, and False for any other
    ''' number.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ICargaFilaDAL._validarCheckSumDeTabelaPAF
        Dim sql As String = CargaFilaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim dbComandObter As New SqlClient.SqlCommand(sql, BDados.Conexao)
        Dim resultado As Boolean = False

        Try
            ' The comparison is late-bound. If the query returned no row, Nothing compares equal
            ' to 0 and the result is True.
            If dbComandObter.ExecuteScalar() = 0 Then
                resultado = True
            End If
            Return resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(dbComandObter.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the table-level check: True when the scalar for this record's two codes equals
    ''' 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CargaFilaBO As CargaFilaBO) As Boolean Implements ICargaFilaDAL._validarCheckSumDeRegistroPAF
        Dim sql As String = CargaFilaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim dbComandObter As New SqlClient.SqlCommand(sql, BDados.Conexao)
        ' These parameters are added directly here, not through a factory. A zero code is sent as
        ' NULL below, as in _atualizarCheckSumDeRegistroPAF.
        dbComandObter.Parameters.Add("@Cd_CargaFila", SqlDbType.Int, 10, "Cd_CargaFila")
        dbComandObter.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Dim resultado As Boolean
        With CargaFilaBO
            If .CdCargaFila <> 0 Then
                dbComandObter.Parameters.Item("@Cd_CargaFila").Value = .CdCargaFila
            Else
                dbComandObter.Parameters.Item("@Cd_CargaFila").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                dbComandObter.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dbComandObter.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
        End With
        Try
            ' resultado starts as False. It becomes True only when the scalar equals 0, so a
            ' result of 3, for example, returns False.
            If dbComandObter.ExecuteScalar() = 0 Then
                resultado = True
            End If
            Return resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(dbComandObter.MergeSqlEParametro(ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#End Region

#Region " Comandos "

    ''' <summary>
    ''' Builds the insert command with a fixed parameter list. The calling code then assigns each
    ''' value by name, so the names here and in _incluir must stay identical.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = CargaFilaDALSQL._consultarSQLInsert
        Dim dbComandAlterar As New SqlClient.SqlCommand(sql, conexao)
        ' The fourth argument sets SourceColumn, which only a DataAdapter reads; here values are
        ' assigned directly, so it has no effect on execution.
        dbComandAlterar.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        dbComandAlterar.Parameters.Add("@Cd_CargaFila", SqlDbType.Int, 10, "Cd_CargaFila")
        dbComandAlterar.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        dbComandAlterar.Parameters.Add("@Cd_SequencialCartaFrete", SqlDbType.Int, 10, "Cd_SequencialCartaFrete")
        dbComandAlterar.Parameters.Add("@Cd_TerminalDescarga", SqlDbType.Int, 10, "Cd_TerminalDescarga")
        dbComandAlterar.Parameters.Add("@Cd_Transportadora", SqlDbType.Int, 10, "Cd_Transportadora")
        ' Cd_Veiculo is declared VarChar with size 8 and Ds_Obervacao with size 300. The size is
        ' set explicitly, so changing it changes what length the parameter declares.
        dbComandAlterar.Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
        dbComandAlterar.Parameters.Add("@Ds_Obervacao", SqlDbType.VarChar, 300, "Ds_Obervacao")
        ' The size argument given to DateTime and Bit parameters has no bearing on the fixed-size
        ' SQL types.
        dbComandAlterar.Parameters.Add("@Dt_ChamadaDescarga", SqlDbType.DateTime, 10, "Dt_ChamadaDescarga")
        dbComandAlterar.Parameters.Add("@Dt_Chegada", SqlDbType.DateTime, 10, "Dt_Chegada")
        dbComandAlterar.Parameters.Add("@Dt_Retorno", SqlDbType.DateTime, 10, "Dt_Retorno")
        dbComandAlterar.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        dbComandAlterar.Parameters.Add("@No_ChamadaFila", SqlDbType.Int, 10, "No_ChamadaFila")
        dbComandAlterar.Parameters.Add("@No_Ctrc", SqlDbType.Int, 10, "No_Ctrc")
        dbComandAlterar.Parameters.Add("@No_NotaFiscal", SqlDbType.Int, 10, "No_NotaFiscal")
        dbComandAlterar.Parameters.Add("@No_Situacao", SqlDbType.Int, 10, "No_Situacao")
        ' Precision and scale are not set on these Decimal parameters.
        dbComandAlterar.Parameters.Add("@Qt_PesoDestino", SqlDbType.Decimal, 15, "Qt_PesoDestino")
        dbComandAlterar.Parameters.Add("@Qt_PesoOrigem", SqlDbType.Decimal, 15, "Qt_PesoOrigem")
        dbComandAlterar.Parameters.Add("@Vl_Mercadoria", SqlDbType.Decimal, 15, "Vl_Mercadoria")
        Return dbComandAlterar

    End Function

    ''' <summary>
    ''' Same parameter list as the insert factory, over the SQL from _consultarSQLUpdate. Both lists
    ''' must be kept in step with _alterar's assignments.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = CargaFilaDALSQL._consultarSQLUpdate
        Dim dbComandAlterar As New SqlClient.SqlCommand(sql, conexao)
        dbComandAlterar.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
        dbComandAlterar.Parameters.Add("@Cd_CargaFila", SqlDbType.Int, 10, "Cd_CargaFila")
        dbComandAlterar.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        dbComandAlterar.Parameters.Add("@Cd_SequencialCartaFrete", SqlDbType.Int, 10, "Cd_SequencialCartaFrete")
        dbComandAlterar.Parameters.Add("@Cd_TerminalDescarga", SqlDbType.Int, 10, "Cd_TerminalDescarga")
        dbComandAlterar.Parameters.Add("@Cd_Transportadora", SqlDbType.Int, 10, "Cd_Transportadora")
        dbComandAlterar.Parameters.Add("@Cd_Veiculo", SqlDbType.VarChar, 8, "Cd_Veiculo")
        dbComandAlterar.Parameters.Add("@Ds_Obervacao", SqlDbType.VarChar, 300, "Ds_Obervacao")
        dbComandAlterar.Parameters.Add("@Dt_ChamadaDescarga", SqlDbType.DateTime, 10, "Dt_ChamadaDescarga")
        dbComandAlterar.Parameters.Add("@Dt_Chegada", SqlDbType.DateTime, 10, "Dt_Chegada")
        dbComandAlterar.Parameters.Add("@Dt_Retorno", SqlDbType.DateTime, 10, "Dt_Retorno")
        dbComandAlterar.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        dbComandAlterar.Parameters.Add("@No_ChamadaFila", SqlDbType.Int, 10, "No_ChamadaFila")
        dbComandAlterar.Parameters.Add("@No_Ctrc", SqlDbType.Int, 10, "No_Ctrc")
        dbComandAlterar.Parameters.Add("@No_NotaFiscal", SqlDbType.Int, 10, "No_NotaFiscal")
        dbComandAlterar.Parameters.Add("@No_Situacao", SqlDbType.Int, 10, "No_Situacao")
        dbComandAlterar.Parameters.Add("@Qt_PesoDestino", SqlDbType.Decimal, 15, "Qt_PesoDestino")
        dbComandAlterar.Parameters.Add("@Qt_PesoOrigem", SqlDbType.Decimal, 15, "Qt_PesoOrigem")
        dbComandAlterar.Parameters.Add("@Vl_Mercadoria", SqlDbType.Decimal, 15, "Vl_Mercadoria")
        Return dbComandAlterar

    End Function

    ''' <summary>
    ''' Declares only the two key parameters. The code arguments are not used here; _excluir assigns
    ''' the values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdCargaFila As Int32, ByRef CdPessoaUsuaria As Int32) As System.Data.Common.DbCommand

        Dim sql As String = CargaFilaDALSQL._consultarSQLDelete
        Dim dbComandAlterar As New SqlClient.SqlCommand(sql, conexao)
        dbComandAlterar.Parameters.Add("@Cd_CargaFila", SqlDbType.Int, 10, "Cd_CargaFila")
        dbComandAlterar.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return dbComandAlterar

    End Function

    ''' <summary>
    ''' Command for the per-record checksum update, with the same two key parameters as the delete
    ''' command.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = CargaFilaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim dbComandAlterar As New SqlClient.SqlCommand(sql, conexao)
        dbComandAlterar.Parameters.Add("@Cd_CargaFila", SqlDbType.Int, 10, "Cd_CargaFila")
        dbComandAlterar.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return dbComandAlterar

    End Function

    ''' <summary>
    ''' Command for the table-level checksum update, with no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim sql As String = CargaFilaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim dbComandAlterar As New SqlClient.SqlCommand(sql, conexao)
        Return dbComandAlterar

    End Function

#End Region


End Class
