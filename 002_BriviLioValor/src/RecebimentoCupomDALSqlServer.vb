' Implements the IRecebimentoCupomDAL data access for SQL Server. Every method takes its SQL text
' from RecebimentoCupomDALSQL, wraps it in a SqlCommand on the connection held by BancoDeDados,
' binds values and executes it. Read methods bind only the filter arguments that differ from 0 or
' Date.MinValue, using parameter names without underscores. Write and checksum methods get a
' command from a private factory that already declares the underscore-named parameters, then fill
' them from a RecebimentoCupomBO. No method opens, closes or disposes the connection, so the
' caller must pass an open one and manage its life, and every SqlException is rethrown as
' ExecuteSqlException built from the failing command.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Public Class RecebimentoCupomDALSqlServer
	Implements IRecebimentoCupomDAL

    ''' <summary>
    ''' Returns a live reader over the rows matching the given filters, and each argument left at
    ''' its default (0, or Nothing, which for DateTime equals Date.MinValue) counts as absent. The
    ''' SQL builder receives the same five values, so the parameters added below must mirror the
    ''' placeholders it writes. The reader is returned open and the caller must close it, because a
    ''' SqlConnection without MARS cannot run another command while a reader is open.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtEmissao As DateTime = Nothing, Optional ByVal NoCupomFiscal As Int32 = 0, Optional ByVal NoImpressora As Byte = 0, Optional ByVal NoRecebimento As Int32 = 0) As Common.DbDataReader Implements IRecebimentoCupomDAL._consultar
        Dim select_ As String = RecebimentoCupomDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoRecebimento)
        Dim cmd As New SqlCommand(select_, CType(BDados.Conexao, SqlConnection))

        ' Zero means no filter, so a stored value of 0 can never be searched for. Example:
        ' CdPessoaUsuaria = 0 and NoImpressora = 3 adds only @NoImpressora, with value 3.
        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Nothing passed for a DateTime is Date.MinValue, so an omitted date skips this parameter.
        ' MinValue also lies below the SQL Server datetime range and could not be sent as a
        ' DateTime value.
        If DtEmissao <> Date.MinValue Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> 0 Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        ' NoImpressora is a Byte but is bound as Int, and the widening keeps values 1 through 255
        ' unchanged.
        If NoImpressora <> 0 Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        ' NoRecebimento follows the same rule. With all five arguments at 0 and no date, the
        ' command carries no parameters at all.
        If NoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        ' ExecuteReader needs an open connection. A closed one raises InvalidOperationException,
        ' which reaches the second Catch and is rethrown rather than wrapped.
        Try
            Dim reader As SqlDataReader = cmd.ExecuteReader()
            Return reader
        Catch ex As SqlException
            ' The wrapper carries a message built from the command and the SQL error, and keeps
            ' the original as inner exception so callers can still inspect the SQL error details.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Binds parameters the same way as _consultar but uses SQL from _obterSQLSelect, and all five
    ''' keys are required by the signature. A zero key still leaves its parameter out, so the
    ''' builder must agree on which placeholders appear. The caller owns the returned reader.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Int32, ByRef NoImpressora As Byte, ByRef NoRecebimento As Int32) As Common.DbDataReader Implements IRecebimentoCupomDAL._obter
        Dim select_ As String = RecebimentoCupomDALSQL._obterSQLSelect(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoRecebimento)
        Dim cmd As New SqlCommand(select_, CType(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtEmissao <> Date.MinValue Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> 0 Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        If NoImpressora <> 0 Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        If NoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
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

    ''' <summary>
    ''' Inserts one row from the business object using the command prepared by
    ''' _consultarComandoIncluir, whose parameter names must match the ones set here. A name missing
    ''' from the collection would make the indexer throw IndexOutOfRangeException.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RecebimentoCupomBO As RecebimentoCupomBO) Implements IRecebimentoCupomDAL._incluir
        Dim cmd As Common.DbCommand
        cmd = _consultarComandoIncluir(BDados.Conexao)

        With RecebimentoCupomBO
            ' Each field held as 0 or Date.MinValue is written as DBNull, so the table receives
            ' NULL rather than zero. For example, NoRecebimento = 0 inserts NULL in that column.
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DtEmissao <> Date.MinValue Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If
            ' IcSincronizado is tested with IsDBNull instead of a zero check, so a False value is
            ' still written as bit 0 and only a DBNull value becomes NULL.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoCupomFiscal <> 0 Then
                cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
            Else
                cmd.Parameters("@No_CupomFiscal").Value = Convert.DBNull
            End If
            If .NoImpressora <> 0 Then
                cmd.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                cmd.Parameters("@No_Impressora").Value = Convert.DBNull
            End If
            If .NoRecebimento <> 0 Then
                cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmd.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
        End With

        ' The affected-row count is not returned, and only a database error reaches the caller.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates through the command from _consultarComandoAtualizar with the same binding rules as
    ''' _incluir. Which columns form the match is decided by the SQL text, not here.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RecebimentoCupomBO As RecebimentoCupomBO) Implements IRecebimentoCupomDAL._alterar
        Dim cmd As Common.DbCommand
        cmd = _consultarComandoAtualizar(BDados.Conexao)

        With RecebimentoCupomBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DtEmissao <> Date.MinValue Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NoCupomFiscal <> 0 Then
                cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
            Else
                cmd.Parameters("@No_CupomFiscal").Value = Convert.DBNull
            End If
            If .NoImpressora <> 0 Then
                cmd.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                cmd.Parameters("@No_Impressora").Value = Convert.DBNull
            End If
            If .NoRecebimento <> 0 Then
                cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmd.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the five key values. Unlike the insert and update methods, values are bound as
    ''' given with no zero-to-DBNull mapping, so a 0 key is sent as 0 and DtEmissao must lie inside
    ''' the SQL Server datetime range.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Int32, ByRef NoImpressora As Byte, ByRef NoRecebimento As Int32) Implements IRecebimentoCupomDAL._excluir
        Dim cmd As Common.DbCommand
        ' The factory only declares the parameters, and their values are assigned in the lines
        ' that follow.
        cmd = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoRecebimento)

        cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        cmd.Parameters("@Dt_Emissao").Value = DtEmissao
        cmd.Parameters("@No_CupomFiscal").Value = NoCupomFiscal
        cmd.Parameters("@No_Impressora").Value = NoImpressora
        cmd.Parameters("@No_Recebimento").Value = NoRecebimento

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the existence query yields a non-empty scalar, with filters bound under
    ''' the same zero-means-absent rule as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Int32, ByRef NoImpressora As Byte, ByRef NoRecebimento As Int32) As Boolean Implements IRecebimentoCupomDAL._existe
        Dim select_ As String = RecebimentoCupomDALSQL._existeSQLSelect(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoRecebimento)
        Dim cmd As New SqlCommand(select_, CType(BDados.Conexao, SqlConnection))
        Dim retorno As String

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtEmissao <> Date.MinValue Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> 0 Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        If NoImpressora <> 0 Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        If NoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            ' With no matching row, ExecuteScalar returns Nothing and CStr keeps it Nothing. VB
            ' string comparison treats Nothing as equal to String.Empty, so the method returns
            ' False, while any non-empty text such as "1" returns True.
            retorno = CStr(cmd.ExecuteScalar())
            If retorno <> String.Empty Then
                Return True
            End If
            Return False
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and converts the first column of the first row
    ''' with CInt. If no row comes back, the Nothing result converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IRecebimentoCupomDAL._consultarIdentificador
        Dim select_ As String = RecebimentoCupomDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(select_, CType(BDados.Conexao, SqlConnection))

        Try
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum number for one row, filtering with the same zero-means-absent
    ''' rules as the read methods.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Int32, ByRef NoImpressora As Byte, ByRef NoRecebimento As Int32) As Int32 Implements IRecebimentoCupomDAL._obterNoCheckSum
        Dim select_ As String = RecebimentoCupomDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoRecebimento)
        Dim cmd As New SqlCommand(select_, CType(BDados.Conexao, SqlConnection))

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtEmissao <> Date.MinValue Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> 0 Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        If NoImpressora <> 0 Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        If NoRecebimento <> 0 Then
            With cmd
                .Parameters.Add("@NoRecebimento", SqlDbType.Int)
                .Parameters("@NoRecebimento").Value = NoRecebimento
            End With
        End If

        Try
            ' The query runs once to test for DBNull, which maps to 0, and a second time to read
            ' the value, so both runs must see the same row. A stored value such as 12345 returns
            ' 12345.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            End If
            Return CInt(cmd.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the checksum update command with the five key fields, mapping 0 and Date.MinValue to
    ''' DBNull as the writes do. IcSincronizado is not part of this command, and the SQL text
    ''' decides how the checksum is computed.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoCupomBO As RecebimentoCupomBO) Implements IRecebimentoCupomDAL._atualizarCheckSumDeRegistroPAF
        Dim cmd As Common.DbCommand
        cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With RecebimentoCupomBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DtEmissao <> Date.MinValue Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If
            If .NoCupomFiscal <> 0 Then
                cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
            Else
                cmd.Parameters("@No_CupomFiscal").Value = Convert.DBNull
            End If
            If .NoImpressora <> 0 Then
                cmd.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                cmd.Parameters("@No_Impressora").Value = Convert.DBNull
            End If
            If .NoRecebimento <> 0 Then
                cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmd.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, which takes no parameters, and reports only database
    ''' errors.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRecebimentoCupomDAL._atualizarCheckSumDeTabelaPAF
        Dim cmd As Common.DbCommand
        cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query yields 0, and any other number leaves the result
    ''' False. The comparison relies on late binding of the Object scalar, so Option Strict must
    ''' stay off for this line to compile.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRecebimentoCupomDAL._validarCheckSumDeTabelaPAF
        Dim select_ As String = RecebimentoCupomDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cmd As New SqlCommand(select_, CType(BDados.Conexao, SqlConnection))
        Dim retorno As Boolean = False

        Try
            If cmd.ExecuteScalar() = 0 Then
                retorno = True
            End If
            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates one row's checksum. Unlike the other keyed commands, it declares its own
    ''' parameters here instead of using a factory, with the underscore names the checksum SQL
    ''' expects.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoCupomBO As RecebimentoCupomBO) As Boolean Implements IRecebimentoCupomDAL._validarCheckSumDeRegistroPAF
        Dim select_ As String = RecebimentoCupomDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cmd As New SqlCommand(select_, CType(BDados.Conexao, SqlConnection))
        Dim retorno As Boolean

        ' The parameters are declared before the With block, so every name exists even when its
        ' value becomes DBNull.
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int)
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime)
        cmd.Parameters.Add("@No_CupomFiscal", SqlDbType.Int)
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int)
        cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int)

        With RecebimentoCupomBO
            If .CdPessoaUsuaria <> 0 Then
                cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DtEmissao <> Date.MinValue Then
                cmd.Parameters("@Dt_Emissao").Value = .DtEmissao
            Else
                cmd.Parameters("@Dt_Emissao").Value = Convert.DBNull
            End If
            If .NoCupomFiscal <> 0 Then
                cmd.Parameters("@No_CupomFiscal").Value = .NoCupomFiscal
            Else
                cmd.Parameters("@No_CupomFiscal").Value = Convert.DBNull
            End If
            If .NoImpressora <> 0 Then
                cmd.Parameters("@No_Impressora").Value = .NoImpressora
            Else
                cmd.Parameters("@No_Impressora").Value = Convert.DBNull
            End If
            If .NoRecebimento <> 0 Then
                cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
            Else
                cmd.Parameters("@No_Recebimento").Value = Convert.DBNull
            End If
        End With

        Try
            ' retorno starts as False by default, so a result of 1 returns False and a result of 0
            ' returns True.
            If cmd.ExecuteScalar() = 0 Then
                retorno = True
            End If
            Return retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks up a receipt number from the four keys other than NoRecebimento and returns it, or
    ''' returns 0 when nothing is found.
    ''' </summary>
    Private Function _existeRecebimento(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Int32, ByRef NoImpressora As Byte) As Int32 Implements IRecebimentoCupomDAL._existeRecebimento
        Dim select_ As String = RecebimentoCupomDALSQL._existeRecebimentoSQLSelect(CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora)
        Dim cmd As New SqlCommand(select_, CType(BDados.Conexao, SqlConnection))
        Dim retorno As String

        If CdPessoaUsuaria <> 0 Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtEmissao <> Date.MinValue Then
            With cmd
                .Parameters.Add("@DtEmissao", SqlDbType.DateTime)
                .Parameters("@DtEmissao").Value = DtEmissao
            End With
        End If
        If NoCupomFiscal <> 0 Then
            With cmd
                .Parameters.Add("@NoCupomFiscal", SqlDbType.Int)
                .Parameters("@NoCupomFiscal").Value = NoCupomFiscal
            End With
        End If
        If NoImpressora <> 0 Then
            With cmd
                .Parameters.Add("@NoImpressora", SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If

        Try
            ' No row gives Nothing, which equals String.Empty under VB comparison, so 0 is
            ' returned. Text "4" converts to 4 through CInt, and non-numeric text would raise
            ' InvalidCastException, which is rethrown unchanged.
            retorno = CStr(cmd.ExecuteScalar())
            If retorno <> String.Empty Then
                Return CInt(retorno)
            End If
            Return 0
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command and declares all six parameters without values, which _incluir
    ''' assigns. The size argument is ignored for the fixed-length Int, Bit and DateTime types, and
    ''' the last argument is a source column name that only a DataAdapter uses.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim select_ As String = RecebimentoCupomDALSQL._consultarSQLInsert
        Dim cmd As New SqlCommand(select_, CType(conexao, SqlConnection))

		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmd.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
		cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
		cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

		Return cmd
    End Function
    ''' <summary>
    ''' Declares the same six parameters as the insert factory, so _alterar can fill both kinds of
    ''' command with identical code.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim select_ As String = RecebimentoCupomDALSQL._consultarSQLUpdate
        Dim cmd As New SqlCommand(select_, CType(conexao, SqlConnection))

		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmd.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
		cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
		cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

		Return cmd
    End Function
    ''' <summary>
    ''' Declares the five key parameters without values, and _excluir assigns them after this
    ''' returns. IcSincronizado is not declared, so the delete SQL can refer only to the key
    ''' columns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Int32, ByRef NoImpressora As Byte, ByRef NoRecebimento As Int32) As Common.DbCommand
        Dim select_ As String = RecebimentoCupomDALSQL._consultarSQLDelete
        Dim cmd As New SqlCommand(select_, CType(conexao, SqlConnection))

		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
		cmd.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
		cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
		cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

		Return cmd
    End Function


    ''' <summary>
    ''' Declares the five key parameters for the per-row checksum update, and
    ''' _atualizarCheckSumDeRegistroPAF fills them, mapping zero keys to DBNull.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim select_ As String = RecebimentoCupomDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim cmd As New SqlCommand(select_, CType(conexao, SqlConnection))

        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Dt_Emissao", SqlDbType.DateTime, 10, "Dt_Emissao")
        cmd.Parameters.Add("@No_CupomFiscal", SqlDbType.Int, 10, "No_CupomFiscal")
        cmd.Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
        Return cmd
    End Function
    ''' <summary>
    ''' The table-wide checksum update takes no parameters, so the command is returned as built.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
        Dim select_ As String = RecebimentoCupomDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim cmd As New SqlCommand(select_, CType(conexao, SqlConnection))

        Return cmd
    End Function

End Class
