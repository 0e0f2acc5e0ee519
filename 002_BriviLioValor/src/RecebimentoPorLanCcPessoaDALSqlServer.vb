' Reads and writes rows of one SQL Server table whose key is five columns (Cd_Pessoa,
' Cd_PessoaUsuaria, Dt_Lancamento, No_LancamentoCcPessoa, No_Recebimento) plus an Ic_Sincronizado
' bit, and updates and checks PAF checksums for one row or for the whole table. Each member takes
' the connection from the BancoDeDados argument, gets the SQL text from
' RecebimentoPorLanCcPessoaDALSQL, binds values and runs it. Insert, update, delete and the row
' checksum update get their command objects from the private factories in the Comandos region.
' Query members bind only the key parts that are nonzero, while write members bind every column
' and turn default values into DBNull. SqlException is rethrown as ExecuteSqlException.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports Transacao = System.Data.SqlClient.SqlTransaction


''' <summary>
''' The members are private and implement IRecebimentoPorLanCcPessoaDAL, so outside code reaches
''' them through the interface. The class keeps no state of its own, and every call builds a new
''' SqlCommand on the connection it is given.
''' </summary>
Public Class RecebimentoPorLanCcPessoaDALSqlServer
  Implements IRecebimentoPorLanCcPessoaDAL

#Region "DAL"

  ''' <summary>
  ''' Returns a SqlDataReader over the rows that match whichever key parts are given. Every argument
  ''' is optional, and a zero or default value means that part is not filtered. The caller owns the
  ''' reader and must close it before running another command on the same connection, unless that
  ''' connection allows multiple active result sets.
  ''' </summary>
  Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoa As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtLancamento As DateTime = #12:00:00 AM#, Optional NoLancamentoCcPessoa As Integer = 0, Optional NoRecebimento As Integer = 0) As System.Data.Common.DbDataReader Implements IRecebimentoPorLanCcPessoaDAL._consultar

    Dim _SQLSelect As String
    ' The builder receives the same five values that decide which parameters are added below, so
    ' the placeholders it emits must match those parameter names exactly, for example @CdPessoa
    ' without an underscore.
    _SQLSelect = RecebimentoPorLanCcPessoaDALSQL._consultarSQLSelect(CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa, NoRecebimento)

    ' The connection must be a SqlConnection, because the cast fails for any other DbConnection
    ' type. ExecuteReader also requires the connection to be open already.
    Dim _Comando As New SqlClient.SqlCommand(_SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

    ' Zero means no filter, so a stored key of 0 can never be searched for through this method.
    ' Example: CdPessoa = 7 adds @CdPessoa = 7, while CdPessoa = 0 adds nothing.
    If CdPessoa <> 0 Then
      With _Comando
        .Parameters.Add("@CdPessoa", SqlDbType.Int)
        .Parameters("@CdPessoa").Value = CdPessoa
      End With
    End If

    If CdPessoaUsuaria <> 0 Then
      With _Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    ' A VB date literal that holds only a time means that time on 1 January of year 1. So
    ' #12:00:00 AM# equals the default DateTime, and an unset date adds no filter.
    If DtLancamento <> #12:00:00 AM# Then
      With _Comando
        .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
        .Parameters("@DtLancamento").Value = DtLancamento
      End With
    End If

    ' For an Integer, Nothing is 0, so this test behaves exactly like the <> 0 tests above.
    If NoLancamentoCcPessoa <> Nothing Then
      With _Comando
        .Parameters.Add("@NoLancamentoCcPessoa", SqlDbType.Int)
        .Parameters("@NoLancamentoCcPessoa").Value = NoLancamentoCcPessoa
      End With
    End If

    If NoRecebimento <> Nothing Then
      With _Comando
        .Parameters.Add("@NoRecebimento", SqlDbType.Int)
        .Parameters("@NoRecebimento").Value = NoRecebimento
      End With
    End If

    Try
      Dim _Funcional As System.Data.SqlClient.SqlDataReader
      _Funcional = _Comando.ExecuteReader
      Return _Funcional

    Catch ex As System.Data.SqlClient.SqlException
      ' The new exception's message is built by MergeSqlEParametro from the SqlException and this
      ' command, and the original SqlException is kept as the inner exception.
      Throw New ExecuteSqlException(_Comando.MergeSqlEParametro(ex), ex)

    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Uses the same filtering rule and the same reader ownership as _consultar, but every key part
  ''' is a required ByRef argument and the SQL text comes from _obterSQLSelect. Zero or default
  ''' parts are still left out of the parameters.
  ''' </summary>
  Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtLancamento As DateTime, ByRef NoLancamentoCcPessoa As Integer, ByRef NoRecebimento As Integer) As System.Data.Common.DbDataReader Implements IRecebimentoPorLanCcPessoaDAL._obter

    Dim _SQLSelect As String
    _SQLSelect = RecebimentoPorLanCcPessoaDALSQL._obterSQLSelect(CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa, NoRecebimento)

    Dim _Comando As New SqlClient.SqlCommand(_SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

    If CdPessoa <> 0 Then
      With _Comando
        .Parameters.Add("@CdPessoa", SqlDbType.Int)
        .Parameters("@CdPessoa").Value = CdPessoa
      End With
    End If

    If CdPessoaUsuaria <> 0 Then
      With _Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    If DtLancamento <> #12:00:00 AM# Then
      With _Comando
        .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
        .Parameters("@DtLancamento").Value = DtLancamento
      End With
    End If

    If NoLancamentoCcPessoa <> Nothing Then
      With _Comando
        .Parameters.Add("@NoLancamentoCcPessoa", SqlDbType.Int)
        .Parameters("@NoLancamentoCcPessoa").Value = NoLancamentoCcPessoa
      End With
    End If

    If NoRecebimento <> Nothing Then
      With _Comando
        .Parameters.Add("@NoRecebimento", SqlDbType.Int)
        .Parameters("@NoRecebimento").Value = NoRecebimento
      End With
    End If

    Try
      Dim _Funcional As System.Data.SqlClient.SqlDataReader
      _Funcional = _Comando.ExecuteReader
      Return _Funcional

    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(_Comando.MergeSqlEParametro(ex), ex)

    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Inserts one row from the business object with the command from _consultarComandoIncluir. That
  ''' command already declares all six parameters, so only their values are set here. A zero number
  ''' or default date is written as DBNull: a business object with NoRecebimento = 0 sends NULL for
  ''' No_Recebimento.
  ''' </summary>
  Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO) Implements IRecebimentoPorLanCcPessoaDAL._incluir

    Dim _Comando As System.Data.Common.DbCommand
    _Comando = _consultarComandoIncluir(BDados.Conexao)

    With RecebimentoPorLanCcPessoaBO

      ' Nothing is 0 for the integer keys, so a zero key is stored as NULL, not as 0.
      If .CdPessoa <> Nothing Then
        _Comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
      Else
        _Comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
      End If

      If .CdPessoaUsuaria <> Nothing Then
        _Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        _Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If

      If .DtLancamento <> #12:00:00 AM# Then
        _Comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
      Else
        _Comando.Parameters("@Dt_Lancamento").Value = Convert.DBNull
      End If

      ' IcSincronizado is tested for DBNull rather than for a default value. So any other value,
      ' including False or 0, is sent as it is, and only DBNull becomes NULL.
      If Not (IsDBNull(.IcSincronizado)) Then
        _Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        _Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If

      If .NoLancamentoCcPessoa <> Nothing Then
        _Comando.Parameters("@No_LancamentoCcPessoa").Value = .NoLancamentoCcPessoa
      Else
        _Comando.Parameters("@No_LancamentoCcPessoa").Value = Convert.DBNull
      End If

      If .NoRecebimento <> Nothing Then
        _Comando.Parameters("@No_Recebimento").Value = .NoRecebimento
      Else
        _Comando.Parameters("@No_Recebimento").Value = Convert.DBNull
      End If

    End With

    Try
      ' The affected row count is discarded here.
      _Comando.ExecuteNonQuery()

    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(_Comando.MergeSqlEParametro(ex), ex)

    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  ''' <summary>
  ''' Writes every column from the business object with the command from _consultarComandoAtualizar.
  ''' It uses the same zero-to-DBNull rule as _incluir. Which row is matched depends on how the
  ''' update text uses the key parameters.
  ''' </summary>
  Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO) Implements IRecebimentoPorLanCcPessoaDAL._alterar

    Dim _Comando As System.Data.Common.DbCommand
    _Comando = _consultarComandoAtualizar(BDados.Conexao)

    With RecebimentoPorLanCcPessoaBO

      If .CdPessoa <> Nothing Then
        _Comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
      Else
        _Comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
      End If

      If .CdPessoaUsuaria <> Nothing Then
        _Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        _Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If

      If .DtLancamento <> #12:00:00 AM# Then
        _Comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
      Else
        _Comando.Parameters("@Dt_Lancamento").Value = Convert.DBNull
      End If

      If Not (IsDBNull(.IcSincronizado)) Then
        _Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        _Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If

      If .NoLancamentoCcPessoa <> Nothing Then
        _Comando.Parameters("@No_LancamentoCcPessoa").Value = .NoLancamentoCcPessoa
      Else
        _Comando.Parameters("@No_LancamentoCcPessoa").Value = Convert.DBNull
      End If

      If .NoRecebimento <> Nothing Then
        _Comando.Parameters("@No_Recebimento").Value = .NoRecebimento
      Else
        _Comando.Parameters("@No_Recebimento").Value = Convert.DBNull
      End If

    End With

    Try
      ' The affected row count is ignored, so an update that matches no row raises no error here.
      _Comando.ExecuteNonQuery()

    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(_Comando.MergeSqlEParametro(ex), ex)

    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  ''' <summary>
  ''' Deletes by the full key. Unlike the query methods, every key part is bound as given with no
  ''' DBNull substitution, so a zero is sent as the value 0. A default DateTime is below the
  ''' smallest value SqlDbType.DateTime accepts, so the date must be set. Otherwise running the
  ''' command raises a type overflow error that is not a SqlException, and it leaves through the
  ''' generic catch.
  ''' </summary>
  Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtLancamento As DateTime, ByRef NoLancamentoCcPessoa As Integer, ByRef NoRecebimento As Integer) Implements IRecebimentoPorLanCcPessoaDAL._excluir

    Dim _Comando As System.Data.Common.DbCommand
    _Comando = _consultarComandoExcluir(BDados.Conexao, CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa, NoRecebimento)

    With _Comando
      .Parameters("@Cd_Pessoa").Value = CdPessoa
      .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
      .Parameters("@Dt_Lancamento").Value = DtLancamento
      .Parameters("@No_LancamentoCcPessoa").Value = NoLancamentoCcPessoa
      .Parameters("@No_Recebimento").Value = NoRecebimento
    End With

    Try
      _Comando.ExecuteNonQuery()

    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(_Comando.MergeSqlEParametro(ex), ex)

    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  ''' <summary>
  ''' Tells whether a row matches the given key parts, using the same filtering as _consultar. It
  ''' reads the first column of the first row as a String.
  ''' </summary>
  Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtLancamento As DateTime, ByRef NoLancamentoCcPessoa As Integer, ByRef NoRecebimento As Integer) As Boolean Implements IRecebimentoPorLanCcPessoaDAL._existe

    Dim _SQLSelect As String
    _SQLSelect = RecebimentoPorLanCcPessoaDALSQL._existeSQLSelect(CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa, NoRecebimento)
    Dim _Comando As New SqlClient.SqlCommand(_SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

    If CdPessoa <> 0 Then
      With _Comando
        .Parameters.Add("@CdPessoa", SqlDbType.Int)
        .Parameters("@CdPessoa").Value = CdPessoa
      End With
    End If

    If CdPessoaUsuaria <> 0 Then
      With _Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    If DtLancamento <> #12:00:00 AM# Then
      With _Comando
        .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
        .Parameters("@DtLancamento").Value = DtLancamento
      End With
    End If

    If NoLancamentoCcPessoa <> Nothing Then
      With _Comando
        .Parameters.Add("@NoLancamentoCcPessoa", SqlDbType.Int)
        .Parameters("@NoLancamentoCcPessoa").Value = NoLancamentoCcPessoa
      End With
    End If

    If NoRecebimento <> Nothing Then
      With _Comando
        .Parameters.Add("@NoRecebimento", SqlDbType.Int)
        .Parameters("@NoRecebimento").Value = NoRecebimento
      End With
    End If

    Try
      Dim _Retorno As String
      ' With no matching row, ExecuteScalar returns Nothing. VB string comparison treats Nothing
      ' as equal to String.Empty, so both that case and an empty string give False, and any
      ' non-empty value gives True.
      _Retorno = CType(_Comando.ExecuteScalar, String)

      If _Retorno <> String.Empty Then
        Return True
      Else
        Return False
      End If

    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(_Comando.MergeSqlEParametro(ex), ex)

    Catch ex As Exception
      Throw ex
    End Try
  End Function

#End Region

  ''' <summary>
  ''' Runs the identifier query, which has no parameters, and returns its single value as an
  ''' Integer. When the query yields no row, ExecuteScalar returns Nothing and CType turns it into
  ''' 0.
  ''' </summary>
  Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRecebimentoPorLanCcPessoaDAL._consultarIdentificador

    Dim _SQLSelect As String
    _SQLSelect = RecebimentoPorLanCcPessoaDALSQL._consultarSQLSelectIdentificador()

    Dim _Comando As New SqlClient.SqlCommand(_SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

    Try
      Dim _Retorno As Integer
      _Retorno = CType(_Comando.ExecuteScalar, Integer)
      Return _Retorno

    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(_Comando.MergeSqlEParametro(ex), ex)

    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Returns the stored checksum number for the rows that match the given key parts, using the same
  ''' filtering as _consultar.
  ''' </summary>
  Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtLancamento As DateTime, ByRef NoLancamentoCcPessoa As Integer, ByRef NoRecebimento As Integer) As Integer Implements IRecebimentoPorLanCcPessoaDAL._obterNoCheckSum

    Dim _SQLSelect As String
    _SQLSelect = RecebimentoPorLanCcPessoaDALSQL._obterNoCheckSumSQLSelect(CdPessoa, CdPessoaUsuaria, DtLancamento, NoLancamentoCcPessoa, NoRecebimento)

    Dim _Comando As New SqlClient.SqlCommand(_SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

    If CdPessoa <> 0 Then
      With _Comando
        .Parameters.Add("@CdPessoa", SqlDbType.Int)
        .Parameters("@CdPessoa").Value = CdPessoa
      End With
    End If

    If CdPessoaUsuaria <> 0 Then
      With _Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    If DtLancamento <> #12:00:00 AM# Then
      With _Comando
        .Parameters.Add("@DtLancamento", SqlDbType.DateTime)
        .Parameters("@DtLancamento").Value = DtLancamento
      End With
    End If

    If NoLancamentoCcPessoa <> Nothing Then
      With _Comando
        .Parameters.Add("@NoLancamentoCcPessoa", SqlDbType.Int)
        .Parameters("@NoLancamentoCcPessoa").Value = NoLancamentoCcPessoa
      End With
    End If

    If NoRecebimento <> Nothing Then
      With _Comando
        .Parameters.Add("@NoRecebimento", SqlDbType.Int)
        .Parameters("@NoRecebimento").Value = NoRecebimento
      End With
    End If

    Try
      ' A NULL checksum comes back as DBNull, which CType cannot convert to Integer, so it is
      ' reported as 0. A missing row comes back as Nothing, is not DBNull, and converts to 0 in
      ' the other branch.
      If IsDBNull(_Comando.ExecuteScalar) Then
        Return 0
      Else
        Return CType(_Comando.ExecuteScalar, Integer)
      End If

    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(_Comando.MergeSqlEParametro(ex), ex)

    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Runs the row checksum update. The five key values come from the business object and go into
  ''' the command from _obterComandoCheckSumDeRegistroPAF, and IcSincronizado is not sent. Unset key
  ''' parts become DBNull, as in _incluir.
  ''' </summary>
  Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO) Implements IRecebimentoPorLanCcPessoaDAL._atualizarCheckSumDeRegistroPAF
    Dim _Comando As System.Data.Common.DbCommand
    _Comando = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

    With RecebimentoPorLanCcPessoaBO

      If .CdPessoa <> Nothing Then
        _Comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
      Else
        _Comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
      End If

      If .CdPessoaUsuaria <> Nothing Then
        _Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        _Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If

      If .DtLancamento <> #12:00:00 AM# Then
        _Comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
      Else
        _Comando.Parameters("@Dt_Lancamento").Value = Convert.DBNull
      End If

      If .NoLancamentoCcPessoa <> Nothing Then
        _Comando.Parameters("@No_LancamentoCcPessoa").Value = .NoLancamentoCcPessoa
      Else
        _Comando.Parameters("@No_LancamentoCcPessoa").Value = Convert.DBNull
      End If

      If .NoRecebimento <> Nothing Then
        _Comando.Parameters("@No_Recebimento").Value = .NoRecebimento
      Else
        _Comando.Parameters("@No_Recebimento").Value = Convert.DBNull
      End If

    End With

    Try
      _Comando.ExecuteNonQuery()

    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(_Comando.MergeSqlEParametro(ex), ex)

    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Runs the table checksum statement, which takes no parameters, and ignores its affected row
  ''' count.
  ''' </summary>
  Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRecebimentoPorLanCcPessoaDAL._atualizarCheckSumDeTabelaPAF
    Dim _Comando As System.Data.Common.DbCommand
    _Comando = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

    Try
      _Comando.ExecuteNonQuery()

    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(_Comando.MergeSqlEParametro(ex), ex)

    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Returns True only when the validation query's scalar equals 0, and False for any other number.
  ''' The comparison relies on late binding of the Object result against the literal 0.
  ''' </summary>
  Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRecebimentoPorLanCcPessoaDAL._validarCheckSumDeTabelaPAF
    Dim _SQLSelect As String
    _SQLSelect = RecebimentoPorLanCcPessoaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

    Dim _Comando As New SqlClient.SqlCommand(_SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

    Dim _Retorno As Boolean = False

    Try
      If _Comando.ExecuteScalar = 0 Then
        _Retorno = True
      End If
      Return _Retorno

    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(_Comando.MergeSqlEParametro(ex), ex)

    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Checks one row's checksum the same way as the table check. The key is bound from the business
  ''' object, unset parts become DBNull, and the result is True only when the scalar is 0.
  ''' </summary>
  Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RecebimentoPorLanCcPessoaBO As RecebimentoPorLanCcPessoaBO) As Boolean Implements IRecebimentoPorLanCcPessoaDAL._validarCheckSumDeRegistroPAF
    Dim _SQLSelect As String
    _SQLSelect = RecebimentoPorLanCcPessoaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

    Dim _Comando As New SqlClient.SqlCommand(_SQLSelect, CType(BDados.Conexao, SqlClient.SqlConnection))

    ' These parameters are declared here rather than by a factory in the Comandos region, but they
    ' use the underscore names of the write commands. So the validation SQL must use
    ' @Cd_Pessoa-style placeholders, not the @CdPessoa names used by the query methods.
    _Comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
    _Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    _Comando.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
    _Comando.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")
    _Comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

    With RecebimentoPorLanCcPessoaBO

      If .CdPessoa <> Nothing Then
        _Comando.Parameters("@Cd_Pessoa").Value = .CdPessoa
      Else
        _Comando.Parameters("@Cd_Pessoa").Value = Convert.DBNull
      End If

      If .CdPessoaUsuaria <> Nothing Then
        _Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        _Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If

      If .DtLancamento <> #12:00:00 AM# Then
        _Comando.Parameters("@Dt_Lancamento").Value = .DtLancamento
      Else
        _Comando.Parameters("@Dt_Lancamento").Value = Convert.DBNull
      End If

      If .NoLancamentoCcPessoa <> Nothing Then
        _Comando.Parameters("@No_LancamentoCcPessoa").Value = .NoLancamentoCcPessoa
      Else
        _Comando.Parameters("@No_LancamentoCcPessoa").Value = Convert.DBNull
      End If

      If .NoRecebimento <> Nothing Then
        _Comando.Parameters("@No_Recebimento").Value = .NoRecebimento
      Else
        _Comando.Parameters("@No_Recebimento").Value = Convert.DBNull
      End If

    End With

    ' _Retorno starts as False, the Boolean default, and only a zero result changes it.
    Dim _Retorno As Boolean
    Try
      If _Comando.ExecuteScalar = 0 Then
        _Retorno = True
      End If
      Return _Retorno

    Catch ex As System.Data.SqlClient.SqlException
      Throw New ExecuteSqlException(_Comando.MergeSqlEParametro(ex), ex)

    Catch ex As Exception
      Throw ex
    End Try

  End Function

#Region "Comandos"

  ''' <summary>
  ''' Builds the insert command with all six column parameters declared and no values set; the
  ''' callers fill the values. The fourth argument names the source column for data adapter mapping.
  ''' The size has no effect on the fixed-length Int, Bit and DateTime types.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
    Dim _SQLComando As String = RecebimentoPorLanCcPessoaDALSQL._consultarSQLInsert()
    Dim _comando As New SqlClient.SqlCommand(_SQLComando, CType(conexao, SqlClient.SqlConnection))

    _comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
    _comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    _comando.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
    _comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    _comando.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")
    _comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

    Return _comando
  End Function

  ''' <summary>
  ''' Declares the same six parameters as the insert command, over the update text, so _alterar can
  ''' fill the values with the same code as _incluir.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
    Dim _SQLComando As String = RecebimentoPorLanCcPessoaDALSQL._consultarSQLUpdate()
    Dim _comando As New SqlClient.SqlCommand(_SQLComando, CType(conexao, SqlClient.SqlConnection))

    _comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
    _comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    _comando.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
    _comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    _comando.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")
    _comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

    Return _comando
  End Function

  ''' <summary>
  ''' Declares only the five key parameters for the delete text, and _excluir sets their values
  ''' after this returns.
  ''' </summary>
  Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoa As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtLancamento As DateTime, ByRef NoLancamentoCcPessoa As Integer, ByRef NoRecebimento As Integer) As System.Data.Common.DbCommand
    Dim _SQLComando As String = RecebimentoPorLanCcPessoaDALSQL._consultarSQLDelete()
    Dim _comando As New SqlClient.SqlCommand(_SQLComando, CType(conexao, SqlClient.SqlConnection))

    _comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
    _comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    _comando.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
    _comando.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")
    _comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

    Return _comando
  End Function

  ''' <summary>
  ''' Declares the five key parameters for the row checksum update; Ic_Sincronizado is not among
  ''' them.
  ''' </summary>
  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
    Dim _SQLComando As String = RecebimentoPorLanCcPessoaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
    Dim _comando As New SqlClient.SqlCommand(_SQLComando, CType(conexao, SqlClient.SqlConnection))

    _comando.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
    _comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    _comando.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
    _comando.Parameters.Add("@No_LancamentoCcPessoa", SqlDbType.Int, 10, "No_LancamentoCcPessoa")
    _comando.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")

    Return _comando
  End Function


  ''' <summary>
  ''' Wraps the table checksum statement in a command with no parameters, which
  ''' _atualizarCheckSumDeTabelaPAF runs as it is.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
    Dim _SQLComando As String = RecebimentoPorLanCcPessoaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
    Dim _comando As New SqlClient.SqlCommand(_SQLComando, CType(conexao, SqlClient.SqlConnection))

    Return _comando
  End Function


#End Region

End Class
