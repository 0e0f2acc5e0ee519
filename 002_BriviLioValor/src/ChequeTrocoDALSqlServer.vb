' Implements IChequeTrocoDAL against SQL Server. Every method takes the open connection from
' BDados.Conexao, gets SQL text from ChequeTrocoDALSQL, builds a SqlCommand, binds parameters and
' runs it as a reader, scalar or non-query. Filter-style methods pass the same arguments to the
' SQL builder and bind a parameter only when its argument is non-zero, so the text and the
' bindings have to agree. Insert, update, delete and the per-record checksum update get
' predeclared commands from the private factories at the end of the class. The caller then fills
' the values and turns unset sentinels into DBNull. SqlException is wrapped in
' ExecuteSqlException, and returned readers are left open for the caller to read and dispose.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class ChequeTrocoDALSqlServer
           Implements IChequeTrocoDAL

#Region " Métodos "

  Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoLanCcBancaria As Int32 = 0, Optional ByVal CdBanco As Int32 = 0, Optional ByVal CdAgencia As Int32 = 0, Optional ByVal CdConta As Int32 = 0, Optional ByVal IdLancamento As Int32 = 0) As DbDataReader Implements IChequeTrocoDAL._consultar
    Dim comandoSQL As String = ChequeTrocoDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoLanCcBancaria, CdBanco, CdAgencia, CdConta, IdLancamento)
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    If CdPessoaUsuaria <> 0 Then
      With comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If NoLanCcBancaria <> 0 Then
      With comando
        .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
        .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
      End With
    End If
    If CdBanco <> 0 Then
      With comando
        .Parameters.Add("@CdBanco", SqlDbType.Int)
        .Parameters("@CdBanco").Value = CdBanco
      End With
    End If
    If CdAgencia <> 0 Then
      With comando
        .Parameters.Add("@CdAgencia", SqlDbType.Int)
        .Parameters("@CdAgencia").Value = CdAgencia
      End With
    End If
    If CdConta <> 0 Then
      With comando
        .Parameters.Add("@CdConta", SqlDbType.Int)
        .Parameters("@CdConta").Value = CdConta
      End With
    End If
    ' IdLancamento is an Int32 here but is declared VarChar, so the number travels as text, for
    ' example 42 is sent as '42'.
    If IdLancamento <> 0 Then
      With comando
        .Parameters.Add("@IdLancamento", SqlDbType.VarChar)
        .Parameters("@IdLancamento").Value = IdLancamento
      End With
    End If

    ' The reader is returned unread and still attached to the connection. The caller must close it
    ' before running another command on the same connection unless the connection allows multiple
    ' active result sets.
    Try
      Return comando.ExecuteReader()
    Catch ex As SqlException
      ' MergeSqlEParametro combines the command and the SQL error into the message, and the
      ' original SqlException is kept as the inner exception. Other exception types fall through
      ' to the next handler and are rethrown.
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Fetches a single cheque-troco record by its two key values through _obterSQLSelect. A zero key
  ''' is left unbound, following the same convention as _consultar. The ByRef arguments are only
  ''' read, never assigned.
  ''' </summary>
  Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoLanCcBancaria As Int32) As DbDataReader Implements IChequeTrocoDAL._obter
    Dim comandoSQL As String = ChequeTrocoDALSQL._obterSQLSelect(CdPessoaUsuaria, NoLanCcBancaria)
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    If CdPessoaUsuaria <> 0 Then
      With comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If NoLanCcBancaria <> 0 Then
      With comando
        .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
        .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
      End With
    End If

    Try
      Return comando.ExecuteReader()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Inserts the fields of ChequeTrocoBO using the eleven parameters predeclared by
  ''' _consultarComandoIncluir. Each field has a sentinel for "not set" (0 for integers,
  ''' DateTime.MinValue for the date, DBNull for flags, empty for strings), and a sentinel is
  ''' written as SQL NULL. A genuine value of 0 therefore cannot be stored in those integer columns;
  ''' it always becomes NULL.
  ''' </summary>
  Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ChequeTrocoBO As ChequeTrocoBO) Implements IChequeTrocoDAL._incluir
    Dim comando As DbCommand
    comando = _consultarComandoIncluir(BDados.Conexao)

    With ChequeTrocoBO
      If .CdFuncionario <> 0 Then
        comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
      Else
        comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> 0 Then
        comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      ' DateTime.MinValue marks an unset date, so a BO that never had DtInclusao assigned inserts
      ' NULL instead of 0001-01-01, which a SQL datetime column could not hold anyway.
      If .DtInclusao <> DateTime.MinValue Then
        comando.Parameters("@Dt_Inclusao").Value = .DtInclusao
      Else
        comando.Parameters("@Dt_Inclusao").Value = Convert.DBNull
      End If
      ' IsDBNull is true only when the property holds DBNull.Value. Any other value, including
      ' False, is forwarded unchanged.
      If Not IsDBNull(.IcSincronizado) Then
        comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If
      If Not IsDBNull(.NoEstado) Then
        comando.Parameters("@No_Estado").Value = .NoEstado
      Else
        comando.Parameters("@No_Estado").Value = Convert.DBNull
      End If
      If .NoLanCcBancaria <> 0 Then
        comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
      Else
        comando.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
      End If
      If Not IsDBNull(.NoLoteChequeTroco) Then
        comando.Parameters("@No_LoteChequeTroco").Value = .NoLoteChequeTroco
      Else
        comando.Parameters("@No_LoteChequeTroco").Value = Convert.DBNull
      End If
      If .NoRecebimentoSuprimento <> 0 Then
        comando.Parameters("@No_RecebimentoSuprimento").Value = .NoRecebimentoSuprimento
      Else
        comando.Parameters("@No_RecebimentoSuprimento").Value = Convert.DBNull
      End If
      If .NoRecebimentoTroco <> 0 Then
        comando.Parameters("@No_RecebimentoTroco").Value = .NoRecebimentoTroco
      Else
        comando.Parameters("@No_RecebimentoTroco").Value = Convert.DBNull
      End If
      ' VB string comparison treats Nothing as equal to String.Empty, so both an unset and an
      ' empty description end up as NULL.
      If .DsExtenso1 <> String.Empty Then
        comando.Parameters("@Ds_Extenso1").Value = .DsExtenso1
      Else
        comando.Parameters("@Ds_Extenso1").Value = Convert.DBNull
      End If
      If .DsExtenso2 <> String.Empty Then
        comando.Parameters("@Ds_Extenso2").Value = .DsExtenso2
      Else
        comando.Parameters("@Ds_Extenso2").Value = Convert.DBNull
      End If
    End With

    ' The affected-row count is discarded, so an insert that writes zero rows does not raise
    ' anything here.
    Try
      comando.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Updates using the same sentinel-to-NULL mapping as _incluir, over the parameter set declared
  ''' by _consultarComandoAtualizar. Which of these values act as the row key and which are new
  ''' column values is decided only by the text of _consultarSQLUpdate. A key passed as 0 becomes
  ''' NULL and in an equality test would match nothing.
  ''' </summary>
  Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ChequeTrocoBO As ChequeTrocoBO) Implements IChequeTrocoDAL._alterar
    Dim comando As DbCommand
    comando = _consultarComandoAtualizar(BDados.Conexao)

    With ChequeTrocoBO
      If .CdFuncionario <> 0 Then
        comando.Parameters("@Cd_Funcionario").Value = .CdFuncionario
      Else
        comando.Parameters("@Cd_Funcionario").Value = Convert.DBNull
      End If
      If .CdPessoaUsuaria <> 0 Then
        comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .DtInclusao <> DateTime.MinValue Then
        comando.Parameters("@Dt_Inclusao").Value = .DtInclusao
      Else
        comando.Parameters("@Dt_Inclusao").Value = Convert.DBNull
      End If
      If Not IsDBNull(.IcSincronizado) Then
        comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If
      If Not IsDBNull(.NoEstado) Then
        comando.Parameters("@No_Estado").Value = .NoEstado
      Else
        comando.Parameters("@No_Estado").Value = Convert.DBNull
      End If
      If .NoLanCcBancaria <> 0 Then
        comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
      Else
        comando.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
      End If
      If Not IsDBNull(.NoLoteChequeTroco) Then
        comando.Parameters("@No_LoteChequeTroco").Value = .NoLoteChequeTroco
      Else
        comando.Parameters("@No_LoteChequeTroco").Value = Convert.DBNull
      End If
      If .NoRecebimentoSuprimento <> 0 Then
        comando.Parameters("@No_RecebimentoSuprimento").Value = .NoRecebimentoSuprimento
      Else
        comando.Parameters("@No_RecebimentoSuprimento").Value = Convert.DBNull
      End If
      If .NoRecebimentoTroco <> 0 Then
        comando.Parameters("@No_RecebimentoTroco").Value = .NoRecebimentoTroco
      Else
        comando.Parameters("@No_RecebimentoTroco").Value = Convert.DBNull
      End If
      If .DsExtenso1 <> String.Empty Then
        comando.Parameters("@Ds_Extenso1").Value = .DsExtenso1
      Else
        comando.Parameters("@Ds_Extenso1").Value = Convert.DBNull
      End If
      If .DsExtenso2 <> String.Empty Then
        comando.Parameters("@Ds_Extenso2").Value = .DsExtenso2
      Else
        comando.Parameters("@Ds_Extenso2").Value = Convert.DBNull
      End If
    End With

    ' As with the insert, the number of rows changed is not checked.
    Try
      comando.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Deletes by the two key values. Unlike the insert and update, zero is not mapped to NULL: it is
  ''' bound literally as 0. The factory receives the keys but only declares the parameters, so the
  ''' values are assigned here.
  ''' </summary>
  Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoLanCcBancaria As Int32) Implements IChequeTrocoDAL._excluir
    Dim comando As DbCommand
    comando = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoLanCcBancaria)

    comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
    comando.Parameters("@No_LanCcBancaria").Value = NoLanCcBancaria

    Try
      comando.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Existence test by key. A zero key leaves its parameter unbound, as in _obter.
  ''' </summary>
  Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoLanCcBancaria As Int32) As Boolean Implements IChequeTrocoDAL._existe
    Dim comandoSQL As String = ChequeTrocoDALSQL._existeSQLSelect(CdPessoaUsuaria, NoLanCcBancaria)
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)
    Dim resultado As String

    If CdPessoaUsuaria <> 0 Then
      With comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If NoLanCcBancaria <> 0 Then
      With comando
        .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
        .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
      End With
    End If

    Try
      ' CStr(Nothing) stays Nothing when the query returns no row, and VB compares Nothing as
      ' equal to "", which yields False. Any non-empty scalar gives True, including the text "0",
      ' so only the presence of a value is checked, not its content.
      resultado = CStr(comando.ExecuteScalar())
      If resultado <> String.Empty Then
        Return True
      End If
      Return False
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Runs the parameterless SQL from _consultarSQLSelectIdentificador and returns its scalar as
  ''' Int32.
  ''' </summary>
  Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IChequeTrocoDAL._consultarIdentificador
    Dim comandoSQL As String = ChequeTrocoDALSQL._consultarSQLSelectIdentificador()
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    Try
      ' CInt(Nothing) is 0, so an empty result set returns 0 instead of throwing.
      Return CInt(comando.ExecuteScalar())
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Reads the stored checksum number for one record by its two keys, using the zero-means-unbound
  ''' rule for the filters.
  ''' </summary>
  Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef NoLanCcBancaria As Int32) As Int32 Implements IChequeTrocoDAL._obterNoCheckSum
    Dim comandoSQL As String = ChequeTrocoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoLanCcBancaria)
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    If CdPessoaUsuaria <> 0 Then
      With comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If NoLanCcBancaria <> 0 Then
      With comando
        .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
        .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
      End With
    End If

    Try
      ' The query is executed twice: once to test the result for DBNull, and again to read the
      ' number. A NULL checksum therefore returns 0. Both executions see the same bindings but may
      ' read different data if the row changes in between.
      If IsDBNull(comando.ExecuteScalar()) Then
        Return 0
      End If
      Return CInt(comando.ExecuteScalar())
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Runs the per-record checksum update built by _obterComandoCheckSumDeRegistroPAF. Only the two
  ''' key fields of the BO are used, and a zero key is sent as NULL.
  ''' </summary>
  Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChequeTrocoBO As ChequeTrocoBO) Implements IChequeTrocoDAL._atualizarCheckSumDeRegistroPAF
    Dim comando As DbCommand
    comando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

    With ChequeTrocoBO
      If .CdPessoaUsuaria <> 0 Then
        comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .NoLanCcBancaria <> 0 Then
        comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
      Else
        comando.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
      End If
    End With

    Try
      comando.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Table-wide counterpart: the command has no parameters, so its scope is fixed by the SQL text.
  ''' </summary>
  Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IChequeTrocoDAL._atualizarCheckSumDeTabelaPAF
    Dim comando As DbCommand
    comando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

    Try
      comando.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' The table is considered valid only when the scalar equals 0. With late binding, no row gives
  ''' Nothing, which compares as 0 and also counts as valid. A result such as 3 returns False.
  ''' </summary>
  Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IChequeTrocoDAL._validarCheckSumDeTabelaPAF
    Dim comandoSQL As String = ChequeTrocoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)
    Dim valido As Boolean = False

    Try
      If comando.ExecuteScalar() = 0 Then
        valido = True
      End If
      Return valido
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Declares its two key parameters inline instead of using a factory, then fills them with the
  ''' zero-to-NULL rule from the BO.
  ''' </summary>
  Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ChequeTrocoBO As ChequeTrocoBO) As Boolean Implements IChequeTrocoDAL._validarCheckSumDeRegistroPAF
    Dim comandoSQL As String = ChequeTrocoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)
    Dim valido As Boolean

    ' The size and source-column arguments do not affect binding here, because values are assigned
    ' directly and no data adapter maps rows.
    comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")

    With ChequeTrocoBO
      If .CdPessoaUsuaria <> 0 Then
        comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If
      If .NoLanCcBancaria <> 0 Then
        comando.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
      Else
        comando.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
      End If
    End With

    Try
      ' valido starts as False because a Boolean defaults that way, so only a scalar equal to 0
      ' (or no row) turns it True.
      If comando.ExecuteScalar() = 0 Then
        valido = True
      End If
      Return valido
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Returns an open reader over the rows the builder selects for this person and cash register.
  ''' Zero arguments are omitted from both the SQL text and the bindings.
  ''' </summary>
  Private Function _funcionarioComChequeTrocoEmSuprimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdCaixa As Int32) As DbDataReader Implements IChequeTrocoDAL._funcionarioComChequeTrocoEmSuprimento
    Dim comandoSQL As String = ChequeTrocoDALSQL._funcionarioComChequeTrocoEmSuprimentoSQL(CdPessoaUsuaria, CdCaixa)
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    If CdPessoaUsuaria <> 0 Then
      With comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If CdCaixa <> 0 Then
      With comando
        .Parameters.Add("@CdCaixa", SqlDbType.Int)
        .Parameters("@CdCaixa").Value = CdCaixa
      End With
    End If

    Try
      Return comando.ExecuteReader()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Same filtering pattern as _funcionarioComChequeTrocoEmSuprimento, but it runs the SQL from
  ''' _chequesTrocoEmSuprimentoSQL.
  ''' </summary>
  Private Function _chequesTrocoEmSuprimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdCaixa As Int32) As DbDataReader Implements IChequeTrocoDAL._chequesTrocoEmSuprimento
    Dim comandoSQL As String = ChequeTrocoDALSQL._chequesTrocoEmSuprimentoSQL(CdPessoaUsuaria, CdCaixa)
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    If CdPessoaUsuaria <> 0 Then
      With comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If CdCaixa <> 0 Then
      With comando
        .Parameters.Add("@CdCaixa", SqlDbType.Int)
        .Parameters("@CdCaixa").Value = CdCaixa
      End With
    End If

    Try
      Return comando.ExecuteReader()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  Private Sub _transferirChequeTroco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdBanco As Int32, ByVal NoChequeInicial As Int32, ByVal NoChequeFinal As Int32, ByVal QtCheque As Int32, ByVal VlCheque As Decimal, ByVal CdFuncionarioAntigo As Int32, ByVal CdFuncionarioNovo As Int32, ByVal CdCaixaNovo As Int32) Implements IChequeTrocoDAL._transferirChequeTroco
    Dim comandoSQL As String = ChequeTrocoDALSQL._transferirChequeTrocoSQL(CdPessoaUsuaria, CdBanco, NoChequeInicial, NoChequeFinal, QtCheque, VlCheque, CdFuncionarioAntigo, CdFuncionarioNovo, CdCaixaNovo)
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    If CdPessoaUsuaria <> 0 Then
      With comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If CdBanco <> 0 Then
      With comando
        .Parameters.Add("@CdBanco", SqlDbType.Int)
        .Parameters("@CdBanco").Value = CdBanco
      End With
    End If
    If NoChequeInicial <> 0 Then
      With comando
        .Parameters.Add("@NoChequeInicial", SqlDbType.Int)
        .Parameters("@NoChequeInicial").Value = NoChequeInicial
      End With
    End If
    If NoChequeFinal <> 0 Then
      With comando
        .Parameters.Add("@NoChequeFinal", SqlDbType.Int)
        .Parameters("@NoChequeFinal").Value = NoChequeFinal
      End With
    End If
    If QtCheque <> 0 Then
      With comando
        .Parameters.Add("@QtCheque", SqlDbType.Int)
        .Parameters("@QtCheque").Value = QtCheque
      End With
    End If
    ' A Decimal 0 (including 0.00) is treated as unset like the integers, so a zero amount is
    ' never bound.
    If VlCheque <> 0 Then
      With comando
        .Parameters.Add("@VlCheque", SqlDbType.Decimal)
        .Parameters("@VlCheque").Value = VlCheque
      End With
    End If
    If CdFuncionarioAntigo <> 0 Then
      With comando
        .Parameters.Add("@CdFuncionarioAntigo", SqlDbType.Int)
        .Parameters("@CdFuncionarioAntigo").Value = CdFuncionarioAntigo
      End With
    End If
    If CdFuncionarioNovo <> 0 Then
      With comando
        .Parameters.Add("@CdFuncionarioNovo", SqlDbType.Int)
        .Parameters("@CdFuncionarioNovo").Value = CdFuncionarioNovo
      End With
    End If
    If CdCaixaNovo <> 0 Then
      With comando
        .Parameters.Add("@CdCaixaNovo", SqlDbType.Int)
        .Parameters("@CdCaixaNovo").Value = CdCaixaNovo
      End With
    End If

    Try
      comando.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' This overload accepts IdLancamento as text, but CInt and CDbl both convert it. Text such as ""
  ''' or "A1" raises InvalidCastException before any SQL runs. The builder receives the integer
  ''' while the parameter carries the original string, so "007" reaches the builder as 7 but is
  ''' bound as '007'.
  ''' </summary>
  Private Function _existe(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal CdBanco As Int32, ByVal CdAgencia As Int32, ByVal CdConta As Int32, ByVal IdLancamento As String) As Boolean Implements IChequeTrocoDAL._existe
    Dim comandoSQL As String = ChequeTrocoDALSQL._existeSQL(CdPessoaUsuaria, CdBanco, CdAgencia, CdConta, CInt(IdLancamento))
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    If CdPessoaUsuaria <> 0 Then
      With comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If CdBanco <> 0 Then
      With comando
        .Parameters.Add("@CdBanco", SqlDbType.Int)
        .Parameters("@CdBanco").Value = CdBanco
      End With
    End If
    If CdAgencia <> 0 Then
      With comando
        .Parameters.Add("@CdAgencia", SqlDbType.Int)
        .Parameters("@CdAgencia").Value = CdAgencia
      End With
    End If
    If CdConta <> 0 Then
      With comando
        .Parameters.Add("@CdConta", SqlDbType.Int)
        .Parameters("@CdConta").Value = CdConta
      End With
    End If
    If Not CDbl(IdLancamento) = 0 Then
      With comando
        .Parameters.Add("@IdLancamento", SqlDbType.VarChar)
        .Parameters("@IdLancamento").Value = IdLancamento
      End With
    End If

    Try
      ' The scalar is compared late-bound with 0. A count of 2 returns True, while 0 or no row
      ' (Nothing compares as 0) returns False.
      If comando.ExecuteScalar() > 0 Then
        Return True
      End If
      Return False
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Both parameters are always bound, even when zero, so this SQL is expected to reference both.
  ''' </summary>
  Private Function _consultarCaixaDoChequeTroco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoLanCcBancaria As Int32) As Int32 Implements IChequeTrocoDAL._consultarCaixaDoChequeTroco
    Dim comandoSQL As String = ChequeTrocoDALSQL._consultarCaixaDoChequeTrocoSQL(CdPessoaUsuaria, NoLanCcBancaria)
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    With comando
      .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
      .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
    End With
    With comando
      .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
      .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
    End With

    Try
      ' The scalar is converted with CInt, so no matching row yields 0.
      Return CInt(comando.ExecuteScalar())
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' The SQL builder takes no arguments, so the text is fixed and both parameters are always bound.
  ''' The statement runs in a single ExecuteNonQuery call, so any ordering of the deletes it
  ''' contains lives in the SQL text.
  ''' </summary>
  Private Sub _excluirChequeTrocoLancamentoBancarioERecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoLanCcBancaria As Int32) Implements IChequeTrocoDAL._excluirChequeTrocoLancamentoBancarioERecebimento
    Dim comandoSQL As String = ChequeTrocoDALSQL._excluirChequeTrocoLancamentoBancarioERecebimentoSQL()
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    With comando
      .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
      .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
    End With
    With comando
      .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
      .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
    End With

    Try
      comando.ExecuteNonQuery()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' This is the third _existe overload. It also filters by NoLanCcBancaria and keeps IdLancamento
  ''' as text without numeric conversion. An empty or Nothing IdLancamento is simply left unbound
  ''' instead of raising an error.
  ''' </summary>
  Private Function _existe(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoLanCcBancaria As Int32, ByVal CdBanco As Int32, ByVal CdAgencia As Int32, ByVal CdConta As Int32, ByVal IdLancamento As String) As Boolean Implements IChequeTrocoDAL._existe
    Dim comandoSQL As String = ChequeTrocoDALSQL._existeSQL(CdPessoaUsuaria, NoLanCcBancaria, CdBanco, CdAgencia, CdConta, IdLancamento)
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    If CdPessoaUsuaria <> 0 Then
      With comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
    If NoLanCcBancaria <> 0 Then
      With comando
        .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
        .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
      End With
    End If
    If CdBanco <> 0 Then
      With comando
        .Parameters.Add("@CdBanco", SqlDbType.Int)
        .Parameters("@CdBanco").Value = CdBanco
      End With
    End If
    If CdAgencia <> 0 Then
      With comando
        .Parameters.Add("@CdAgencia", SqlDbType.Int)
        .Parameters("@CdAgencia").Value = CdAgencia
      End With
    End If
    If CdConta <> 0 Then
      With comando
        .Parameters.Add("@CdConta", SqlDbType.Int)
        .Parameters("@CdConta").Value = CdConta
      End With
    End If
    If IdLancamento <> String.Empty Then
      With comando
        .Parameters.Add("@IdLancamento", SqlDbType.VarChar)
        .Parameters("@IdLancamento").Value = IdLancamento
      End With
    End If

    Try
      ' As in the other count-based overload, any positive scalar means the record exists.
      If comando.ExecuteScalar() > 0 Then
        Return True
      End If
      Return False
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Fixed SQL with both keys always bound. It returns an open reader that the caller must close.
  ''' </summary>
  Private Function _consultarLancamentoChequeTroco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoLanCcBancaria As Int32) As DbDataReader Implements IChequeTrocoDAL._consultarLancamentoChequeTroco
    Dim comandoSQL As String = ChequeTrocoDALSQL._consultarLancamentoChequeTrocoSQL()
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    With comando
      .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
      .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
    End With
    With comando
      .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
      .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
    End With

    Try
      Return comando.ExecuteReader()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Both parameters are always bound. IdLancamento is passed as VarChar with no declared size, so
  ''' the provider infers the size from the value.
  ''' </summary>
  Private Function _consultarChequeTroco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal IdLancamento As String) As DbDataReader Implements IChequeTrocoDAL._consultarChequeTroco
    Dim comandoSQL As String = ChequeTrocoDALSQL._consultarChequeTrocoSQL()
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    With comando
      .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
      .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
    End With
    With comando
      .Parameters.Add("@IdLancamento", SqlDbType.VarChar)
      .Parameters("@IdLancamento").Value = IdLancamento
    End With

    Try
      Return comando.ExecuteReader()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Looks up by lot number for one person, with both parameters always bound to a fixed query.
  ''' </summary>
  Private Function _consultarLoteChequeTroco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal NoLoteChequeTroco As Int32) As DbDataReader Implements IChequeTrocoDAL._consultarLoteChequeTroco
    Dim comandoSQL As String = ChequeTrocoDALSQL._consultarLoteChequeTrocoSQL()
    Dim comando As New SqlCommand(comandoSQL, BDados.Conexao)

    With comando
      .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
      .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
    End With
    With comando
      .Parameters.Add("@NoLoteChequeTroco", SqlDbType.Int)
      .Parameters("@NoLoteChequeTroco").Value = NoLoteChequeTroco
    End With

    Try
      Return comando.ExecuteReader()
    Catch ex As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

#Region " Consultas ao Banco "

#Region " SqlServer "

  ''' <summary>
  ''' Builds the insert command with its eleven typed parameters and no values. _incluir fills the
  ''' values by these exact names, so a rename here, in _incluir or in the insert SQL must be made
  ''' in all three places.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
    Dim comandoSQL As String
    comandoSQL = ChequeTrocoDALSQL._consultarSQLInsert

    Dim comando As New SqlCommand(comandoSQL, conexao)

    'Definindo parametros

    comando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
    comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    comando.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
    comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    comando.Parameters.Add("@No_Estado", SqlDbType.Int, 10, "No_Estado")
    comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
    comando.Parameters.Add("@No_LoteChequeTroco", SqlDbType.Int, 10, "No_LoteChequeTroco")
    comando.Parameters.Add("@No_RecebimentoSuprimento", SqlDbType.Int, 10, "No_RecebimentoSuprimento")
    comando.Parameters.Add("@No_RecebimentoTroco", SqlDbType.Int, 10, "No_RecebimentoTroco")
    ' The declared size of 80 limits what is sent for variable-length text, so a longer
    ' description is cut to 80 characters.
    comando.Parameters.Add("@Ds_Extenso1", SqlDbType.VarChar, 80, "Ds_Extenso1")
    comando.Parameters.Add("@Ds_Extenso2", SqlDbType.VarChar, 80, "Ds_Extenso2")

    _consultarComandoIncluir = comando
  End Function
  ''' <summary>
  ''' Declares the same parameter set as the insert command, against the update SQL. _alterar
  ''' depends on every one of these names being present.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
    Dim comandoSQL As String
    comandoSQL = ChequeTrocoDALSQL._consultarSQLUpdate

    Dim comando As New SqlCommand(comandoSQL, conexao)

    'Definindo parametros

    comando.Parameters.Add("@Cd_Funcionario", SqlDbType.Int, 10, "Cd_Funcionario")
    comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    comando.Parameters.Add("@Dt_Inclusao", SqlDbType.DateTime, 10, "Dt_Inclusao")
    comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    comando.Parameters.Add("@No_Estado", SqlDbType.Int, 10, "No_Estado")
    comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
    comando.Parameters.Add("@No_LoteChequeTroco", SqlDbType.Int, 10, "No_LoteChequeTroco")
    comando.Parameters.Add("@No_RecebimentoSuprimento", SqlDbType.Int, 10, "No_RecebimentoSuprimento")
    comando.Parameters.Add("@No_RecebimentoTroco", SqlDbType.Int, 10, "No_RecebimentoTroco")
    comando.Parameters.Add("@Ds_Extenso1", SqlDbType.VarChar, 80, "Ds_Extenso1")
    comando.Parameters.Add("@Ds_Extenso2", SqlDbType.VarChar, 80, "Ds_Extenso2")

    _consultarComandoAtualizar = comando
  End Function

  ''' <summary>
  ''' The key arguments are accepted but not used. Only the parameter declarations are made, and
  ''' _excluir assigns the values after this returns.
  ''' </summary>
  Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef NoLanCcBancaria As Int32) As DbCommand
    Dim comandoSQL As String
    comandoSQL = ChequeTrocoDALSQL._consultarSQLDelete

    Dim comando As New SqlCommand(comandoSQL, conexao)

    'Definindo parametros
    comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")

    _consultarComandoExcluir = comando
  End Function

  ''' <summary>
  ''' Creates the per-record checksum update command with its two key parameters declared. Values
  ''' are supplied by _atualizarCheckSumDeRegistroPAF.
  ''' </summary>
  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
    Dim comandoSQL As String
    comandoSQL = ChequeTrocoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL

    Dim comando As New SqlCommand(comandoSQL, conexao)

    'Definindo parametros
    comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    comando.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")

    _obterComandoCheckSumDeRegistroPAF = comando
  End Function

  ''' <summary>
  ''' Wraps the table-wide checksum update SQL in a command with no parameters, ready for
  ''' ExecuteNonQuery.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
    Dim comandoSQL As String
    comandoSQL = ChequeTrocoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL

    Dim comando As New SqlCommand(comandoSQL, conexao)

    _obterComandoAtualizarCheckSumDeTabelaPAF = comando
  End Function

#End Region

#End Region


#End Region

End Class
