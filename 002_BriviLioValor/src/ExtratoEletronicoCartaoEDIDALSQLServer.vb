' Reads and writes ExtratoEletronicoCartaoEDI rows in SQL Server over the connection held by a
' BancoDeDados, pairing SQL text from ExtratoEletronicoCartaoEDIDALSQL with parameters bound here.
' The query methods pass their key or filter values both to the text builder and to the parameter
' binding. A parameter is added only for a value that is set, so both sides must follow the same
' rule. The write methods take a command from the private factories at the end of the class, whose
' parameters are already declared, and fill each parameter from an ExtratoEletronicoCartaoEDIBO,
' sending unset values as NULL. Readers are returned open on the caller's connection.
Imports System.Data.SqlClient

''' <summary>
''' Implements IExtratoEletronicoCartaoEDIDAL through private members only, so callers reach these
''' methods through the interface. The class keeps no fields, and each call builds its own command
''' on the connection it is given.
''' </summary>
Public Class ExtratoEletronicoCartaoEDIDALSqlServer

    Implements IExtratoEletronicoCartaoEDIDAL

#Region "Consultar"

''' <summary>
''' Returns an open reader over rows filtered by up to three keys. A key left at 0, which is the
''' Integer value of Nothing, is not filtered on. The caller owns the reader and must close it.
''' </summary>
Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = Nothing, Optional IdLancamentoEDI As Integer = Nothing, Optional IdResumoEletronicoCartaoEDI As Integer = Nothing) As System.Data.Common.DbDataReader Implements IExtratoEletronicoCartaoEDIDAL._consultar

' The same three values go to the text builder, so its placeholders must appear under the same
' nonzero rule used below. A placeholder with no matching parameter makes SQL Server reject the
' command.
Dim consultarSQL As String = ExtratoEletronicoCartaoEDIDALSQL._consultarSQLSelect(CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI)
Dim DBComando As New SqlCommand(consultarSQL, BDados.Conexao)

' If(Integer) acts as a Boolean test here, so any nonzero value binds the parameter, including a
' negative one, and 0 skips it. For example, CdPessoaUsuaria = 7 binds @CdPessoaUsuaria = 7, while
' 0 adds nothing.
If(CdPessoaUsuaria)
	With DBComando
		.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
		.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
	End With
End If
If(IdLancamentoEDI)
	With DBComando
		.Parameters.Add("@IdLancamentoEDI", SqlDbType.Int)
		.Parameters("@IdLancamentoEDI").Value = IdLancamentoEDI
	End With
End If
If(IdResumoEletronicoCartaoEDI)
	With DBComando
		.Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
		.Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
	End With
End If

' A SqlException is rewrapped in ExecuteSqlException, whose message MergeSqlEParametro builds from
' the command and the error, and the original is kept as the inner exception. Any other exception
' is rethrown. Every executing method below handles errors this same way.
Try
Return DBComando.ExecuteReader()
Catch ex As SqlException
Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DBComando,ex), ex)
Catch ex As Exception
Throw ex
End Try

End Function

''' <summary>
''' Consulta os lançamentos de Extrato Eletrônico.
''' </summary>
Private Function _consultarExtratoEletronicoCartaoEDI(ByRef Dbdados As BancoDeDados, CdPessoaUsuaria As Integer, NoTipoResumoVenda As Integer, DtInicial As Date, DtFinal As Date, Optional IdBandeira As Integer = -1, Optional IdAdministradoraCartao As Integer = Nothing) As System.Data.Common.DbDataReader Implements IExtratoEletronicoCartaoEDIDAL._consultarExtratoEletronicoCartaoEDI

' Each filter has its own marker for "unset": -1 for IdBandeira, 0 for IdAdministradoraCartao and
' CdPessoaUsuaria, and Nothing for the dates, which for Date is the minimum DateTime.
' NoTipoResumoVenda reaches only the text builder and is never bound as a parameter.
Dim consultarSQL As String = ExtratoEletronicoCartaoEDIDALSQL._consultarExtratoEletronicoCartaoEDI(CdPessoaUsuaria, NoTipoResumoVenda, DtInicial, DtFinal, IdBandeira, IdAdministradoraCartao)
Dim DBComando As New SqlCommand(consultarSQL, Dbdados.Conexao)

' An Integer compared with Nothing is compared with 0, so IdAdministradoraCartao = 0 is left out.
' By contrast, IdBandeira = 0 is bound below, because only -1 leaves IdBandeira unfiltered.
If IdAdministradoraCartao <> Nothing Then
DBComando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
DBComando.Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
End If

If IdBandeira <> -1 Then
DBComando.Parameters.Add("@IdBandeira", SqlDbType.Int)
DBComando.Parameters("@IdBandeira").Value = IdBandeira
End If

If CdPessoaUsuaria <> Nothing Then
With DBComando
	.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
	' The argument is both tested and bound.
	.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
End With
End If

' Both dates must be set for either one to be bound. If DtInicial is given and DtFinal is left as
' Nothing, neither parameter is added, so the builder must drop the range under the same
' condition. Because they are bound as SqlDbType.Date, no time part is sent.
If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
With DBComando
	.Parameters.Add("@DtInicial", SqlDbType.Date)
	.Parameters.Add("@DtFinal", SqlDbType.Date)
	.Parameters("@DtInicial").Value = DtInicial
	.Parameters("@DtFinal").Value = DtFinal
End With
End If

Try
Return DBComando.ExecuteReader()
Catch ex As SqlException
Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DBComando,ex), ex)
Catch ex As Exception
Throw ex
End Try

End Function

''' <summary>
''' Uses the same filtering and binding rule as _consultar, with text from _obterSQLSelect, so a key
''' at 0 is skipped. The ByRef arguments are only read, so the caller's variables are never changed.
''' </summary>
Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdLancamentoEDI As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As System.Data.Common.DbDataReader Implements IExtratoEletronicoCartaoEDIDAL._obter

Dim selectSQL As String = ExtratoEletronicoCartaoEDIDALSQL._obterSQLSelect(CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI)
Dim DBComando As New SqlCommand(selectSQL, BDados.Conexao)

If(CdPessoaUsuaria)
	With DBComando
		.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
		.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
	End With
End If
If(IdLancamentoEDI)
	With DBComando
		.Parameters.Add("@IdLancamentoEDI", SqlDbType.Int)
		.Parameters("@IdLancamentoEDI").Value = IdLancamentoEDI
	End With
End If
If(IdResumoEletronicoCartaoEDI)
	With DBComando
		.Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
		.Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
	End With
End If

Try
Return DBComando.ExecuteReader()
Catch ex As SqlException
Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DBComando,ex), ex)
Catch ex As Exception
Throw ex
End Try

End Function

#End Region

#Region "Atualizar"

''' <summary>
''' Inserts one row from the business object using the command from _consultarComandoIncluir, which
''' declares eighteen parameters. Each of them gets a value here, either from the object or DBNull,
''' because a declared parameter whose Value is left unset makes SqlClient report it as not
''' supplied.
''' </summary>
Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ExtratoEletronicoCartaoEDIBO As ExtratoEletronicoCartaoEDIBO) Implements IExtratoEletronicoCartaoEDIDAL._incluir

Dim DBComando As System.Data.Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

With ExtratoEletronicoCartaoEDIBO
' The value is used as a Boolean test, so a value that converts to False, such as 0, is written as
' NULL rather than 0. Id_LancamentoEDI and Id_ResumoEletronicoCartaoEDI below follow the same
' rule.
If (.CdPessoaUsuaria) Then
	DBComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
Else
	DBComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
End If
' Text fields become NULL only when they are Nothing. An empty string is written as an empty
' string.
If (.DsAutorizacao) IsNot Nothing Then
	DBComando.Parameters("@Ds_Autorizacao").Value = .DsAutorizacao
Else
	DBComando.Parameters("@Ds_Autorizacao").Value = Convert.DBNull
End If
If (.NoTransacao) IsNot Nothing Then
	DBComando.Parameters("@No_Transacao").Value = .NoTransacao
Else
	DBComando.Parameters("@No_Transacao").Value = Convert.DBNull
End If
If (.DsMotivoRejeicao) IsNot Nothing Then
	DBComando.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
Else
	DBComando.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
End If
If (.DsNumeroCartao) IsNot Nothing Then
	DBComando.Parameters("@Ds_NumeroCartao").Value = .DsNumeroCartao
Else
	DBComando.Parameters("@Ds_NumeroCartao").Value = Convert.DBNull
End If
If (.DsTerminal) IsNot Nothing Then
	DBComando.Parameters("@Ds_Terminal").Value = .DsTerminal
Else
	DBComando.Parameters("@Ds_Terminal").Value = Convert.DBNull
End If
If (.DsTipoCaptura) IsNot Nothing Then
	DBComando.Parameters("@Ds_TipoCaptura").Value = .DsTipoCaptura
Else
	DBComando.Parameters("@Ds_TipoCaptura").Value = Convert.DBNull
End If
' A date equal to Nothing is the default DateTime, and it is sent as NULL instead. The
' SqlDbType.DateTime parameter cannot carry that minimum date.
If (.DtCapturaTransacao <> Nothing) Then
	DBComando.Parameters("@Dt_CapturaTransacao").Value = .DtCapturaTransacao
Else
	DBComando.Parameters("@Dt_CapturaTransacao").Value = Convert.DBNull
End If
If (.DtComprovanteVenda <> Nothing) Then
	DBComando.Parameters("@Dt_ComprovanteVenda").Value = .DtComprovanteVenda
Else
	DBComando.Parameters("@Dt_ComprovanteVenda").Value = Convert.DBNull
End If
If (.DtEmissaoArquivo <> Nothing) Then
	DBComando.Parameters("@Dt_EmissaoArquivo").Value = .DtEmissaoArquivo
Else
	DBComando.Parameters("@Dt_EmissaoArquivo").Value = Convert.DBNull
End If
If (.DtResumoVenda <> Nothing) Then
	DBComando.Parameters("@Dt_ResumoVenda").Value = .DtResumoVenda
Else
	DBComando.Parameters("@Dt_ResumoVenda").Value = Convert.DBNull
End If
If(.IdLancamentoEDI)
	DBComando.Parameters("@Id_LancamentoEDI").Value = .IdLancamentoEDI
Else
	DBComando.Parameters("@Id_LancamentoEDI").Value = Convert.DBNull
End If
If(.IdResumoEletronicoCartaoEDI)
	DBComando.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = .IdResumoEletronicoCartaoEDI
Else
	DBComando.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = Convert.DBNull
End If

' IsDBNull is True only for DBNull.Value, so amounts and flags reach the column as they are held.
' A zero amount or a False flag is stored as such, not turned into NULL the way the keys are.
If(Not (IsDBNull(.VlComprovanteVenda)))
	DBComando.Parameters("@Vl_ComprovanteVenda").Value = .VlComprovanteVenda
Else
	DBComando.Parameters("@Vl_ComprovanteVenda").Value = Convert.DBNull
End If
If(Not (IsDBNull(.VlDesconto)))
	DBComando.Parameters("@Vl_Desconto").Value = .VlDesconto
Else
	DBComando.Parameters("@Vl_Desconto").Value = Convert.DBNull
End If
If(Not (IsDBNull(.VlLiquido)))
	DBComando.Parameters("@Vl_Liquido").Value = .VlLiquido
Else
	DBComando.Parameters("@Vl_Liquido").Value = Convert.DBNull
End If
If(Not (IsDBNull(.IcSincronizado)))
	DBComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
Else
	DBComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
End If
If(Not (IsDBNull(.IcDuplicado)))
	DBComando.Parameters("@Ic_Duplicado").Value = .IcDuplicado
Else
	DBComando.Parameters("@Ic_Duplicado").Value = Convert.DBNull
End If

End With

Try
DBComando.ExecuteNonQuery()
Catch ex As SqlException
Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DBComando,ex), ex)
Catch ex As Exception
Throw ex
End Try

End Sub

''' <summary>
''' Updates a row through the command from _consultarComandoAtualizar, filling values by the same
''' rules as _incluir. Which parameters select the row is decided by the text from
''' _consultarSQLUpdate.
''' </summary>
Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ExtratoEletronicoCartaoEDIBO As ExtratoEletronicoCartaoEDIBO) Implements IExtratoEletronicoCartaoEDIDAL._alterar

Dim DBComando As System.Data.Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

With ExtratoEletronicoCartaoEDIBO
If (.CdPessoaUsuaria) Then
	DBComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
Else
	DBComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
End If
If (.DsAutorizacao) IsNot Nothing Then
	DBComando.Parameters("@Ds_Autorizacao").Value = .DsAutorizacao
Else
	DBComando.Parameters("@Ds_Autorizacao").Value = Convert.DBNull
End If
If (.NoTransacao) IsNot Nothing Then
	DBComando.Parameters("@No_Transacao").Value = .NoTransacao
Else
	DBComando.Parameters("@No_Transacao").Value = Convert.DBNull
End If
If (.DsMotivoRejeicao) IsNot Nothing Then
	DBComando.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
Else
	DBComando.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
End If
If (.DsNumeroCartao) IsNot Nothing Then
	DBComando.Parameters("@Ds_NumeroCartao").Value = .DsNumeroCartao
Else
	DBComando.Parameters("@Ds_NumeroCartao").Value = Convert.DBNull
End If
If (.DsTerminal) IsNot Nothing Then
	DBComando.Parameters("@Ds_Terminal").Value = .DsTerminal
Else
	DBComando.Parameters("@Ds_Terminal").Value = Convert.DBNull
End If
If (.DsTipoCaptura) IsNot Nothing Then
	DBComando.Parameters("@Ds_TipoCaptura").Value = .DsTipoCaptura
Else
	DBComando.Parameters("@Ds_TipoCaptura").Value = Convert.DBNull
End If
If (.DtCapturaTransacao <> Nothing) Then
	DBComando.Parameters("@Dt_CapturaTransacao").Value = .DtCapturaTransacao
Else
	DBComando.Parameters("@Dt_CapturaTransacao").Value = Convert.DBNull
End If
If (.DtComprovanteVenda <> Nothing) Then
	DBComando.Parameters("@Dt_ComprovanteVenda").Value = .DtComprovanteVenda
Else
	DBComando.Parameters("@Dt_ComprovanteVenda").Value = Convert.DBNull
End If
If (.DtEmissaoArquivo <> Nothing) Then
	DBComando.Parameters("@Dt_EmissaoArquivo").Value = .DtEmissaoArquivo
Else
	DBComando.Parameters("@Dt_EmissaoArquivo").Value = Convert.DBNull
End If
If (.DtResumoVenda <> Nothing) Then
	DBComando.Parameters("@Dt_ResumoVenda").Value = .DtResumoVenda
Else
	DBComando.Parameters("@Dt_ResumoVenda").Value = Convert.DBNull
End If
If(.IdLancamentoEDI)
	DBComando.Parameters("@Id_LancamentoEDI").Value = .IdLancamentoEDI
Else
	DBComando.Parameters("@Id_LancamentoEDI").Value = Convert.DBNull
End If
If(.IdResumoEletronicoCartaoEDI)
	DBComando.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = .IdResumoEletronicoCartaoEDI
Else
	DBComando.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = Convert.DBNull
End If

If(Not (IsDBNull(.VlComprovanteVenda)))
	DBComando.Parameters("@Vl_ComprovanteVenda").Value = .VlComprovanteVenda
Else
	DBComando.Parameters("@Vl_ComprovanteVenda").Value = Convert.DBNull
End If
If(Not (IsDBNull(.VlDesconto)))
	DBComando.Parameters("@Vl_Desconto").Value = .VlDesconto
Else
	DBComando.Parameters("@Vl_Desconto").Value = Convert.DBNull
End If
If(Not (IsDBNull(.VlLiquido)))
	DBComando.Parameters("@Vl_Liquido").Value = .VlLiquido
Else
	DBComando.Parameters("@Vl_Liquido").Value = Convert.DBNull
End If
If(Not (IsDBNull(.IcSincronizado)))
	DBComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
Else
	DBComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
End If
If(Not (IsDBNull(.IcDuplicado)))
	DBComando.Parameters("@Ic_Duplicado").Value = .IcDuplicado
Else
	DBComando.Parameters("@Ic_Duplicado").Value = Convert.DBNull
End If

End With

Try
' The row count returned by ExecuteNonQuery is discarded, so an update that matches no row
' completes without error.
DBComando.ExecuteNonQuery()
Catch ex As SqlException
Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DBComando,ex), ex)
Catch ex As Exception
Throw ex
End Try

End Sub

''' <summary>
''' Deletes by the three keys. Unlike _incluir, the values are assigned without any test, so a key
''' of 0 is bound as 0, not as NULL.
''' </summary>
Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdLancamentoEDI As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) Implements IExtratoEletronicoCartaoEDIDAL._excluir

' _consultarComandoExcluir receives the key values but only declares the parameters, so the values
' still have to be set here before execution.
Dim DBComando As System.Data.Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI)

DBComando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
DBComando.Parameters("@Id_LancamentoEDI").Value = IdLancamentoEDI
DBComando.Parameters("@Id_ResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI

Try
' As with the update, the count is not checked, so deleting a row that does not exist raises no
' error.
DBComando.ExecuteNonQuery()
Catch ex As SqlException
Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DBComando,ex), ex)
Catch ex As Exception
Throw ex
End Try

End Sub

#End Region

#Region "Existe"

''' <summary>
''' Reports whether a row matches the given keys, skipping any key left at 0 by the same rule as
''' _consultar.
''' </summary>
Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdLancamentoEDI As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As Boolean Implements IExtratoEletronicoCartaoEDIDAL._existe

Dim consultarSQL As String = ExtratoEletronicoCartaoEDIDALSQL._existeSQLSelect(CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI)

Dim DBComando As New SqlCommand(consultarSQL, BDados.Conexao)

If(CdPessoaUsuaria)
	With DBComando
		.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
		.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
	End With
End If
If(IdLancamentoEDI)
	With DBComando
		.Parameters.Add("@IdLancamentoEDI", SqlDbType.Int)
		.Parameters("@IdLancamentoEDI").Value = IdLancamentoEDI
	End With
End If
If(IdResumoEletronicoCartaoEDI)
	With DBComando
		.Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
		.Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
	End With
End If

Try
' ExecuteScalar returns an Object, which is converted here to String by late binding. With no row
' it returns Nothing, which VB string comparison treats as equal to String.Empty, so the result is
' False. A first column whose text is empty also gives False.
Dim DBResultado As String = DBComando.ExecuteScalar()
If DBResultado <> String.Empty Then
	Return True
Else
	Return False
End If
Catch ex As SqlException
Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DBComando,ex), ex)
Catch ex As Exception
Throw ex
End Try

End Function

#End Region

#Region "Consultar Identificador"

''' <summary>
''' Returns the single value of the query from _consultarSQLSelectIdentificador, converted to
''' Integer. When the query yields no row, ExecuteScalar returns Nothing and the conversion gives 0.
''' </summary>
Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IExtratoEletronicoCartaoEDIDAL._consultarIdentificador

Dim consultarSQL As String = ExtratoEletronicoCartaoEDIDALSQL._consultarSQLSelectIdentificador()
Dim DBComando As New SqlCommand(consultarSQL, BDados.Conexao)

Try
Return DBComando.ExecuteScalar()
Catch ex As SqlException
Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DBComando,ex), ex)
Catch ex As Exception
Throw ex
End Try

End Function

#End Region

#Region "Consultar No CheckSum"

''' <summary>
''' Reads one value for the given keys, skipping zero keys as _consultar does, and returns 0 when
''' that value is NULL.
''' </summary>
Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef IdLancamentoEDI As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As Integer Implements IExtratoEletronicoCartaoEDIDAL._obterNoCheckSum

Dim selectSQL As String = ExtratoEletronicoCartaoEDIDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, IdLancamentoEDI, IdResumoEletronicoCartaoEDI)
Dim DBComando As New SqlCommand(selectSQL, BDados.Conexao)
If(CdPessoaUsuaria)
	With DBComando
		.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
		.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
	End With
End If
If(IdLancamentoEDI)
	With DBComando
		.Parameters.Add("@IdLancamentoEDI", SqlDbType.Int)
		.Parameters("@IdLancamentoEDI").Value = IdLancamentoEDI
	End With
End If
If(IdResumoEletronicoCartaoEDI)
	With DBComando
		.Parameters.Add("@IdResumoEletronicoCartaoEDI", SqlDbType.Int)
		.Parameters("@IdResumoEletronicoCartaoEDI").Value = IdResumoEletronicoCartaoEDI
	End With
End If

Try
' The query runs twice: once to test for DBNull and again to get the value that is returned. When
' no row exists, the first result is Nothing rather than DBNull, so the second call runs and its
' Nothing converts to 0.
If (IsDBNull(DBComando.ExecuteScalar())) Then
	Return 0
Else
	Return DBComando.ExecuteScalar
End If
Catch ex As SqlException
Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DBComando,ex), ex)
Catch ex As Exception
Throw ex
End Try

End Function

#End Region

#Region "Consultar Ultimo Identificador"

''' <summary>
''' Uses the same SQL text as _consultarIdentificador, so both methods return the same value for the
''' same data.
''' </summary>
Private Function _obterUltimoIdLancamentoEDINoExtratoEletronicoCartaoEDI(ByRef BDados As BancoDeDados) As Integer Implements IExtratoEletronicoCartaoEDIDAL._obterUltimoIdLancamentoEDINoExtratoEletronicoCartaoEDI

Dim consultarSQL As String =ExtratoEletronicoCartaoEDIDALSQL._consultarSQLSelectIdentificador()
Dim DBComando As New SqlCommand(consultarSQL, BDados.Conexao)

Try
Return DBComando.ExecuteScalar()
Catch ex As SqlException
Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DBComando,ex), ex)
Catch ex As Exception
Throw ex
End Try

End Function

#End Region

#Region "Processar"

Private Sub _atualizaExtratoEletronicoCartaoEDI(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements IExtratoEletronicoCartaoEDIDAL._atualizaExtratoEletronicoCartaoEDI

Dim DbOperacao As New SqlCommand("ExtratoEletronicoCartaoEDI_Processar", BDados.Conexao)
DbOperacao.CommandType = Data.CommandType.StoredProcedure

DbOperacao.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Direction = Data.ParameterDirection.Input
DbOperacao.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

'Parametros de Saida
DbOperacao.Parameters.Add("@No_Retorno", SqlDbType.Int).Direction = Data.ParameterDirection.Output
' @Ds_Erro is declared with size 300, which caps the length of the message text read back from the
' procedure.
DbOperacao.Parameters.Add("@Ds_Erro", SqlDbType.VarChar, 300).Direction = Data.ParameterDirection.Output

Try
' ExecuteScalar only runs the procedure, and its result is ignored. Output parameters are filled
' once execution ends, which is why they are read after this call.
DbOperacao.ExecuteScalar()

' Only a value above 0 counts as failure; 0 or a negative value returns normally. For example,
' @No_Retorno = 2 with @Ds_Erro = 'x' raises Exception('x'), which the general Catch below
' rethrows.
If (DbOperacao.Parameters("@No_Retorno").Value > 0) Then
	Throw New System.Exception(DbOperacao.Parameters("@Ds_Erro").Value.ToString())
End If

Catch ex As SqlException
Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(DbOperacao,ex), ex)
Catch ex As Exception
Throw ex
End Try

End Sub

#End Region

#Region "Consultar Comando"

''' <summary>
''' Builds the insert command with eighteen parameters declared and no values. _incluir assigns
''' every value by the exact names used here, so renaming a parameter here without changing it there
''' makes that lookup throw.
''' </summary>
Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

Dim inserirSQL As String = ExtratoEletronicoCartaoEDIDALSQL._consultarSQLInsert()
Dim SQLComando As New SqlCommand(inserirSQL, conexao)

' The size argument bounds the VarChar parameters, for example 10 characters for @Ds_Autorizacao.
' For fixed-size types such as Int, DateTime and Bit it is ignored. The last argument names a
' source column, which is used only when a data adapter fills values from a DataRow.
SQLComando.Parameters.Add("@Cd_PessoaUsuaria",SqlDbType.Int,10,	"Cd_PessoaUsuaria")
SQLComando.Parameters.Add("@Ds_Autorizacao",SqlDbType.VarChar,10,	"Ds_Autorizacao")
SQLComando.Parameters.Add("@No_Transacao",SqlDbType.BigInt,15,	"No_Transacao")
SQLComando.Parameters.Add("@Ds_MotivoRejeicao",SqlDbType.VarChar,100,	"Ds_MotivoRejeicao")
SQLComando.Parameters.Add("@Ds_NumeroCartao",SqlDbType.VarChar,20,	"Ds_NumeroCartao")
SQLComando.Parameters.Add("@Ds_Terminal",SqlDbType.VarChar,8,	"Ds_Terminal")
SQLComando.Parameters.Add("@Ds_TipoCaptura",SqlDbType.VarChar,20,	"Ds_TipoCaptura")
SQLComando.Parameters.Add("@Dt_CapturaTransacao",SqlDbType.DateTime,10,	"Dt_CapturaTransacao")
SQLComando.Parameters.Add("@Dt_ComprovanteVenda",SqlDbType.DateTime,10,	"Dt_ComprovanteVenda")
SQLComando.Parameters.Add("@Dt_EmissaoArquivo",SqlDbType.DateTime,10,	"Dt_EmissaoArquivo")
SQLComando.Parameters.Add("@Dt_ResumoVenda",SqlDbType.DateTime,10,	"Dt_ResumoVenda")
SQLComando.Parameters.Add("@Id_LancamentoEDI",SqlDbType.Int,10,	"Id_LancamentoEDI")
SQLComando.Parameters.Add("@Id_ResumoEletronicoCartaoEDI",SqlDbType.Int,10,	"Id_ResumoEletronicoCartaoEDI")
SQLComando.Parameters.Add("@Vl_ComprovanteVenda",SqlDbType.Decimal,15,	"Vl_ComprovanteVenda")
SQLComando.Parameters.Add("@Vl_Desconto",SqlDbType.Decimal,15,	"Vl_Desconto")
SQLComando.Parameters.Add("@Vl_Liquido",SqlDbType.Decimal,15,	"Vl_Liquido")
SQLComando.Parameters.Add("@Ic_Duplicado",SqlDbType.Bit,5,	"Ic_Duplicado")
SQLComando.Parameters.Add("@Ic_Sincronizado",SqlDbType.Bit,6,	"Ic_Sincronizado")

Return SQLComando

End Function

''' <summary>
''' Declares the same eighteen parameters as _consultarComandoIncluir, with text from
''' _consultarSQLUpdate. _alterar assigns values by these names, so both lists must stay identical.
''' </summary>
Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

Dim atualizarSQL As String = ExtratoEletronicoCartaoEDIDALSQL._consultarSQLUpdate()
Dim SQLComando As New SqlCommand(atualizarSQL, conexao)

SQLComando.Parameters.Add("@Cd_PessoaUsuaria",SqlDbType.Int,10,	"Cd_PessoaUsuaria")
SQLComando.Parameters.Add("@Ds_Autorizacao",SqlDbType.VarChar,10,	"Ds_Autorizacao")
SQLComando.Parameters.Add("@No_Transacao",SqlDbType.BigInt,15,	"No_Transacao")
SQLComando.Parameters.Add("@Ds_MotivoRejeicao",SqlDbType.VarChar,100,	"Ds_MotivoRejeicao")
SQLComando.Parameters.Add("@Ds_NumeroCartao",SqlDbType.VarChar,20,	"Ds_NumeroCartao")
SQLComando.Parameters.Add("@Ds_Terminal",SqlDbType.VarChar,8,	"Ds_Terminal")
SQLComando.Parameters.Add("@Ds_TipoCaptura",SqlDbType.VarChar,20,	"Ds_TipoCaptura")
SQLComando.Parameters.Add("@Dt_CapturaTransacao",SqlDbType.DateTime,10,	"Dt_CapturaTransacao")
SQLComando.Parameters.Add("@Dt_ComprovanteVenda",SqlDbType.DateTime,10,	"Dt_ComprovanteVenda")
SQLComando.Parameters.Add("@Dt_EmissaoArquivo",SqlDbType.DateTime,10,	"Dt_EmissaoArquivo")
SQLComando.Parameters.Add("@Dt_ResumoVenda",SqlDbType.DateTime,10,	"Dt_ResumoVenda")
SQLComando.Parameters.Add("@Id_LancamentoEDI",SqlDbType.Int,10,	"Id_LancamentoEDI")
SQLComando.Parameters.Add("@Id_ResumoEletronicoCartaoEDI",SqlDbType.Int,10,	"Id_ResumoEletronicoCartaoEDI")
SQLComando.Parameters.Add("@Vl_ComprovanteVenda",SqlDbType.Decimal,15,	"Vl_ComprovanteVenda")
SQLComando.Parameters.Add("@Vl_Desconto",SqlDbType.Decimal,15,	"Vl_Desconto")
SQLComando.Parameters.Add("@Vl_Liquido",SqlDbType.Decimal,15,	"Vl_Liquido")
SQLComando.Parameters.Add("@Ic_Duplicado",SqlDbType.Bit,5,	"Ic_Duplicado")
SQLComando.Parameters.Add("@Ic_Sincronizado",SqlDbType.Bit,6,	"Ic_Sincronizado")

Return SQLComando

End Function

''' <summary>
''' Declares only the three key parameters for the delete text. The key arguments are accepted but
''' never read here; _excluir assigns the values.
''' </summary>
Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef IdLancamentoEDI As Integer, ByRef IdResumoEletronicoCartaoEDI As Integer) As System.Data.Common.DbCommand

Dim excluirSQL As String = ExtratoEletronicoCartaoEDIDALSQL._consultarSQLDelete()
Dim SQLComando As New SqlCommand(excluirSQL, conexao)

SQLComando.Parameters.Add("@Cd_PessoaUsuaria",SqlDbType.Int,10,	"Cd_PessoaUsuaria")
SQLComando.Parameters.Add("@Id_LancamentoEDI",SqlDbType.Int,10,	"Id_LancamentoEDI")
SQLComando.Parameters.Add("@Id_ResumoEletronicoCartaoEDI",SqlDbType.Int,10,	"Id_ResumoEletronicoCartaoEDI")
Return SQLComando

End Function

#End Region

End Class
