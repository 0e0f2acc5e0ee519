' Stores and reads boleto records in SQL Server through the IBoletoDAL contract. Each operation
' takes SQL text from BoletoDALSQL, binds it to the SqlConnection held by BancoDeDados, attaches
' typed parameters and executes it. Lookups add a parameter only for filters that carry a value,
' treating 0, -1, blank text or DateTime.MinValue as "not given". Insert and update fill a fixed
' set of eighteen parameters from a BoletoBO and write DBNull for empty fields. A SqlException
' raised during execution is rethrown as ExecuteSqlException; no method here opens or closes the
' connection, so callers must pass an open one and dispose any reader they receive.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The interface members are declared Private, so callers can reach them only through a variable
''' typed as IBoletoDAL, never through a BoletoDALSqlServer reference.
''' </summary>
Public Class BoletoDALSqlServer
 Implements IBoletoDAL

 ''' <summary>
 ''' Builds a filtered search: each optional argument left at its default adds no parameter, and
 ''' each one that was set adds one typed parameter. The open SqlDataReader is then returned to the
 ''' caller.
 ''' </summary>
 Private Function IBoletoDAL_consultar(ByRef BDados As BancoDeDados, _
                                       Optional ByVal CdAgencia As Integer = Nothing, _
                                       Optional ByVal CdBanco As Integer = Nothing, _
                                       Optional ByVal CdConta As Integer = Nothing, _
                                       Optional ByVal CdContaAReceber As Integer = Nothing, _
                                       Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                                       Optional ByVal IcAceite As Integer = -1, _
                                       Optional ByVal NmCarteiraBoleto As String = "", _
                                       Optional ByVal DsDocumento As String = "", _
                                       Optional ByVal DsNossoNumero As String = "", _
                                       Optional ByVal DtGeracaoBoletoInicial As DateTime = #12:00:00 AM#, _
                                       Optional ByVal DtGeracaoBoletoFinal As DateTime = #12:00:00 AM#, _
                                       Optional ByVal DtGeracaoRemessaInicial As DateTime = #12:00:00 AM#, _
                                       Optional ByVal DtGeracaoRemessaFinal As DateTime = #12:00:00 AM#, _
                                       Optional ByVal CdCarteiraBoleto As Integer = Nothing, _
                                       Optional ByVal NoSituacao As Integer = -1, _
                                       Optional ByVal NoAndamentoBoleto As Integer = -1, _
                                       Optional ByVal NmPessoa As String = "") As System.Data.Common.DbDataReader Implements IBoletoDAL._consultar
  ' The same argument values go to the SQL builder and to the tests below, so the query text and
  ' the parameter list depend on the same inputs. SQL Server rejects a placeholder that has no
  ' matching parameter, so any filter added on one side must be added on the other with the same
  ' name and the same "not given" rule.
  Dim strSQL As String = BoletoDALSQL._consultarSQLSelect(CdAgencia, CdBanco, CdConta, CdContaAReceber, CdPessoaUsuaria, _
                                                          IcAceite, NmCarteiraBoleto, DsDocumento, _
                                                          DsNossoNumero, _
                                                          DtGeracaoBoletoInicial, DtGeracaoBoletoFinal, DtGeracaoRemessaInicial, _
                                                          DtGeracaoRemessaFinal, CdCarteiraBoleto, NoSituacao, NoAndamentoBoleto, NmPessoa)
  ' The cast and all parameter setup sit outside the Try, so a connection that is not a
  ' SqlConnection raises a plain InvalidCastException rather than ExecuteSqlException.
  Dim objCommand As New System.Data.SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
  ' For an Integer, Nothing is 0, so this test means "non-zero". A code of 0 therefore cannot be
  ' searched for: CdAgencia = 0 adds no @CdAgencia, while CdAgencia = 5 adds @CdAgencia = 5. The
  ' same rule applies to the other code filters.
  If CdAgencia <> Nothing Then
   With objCommand
    .Parameters.Add("@CdAgencia", SqlDbType.Int)
    .Parameters("@CdAgencia").Value = CdAgencia
   End With
  End If
  If CdBanco <> Nothing Then
   With objCommand
    .Parameters.Add("@CdBanco", SqlDbType.Int)
    .Parameters("@CdBanco").Value = CdBanco
   End With
  End If
  If CdConta <> Nothing Then
   With objCommand
    .Parameters.Add("@CdConta", SqlDbType.Int)
    .Parameters("@CdConta").Value = CdConta
   End With
  End If
  If CdContaAReceber <> Nothing Then
   With objCommand
    .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
    .Parameters("@CdContaAReceber").Value = CdContaAReceber
   End With
  End If
  If CdPessoaUsuaria <> Nothing Then
   With objCommand
    .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
    .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
   End With
  End If
  ' Here the sentinel is -1 instead of 0, so IcAceite = 0 is a real filter that adds @IcAceite,
  ' and only the default -1 leaves it off. NoSituacao and NoAndamentoBoleto follow the same -1
  ' rule below.
  If Not IcAceite = -1 Then
   With objCommand
    .Parameters.Add("@IcAceite", SqlDbType.Bit)
    .Parameters("@IcAceite").Value = IcAceite
   End With
  End If
  ' Only the trimmed copy is tested, and the original text is sent. "   " adds nothing, while "
  ' 12" is sent with its leading space.
  If NmCarteiraBoleto.Trim <> "" Then
   With objCommand
    .Parameters.Add("@NmCarteiraBoleto", SqlDbType.VarChar)
    .Parameters("@NmCarteiraBoleto").Value = NmCarteiraBoleto
   End With
  End If
  If DsDocumento.Trim <> "" Then
   With objCommand
    .Parameters.Add("@DsDocumento", SqlDbType.VarChar)
    .Parameters("@DsDocumento").Value = DsDocumento
   End With
  End If
  If DsNossoNumero.Trim <> "" Then
   With objCommand
    .Parameters.Add("@DsNossoNumero", SqlDbType.VarChar)
    .Parameters("@DsNossoNumero").Value = DsNossoNumero
   End With
  End If
  ' A date range filter needs both bounds. The default #12:00:00 AM# equals DateTime.MinValue,
  ' which is also Nothing for DateTime. If only the start date is set, neither
  ' @DtGeracaoBoletoInicial nor @DtGeracaoBoletoFinal is added.
  If DtGeracaoBoletoInicial <> Nothing And DtGeracaoBoletoFinal <> Nothing Then
   With objCommand
    .Parameters.Add("@DtGeracaoBoletoInicial", SqlDbType.DateTime)
    .Parameters.Add("@DtGeracaoBoletoFinal", SqlDbType.DateTime)
    .Parameters("@DtGeracaoBoletoInicial").Value = DtGeracaoBoletoInicial
    .Parameters("@DtGeracaoBoletoFinal").Value = DtGeracaoBoletoFinal
   End With
  End If
  ' Same two-bound rule for the remittance dates; supplying one bound alone leaves the remittance
  ' filter off entirely.
  If DtGeracaoRemessaInicial <> Nothing And DtGeracaoRemessaFinal <> Nothing Then
   With objCommand
    .Parameters.Add("@DtGeracaoRemessaInicial", SqlDbType.DateTime)
    .Parameters.Add("@DtGeracaoRemessaFinal", SqlDbType.DateTime)
    .Parameters("@DtGeracaoRemessaInicial").Value = DtGeracaoRemessaInicial
    .Parameters("@DtGeracaoRemessaFinal").Value = DtGeracaoRemessaFinal
   End With
  End If
  If CdCarteiraBoleto <> Nothing Then
   With objCommand
    .Parameters.Add("@CdCarteiraBoleto", SqlDbType.Int)
    .Parameters("@CdCarteiraBoleto").Value = CdCarteiraBoleto
   End With
  End If
  If Not NoSituacao = -1 Then
   With objCommand
    .Parameters.Add("@NoSituacao", SqlDbType.Int)
    .Parameters("@NoSituacao").Value = NoSituacao
   End With
  End If
  If Not NoAndamentoBoleto = -1 Then
   With objCommand
    .Parameters.Add("@NoAndamentoBoleto", SqlDbType.Int)
    .Parameters("@NoAndamentoBoleto").Value = NoAndamentoBoleto
   End With
  End If
  ' Unlike the other text filters, this one is not trimmed, so "  " is sent as a filter value. VB
  ' string comparison treats Nothing as equal to String.Empty, so Nothing leaves the filter off
  ' just as "" does.
  If NmPessoa <> String.Empty Then
   With objCommand
    .Parameters.Add("@NmPessoa", SqlDbType.VarChar)
    .Parameters("@NmPessoa").Value = NmPessoa
   End With
  End If
  Try
   Dim objDataReader As SqlDataReader
   ' The reader is returned still open and ties up the connection. The caller must close it before
   ' running another command on the same connection, unless multiple active result sets are
   ' enabled.
   objDataReader = objCommand.ExecuteReader
   Return objDataReader
  Catch objSQLException As SqlException
   ' The original SqlException is kept as the inner exception. The message is built by
   ' ParaString.MergeSqlEParametro from the command and the error, so the parameters sent travel
   ' with the failure.
   Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objCommand, objSQLException), objSQLException)
  Catch objException As Exception
   Throw objException
  End Try
 End Function

 ''' <summary>
 ''' Reads one boleto by its two key codes. As in the search, a key equal to 0 adds no parameter, so
 ''' both keys must be non-zero for both parameters to be bound.
 ''' </summary>
 Private Function IBoletoDAL_obter(ByRef BDados As BancoDeDados, _
                                   ByRef CdContaAReceber As Integer, _
                                   ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IBoletoDAL._obter
  Dim strSQL As String = BoletoDALSQL._obterSQLSelect(CdContaAReceber, CdPessoaUsuaria)
  Dim objCommand As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
  If CdContaAReceber <> Nothing Then
   With objCommand
    .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
    .Parameters("@CdContaAReceber").Value = CdContaAReceber
   End With
  End If
  If CdPessoaUsuaria <> Nothing Then
   With objCommand
    .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
    .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
   End With
  End If
  Try
   Dim objDataReader As SqlDataReader
   objDataReader = objCommand.ExecuteReader
   Return objDataReader
  Catch objSQLException As SqlException
   Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objCommand, objSQLException), objSQLException)
  Catch objException As Exception
   Throw objException
  End Try
 End Function

 ''' <summary>
 ''' Inserts a BoletoBO. Every one of the eighteen prepared parameters always receives either the
 ''' field value or DBNull before execution, so no parameter is left unset.
 ''' </summary>
 Private Sub IBoletoDAL_incluir(ByRef BDados As BancoDeDados, _
                                ByRef BoletoBO As BoletoBO) Implements IBoletoDAL._incluir
  ' The names used below must match those created in _consultarComandoIncluir exactly; looking up
  ' a missing name through Parameters.Item throws before anything is sent.
  Dim objCommand As DbCommand = _consultarComandoIncluir(BDados.Conexao)
  With BoletoBO
   ' Integer codes equal to 0 are written as DBNull. A BoletoBO with CdAgencia = 0 therefore
   ' stores NULL, not 0.
   If .CdAgencia <> Nothing Then
    objCommand.Parameters.Item("@Cd_Agencia").Value = .CdAgencia
   Else
    objCommand.Parameters.Item("@Cd_Agencia").Value = Convert.DBNull
   End If
   If .CdBanco <> Nothing Then
    objCommand.Parameters.Item("@Cd_Banco").Value = .CdBanco
   Else
    objCommand.Parameters.Item("@Cd_Banco").Value = Convert.DBNull
   End If
   If .CdCarteiraBoleto <> Nothing Then
    objCommand.Parameters.Item("@Cd_CarteiraBoleto").Value = .CdCarteiraBoleto
   Else
    objCommand.Parameters.Item("@Cd_CarteiraBoleto").Value = Convert.DBNull
   End If
   If .CdConta <> Nothing Then
    objCommand.Parameters.Item("@Cd_Conta").Value = .CdConta
   Else
    objCommand.Parameters.Item("@Cd_Conta").Value = Convert.DBNull
   End If
   If .CdContaAReceber <> Nothing Then
    objCommand.Parameters.Item("@Cd_ContaAReceber").Value = .CdContaAReceber
   Else
    objCommand.Parameters.Item("@Cd_ContaAReceber").Value = Convert.DBNull
   End If
   If .CdPessoaUsuaria <> Nothing Then
    objCommand.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
   Else
    objCommand.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
   End If
   ' Text fields become DBNull only when they are Nothing; an empty string is stored as an empty
   ' string.
   If .DsDocumento IsNot Nothing Then
    objCommand.Parameters.Item("@Ds_Documento").Value = .DsDocumento
   Else
    objCommand.Parameters.Item("@Ds_Documento").Value = Convert.DBNull
   End If
   If .DsNossoNumero IsNot Nothing Then
    objCommand.Parameters.Item("@Ds_NossoNumero").Value = .DsNossoNumero
   Else
    objCommand.Parameters.Item("@Ds_NossoNumero").Value = Convert.DBNull
   End If
   ' A date left at DateTime.MinValue (VB Nothing) is stored as NULL, which also keeps that value
   ' out of the range a SQL Server datetime column accepts.
   If .DtGeracaoBoleto <> Nothing Then
    objCommand.Parameters.Item("@Dt_GeracaoBoleto").Value = .DtGeracaoBoleto
   Else
    objCommand.Parameters.Item("@Dt_GeracaoBoleto").Value = Convert.DBNull
   End If
   If .DtVencimento <> Nothing Then
    objCommand.Parameters.Item("@Dt_Vencimento").Value = .DtVencimento
   Else
    objCommand.Parameters.Item("@Dt_Vencimento").Value = Convert.DBNull
   End If
   If .DtGeracaoRemessa <> Nothing Then
    objCommand.Parameters.Item("@Dt_GeracaoRemessa").Value = .DtGeracaoRemessa
   Else
    objCommand.Parameters.Item("@Dt_GeracaoRemessa").Value = Convert.DBNull
   End If
   ' These fields are tested with IsDBNull, which is true only when the property holds DBNull
   ' itself. So 0 or False is written as a value, unlike the code fields above, where 0 turns into
   ' NULL.
   If IsDBNull(.IcAceite) = False Then
    objCommand.Parameters.Item("@Ic_Aceite").Value = .IcAceite
   Else
    objCommand.Parameters.Item("@Ic_Aceite").Value = Convert.DBNull
   End If
   If IsDBNull(.IcSincronizado) = False Then
    objCommand.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
   Else
    objCommand.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
   End If
   If IsDBNull(.NoBDFezAtualizacao) = False Then
    objCommand.Parameters.Item("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
   Else
    objCommand.Parameters.Item("@No_BDFezAtualizacao").Value = Convert.DBNull
   End If
   If IsDBNull(.NoSituacao) = False Then
    objCommand.Parameters.Item("@No_Situacao").Value = .NoSituacao
   Else
    objCommand.Parameters.Item("@No_Situacao").Value = Convert.DBNull
   End If
   If IsDBNull(.NoAndamentoBoleto) = False Then
    objCommand.Parameters.Item("@No_AndamentoBoleto").Value = .NoAndamentoBoleto
   Else
    objCommand.Parameters.Item("@No_AndamentoBoleto").Value = Convert.DBNull
   End If
   If IsDBNull(.VlMoraDia) = False Then
    objCommand.Parameters.Item("@Vl_MoraDia").Value = .VlMoraDia
   Else
    objCommand.Parameters.Item("@Vl_MoraDia").Value = Convert.DBNull
   End If
   If IsDBNull(.VlMulta) = False Then
    objCommand.Parameters.Item("@Vl_Multa").Value = .VlMulta
   Else
    objCommand.Parameters.Item("@Vl_Multa").Value = Convert.DBNull
   End If
  End With
  Try
   ' The affected-row count is discarded, so the method reports success even if the statement
   ' touched no row.
   objCommand.ExecuteNonQuery()
  Catch objSQLException As SqlException
   Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objCommand, objSQLException), objSQLException)
  Catch objException As Exception
   Throw objException
  End Try
 End Sub

 ''' <summary>
 ''' Updates a boleto using exactly the same field-to-parameter mapping as the insert, including 0
 ''' and MinValue turning into DBNull. A change to one mapping normally needs the same change in the
 ''' other.
 ''' </summary>
 Private Sub IBoletoDAL_alterar(ByRef BDados As BancoDeDados, _
                                ByRef BoletoBO As BoletoBO) Implements IBoletoDAL._alterar
  Dim objCommand As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
  With BoletoBO
   If .CdAgencia <> Nothing Then
    objCommand.Parameters.Item("@Cd_Agencia").Value = .CdAgencia
   Else
    objCommand.Parameters.Item("@Cd_Agencia").Value = Convert.DBNull
   End If
   If .CdBanco <> Nothing Then
    objCommand.Parameters.Item("@Cd_Banco").Value = .CdBanco
   Else
    objCommand.Parameters.Item("@Cd_Banco").Value = Convert.DBNull
   End If
   If .CdCarteiraBoleto <> Nothing Then
    objCommand.Parameters.Item("@Cd_CarteiraBoleto").Value = .CdCarteiraBoleto
   Else
    objCommand.Parameters.Item("@Cd_CarteiraBoleto").Value = Convert.DBNull
   End If
   If .CdConta <> Nothing Then
    objCommand.Parameters.Item("@Cd_Conta").Value = .CdConta
   Else
    objCommand.Parameters.Item("@Cd_Conta").Value = Convert.DBNull
   End If
   If .CdContaAReceber <> Nothing Then
    objCommand.Parameters.Item("@Cd_ContaAReceber").Value = .CdContaAReceber
   Else
    objCommand.Parameters.Item("@Cd_ContaAReceber").Value = Convert.DBNull
   End If
   If .CdPessoaUsuaria <> Nothing Then
    objCommand.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
   Else
    objCommand.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
   End If
   If .DsDocumento IsNot Nothing Then
    objCommand.Parameters.Item("@Ds_Documento").Value = .DsDocumento
   Else
    objCommand.Parameters.Item("@Ds_Documento").Value = Convert.DBNull
   End If
   If .DsNossoNumero IsNot Nothing Then
    objCommand.Parameters.Item("@Ds_NossoNumero").Value = .DsNossoNumero
   Else
    objCommand.Parameters.Item("@Ds_NossoNumero").Value = Convert.DBNull
   End If
   If .DtGeracaoBoleto <> Nothing Then
    objCommand.Parameters.Item("@Dt_GeracaoBoleto").Value = .DtGeracaoBoleto
   Else
    objCommand.Parameters.Item("@Dt_GeracaoBoleto").Value = Convert.DBNull
   End If
   If .DtVencimento <> Nothing Then
    objCommand.Parameters.Item("@Dt_Vencimento").Value = .DtVencimento
   Else
    objCommand.Parameters.Item("@Dt_Vencimento").Value = Convert.DBNull
   End If
   If .DtGeracaoRemessa <> Nothing Then
    objCommand.Parameters.Item("@Dt_GeracaoRemessa").Value = .DtGeracaoRemessa
   Else
    objCommand.Parameters.Item("@Dt_GeracaoRemessa").Value = Convert.DBNull
   End If
   If IsDBNull(.IcAceite) = False Then
    objCommand.Parameters.Item("@Ic_Aceite").Value = .IcAceite
   Else
    objCommand.Parameters.Item("@Ic_Aceite").Value = Convert.DBNull
   End If
   If IsDBNull(.IcSincronizado) = False Then
    objCommand.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
   Else
    objCommand.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
   End If
   If IsDBNull(.NoBDFezAtualizacao) = False Then
    objCommand.Parameters.Item("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
   Else
    objCommand.Parameters.Item("@No_BDFezAtualizacao").Value = Convert.DBNull
   End If
   If IsDBNull(.NoSituacao) = False Then
    objCommand.Parameters.Item("@No_Situacao").Value = .NoSituacao
   Else
    objCommand.Parameters.Item("@No_Situacao").Value = Convert.DBNull
   End If
   If IsDBNull(.NoAndamentoBoleto) = False Then
    objCommand.Parameters.Item("@No_AndamentoBoleto").Value = .NoAndamentoBoleto
   Else
    objCommand.Parameters.Item("@No_AndamentoBoleto").Value = Convert.DBNull
   End If
   If IsDBNull(.VlMoraDia) = False Then
    objCommand.Parameters.Item("@Vl_MoraDia").Value = .VlMoraDia
   Else
    objCommand.Parameters.Item("@Vl_MoraDia").Value = Convert.DBNull
   End If
   If IsDBNull(.VlMulta) = False Then
    objCommand.Parameters.Item("@Vl_Multa").Value = .VlMulta
   Else
    objCommand.Parameters.Item("@Vl_Multa").Value = Convert.DBNull
   End If
  End With
  Try
   objCommand.ExecuteNonQuery()
  Catch objSQLException As SqlException
   Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objCommand, objSQLException), objSQLException)
  Catch objException As Exception
   Throw objException
  End Try
 End Sub

 ''' <summary>
 ''' Deletes by the two key codes. Unlike the lookups, the values are always assigned, so a key of 0
 ''' is sent as 0 rather than being left out or sent as DBNull.
 ''' </summary>
 Private Sub IBoletoDAL_excluir(ByRef BDados As BancoDeDados, _
                                ByRef CdContaAReceber As Integer, _
                                ByRef CdPessoaUsuaria As Integer) Implements IBoletoDAL._excluir
  ' The command arrives with both key parameters declared but holding no value; the two
  ' assignments that follow supply them.
  Dim objCommand As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdContaAReceber, CdPessoaUsuaria)
  objCommand.Parameters.Item("@Cd_ContaAReceber").Value = CdContaAReceber
  objCommand.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
  Try
   objCommand.ExecuteNonQuery()
  Catch objSQLException As SqlException
   Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objCommand, objSQLException), objSQLException)
  Catch objException As Exception
   Throw objException
  End Try
 End Sub

 ''' <summary>
 ''' Reports whether a boleto exists by reading the first column of the first row the query returns.
 ''' The key parameters follow the same rule as the lookups: a key of 0 is not bound.
 ''' </summary>
 Private Function IBoletoDAL_existe(ByRef BDados As BancoDeDados, _
                                    ByRef CdContaAReceber As Integer, _
                                    ByRef CdPessoaUsuaria As Integer) As Boolean Implements IBoletoDAL._existe
  Dim strSQL As String = BoletoDALSQL._existeSQLSelect(CdContaAReceber, CdPessoaUsuaria)
  Dim objCommand As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
  If CdContaAReceber <> Nothing Then
   With objCommand
    .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
    .Parameters("@CdContaAReceber").Value = CdContaAReceber
   End With
  End If
  If CdPessoaUsuaria <> Nothing Then
   With objCommand
    .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
    .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
   End With
  End If
  Try
   ' ExecuteScalar returns Nothing when there is no row, and CStr(Nothing) gives "", so the result
   ' is False. A row whose first column is non-empty gives True; a row holding an empty string
   ' also gives False.
   Dim strResultado As String = CStr(objCommand.ExecuteScalar)
   If strResultado <> String.Empty Then
    Return True
   Else
    Return False
   End If
  Catch objSQLException As SqlException
   Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objCommand, objSQLException), objSQLException)
  Catch objException As Exception
   Throw objException
  End Try
 End Function

 ''' <summary>
 ''' Returns the single value the identifier query yields. CInt(Nothing) is 0, so a query that
 ''' returns no row gives 0.
 ''' </summary>
 Private Function IBoletoDAL_consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IBoletoDAL._consultarIdentificador
  Dim strSQL As String = BoletoDALSQL._consultarSQLSelectIdentificador()
  Dim objCommand As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
  Try
   Return CInt(objCommand.ExecuteScalar)
  Catch objSQLException As SqlException
   Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objCommand, objSQLException), objSQLException)
  Catch objException As Exception
   Throw objException
  End Try
 End Function

 ''' <summary>
 ''' Returns the checksum number for one boleto, or 0 when there is none. Key parameters are added
 ''' only for non-zero keys, as in the other lookups.
 ''' </summary>
 Private Function IBoletoDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                             ByRef CdContaAReceber As Integer, _
                                             ByRef CdPessoaUsuaria As Integer) As Integer Implements IBoletoDAL._obterNoCheckSum
  Dim strSQL As String = BoletoDALSQL._obterNoCheckSumSQLSelect(CdContaAReceber, CdPessoaUsuaria)
  Dim objCommand As New SqlCommand(strSQL, CType(BDados.Conexao, SqlConnection))
  If CdContaAReceber <> Nothing Then
   With objCommand
    .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
    .Parameters("@CdContaAReceber").Value = CdContaAReceber
   End With
  End If
  If CdPessoaUsuaria <> Nothing Then
   With objCommand
    .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
    .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
   End With
  End If
  Try
   Dim NoCheckSum As Integer
   ' The command executes once for the DBNull test and again to read the value. A NULL result
   ' gives 0. No row makes ExecuteScalar return Nothing, which is not DBNull, and CInt(Nothing)
   ' then also gives 0.
   If IsDBNull(objCommand.ExecuteScalar) Then
    NoCheckSum = 0
   Else
    NoCheckSum = CInt(objCommand.ExecuteScalar)
   End If
   Return NoCheckSum
  Catch objSQLException As SqlException
   Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(objCommand, objSQLException), objSQLException)
  Catch objException As Exception
   Throw objException
  End Try
 End Function

 ''' <summary>
 ''' Creates the insert command with all eighteen parameters declared but holding no value, which
 ''' IBoletoDAL_incluir then fills. The fourth argument, the source column name, only matters when a
 ''' data adapter fills parameters from a DataRow; here values are assigned directly.
 ''' </summary>
 Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
  Dim strSQL As String = BoletoDALSQL._consultarSQLInsert()
  Dim objCommand As New SqlCommand(strSQL, CType(conexao, SqlConnection))
  objCommand.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
  objCommand.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
  objCommand.Parameters.Add("@Cd_CarteiraBoleto", SqlDbType.Int, 10, "Cd_CarteiraBoleto")
  objCommand.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
  objCommand.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
  objCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
  ' With Size 20, a longer string is cut to its first 20 characters when sent, so a 25-character
  ' document number is stored truncated rather than rejected.
  objCommand.Parameters.Add("@Ds_Documento", SqlDbType.VarChar, 20, "Ds_Documento")
  objCommand.Parameters.Add("@Ds_NossoNumero", SqlDbType.VarChar, 20, "Ds_NossoNumero")
  ' Declared as Date, these two parameters drop the time of day. Dt_GeracaoRemessa, declared as
  ' DateTime, keeps it. For example, a due date of 10:30 on some day is sent as that day at
  ' midnight.
  objCommand.Parameters.Add("@Dt_GeracaoBoleto", SqlDbType.Date, 10, "Dt_GeracaoBoleto")
  objCommand.Parameters.Add("@Dt_Vencimento", SqlDbType.Date, 10, "Dt_Vencimento")
  objCommand.Parameters.Add("@Dt_GeracaoRemessa", SqlDbType.DateTime, 10, "Dt_GeracaoRemessa")
  ' Bit parameters take 0 or 1. The size of 6 given here has no effect on a fixed-size type such
  ' as Bit or Int.
  objCommand.Parameters.Add("@Ic_Aceite", SqlDbType.Bit, 6, "Ic_Aceite")
  objCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
  objCommand.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
  objCommand.Parameters.Add("@No_Situacao", SqlDbType.Int, 10, "No_Situacao")
  objCommand.Parameters.Add("@No_AndamentoBoleto", SqlDbType.Int, 10, "No_AndamentoBoleto")
  ' Only a size is given for the Decimal parameters; precision and scale are left unset, so
  ' SqlClient derives them from each value at execution time.
  objCommand.Parameters.Add("@Vl_MoraDia", SqlDbType.Decimal, 15, "Vl_MoraDia")
  objCommand.Parameters.Add("@Vl_Multa", SqlDbType.Decimal, 15, "Vl_Multa")
  Return objCommand
 End Function

 ''' <summary>
 ''' Declares the same eighteen parameters as the insert builder, with the same types and sizes,
 ''' since IBoletoDAL_alterar assigns them with the same names.
 ''' </summary>
 Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
  Dim strSQL As String = BoletoDALSQL._consultarSQLUpdate()
  Dim objCommand As New SqlCommand(strSQL, CType(conexao, SqlConnection))
  objCommand.Parameters.Add("@Cd_Agencia", SqlDbType.Int, 10, "Cd_Agencia")
  objCommand.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
  objCommand.Parameters.Add("@Cd_CarteiraBoleto", SqlDbType.Int, 10, "Cd_CarteiraBoleto")
  objCommand.Parameters.Add("@Cd_Conta", SqlDbType.Int, 10, "Cd_Conta")
  objCommand.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
  objCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
  objCommand.Parameters.Add("@Ds_Documento", SqlDbType.VarChar, 20, "Ds_Documento")
  objCommand.Parameters.Add("@Ds_NossoNumero", SqlDbType.VarChar, 20, "Ds_NossoNumero")
  objCommand.Parameters.Add("@Dt_GeracaoBoleto", SqlDbType.Date, 10, "Dt_GeracaoBoleto")
  objCommand.Parameters.Add("@Dt_Vencimento", SqlDbType.Date, 10, "Dt_Vencimento")
  objCommand.Parameters.Add("@Dt_GeracaoRemessa", SqlDbType.DateTime, 10, "Dt_GeracaoRemessa")
  objCommand.Parameters.Add("@Ic_Aceite", SqlDbType.Bit, 6, "Ic_Aceite")
  objCommand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
  objCommand.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
  objCommand.Parameters.Add("@No_Situacao", SqlDbType.Int, 10, "No_Situacao")
  objCommand.Parameters.Add("@No_AndamentoBoleto", SqlDbType.Int, 10, "No_AndamentoBoleto")
  objCommand.Parameters.Add("@Vl_MoraDia", SqlDbType.Decimal, 15, "Vl_MoraDia")
  objCommand.Parameters.Add("@Vl_Multa", SqlDbType.Decimal, 15, "Vl_Multa")
  Return objCommand
 End Function

 ''' <summary>
 ''' Declares only the two key parameters used by the delete statement. Their values are assigned by
 ''' IBoletoDAL_excluir after this function returns.
 ''' </summary>
 Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, _
                                           ByRef CdContaAReceber As Integer, _
                                           ByRef CdPessoaUsuaria As Integer) As DbCommand
  Dim strSQL As String = BoletoDALSQL._consultarSQLDelete()
  Dim objCommand As New SqlCommand(strSQL, CType(conexao, SqlConnection))
  objCommand.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
  objCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
  Return objCommand
 End Function

End Class
