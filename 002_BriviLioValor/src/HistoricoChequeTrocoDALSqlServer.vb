''' <summary>
''' Reads and writes HistoricoChequeTroco rows in SQL Server for the IHistoricoChequeTrocoDAL
''' interface, whose members are all Private, so callers reach them only through that interface.
''' Each operation takes its SQL text from HistoricoChequeTrocoDALSQL, builds a SqlClient command on
''' BDados.Conexao as that connection stands, fills the parameters and executes it; no method here
''' opens, closes or disposes the connection. Query methods add a filter parameter only for a
''' nonzero key. The insert, update, delete and checksum commands come from private helper functions
''' that declare every parameter with no value, and the calling method then assigns the values. SQL
''' errors are rethrown as ExecuteSqlException, whose message is built by
''' Comum.Conversor.ParaString.MergeSqlEParametro from the command and the original exception.
''' </summary>
Public Class HistoricoChequeTrocoDALSqlServer

  Implements IHistoricoChequeTrocoDAL

#Region "Consultar"

  ''' <summary>
  ''' Returns a live reader over the rows that match whichever of the seven filters are nonzero; a
  ''' value of 0 means that filter is not applied. The caller owns the reader and must close it.
  ''' While it is open, the connection cannot run another command unless multiple active result sets
  ''' are enabled on it.
  ''' </summary>
  Private Function IHistoricoChequeTrocoDAL_consultar(ByRef BDados As BancoDeDados, _
                                                      Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                                                      Optional ByVal NoLanCcBancaria As Int32 = 0, _
                                                      Optional ByVal NoSequenciaHistoricoChequeTroco As Int32 = 0, _
                                                      Optional ByVal IdLancamento As Int32 = 0, _
                                                      Optional ByVal CdBanco As Int32 = 0, _
                                                      Optional ByVal CdAgencia As Int32 = 0, _
                                                      Optional ByVal CdConta As Int32 = 0) As Common.DbDataReader _
                                        Implements IHistoricoChequeTrocoDAL._consultar


    ' The SQL builder receives the same values that decide below which parameters are added, so
    ' each @ name it writes into the text must have a matching parameter here. If the text names a
    ' parameter that was not added, SQL Server raises an error at execution.
    Dim sql As String = _
      HistoricoChequeTrocoDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco, _
                                                     IdLancamento, CdBanco, CdAgencia, CdConta)

    '** Acerto temporário de conexão 
    Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

    ' Zero is the not-supplied value for every filter, so a real key of 0 cannot be searched for
    ' this way. Example: CdPessoaUsuaria = 5 with all other arguments 0 adds only
    ' @CdPessoaUsuaria.
    If CdPessoaUsuaria <> 0 Then
      With comm
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    If NoLanCcBancaria <> 0 Then
      With comm
        .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
        .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
      End With
    End If

    If NoSequenciaHistoricoChequeTroco <> 0 Then
      With comm
        .Parameters.Add("@NoSequenciaHistoricoChequeTroco", SqlDbType.Int)
        .Parameters("@NoSequenciaHistoricoChequeTroco").Value = NoSequenciaHistoricoChequeTroco
      End With
    End If


    If IdLancamento <> 0 Then
      With comm
        .Parameters.Add("@IdLancamento", SqlDbType.Int)
        .Parameters("@IdLancamento").Value = IdLancamento
      End With
    End If

    If CdBanco <> 0 Then
      With comm
        .Parameters.Add("@CdBanco", SqlDbType.Int)
        .Parameters("@CdBanco").Value = CdBanco
      End With
    End If

    If CdAgencia <> 0 Then
      With comm
        .Parameters.Add("@CdAgencia", SqlDbType.Int)
        .Parameters("@CdAgencia").Value = CdAgencia
      End With
    End If

    If CdConta <> 0 Then
      With comm
        .Parameters.Add("@CdConta", SqlDbType.Int)
        .Parameters("@CdConta").Value = CdConta
      End With
    End If

    ' The reader is returned without a Using block because it has to outlive this method.
    Try
      Return comm.ExecuteReader

    Catch ex As SqlClient.SqlException
      ' A SQL failure is rewrapped with the command and its parameters merged into the message,
      ' and the original is kept as the inner exception; any other exception is rethrown
      ' unchanged.
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

  ''' <summary>
  ''' Reads one row by its three key values, using the same zero-means-absent rule for each one. The
  ''' arguments are ByRef, but none is assigned here, so the caller's variables come back unchanged.
  ''' </summary>
  Private Function IHistoricoChequeTrocoDAL_obter(ByRef BDados As BancoDeDados, _
                                                  ByRef CdPessoaUsuaria As Int32, _
                                                  ByRef NoLanCcBancaria As Int32, _
                                                  ByRef NoSequenciaHistoricoChequeTroco As Int32) As Common.DbDataReader _
                                   Implements IHistoricoChequeTrocoDAL._obter

    Dim sql As String = _
      HistoricoChequeTrocoDALSQL._obterSQLSelect(CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco)

    '** Acerto temporário de conexão 
    Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

    ' The query methods use parameter names without underscores (@CdPessoaUsuaria), while the
    ' insert, update, delete and checksum commands use underscored names (@Cd_PessoaUsuaria); each
    ' set must match its own SQL text.
    If CdPessoaUsuaria <> 0 Then
      With comm
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    If NoLanCcBancaria <> 0 Then
      With comm
        .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
        .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
      End With
    End If

    If NoSequenciaHistoricoChequeTroco <> 0 Then
      With comm
        .Parameters.Add("@NoSequenciaHistoricoChequeTroco", SqlDbType.Int)
        .Parameters("@NoSequenciaHistoricoChequeTroco").Value = NoSequenciaHistoricoChequeTroco
      End With
    End If

    Try
      ' As with _consultar, the caller must close the returned reader before it runs anything else
      ' on the same connection.
      Return comm.ExecuteReader

    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

#End Region

#Region "Incluir"

  ''' <summary>
  ''' Inserts the row described by the business object. The helper declares all seven typed
  ''' parameters, and this method only assigns their values, sending DBNull where a field counts as
  ''' absent.
  ''' </summary>
  Private Sub IHistoricoChequeTrocoDAL_incluir(ByRef BDados As BancoDeDados, ByRef HistoricoChequeTrocoBO As HistoricoChequeTrocoBO) _
                                               Implements IHistoricoChequeTrocoDAL._incluir

    With BDados
      Dim comm As Common.DbCommand = _consultarComandoIncluir(.Conexao)
      With HistoricoChequeTrocoBO
        ' Comparing with Nothing through = treats the type's default value as absent: 0 for a
        ' numeric property and the minimum date for a Date. Such values are therefore stored as
        ' NULL rather than as 0 or that date.
        If Not .CdPessoaUsuaria = Nothing Then
          comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
        Else
          comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
        End If
        ' Is Nothing catches only a missing string; an empty string is sent as an empty value, not
        ' as NULL.
        If Not .DsHistoricoChequeTroco Is Nothing Then
          comm.Parameters("@Ds_HistoricoChequeTroco").Value = .DsHistoricoChequeTroco
        Else
          comm.Parameters("@Ds_HistoricoChequeTroco").Value = Convert.DBNull
        End If
        If Not .DtHistoricoChequeTroco = Nothing Then
          comm.Parameters("@Dt_HistoricoChequeTroco").Value = .DtHistoricoChequeTroco
        Else
          comm.Parameters("@Dt_HistoricoChequeTroco").Value = Convert.DBNull
        End If
        ' IsDBNull is true only when the property holds DBNull itself. For this field and the
        ' next, False or 0 is therefore written as given, unlike the key fields above.
        If Not IsDBNull(.IcSincronizado) Then
          comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
        Else
          comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End If
        If Not IsDBNull(.NoHistoricoChequeTroco) Then
          comm.Parameters("@No_HistoricoChequeTroco").Value = .NoHistoricoChequeTroco
        Else
          comm.Parameters("@No_HistoricoChequeTroco").Value = Convert.DBNull
        End If
        If Not .NoLanCcBancaria = Nothing Then
          comm.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
        Else
          comm.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
        End If
        If Not .NoSequenciaHistoricoChequeTroco = Nothing Then
          comm.Parameters("@No_SequenciaHistoricoChequeTroco").Value = .NoSequenciaHistoricoChequeTroco
        Else
          comm.Parameters("@No_SequenciaHistoricoChequeTroco").Value = Convert.DBNull
        End If
      End With
      Try
        ' Constraint or key violations raised by the INSERT arrive here as SqlException and leave
        ' as ExecuteSqlException.
        comm.ExecuteNonQuery()
      Catch ex As SqlClient.SqlException
        Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
        Throw ex
      End Try
    End With

  End Sub

#End Region

#Region "Alterar"

  ''' <summary>
  ''' Updates a row using the same seven-parameter mapping as the insert; which row is affected is
  ''' decided by the text from HistoricoChequeTrocoDALSQL._consultarSQLUpdate.
  ''' </summary>
  Private Sub IHistoricoChequeTrocoDAL_alterar(ByRef BDados As BancoDeDados, ByRef HistoricoChequeTrocoBO As HistoricoChequeTrocoBO) _
    Implements IHistoricoChequeTrocoDAL._alterar

    With BDados
      Dim comm As Common.DbCommand = _consultarComandoAtualizar(.Conexao)
      With HistoricoChequeTrocoBO
        ' The null rules are the same as for the insert. A key of 0 is sent as NULL, and under
        ' standard SQL an equality test against NULL is never true.
        If Not .CdPessoaUsuaria = Nothing Then
          comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
        Else
          comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
        End If
        If Not .DsHistoricoChequeTroco Is Nothing Then
          comm.Parameters("@Ds_HistoricoChequeTroco").Value = .DsHistoricoChequeTroco
        Else
          comm.Parameters("@Ds_HistoricoChequeTroco").Value = Convert.DBNull
        End If
        If Not .DtHistoricoChequeTroco = Nothing Then
          comm.Parameters("@Dt_HistoricoChequeTroco").Value = .DtHistoricoChequeTroco
        Else
          comm.Parameters("@Dt_HistoricoChequeTroco").Value = Convert.DBNull
        End If
        If Not IsDBNull(.IcSincronizado) Then
          comm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
        Else
          comm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
        End If
        If Not IsDBNull(.NoHistoricoChequeTroco) Then
          comm.Parameters("@No_HistoricoChequeTroco").Value = .NoHistoricoChequeTroco
        Else
          comm.Parameters("@No_HistoricoChequeTroco").Value = Convert.DBNull
        End If
        If Not .NoLanCcBancaria = Nothing Then
          comm.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
        Else
          comm.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
        End If
        If Not .NoSequenciaHistoricoChequeTroco = Nothing Then
          comm.Parameters("@No_SequenciaHistoricoChequeTroco").Value = .NoSequenciaHistoricoChequeTroco
        Else
          comm.Parameters("@No_SequenciaHistoricoChequeTroco").Value = Convert.DBNull
        End If
      End With
      Try
        ' The row count from ExecuteNonQuery is discarded, so an update that matches no row still
        ' returns normally.
        comm.ExecuteNonQuery()
      Catch ex As SqlClient.SqlException
        Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
        Throw ex
      End Try
    End With

  End Sub

#End Region

#Region "Excluir"

  ''' <summary>
  ''' Deletes a row by its three key values. Unlike the insert and update, the values are assigned
  ''' unconditionally, so a key of 0 is sent as 0 rather than NULL.
  ''' </summary>
  Private Sub IHistoricoChequeTrocoDAL_excluir(ByRef BDados As BancoDeDados, _
                                               ByRef CdPessoaUsuaria As Int32, _
                                               ByRef NoLanCcBancaria As Int32, _
                                               ByRef NoSequenciaHistoricoChequeTroco As Int32) _
                                              Implements IHistoricoChequeTrocoDAL._excluir

    With BDados
      '** Acerto temporário de conexão 
      Dim comm As Common.DbCommand = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco)
      ' These names must match the underscored names declared in _consultarComandoExcluir exactly;
      ' a name missing from the collection makes the indexer throw IndexOutOfRangeException.
      comm.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
      comm.Parameters("@No_LanCcBancaria").Value = NoLanCcBancaria
      comm.Parameters("@No_SequenciaHistoricoChequeTroco").Value = NoSequenciaHistoricoChequeTroco
      Try
        comm.ExecuteNonQuery()
      Catch ex As SqlClient.SqlException
        Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
        Throw ex
      End Try
    End With

  End Sub

#End Region

#Region "Existe"

  ''' <summary>
  ''' Reports whether the scalar query returns any non-empty text for the given keys; filters follow
  ''' the same zero-means-absent rule as _obter.
  ''' </summary>
  Private Function IHistoricoChequeTrocoDAL_existe(ByRef BDados As BancoDeDados, _
                                                   ByRef CdPessoaUsuaria As Int32, _
                                                   ByRef NoLanCcBancaria As Int32, _
                                                   ByRef NoSequenciaHistoricoChequeTroco As Int32) As Boolean _
                                   Implements IHistoricoChequeTrocoDAL._existe

    Dim sql As String = HistoricoChequeTrocoDALSQL._existeSQLSelect(CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco)

      '** Acerto temporário de conexão 
      Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

    If CdPessoaUsuaria <> 0 Then
      With comm
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If

    If NoLanCcBancaria <> 0 Then
      With comm
        .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
        .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
      End With
    End If

    If NoSequenciaHistoricoChequeTroco <> 0 Then
      With comm
        .Parameters.Add("@NoSequenciaHistoricoChequeTroco", SqlDbType.Int)
        .Parameters("@NoSequenciaHistoricoChequeTroco").Value = NoSequenciaHistoricoChequeTroco
      End With
    End If

    Try
      ' ExecuteScalar returns the first column of the first row, or Nothing when there is no row.
      ' CType turns a number into its text, so 1 becomes "1".
      Dim retExec As String = CType(comm.ExecuteScalar(), String)
      ' In Visual Basic a Nothing string compares equal to String.Empty, so no row gives False.
      ' Any returned text gives True, even "0".
      If retExec <> String.Empty Then
        Return True
      Else
        Return False
      End If
    Catch ex As SqlClient.SqlException
      Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
    Catch ex As Exception
      Throw ex
    End Try

  End Function

#End Region

#Region "DadosDeControle"

  ''' <summary>
  ''' Runs the identifier query, filtered by user only when the code is nonzero, and returns its
  ''' scalar as Int32.
  ''' </summary>
  Private Function IHistoricoChequeTrocoDAL_consultarIdentificador(ByRef BDados As BancoDeDados, _
                                                                   CdPessoaUsuaria As Int32) As Int32 _
                                                    Implements IHistoricoChequeTrocoDAL._consultarIdentificador

    Dim sql As String = HistoricoChequeTrocoDALSQL._consultarSQLSelectIdentificador

      '** Acerto temporário de conexão 
      Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

    ' For an Int32, <> Nothing is the same test as <> 0.
    If CdPessoaUsuaria <> Nothing Then
      With comm
        .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
        .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
      End With
    End If
      Try
          ' CType of Nothing to Int32 gives 0, so an empty result returns 0 instead of failing.
          Return CType(comm.ExecuteScalar(), Int32)
      Catch ex As SqlClient.SqlException
          Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
          Throw ex
      End Try

  End Function

#End Region


#Region "PAF"

  ''' <summary>
  ''' Returns the stored checksum value for one row, or 0 when the query yields no row or a NULL
  ''' value; filters follow the zero-means-absent rule.
  ''' </summary>
  Private Function IHistoricoChequeTrocoDAL_obterNoCheckSum(ByRef BDados As BancoDeDados, _
                                                ByRef CdPessoaUsuaria As Int32, _
                                                ByRef NoLanCcBancaria As Int32, _
                                                ByRef NoSequenciaHistoricoChequeTroco As Int32) As Int32 _
                               Implements IHistoricoChequeTrocoDAL._obterNoCheckSum

      Dim sql As String = _
        HistoricoChequeTrocoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco)

      '** Acerto temporário de conexão 
      Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

      If CdPessoaUsuaria <> 0 Then
          With comm
              .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
              .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
          End With
      End If

      If NoLanCcBancaria <> 0 Then
          With comm
              .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
              .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
          End With
      End If

      If NoSequenciaHistoricoChequeTroco <> 0 Then
          With comm
              .Parameters.Add("@NoSequenciaHistoricoChequeTroco", SqlDbType.Int)
              .Parameters("@NoSequenciaHistoricoChequeTroco").Value = NoSequenciaHistoricoChequeTroco
          End With
      End If

      Try

          ' IsDBNull catches a NULL column. When there is no row, ExecuteScalar gives Nothing,
          ' which IsDBNull does not match, and CType then converts it to 0.
          If IsDBNull(comm.ExecuteScalar()) Then
              Return 0
          Else
              Return CType(comm.ExecuteScalar(), Int32)
          End If

      Catch ex As SqlClient.SqlException
          Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
          Throw ex
      End Try


  End Function

  ''' <summary>
  ''' Runs the per-row checksum statement for the row that the business object's three keys
  ''' identify. Only the keys are passed, so anything the statement computes comes from data already
  ''' in the table.
  ''' </summary>
  Private Sub IHistoricoChequeTrocoDAL_atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HistoricoChequeTrocoBO As HistoricoChequeTrocoBO) Implements IHistoricoChequeTrocoDAL._atualizarCheckSumDeRegistroPAF
      With BDados
          Dim comm As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(.Conexao)
          With HistoricoChequeTrocoBO
              ' A key equal to 0 is sent as NULL, so the statement cannot match a row by that key.
              If Not HistoricoChequeTrocoBO.CdPessoaUsuaria = Nothing Then
                  comm.Parameters("@Cd_PessoaUsuaria").Value = HistoricoChequeTrocoBO.CdPessoaUsuaria
              Else
                  comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
              End If
              If Not HistoricoChequeTrocoBO.NoLanCcBancaria = Nothing Then
                  comm.Parameters("@No_LanCcBancaria").Value = HistoricoChequeTrocoBO.NoLanCcBancaria
              Else
                  comm.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
              End If
              If Not HistoricoChequeTrocoBO.NoSequenciaHistoricoChequeTroco = Nothing Then
                  comm.Parameters("@No_SequenciaHistoricoChequeTroco").Value = HistoricoChequeTrocoBO.NoSequenciaHistoricoChequeTroco
              Else
                  comm.Parameters("@No_SequenciaHistoricoChequeTroco").Value = Convert.DBNull
              End If
          End With
          Try
              comm.ExecuteNonQuery()
          Catch ex As SqlClient.SqlException
              Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
          Catch ex As Exception
              Throw ex
          End Try
      End With
  End Sub

  ''' <summary>
  ''' Runs the table-level checksum statement. It takes no parameters and is built by
  ''' _obterComandoAtualizarCheckSumDeTabelaPAF.
  ''' </summary>
  Private Sub IHistoricoChequeTrocoDAL_atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IHistoricoChequeTrocoDAL._atualizarCheckSumDeTabelaPAF
      With BDados
          Dim comm As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
          Try
              comm.ExecuteNonQuery()
          Catch ex As SqlClient.SqlException
              Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
          Catch ex As Exception
              Throw ex
          End Try
      End With
  End Sub

  ''' <summary>
  ''' Returns True only when the validation query's scalar equals 0; any other value, such as 3,
  ''' returns False.
  ''' </summary>
  Private Function IHistoricoChequeTrocoDAL_validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IHistoricoChequeTrocoDAL._validarCheckSumDeTabelaPAF

      Dim sql As String = HistoricoChequeTrocoDALSQL._selectValidarCheckSumDeTabelaPAFSQL

      '** Acerto temporário de conexão 
      Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

      Dim valido As Boolean = False

      Try
          ' Comparing the Object returned by ExecuteScalar with 0 relies on late binding, so the
          ' column may be of any numeric type.
          If comm.ExecuteScalar = 0 Then
              valido = True
          End If
          Return valido
      Catch ex As SqlClient.SqlException
          Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
          Throw ex
      End Try

  End Function

  ''' <summary>
  ''' Validates the checksum of a single row identified by the business object's keys, with the same
  ''' rule as the table check: True only for a scalar of 0.
  ''' </summary>
  Private Function IHistoricoChequeTrocoDAL_validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HistoricoChequeTrocoBO As HistoricoChequeTrocoBO) As Boolean Implements IHistoricoChequeTrocoDAL._validarCheckSumDeRegistroPAF
      Dim sql As String = HistoricoChequeTrocoDALSQL._selectValidarCheckSumDeRegistroPAFSQL

      '** Acerto temporário de conexão 
      Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

      ' These use the underscored names shared by the other checksum commands, not the names the
      ' query methods use.
      comm.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      comm.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
      comm.Parameters.Add("@No_SequenciaHistoricoChequeTroco", SqlDbType.Int, 10, "No_SequenciaHistoricoChequeTroco")

      ' Starts as False, so any result other than 0 returns False.
      Dim valido As Boolean

      With HistoricoChequeTrocoBO

          ' As in the other commands, a key of 0 becomes NULL.
          If Not .CdPessoaUsuaria = Nothing Then
              comm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
          Else
              comm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
          End If

          If Not .NoLanCcBancaria = Nothing Then
              comm.Parameters("@No_LanCcBancaria").Value = .NoLanCcBancaria
          Else
              comm.Parameters("@No_LanCcBancaria").Value = Convert.DBNull
          End If

          If Not .NoSequenciaHistoricoChequeTroco = Nothing Then
              comm.Parameters("@No_SequenciaHistoricoChequeTroco").Value = .NoSequenciaHistoricoChequeTroco
          Else
              comm.Parameters("@No_SequenciaHistoricoChequeTroco").Value = Convert.DBNull
          End If

      End With

      Try

          If comm.ExecuteScalar = 0 Then
              valido = True
          End If
          Return valido
      Catch ex As SqlClient.SqlException
          Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
          Throw ex
      End Try

  End Function

#End Region

#Region "ImportacaoDeDados"

  ''' <summary>
  ''' Overload of _consultar that takes only two filters and calls the two-argument SQL builder; it
  ''' returns a reader that the caller owns, like the seven-filter version.
  ''' </summary>
  Private Function IHistoricoChequeTrocoDAL_consultar(ByRef BDados As BancoDeDados, _
                                                      ByVal CdPessoaUsuaria As Int32, _
                                                      ByVal NoLanCcBancaria As Int32) As Common.DbDataReader _
                                        Implements IHistoricoChequeTrocoDAL._consultar

      Dim sql As String = HistoricoChequeTrocoDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoLanCcBancaria)

      '** Acerto temporário de conexão 
      Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, BDados.Conexao)

      If CdPessoaUsuaria <> 0 Then
          With comm
              .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
              .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
          End With
      End If

      If NoLanCcBancaria <> 0 Then
          With comm
              .Parameters.Add("@NoLanCcBancaria", SqlDbType.Int)
              .Parameters("@NoLanCcBancaria").Value = NoLanCcBancaria
          End With
      End If

      Try
          Return comm.ExecuteReader

      Catch ex As SqlClient.SqlException
          Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(comm, ex), ex)
      Catch ex As Exception
          Throw ex
      End Try

  End Function

#End Region


#Region "Métodos Auxiliares"

#Region "Incluir"

  ''' <summary>
  ''' Builds an insert command that is not yet executed, with all seven parameters typed. The
  ''' source-column names matter only if the command is used with a data adapter. Sizes have no
  ''' effect on fixed-length types such as Int, DateTime and Bit, while a VarChar size of 200 cuts
  ''' longer description strings to 200 characters when sent.
  ''' </summary>
  Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

      Dim sql As String = HistoricoChequeTrocoDALSQL._consultarSQLInsert
      '** Acerto temporário de conexão 
      Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

      cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      cmd.Parameters.Add("@Ds_HistoricoChequeTroco", SqlDbType.VarChar, 200, "Ds_HistoricoChequeTroco")
      cmd.Parameters.Add("@Dt_HistoricoChequeTroco", SqlDbType.DateTime, 10, "Dt_HistoricoChequeTroco")
      cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
      cmd.Parameters.Add("@No_HistoricoChequeTroco", SqlDbType.Int, 10, "No_HistoricoChequeTroco")
      cmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
      cmd.Parameters.Add("@No_SequenciaHistoricoChequeTroco", SqlDbType.Int, 10, "No_SequenciaHistoricoChequeTroco")

      Return cmd

  End Function

#End Region

#Region "Alterar"

  ''' <summary>
  ''' The parameter names here must match both those assigned in IHistoricoChequeTrocoDAL_alterar
  ''' and the text of _consultarSQLUpdate, so adding a column means changing all three places.
  ''' </summary>
  Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

      Dim sql As String = HistoricoChequeTrocoDALSQL._consultarSQLUpdate
      '** Acerto temporário de conexão 
      Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

      cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      cmd.Parameters.Add("@Ds_HistoricoChequeTroco", SqlDbType.VarChar, 200, "Ds_HistoricoChequeTroco")
      cmd.Parameters.Add("@Dt_HistoricoChequeTroco", SqlDbType.DateTime, 10, "Dt_HistoricoChequeTroco")
      cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
      cmd.Parameters.Add("@No_HistoricoChequeTroco", SqlDbType.Int, 10, "No_HistoricoChequeTroco")
      cmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
      cmd.Parameters.Add("@No_SequenciaHistoricoChequeTroco", SqlDbType.Int, 10, "No_SequenciaHistoricoChequeTroco")

      Return cmd

  End Function

#End Region

#Region "Excluir"

  ''' <summary>
  ''' Declares the three key parameters without values; IHistoricoChequeTrocoDAL_excluir assigns
  ''' them before executing.
  ''' </summary>
  Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, _
                                            ByRef CdPessoaUsuaria As Int32, _
                                            ByRef NoLanCcBancaria As Int32, _
                                            ByRef NoSequenciaHistoricoChequeTroco As Int32) As Common.DbCommand

      Dim sql As String = HistoricoChequeTrocoDALSQL._consultarSQLDelete
      '** Acerto temporário de conexão 
      Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conexao)

      cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      cmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
      cmd.Parameters.Add("@No_SequenciaHistoricoChequeTroco", SqlDbType.Int, 10, "No_SequenciaHistoricoChequeTroco")

      Return cmd

  End Function

#End Region

#Region "Control"

  ''' <summary>
  ''' Builds the per-row checksum command with only the three key parameters, which
  ''' IHistoricoChequeTrocoDAL_atualizarCheckSumDeRegistroPAF fills in.
  ''' </summary>
  Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

      Dim sql As String = HistoricoChequeTrocoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
      '** Acerto temporário de conexão 
      Dim cmd As SQLClient.sqlCommand = New SQLClient.sqlCommand(sql, conexao)

      cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
      cmd.Parameters.Add("@No_LanCcBancaria", SqlDbType.Int, 10, "No_LanCcBancaria")
      cmd.Parameters.Add("@No_SequenciaHistoricoChequeTroco", SqlDbType.Int, 10, "No_SequenciaHistoricoChequeTroco")


      Return cmd
  End Function

  ''' <summary>
  ''' Returns the table-level checksum command with no parameters, and its caller adds none before
  ''' executing it.
  ''' </summary>
  Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

      Dim sql As String = HistoricoChequeTrocoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
      '** Acerto temporário de conexão 
      Return New SQLClient.sqlCommand(sql, conexao)

  End Function

#End Region

#End Region

End Class
