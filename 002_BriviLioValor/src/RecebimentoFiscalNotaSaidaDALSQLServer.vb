' Data access for RecebimentoFiscalNotaSaida records on SQL Server, implementing
' IRecebimentoFiscalNotaSaidaDAL. Each method gets its SQL text from
' RecebimentoFiscalNotaSaidaDALSQL and runs it as a SqlCommand on the caller's BDados.Conexao. A
' SqlException is rethrown as an ExecuteSqlException built with MergeSqlEParametro. The query
' methods treat a key argument of zero as absent and then skip its parameter, so the same four
' values decide both the SQL text and the parameter list. The write methods get a command with
' every parameter already declared by a private factory, then fill in each value.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

Public Class RecebimentoFiscalNotaSaidaDALSqlServer
  Implements IRecebimentoFiscalNotaSaidaDAL

  ''' <summary>
  ''' The optional filters default to zero, which means that key is not filtered. The result is an
  ''' open DbDataReader on the caller's connection, which must already be open; the caller owns the
  ''' reader and must close it.
  ''' </summary>
  Function _consultar( _
                      ByRef BDados As BancoDeDados, _
                      Optional ByVal CdPessoaUsuaria As Integer = 0, _
                      Optional ByVal CdTipoNF As Byte = 0, _
                      Optional ByVal NoNota As Integer = 0, _
                      Optional ByVal NoRecebimentoFiscal As Integer = 0 _
                      ) As System.Data.Common.DbDataReader _
                      Implements IRecebimentoFiscalNotaSaidaDAL._consultar

    ' The text is built from the same four values that decide below which parameters are added, so
    ' it must reference exactly those parameters. For example, CdTipoNF = 0 and NoNota = 5
    ' declares only @NoNota.
    Dim _stringSQL As String _
          = RecebimentoFiscalNotaSaidaDALSQL._consultarSQLSelect _
              (CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimentoFiscal)

    Dim Comando As New SqlClient.SqlCommand(_stringSQL, BDados.Conexao)

    'Passagem de parametro CdPessoaUsuaria
    If CdPessoaUsuaria <> 0 Then
      With Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    'Passagem de parametro CdTipoNF
    If CdTipoNF <> 0 Then
      With Comando
        ' The Byte value is sent as SqlDbType.Int.
        .Parameters.Add("@CdTipoNF", SqlDbType.Int)
        .Parameters("@CdTipoNF").Value = CdTipoNF
      End With
    End If

    'Passagem de parametro NoNota
    If NoNota <> 0 Then
      With Comando
        .Parameters.Add("@NoNota", SqlDbType.Int)
        .Parameters("@NoNota").Value = NoNota
      End With
    End If

    'Passagem de parametro NoRecebimentoFiscal
    If NoRecebimentoFiscal <> 0 Then
      With Comando
        .Parameters.Add("@NoRecebimentoFiscal", SqlDbType.Int)
        .Parameters("@NoRecebimentoFiscal").Value = NoRecebimentoFiscal
      End With
    End If

    Try
      Return Comando.ExecuteReader()
    Catch myexp As SqlException
      ' The wrapper receives both the command and the original SqlException, and the original
      ' becomes its inner exception; any other exception is rethrown.
      Throw New ExecuteSqlException(MergeSqlEParametro(Comando, myexp), myexp)
    Catch myexp As Exception
      Throw myexp
    End Try

  End Function

  ''' <summary>
  ''' Follows the same parameter rule as _consultar, with the SQL taken from _obterSQLSelect. All
  ''' four keys are required arguments here, but a zero key still drops its parameter.
  ''' </summary>
  Function _obter( _
                  ByRef BDados As BancoDeDados, _
                  ByRef CdPessoaUsuaria As Integer, _
                  ByRef CdTipoNF As Byte, _
                  ByRef NoNota As Integer, _
                  ByRef NoRecebimentoFiscal As Integer _
                  ) As System.Data.Common.DbDataReader _
                  Implements IRecebimentoFiscalNotaSaidaDAL._obter

    Dim _stringSQL As String _
          = RecebimentoFiscalNotaSaidaDALSQL._obterSQLSelect _
              (CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimentoFiscal)

    Dim Comando As New SqlClient.SqlCommand(_stringSQL, BDados.Conexao)

    'Passagem de parametro CdPessoaUsuaria
    If CdPessoaUsuaria <> 0 Then
      With Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    'Passagem de parametro CdTipoNF
    If CdTipoNF <> 0 Then
      With Comando
        .Parameters.Add("@CdTipoNF", SqlDbType.Int)
        .Parameters("@CdTipoNF").Value = CdTipoNF
      End With
    End If

    'Passagem de parametro NoNota
    If NoNota <> 0 Then
      With Comando
        .Parameters.Add("@NoNota", SqlDbType.Int)
        .Parameters("@NoNota").Value = NoNota
      End With
    End If

    'Passagem de parametro NoRecebimentoFiscal
    If NoRecebimentoFiscal <> 0 Then
      With Comando
        .Parameters.Add("@NoRecebimentoFiscal", SqlDbType.Int)
        .Parameters("@NoRecebimentoFiscal").Value = NoRecebimentoFiscal
      End With
    End If

    Try
      ' Returns the reader and leaves the command's connection open; nothing here closes either
      ' one.
      Return Comando.ExecuteReader()
    Catch myexp As SqlException
      Throw New ExecuteSqlException(MergeSqlEParametro(Comando, myexp), myexp)
    Catch myexp As Exception
      Throw myexp
    End Try

  End Function

  ''' <summary>
  ''' Inserts one row from the six BO properties. The command comes from _consultarComandoIncluir,
  ''' which declares every parameter up front, so each one below is set to a value or to DBNull and
  ''' none is left unset.
  ''' </summary>
  Sub _incluir( _
               ByRef BDados As BancoDeDados, _
               ByRef RecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO _
               ) Implements IRecebimentoFiscalNotaSaidaDAL._incluir

    Dim Comando As System.Data.Common.DbCommand
    Comando = _consultarComandoIncluir(BDados.Conexao)

    With RecebimentoFiscalNotaSaidaBO

      ' A zero key property is stored as NULL, not 0: for example, NoNota = 0 writes No_Nota as
      ' NULL.
      If .CdPessoaUsuaria <> 0 Then
        Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If

      If .CdTipoNF <> 0 Then
        Comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
      Else
        Comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
      End If

      ' These two properties are tested with IsDBNull rather than against zero. A zero or False
      ' value is written as is, and only DBNull becomes NULL.
      If Not IsDBNull(.IcSincronizado) Then
        Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If

      If Not IsDBNull(.NoBDFezAtualizacao) Then
        Comando.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
      Else
        Comando.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
      End If

      If .NoNota <> 0 Then
        Comando.Parameters("@No_Nota").Value = .NoNota
      Else
        Comando.Parameters("@No_Nota").Value = Convert.DBNull
      End If

      If .NoRecebimentoFiscal <> 0 Then
        Comando.Parameters("@No_RecebimentoFiscal").Value = .NoRecebimentoFiscal
      Else
        Comando.Parameters("@No_RecebimentoFiscal").Value = Convert.DBNull
      End If

    End With

    Try
      ' The affected-row count from ExecuteNonQuery is not examined.
      Comando.ExecuteNonQuery()
    Catch myexp As SqlException
      Throw New ExecuteSqlException(MergeSqlEParametro(Comando, myexp), myexp)
    Catch myexp As Exception
      Throw myexp
    End Try

  End Sub

  ''' <summary>
  ''' Uses the same value mapping as _incluir, but with the command from _consultarComandoAtualizar.
  ''' Which row changes depends on how the update text uses the key parameters, and a zero key is
  ''' sent there as NULL.
  ''' </summary>
  Sub _alterar( _
               ByRef BDados As BancoDeDados, _
               ByRef RecebimentoFiscalNotaSaidaBO As RecebimentoFiscalNotaSaidaBO _
               ) Implements IRecebimentoFiscalNotaSaidaDAL._alterar

    Dim Comando As System.Data.Common.DbCommand
    Comando = _consultarComandoAtualizar(BDados.Conexao)

    With RecebimentoFiscalNotaSaidaBO

      If .CdPessoaUsuaria <> 0 Then
        Comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
      Else
        Comando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
      End If

      If .CdTipoNF <> 0 Then
        Comando.Parameters("@Cd_TipoNF").Value = .CdTipoNF
      Else
        Comando.Parameters("@Cd_TipoNF").Value = Convert.DBNull
      End If

      If Not IsDBNull(.IcSincronizado) Then
        Comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
      Else
        Comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
      End If

      If Not IsDBNull(.NoBDFezAtualizacao) Then
        Comando.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
      Else
        Comando.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
      End If

      If .NoNota <> 0 Then
        Comando.Parameters("@No_Nota").Value = .NoNota
      Else
        Comando.Parameters("@No_Nota").Value = Convert.DBNull
      End If

      If .NoRecebimentoFiscal <> 0 Then
        Comando.Parameters("@No_RecebimentoFiscal").Value = .NoRecebimentoFiscal
      Else
        Comando.Parameters("@No_RecebimentoFiscal").Value = Convert.DBNull
      End If

    End With

    Try
      ' The row count is not examined, so an update that matches no row finishes without error.
      Comando.ExecuteNonQuery()
    Catch myexp As SqlException
      Throw New ExecuteSqlException(MergeSqlEParametro(Comando, myexp), myexp)
    Catch myexp As Exception
      Throw myexp
    End Try

  End Sub

  ''' <summary>
  ''' Unlike _incluir and _alterar, this method does not map zero keys to NULL; all four values are
  ''' sent exactly as given.
  ''' </summary>
  Sub _excluir( _
             ByRef BDados As BancoDeDados, _
             ByRef CdPessoaUsuaria As Integer, _
             ByRef CdTipoNF As Byte, _
             ByRef NoNota As Integer, _
             ByRef NoRecebimentoFiscal As Integer _
             ) Implements IRecebimentoFiscalNotaSaidaDAL._excluir

    Dim Comando As System.Data.Common.DbCommand
    ' _consultarComandoExcluir only declares the four parameters, so their values are set on the
    ' following lines.
    Comando = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimentoFiscal)

    Comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
    Comando.Parameters("@Cd_TipoNF").Value = CdTipoNF
    Comando.Parameters("@No_Nota").Value = NoNota
    Comando.Parameters("@No_RecebimentoFiscal").Value = NoRecebimentoFiscal

    Try
      Comando.ExecuteNonQuery()
    Catch myexp As SqlException
      Throw New ExecuteSqlException(MergeSqlEParametro(Comando, myexp), myexp)
    Catch myexp As Exception
      Throw myexp
    End Try

  End Sub

  ''' <summary>
  ''' Applies the same optional-parameter rule as _consultar, then reads the first column of the
  ''' first row as a string to decide existence.
  ''' </summary>
  Function _existe( _
                  ByRef BDados As BancoDeDados, _
                  ByRef CdPessoaUsuaria As Integer, _
                  ByRef CdTipoNF As Byte, _
                  ByRef NoNota As Integer, _
                  ByRef NoRecebimentoFiscal As Integer _
                  ) As Boolean Implements IRecebimentoFiscalNotaSaidaDAL._existe

    Dim _stringSQL As String _
            = RecebimentoFiscalNotaSaidaDALSQL._existeSQLSelect _
                (CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimentoFiscal)

    Dim Comando As New SqlClient.SqlCommand(_stringSQL, BDados.Conexao)

    'Passagem de parametro CdPessoaUsuaria
    If CdPessoaUsuaria <> 0 Then
      With Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    'Passagem de parametro CdTipoNF
    If CdTipoNF <> 0 Then
      With Comando
        .Parameters.Add("@CdTipoNF", SqlDbType.Int)
        .Parameters("@CdTipoNF").Value = CdTipoNF
      End With
    End If

    'Passagem de parametro NoNota
    If NoNota <> 0 Then
      With Comando
        .Parameters.Add("@NoNota", SqlDbType.Int)
        .Parameters("@NoNota").Value = NoNota
      End With
    End If

    'Passagem de parametro NoRecebimentoFiscal
    If NoRecebimentoFiscal <> 0 Then
      With Comando
        .Parameters.Add("@NoRecebimentoFiscal", SqlDbType.Int)
        .Parameters("@NoRecebimentoFiscal").Value = NoRecebimentoFiscal
      End With
    End If

    Dim haRegistro As String 'int no SQL
    Try
      ' ExecuteScalar returns Nothing when no row comes back, and CStr(Nothing) is an empty
      ' string, which gives False. A row whose first column is 1 gives "1" and True.
      haRegistro = CStr(Comando.ExecuteScalar())
      If haRegistro <> String.Empty Then
        Return True
      Else
        Return False
      End If
    Catch myexp As SqlException
      Throw New ExecuteSqlException(MergeSqlEParametro(Comando, myexp), myexp)
    Catch myexp As Exception
      Throw myexp
    End Try

  End Function

  ''' <summary>
  ''' Runs the parameterless text from _consultarSQLSelectIdentificador and returns its scalar as an
  ''' Integer. When no row comes back, ExecuteScalar gives Nothing and CInt(Nothing) is 0.
  ''' </summary>
  Function _consultarIdentificador( _
                                  ByRef BDados As BancoDeDados _
                                  ) As Integer Implements IRecebimentoFiscalNotaSaidaDAL._consultarIdentificador

    Dim _stringSQL As String _
          = RecebimentoFiscalNotaSaidaDALSQL._consultarSQLSelectIdentificador()
    Dim Comando As New SqlClient.SqlCommand(_stringSQL, BDados.Conexao)

    Try
      Return CInt(Comando.ExecuteScalar())
    Catch myexp As SqlException
      Throw New ExecuteSqlException(MergeSqlEParametro(Comando, myexp), myexp)
    Catch myexp As Exception
      Throw myexp
    End Try

  End Function

  ''' <summary>
  ''' Returns the scalar from _obterNoCheckSumSQLSelect, with 0 when the value is NULL. Key
  ''' filtering follows the same zero-means-absent rule as _consultar.
  ''' </summary>
  Function _obterNoCheckSum( _
                        ByRef BDados As BancoDeDados, _
                        ByRef CdPessoaUsuaria As Integer, _
                        ByRef CdTipoNF As Byte, _
                        ByRef NoNota As Integer, _
                        ByRef NoRecebimentoFiscal As Integer _
                        ) As Integer Implements IRecebimentoFiscalNotaSaidaDAL._obterNoCheckSum

    Dim _stringSQL As String _
       = RecebimentoFiscalNotaSaidaDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimentoFiscal)

    Dim Comando As New SqlClient.SqlCommand(_stringSQL, BDados.Conexao)

    'Passagem de parametro CdPessoaUsuaria
    If CdPessoaUsuaria <> 0 Then
      With Comando
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    'Passagem de parametro CdTipoNF
    If CdTipoNF <> 0 Then
      With Comando
        .Parameters.Add("@CdTipoNF", SqlDbType.Int)
        .Parameters("@CdTipoNF").Value = CdTipoNF
      End With
    End If

    'Passagem de parametro NoNota
    If NoNota <> 0 Then
      With Comando
        .Parameters.Add("@NoNota", SqlDbType.Int)
        .Parameters("@NoNota").Value = NoNota
      End With
    End If

    'Passagem de parametro NoRecebimentoFiscal
    If NoRecebimentoFiscal <> 0 Then
      With Comando
        .Parameters.Add("@NoRecebimentoFiscal", SqlDbType.Int)
        .Parameters("@NoRecebimentoFiscal").Value = NoRecebimentoFiscal
      End With
    End If

    Try
      ' The command runs twice, once to test for DBNull and once more to read the value, so both
      ' runs must see the same data.
      If IsDBNull(Comando.ExecuteScalar()) Then
        Return 0
      Else
        Dim resultado As Integer
        ' When no row is returned, ExecuteScalar gives Nothing and IsDBNull(Nothing) is False, so
        ' this branch runs and CType(Nothing, Integer) yields 0. An empty result therefore also
        ' ends as 0.
        resultado = CType(Comando.ExecuteScalar(), Integer)
        Return resultado
      End If
    Catch myexp As SqlException
      Throw New ExecuteSqlException(MergeSqlEParametro(Comando, myexp), myexp)
    Catch myexp As Exception
      Throw myexp
    End Try

  End Function

  Private Function _consultarComandoIncluir( _
                                           ByRef conexao As System.Data.Common.DbConnection _
                                           ) As System.Data.Common.DbCommand

    Dim strSQL As String _
           = RecebimentoFiscalNotaSaidaDALSQL._consultarSQLInsert()

    Dim comando As New SqlClient.SqlCommand(strSQL, conexao)

    ' The last argument maps each parameter to a source column of the same name, which a data
    ' adapter uses when it takes values from a DataRow.
    comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
    comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    comando.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
    comando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
    comando.Parameters.Add("@No_RecebimentoFiscal", SqlDbType.Int, 10, "No_RecebimentoFiscal")

    Return comando

  End Function

  ''' <summary>
  ''' Declares the same six parameters as the insert command, but against the text from
  ''' _consultarSQLUpdate. This list, the update text and the assignments in _alterar must stay in
  ''' step.
  ''' </summary>
  Private Function _consultarComandoAtualizar( _
                                             ByRef conexao As System.Data.Common.DbConnection _
                                             ) As System.Data.Common.DbCommand

    Dim strSQL As String _
               = RecebimentoFiscalNotaSaidaDALSQL._consultarSQLUpdate()

    Dim comando As New SqlClient.SqlCommand(strSQL, conexao)

    comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
    comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
    comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
    comando.Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
    comando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")
    comando.Parameters.Add("@No_RecebimentoFiscal", SqlDbType.Int, 10, "No_RecebimentoFiscal")

    Return comando

  End Function

  ''' <summary>
  ''' Declares only the four key parameters for the delete text; _excluir assigns their values
  ''' afterwards.
  ''' </summary>
  Private Function _consultarComandoExcluir(
                                     ByRef conexao As System.Data.Common.DbConnection, _
                                     ByRef CdPessoaUsuaria As Integer, _
                                     ByRef CdTipoNF As Byte, _
                                     ByRef NoNota As Integer, _
                                     ByRef NoRecebimentoFiscal As Integer _
                                    ) As System.Data.Common.DbCommand

    Dim strSQL As String _
      = RecebimentoFiscalNotaSaidaDALSQL._consultarSQLDelete()

    Dim Comando As New SqlClient.SqlCommand(strSQL, conexao)

    'Passagem de parametro CdPessoaUsuaria
    Comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

    'Passagem de parametro CdTipoNF
    Comando.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")

    'Passagem de parametro NoNota
    Comando.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")

    'Passagem de parametro NoRecebimentoFiscal
    Comando.Parameters.Add("@No_RecebimentoFiscal", SqlDbType.Int, 10, "No_RecebimentoFiscal")

    Return Comando

  End Function

End Class
