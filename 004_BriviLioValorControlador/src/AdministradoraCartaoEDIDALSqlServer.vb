' Implements the card-administrator EDI data-access interface for SQL Server. Each method takes
' the shared BancoDeDados connection and gets its statement text from
' AdministradoraCartaoEDIDALSQL. It then binds typed parameters and runs the command as a reader,
' a non-query or a scalar. Queries hand back an open SqlDataReader that the caller reads and
' closes. Include and update fill commands that the private _consultarComando* builders prepare
' from an AdministradoraCartaoEDIBO. A SqlException is rethrown as ExecuteSqlException, whose
' message merges the command and its parameters, so the failing SQL travels with the error.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Holds no state of its own: every call builds a new command on BDados.Conexao, so that connection
''' must already be open when a method runs.
''' </summary>
Public Class AdministradoraCartaoEDIDALSqlServer
  Implements IAdministradoraCartaoEDIDAL

  ''---------------------------------------------------------------------
  '' consultar
  ''---------------------------------------------------------------------

  Private Function _consultar(ByRef BDados As BancoDeDados,
                             Optional ByVal IdAdministradoraCartao As Int32 = 0,
                             Optional ByVal NmAdministradoraCartao As String = "",
                             Optional ByVal NoLeiauteImportacao As Int32 = 0) _
  As DbDataReader Implements IAdministradoraCartaoEDIDAL._consultar
    ' Searches by any mix of id, name and import layout number, where a zero id or layout, or a
    ' blank name, means no filter on that column. The same three values go to the SQL builder and
    ' decide below which parameters are bound, so its text may only use a placeholder whose filter
    ' is set. Example: id 0, name "VISA", layout 3 binds @NmAdministradoraCartao and
    ' @NoLeiauteImportacao only.
    Dim strSQL As String = AdministradoraCartaoEDIDALSQL._consultarSQLSelect(IdAdministradoraCartao, NmAdministradoraCartao, NoLeiauteImportacao)
    Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

    If IdAdministradoraCartao <> 0 Then
      With cmdSQL
        .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
        .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
      End With
    End If
    ' The name must not be Nothing, because Trim is called on it. Trim is used only for this test;
    ' the bound value keeps any surrounding spaces.
    If NmAdministradoraCartao.Trim() <> "" Then
      With cmdSQL
        ' No size is given, so the parameter size is taken from the value being sent.
        .Parameters.Add("@NmAdministradoraCartao", SqlDbType.VarChar)
        .Parameters("@NmAdministradoraCartao").Value = NmAdministradoraCartao
      End With
    End If
    If NoLeiauteImportacao <> 0 Then
      With cmdSQL
        .Parameters.Add("@NoLeiauteImportacao", SqlDbType.Int)
        .Parameters("@NoLeiauteImportacao").Value = NoLeiauteImportacao
      End With
    End If

    Try
      Dim drSQL As SqlDataReader
      ' The reader is returned still open and keeps the connection busy until the caller closes
      ' it. A SqlException is wrapped with the command text and parameter values, and the original
      ' is kept as inner exception.
      drSQL = cmdSQL.ExecuteReader()
      Return drSQL
    Catch excecaoSQL As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, excecaoSQL), excecaoSQL)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  Private Function _obter(ByRef BDados As BancoDeDados,
                          ByVal IdAdministradoraCartao As Int32) _
  As DbDataReader Implements IAdministradoraCartaoEDIDAL._obter
    ' Reads one administrator by id. With id 0 no parameter is bound, so the builder's text must
    ' then contain no @IdAdministradoraCartao placeholder.
    Dim strSQL As String = AdministradoraCartaoEDIDALSQL._obterSQLSelect(IdAdministradoraCartao)
    Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

    If IdAdministradoraCartao <> 0 Then
      With cmdSQL
        .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
        .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
      End With
    End If


    Try
      Dim drSQL As SqlDataReader
      drSQL = cmdSQL.ExecuteReader()
      Return drSQL
    Catch excecaoSQL As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, excecaoSQL), excecaoSQL)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  ''---------------------------------------------------------------------
  '' incluir
  ''---------------------------------------------------------------------
  Private Sub _incluir(ByRef BDados As BancoDeDados,
                      ByRef AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO) _
  Implements IAdministradoraCartaoEDIDAL._incluir
    ' Binds every field of the business object onto the prepared insert command and runs it.
    ' String fields that are Nothing are stored as empty strings rather than NULL. Numeric fields
    ' are sent as DBNull only when the object holds DBNull.
    Dim cmdSQL As DbCommand = _consultarComandoIncluir(BDados.Conexao)

    With AdministradoraCartaoEDIBO
      If .DsRaizCaminhoArquivosEDI IsNot Nothing Then
        cmdSQL.Parameters("@DsRaizCaminhoArquivosEDI").Value = .DsRaizCaminhoArquivosEDI
      Else
        cmdSQL.Parameters("@DsRaizCaminhoArquivosEDI").Value = String.Empty
      End If
      ' The id is not generated here: the caller sets it on the object before including, for
      ' instance from _consultarIdentificador.
      If Not IsDBNull(.IdAdministradoraCartao) Then
        cmdSQL.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
      Else
        cmdSQL.Parameters("@IdAdministradoraCartao").Value = Convert.DBNull
      End If
      'NmAdministradoraCartao - nvarchar(50)
      If .NmAdministradoraCartao IsNot Nothing Then
        cmdSQL.Parameters("@NmAdministradoraCartao").Value = .NmAdministradoraCartao
      Else
        cmdSQL.Parameters("@NmAdministradoraCartao").Value = String.Empty
      End If
      'NoLeiauteImportacao - int(10)
      If Not IsDBNull(.NoLeiauteImportacaoEDI) Then
        ' The object's NoLeiauteImportacaoEDI property feeds the @NoLeiauteImportacao parameter;
        ' the names differ, so renaming either side must keep this pairing.
        cmdSQL.Parameters("@NoLeiauteImportacao").Value = .NoLeiauteImportacaoEDI
      Else
        cmdSQL.Parameters("@NoLeiauteImportacao").Value = Convert.DBNull
      End If
    End With

    Try
      ' No affected-row count is checked, so a statement that changes zero rows returns normally.
      cmdSQL.ExecuteNonQuery()
    Catch excecaoSQL As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, excecaoSQL), excecaoSQL)
    Catch excecao As Exception
      Throw excecao
    End Try

  End Sub

  ''---------------------------------------------------------------------
  '' alterar
  ''---------------------------------------------------------------------
  Private Sub _alterar(ByRef BDados As BancoDeDados,
                      ByRef AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO) _
  Implements IAdministradoraCartaoEDIDAL._alterar
    ' Binds the same four parameters as _incluir, with the same Nothing-to-empty rules, onto the
    ' update command. Which row changes depends on how the update text uses
    ' @IdAdministradoraCartao.
    Dim cmdSQL As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

    With AdministradoraCartaoEDIBO
      If .DsRaizCaminhoArquivosEDI IsNot Nothing Then
        cmdSQL.Parameters("@DsRaizCaminhoArquivosEDI").Value = .DsRaizCaminhoArquivosEDI
      Else
        cmdSQL.Parameters("@DsRaizCaminhoArquivosEDI").Value = String.Empty
      End If
      If Not IsDBNull(.IdAdministradoraCartao) Then
        cmdSQL.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao
      Else
        cmdSQL.Parameters("@IdAdministradoraCartao").Value = Convert.DBNull
      End If
      'NmAdministradoraCartao - nvarchar(50)
      If .NmAdministradoraCartao IsNot Nothing Then
        cmdSQL.Parameters("@NmAdministradoraCartao").Value = .NmAdministradoraCartao
      Else
        cmdSQL.Parameters("@NmAdministradoraCartao").Value = String.Empty
      End If
      'NoLeiauteImportacao - int(10)
      If Not IsDBNull(.NoLeiauteImportacaoEDI) Then
        cmdSQL.Parameters("@NoLeiauteImportacao").Value = .NoLeiauteImportacaoEDI
      Else
        cmdSQL.Parameters("@NoLeiauteImportacao").Value = Convert.DBNull
      End If
    End With

    Try
      cmdSQL.ExecuteNonQuery()
    Catch excecaoSQL As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, excecaoSQL), excecaoSQL)
    Catch excecao As Exception
      Throw excecao
    End Try

  End Sub

  ''---------------------------------------------------------------------
  '' excluir
  ''---------------------------------------------------------------------
  Private Sub _excluir(ByRef BDados As BancoDeDados) _
  Implements IAdministradoraCartaoEDIDAL._excluir
    ' Binds no parameters: the delete command runs exactly as _consultarSQLDelete returns it, so
    ' any row selection must already be in that text.
    Dim cmdSQL As DbCommand = _consultarComandoExcluir(BDados.Conexao)

    Try
      cmdSQL.ExecuteNonQuery()

    Catch excecaoSQL As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, excecaoSQL), excecaoSQL)
    Catch excecao As Exception
      Throw excecao
    End Try
  End Sub


  ''---------------------------------------------------------------------
  '' existe
  ''---------------------------------------------------------------------
  Private Function _existe(ByRef BDados As BancoDeDados) _
  As Boolean Implements IAdministradoraCartaoEDIDAL._existe
    ' Runs the existence query as a scalar, reading the first column of the first row as String.
    ' Any non-empty value gives True. With no rows the scalar is Nothing, which Visual Basic
    ' compares equal to String.Empty, so the result is False.
    Dim strSQL As String = AdministradoraCartaoEDIDALSQL._existeSQLSelect()
    Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

    Try
      Dim strTeste As String
      strTeste = CType(cmdSQL.ExecuteScalar(), String)
      If strTeste <> String.Empty Then
        Return True
      Else
        Return False
      End If

    Catch excecaoSQL As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, excecaoSQL), excecaoSQL)
    Catch excecao As Exception
      Throw excecao
    End Try

  End Function


  ''---------------------------------------------------------------------
  '' consultarIdentificador
  ''---------------------------------------------------------------------

  Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements Global.BriviLio.Valor.Controlador.IAdministradoraCartaoEDIDAL._consultarIdentificador
    ' Returns the query's scalar as Integer. The matching UsuarioExterno builder computes
    ' IsNull(Max(id),0)+1, which gives 1 on an empty table and 8 when the highest id is 7.
    Dim strSQL As String = AdministradoraCartaoEDIDALSQL._consultarSQLSelectIdentificador
    Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

    Try
      Dim intContador As Integer
      intContador = CType(cmdSQL.ExecuteScalar(), Integer)

      Return intContador
    Catch excecaoSQL As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, excecaoSQL), excecaoSQL)
    Catch excecao As Exception
      Throw excecao
    End Try
  End Function


  ''---------------------------------------------------------------------
  '' obterNoCheckSum
  ''---------------------------------------------------------------------
  Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados) _
  As Integer Implements IAdministradoraCartaoEDIDAL._obterNoCheckSum
    Dim strSQL As String = AdministradoraCartaoEDIDALSQL._obterNoCheckSumSQLSelect()
    Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

    Try
      Dim intCheckSum As Integer
      ' The query is executed twice: first to map a DBNull result to 0, then again to read the
      ' value. When no row comes back, the scalar is Nothing and CType turns it into 0 as well.
      If IsDBNull(cmdSQL.ExecuteScalar) Then
        Return 0
      End If

      intCheckSum = CType(cmdSQL.ExecuteScalar(), Integer)

      Return intCheckSum

    Catch excecaoSQL As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, excecaoSQL), excecaoSQL)
    Catch excecao As Exception
      Throw excecao
    End Try

  End Function

#Region " outras implementações de acesso a dados "

  ''' <summary>
  ''' Friend entry point, so code in the same assembly can load administrators without going through
  ''' the interface. Id 0 binds nothing and leaves the filtering entirely to the builder's text.
  ''' </summary>
  Friend Function _carregarAdministradoraCartaoEDI(ByRef BDados As BancoDeDados,
  Optional ByVal IdAdministradoraCartao As Int32 = 0) _
  As DbDataReader
    Dim strSQL As String = AdministradoraCartaoEDIDALSQL._carregarAdministradoraCartaoEDISQLSelect(IdAdministradoraCartao)
    Dim cmdSQL As New SqlCommand(strSQL, BDados.Conexao)

    If IdAdministradoraCartao <> 0 Then
      With cmdSQL
        .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
        .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
      End With
    End If


    Try
      Dim drSQL As SqlDataReader
      drSQL = cmdSQL.ExecuteReader()
      Return drSQL
    Catch excecaoSQL As SqlException
      Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmdSQL, excecaoSQL), excecaoSQL)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  Private Function _carregarAdministradoraCartaoEDIDAL(ByRef BDados As BancoDeDados, Optional ByVal IdAdministradoraCartao As Int32 = 0) As System.Data.Common.DbDataReader Implements IAdministradoraCartaoEDIDAL._carregarAdministradoraCartaoEDI
    ' The interface member is private and forwards here, so both routes share one implementation.
    Return _carregarAdministradoraCartaoEDI(BDados, IdAdministradoraCartao)
  End Function

#End Region

  ''---------------------------------------------------------------------
  '' consultarComandoIncluir 
  ''---------------------------------------------------------------------
  Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) _
  As DbCommand
    ' Builds the insert command with all four parameters declared but no values; _incluir sets
    ' each one before executing. The fourth argument names a source column for DataAdapter use;
    ' here the values are assigned directly.
    Dim strSQL As String = AdministradoraCartaoEDIDALSQL._consultarSQLInsert
    Dim cmdSQL As New SqlCommand(strSQL, conexao)

    ' Strings are declared as VarChar of size 50, so longer values are cut to 50 characters when
    ' sent.
    cmdSQL.Parameters.Add("@DsRaizCaminhoArquivosEDI", SqlDbType.VarChar, 50, "DsRaizCaminhoArquivosEDI")
    cmdSQL.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
    'NmAdministradoraCartao - nvarchar(50)
    cmdSQL.Parameters.Add("@NmAdministradoraCartao", SqlDbType.VarChar, 50, "NmAdministradoraCartao")
    'NoLeiauteImportacao - int(10)
    cmdSQL.Parameters.Add("@NoLeiauteImportacao", SqlDbType.Int, 10, "NoLeiauteImportacao")

    _consultarComandoIncluir = cmdSQL
  End Function

  ''---------------------------------------------------------------------
  '' consultarComandoAtualizar 
  ''---------------------------------------------------------------------
  Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) _
  As DbCommand
    ' Declares the same parameter set as the insert builder; keeping both lists identical is what
    ' lets _incluir and _alterar bind them the same way.
    Dim strSQL As String = AdministradoraCartaoEDIDALSQL._consultarSQLUpdate
    Dim cmdSQL As New SqlCommand(strSQL, conexao)

    cmdSQL.Parameters.Add("@DsRaizCaminhoArquivosEDI", SqlDbType.VarChar, 50, "DsRaizCaminhoArquivosEDI")
    cmdSQL.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
    'NmAdministradoraCartao - nvarchar(50)
    cmdSQL.Parameters.Add("@NmAdministradoraCartao", SqlDbType.VarChar, 50, "NmAdministradoraCartao")
    'NoLeiauteImportacao - int(10)
    cmdSQL.Parameters.Add("@NoLeiauteImportacao", SqlDbType.Int, 10, "NoLeiauteImportacao")

    _consultarComandoAtualizar = cmdSQL
  End Function

  ''---------------------------------------------------------------------
  '' consultarComandoExcluir 
  ''---------------------------------------------------------------------
  Private Function _consultarComandoExcluir(ByRef conexao As DbConnection) _
  As DbCommand
    Dim strSQL As String = AdministradoraCartaoEDIDALSQL._consultarSQLDelete()
    Dim cmdSQL As New SqlCommand(strSQL, conexao)

    _consultarComandoExcluir = cmdSQL
  End Function

End Class
