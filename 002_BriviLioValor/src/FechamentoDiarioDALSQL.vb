Friend Class FechamentoDiarioDALSQL

#Region "Select"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _strSQLSelect As New Text.StringBuilder

        Return _strSQLSelect.ToString()


    End Function
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtFechamentoCaixa As Date = CDate(Nothing), Optional ByVal DtFechamentoFiscal As Date = CDate(Nothing), Optional ByVal DtFechamentoGerencial As Date = CDate(Nothing)) As String

        Dim _strSQLSelect As New Text.StringBuilder
        ' Starts False and decides whether the next filter opens the clause with WHERE or joins it
        ' with And, which keeps the text valid for any subset of filters.
        Dim _Where As Boolean

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("SELECT ")
        _strSQLSelect.AppendLine("       FechamentoDiario.Cd_PessoaUsuaria,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Cd_UsuarioUltimaEdicao,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Dt_FechamentoCaixa,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Dt_FechamentoFiscal,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Dt_FechamentoGerencial,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Dt_UltimaEdicao,")
        _strSQLSelect.AppendLine("       Pessoa.Cd_CgcCpf,")
        ' SQL Server computes BINARY_CHECKSUM(*) over the row produced by the FROM and join,
        ' giving a value a caller can compare later to notice that the row changed.
        _strSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _strSQLSelect.AppendLine("FROM   FechamentoDiario")
        ' The INNER JOIN supplies Cd_CgcCpf and keeps only closings whose Cd_PessoaUsuaria has a
        ' Pessoa row; a closing with no matching Pessoa is not returned.
        _strSQLSelect.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = FechamentoDiario.Cd_PessoaUsuaria")
        'Monta a cláusula Where
        If CdPessoaUsuaria <> 0 Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("FechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Comparing with Nothing tests against the default Date, so only an explicitly passed date
        ' becomes a filter.
        If DtFechamentoCaixa <> Nothing Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("FechamentoDiario.Dt_FechamentoCaixa=@DtFechamentoCaixa")
        End If
        If DtFechamentoFiscal <> Nothing Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("FechamentoDiario.Dt_FechamentoFiscal=@DtFechamentoFiscal")
        End If
        If DtFechamentoGerencial <> Nothing Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("FechamentoDiario.Dt_FechamentoGerencial=@DtFechamentoGerencial")
        End If

        Return _strSQLSelect.ToString()

    End Function
    ''' <summary>
    ''' Reads one closing by user code with the same columns and join as _consultarSQLSelect. The
    ''' code is passed ByRef but only read here. A zero code adds no WHERE, so the query then
    ''' returns every closing instead of one.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

        Dim _strSQLSelect As New Text.StringBuilder
        Dim _Where As Boolean

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("SELECT ")
        _strSQLSelect.AppendLine("       FechamentoDiario.Cd_PessoaUsuaria,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Cd_UsuarioUltimaEdicao,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Dt_FechamentoCaixa,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Dt_FechamentoFiscal,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Dt_FechamentoGerencial,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Dt_UltimaEdicao,")
        _strSQLSelect.AppendLine("       Pessoa.Cd_CgcCpf,")
        _strSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _strSQLSelect.AppendLine("FROM   FechamentoDiario")
        _strSQLSelect.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = FechamentoDiario.Cd_PessoaUsuaria")
        'Monta a cláusula Where
        If CdPessoaUsuaria <> 0 Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("FechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _strSQLSelect.ToString()

    End Function
    ''' <summary>
    ''' Unlike _obterSQLSelect, this reads FechamentoDiario without the Pessoa join and without a
    ''' checksum, so a closing is found even when no Pessoa row matches its user code; a zero code
    ''' again drops the filter.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

        Dim _strSQLSelect As New Text.StringBuilder
        Dim _Where As Boolean

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("SELECT ")
        _strSQLSelect.AppendLine("       FechamentoDiario.Cd_PessoaUsuaria,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Cd_UsuarioUltimaEdicao,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Dt_FechamentoCaixa,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Dt_FechamentoFiscal,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Dt_FechamentoGerencial,")
        _strSQLSelect.AppendLine("       FechamentoDiario.Dt_UltimaEdicao")
        _strSQLSelect.AppendLine("FROM   FechamentoDiario")
        'Monta a cláusula Where
        If CdPessoaUsuaria <> 0 Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("FechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _strSQLSelect.ToString()

    End Function
    ''' <summary>
    ''' Returns only the checksum, built from the same FROM and join as _obterSQLSelect, so for a
    ''' given user code it yields the same No_CheckSum as that query while the row is unchanged; a
    ''' caller can compare the two to detect an edit made in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer) As String

        Dim _strSQLSelect As New Text.StringBuilder
        Dim _Where As Boolean

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("SELECT ")
        _strSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _strSQLSelect.AppendLine("FROM   FechamentoDiario")
        _strSQLSelect.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = FechamentoDiario.Cd_PessoaUsuaria")
        'Monta a cláusula Where
        If CdPessoaUsuaria <> 0 Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("FechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _strSQLSelect.ToString()

    End Function

#End Region

#Region "Insert"

    ''' <summary>
    ''' All six columns are written, including the key Cd_PessoaUsuaria, so the caller supplies the
    ''' key. Every @ name must be bound, and these names carry underscores, unlike those of the
    ''' select builders.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim _strSQLInsert As New Text.StringBuilder

        'Gerando consulta que será satisfeita

        _strSQLInsert.AppendLine("INSERT INTO FechamentoDiario")
        _strSQLInsert.AppendLine("           (Cd_PessoaUsuaria")
        _strSQLInsert.AppendLine("           ,Cd_UsuarioUltimaEdicao")
        _strSQLInsert.AppendLine("           ,Dt_FechamentoCaixa")
        _strSQLInsert.AppendLine("           ,Dt_FechamentoFiscal")
        _strSQLInsert.AppendLine("           ,Dt_FechamentoGerencial")
        _strSQLInsert.AppendLine("           ,Dt_UltimaEdicao)")
        _strSQLInsert.AppendLine("VALUES")
        _strSQLInsert.AppendLine("           (@Cd_PessoaUsuaria")
        _strSQLInsert.AppendLine("           ,@Cd_UsuarioUltimaEdicao")
        _strSQLInsert.AppendLine("           ,@Dt_FechamentoCaixa")
        _strSQLInsert.AppendLine("           ,@Dt_FechamentoFiscal")
        _strSQLInsert.AppendLine("           ,@Dt_FechamentoGerencial")
        _strSQLInsert.AppendLine("           ,@Dt_UltimaEdicao)")

        Return _strSQLInsert.ToString()

    End Function

#End Region

#Region "Update"

    Friend Shared Function _consultarSQLUpdate() As String

        Dim _strSQLUpdate As New Text.StringBuilder

        'Gerando consulta que será satisfeita
        _strSQLUpdate.AppendLine("Update FechamentoDiario")
        ' The key Cd_PessoaUsuaria appears only in WHERE, so this statement changes the dates and
        ' editor fields of a closing but never moves it to another user code.
        _strSQLUpdate.AppendLine("SET    Cd_UsuarioUltimaEdicao = @Cd_UsuarioUltimaEdicao")
        _strSQLUpdate.AppendLine("      ,Dt_FechamentoCaixa = @Dt_FechamentoCaixa")
        _strSQLUpdate.AppendLine("      ,Dt_FechamentoFiscal = @Dt_FechamentoFiscal")
        _strSQLUpdate.AppendLine("      ,Dt_FechamentoGerencial = @Dt_FechamentoGerencial")
        _strSQLUpdate.AppendLine("      ,Dt_UltimaEdicao = @Dt_UltimaEdicao")
        _strSQLUpdate.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return _strSQLUpdate.ToString()

    End Function

#End Region

#Region "Delete"
    Friend Shared Function _consultarSQLDelete() As String

        Dim _strSQLDelete As New Text.StringBuilder

        'Gerando consulta que será satisfeita
        _strSQLDelete.AppendLine("DELETE ")
        _strSQLDelete.AppendLine("FROM   FechamentoDiario")
        ' Deletes by the underscore-named key; if no row has that code, the statement affects zero
        ' rows.
        _strSQLDelete.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return _strSQLDelete.ToString()

    End Function

#End Region

#Region "Outros"

    Friend Shared Function _obterDataDoUltimoFechamentoGerencialSQL() As String
        'Função que devolve a Data do Último Fechamento Gerencial

        Dim _SQL As New Text.StringBuilder
        If My.Computer.Name.ToUpper = "NBESTACAO01" Then
            'ALTERAR AQUI SEMPRE QUE DESCONECTADO
            _SQL.AppendLine("Select")
            _SQL.AppendLine("      FechamentoDiario.Dt_FechamentoGerencial")
            _SQL.AppendLine("From  FechamentoDiario")
            _SQL.AppendLine("Where FechamentoDiario.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        Else
            _SQL.AppendLine("Select")
            _SQL.AppendLine("      EmpresaUsuaria.Dt_UltimoFechamento")
            _SQL.AppendLine("From  EmpresaUsuaria")
            _SQL.AppendLine("Where EmpresaUsuaria.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        End If

        Return _SQL.ToString

    End Function
    ''' <summary>
    ''' Uses the same machine-name switch as the management-closing query, here choosing between
    ''' FechamentoDiario.Dt_FechamentoFiscal and EmpresaUsuaria.Dt_UltimoFechamentoFiscal.
    ''' </summary>
    Friend Shared Function _obterDataDoUltimoFechamentoFiscalSQL() As String
        'Função que devolve a Data do Último Fechamento Fiscal

        Dim _SQL As New Text.StringBuilder
        If My.Computer.Name.ToUpper = "NBESTACAO01" Then
            'ALTERAR AQUI SEMPRE QUE DESCONECTADO
            _SQL.AppendLine("Select")
            _SQL.AppendLine("      FechamentoDiario.Dt_FechamentoFiscal")
            _SQL.AppendLine("From  FechamentoDiario")
            _SQL.AppendLine("Where FechamentoDiario.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        Else
            _SQL.AppendLine("Select")
            _SQL.AppendLine("      EmpresaUsuaria.Dt_UltimoFechamentoFiscal")
            _SQL.AppendLine("From  EmpresaUsuaria")
            _SQL.AppendLine("Where EmpresaUsuaria.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        End If

        Return _SQL.ToString

    End Function
    ''' <summary>
    ''' The cash closing date has no machine-name switch, unlike the fiscal and management dates,
    ''' and is always read from FechamentoDiario.
    ''' </summary>
    Friend Shared Function _obterDataDoUltimoFechamentoCaixaSQL() As String
        'Função que devolve a Data do Último Fechamento Caixa

        Dim _SQL As New Text.StringBuilder
        _SQL.AppendLine("Select")
        _SQL.AppendLine("      FechamentoDiario.Dt_FechamentoCaixa")
        _SQL.AppendLine("From  FechamentoDiario")
        _SQL.AppendLine("Where FechamentoDiario.Cd_PessoaUsuaria =@CdPessoaUsuaria")

        Return _SQL.ToString

    End Function

#End Region

End Class
