Friend Class ParametroConciliadoraCartaoDALSQL

  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim _SQL As System.Text.StringBuilder = New System.Text.StringBuilder()

    Return _SQL.ToString()
  End Function

  Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0) As String
    Dim _SQL As System.Text.StringBuilder = New System.Text.StringBuilder()

    _SQL.AppendLine("SELECT ")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Cd_ConciliadoraCartao,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Cd_PessoaUsuaria,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Ds_ChaveAPI,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Ds_EmpresaNaConciliadora,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Ds_Estabelecimento,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Ds_SenhaNaConciliadora,")
    ' The checksum is computed over all columns of the row, not only the ones listed, so a change
    ' in any column can alter No_CheckSum.
    _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    _SQL.AppendLine("FROM   ParametroConciliadoraCartao")

    Dim _Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not _Where Then
        _SQL.AppendLine("WHERE    ")
        _Where = True
      Else
        _SQL.AppendLine("         And ")
      End If
      _SQL.AppendLine("ParametroConciliadoraCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Produces the same text as _consultarSQLSelect; the ByRef argument is only read, and a 0 still
  ''' drops the filter, so all rows come back.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
    Dim _SQL As System.Text.StringBuilder = New System.Text.StringBuilder()

    _SQL.AppendLine("SELECT ")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Cd_ConciliadoraCartao,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Cd_PessoaUsuaria,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Ds_ChaveAPI,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Ds_EmpresaNaConciliadora,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Ds_Estabelecimento,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Ds_SenhaNaConciliadora,")
    _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    _SQL.AppendLine("FROM   ParametroConciliadoraCartao")

    Dim _Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not _Where Then
        _SQL.AppendLine("WHERE    ")
        _Where = True
      Else
        _SQL.AppendLine("         And ")
      End If
      _SQL.AppendLine("ParametroConciliadoraCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Returns the same six columns without No_CheckSum. An empty result means no row for that user,
  ''' while passing 0 only asks whether the table has any row at all.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
    Dim _SQL As System.Text.StringBuilder = New System.Text.StringBuilder()

    _SQL.AppendLine("SELECT ")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Cd_ConciliadoraCartao,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Cd_PessoaUsuaria,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Ds_ChaveAPI,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Ds_EmpresaNaConciliadora,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Ds_Estabelecimento,")
    _SQL.AppendLine("       ParametroConciliadoraCartao.Ds_SenhaNaConciliadora")
    _SQL.AppendLine("FROM   ParametroConciliadoraCartao")

    Dim _Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not _Where Then
        _SQL.AppendLine("WHERE    ")
        _Where = True
      Else
        _SQL.AppendLine("         And ")
      End If
      _SQL.AppendLine("ParametroConciliadoraCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Reads only the checksum, so a caller can compare it with the No_CheckSum fetched earlier for
  ''' the same user without reading the columns again.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
    Dim _SQL As System.Text.StringBuilder = New System.Text.StringBuilder()

    _SQL.AppendLine("SELECT ")
    _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    _SQL.AppendLine("FROM   ParametroConciliadoraCartao")

    Dim _Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not _Where Then
        _SQL.AppendLine("WHERE    ")
        _Where = True
      Else
        _SQL.AppendLine("         And ")
      End If
      _SQL.AppendLine("ParametroConciliadoraCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    Return _SQL.ToString()
  End Function

  ''' <summary>
  ''' Every column, including the key Cd_PessoaUsuaria, takes its value from a parameter named
  ''' exactly like the column with an @ prefix.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String
    Dim _SQL As Text.StringBuilder = New Text.StringBuilder

    _SQL.AppendLine("INSERT INTO ParametroConciliadoraCartao")
    _SQL.AppendLine("           (Cd_ConciliadoraCartao")
    _SQL.AppendLine("           ,Cd_PessoaUsuaria")
    _SQL.AppendLine("           ,Ds_ChaveAPI")
    _SQL.AppendLine("           ,Ds_EmpresaNaConciliadora")
    _SQL.AppendLine("           ,Ds_Estabelecimento")
    _SQL.AppendLine("           ,Ds_SenhaNaConciliadora)")
    _SQL.AppendLine("VALUES")
    _SQL.AppendLine("           (@Cd_ConciliadoraCartao")
    _SQL.AppendLine("           ,@Cd_PessoaUsuaria")
    _SQL.AppendLine("           ,@Ds_ChaveAPI")
    _SQL.AppendLine("           ,@Ds_EmpresaNaConciliadora")
    _SQL.AppendLine("           ,@Ds_Estabelecimento")
    _SQL.AppendLine("           ,@Ds_SenhaNaConciliadora)")

    Return _SQL.ToString()
  End Function

  Friend Shared Function _consultarSQLUpdate() As String
    Dim _SQL As Text.StringBuilder = New Text.StringBuilder

    ' Cd_PessoaUsuaria is the filter and is not in SET, so a row's key stays fixed; every row with
    ' that code is rewritten.
    _SQL.AppendLine("Update ParametroConciliadoraCartao")
    _SQL.AppendLine("SET    Cd_ConciliadoraCartao = @Cd_ConciliadoraCartao")
    _SQL.AppendLine("      ,Ds_ChaveAPI = @Ds_ChaveAPI")
    _SQL.AppendLine("      ,Ds_EmpresaNaConciliadora = @Ds_EmpresaNaConciliadora")
    _SQL.AppendLine("      ,Ds_Estabelecimento = @Ds_Estabelecimento")
    _SQL.AppendLine("      ,Ds_SenhaNaConciliadora = @Ds_SenhaNaConciliadora")
    _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

    Return _SQL.ToString()
  End Function

  Friend Shared Function _consultarSQLDelete() As String
    Dim _SQL As Text.StringBuilder = New Text.StringBuilder

    ' Removes every row whose Cd_PessoaUsuaria matches, and removes nothing if no row matches.
    _SQL.AppendLine("DELETE ")
    _SQL.AppendLine("FROM   ParametroConciliadoraCartao")
    _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

    Return _SQL.ToString()
  End Function

End Class
