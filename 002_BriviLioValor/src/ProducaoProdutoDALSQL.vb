Friend Class ProducaoProdutoDALSQL


    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _sql As New System.Text.StringBuilder

        ' The key is the current sequence followed by the database number padded to two digits.
        ' For example, sequence 57 with No_BD 3 gives "57" + "0" + "3" = 5703. A No_BD of three or
        ' more digits gives Replicate a negative count, which yields NULL, and the joined number
        ' must fit in a 32-bit integer. The cross join assumes Parametro holds one row, since each
        ' further row returns another key.
        ' The sequence row stays locked from the select until the commit, so each caller reads its
        ' own value.
        _sql.AppendLine("BEGIN TRANSACTION")
        ' The select reads the stored value before the update adds one, so the key drawn is built
        ' from the number as it stood. If no SequenciadorGeral row has this Nm_Atributo, no row
        ' comes back and the update changes nothing.
        _sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) +  Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        _sql.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        _sql.AppendLine("WHERE  Nm_Atributo = 'Cd_ProducaoProduto'")
        _sql.AppendLine("UPDATE SequenciadorGeral ")
        _sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _sql.AppendLine("WHERE  Nm_Atributo = 'Cd_ProducaoProduto'")
        _sql.AppendLine("COMMIT TRANSACTION")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Arguments left at zero add no filter, so all-zero arguments return every joined row. A
    ''' column also can't be filtered for the value 0 itself: IcSincronizado = 0 never restricts
    ''' Ic_Sincronizado.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProducaoProduto As Integer = 0, Optional ByVal IcSincronizado As Integer = 0) As String

        Dim _sql As New System.Text.StringBuilder
        ' temWhere starts False, so the first nonzero argument opens the WHERE clause and each
        ' later one adds And. For example, with only CdFuncionario 5 and IcSincronizado 1, the
        ' text ends with WHERE Cd_Funcionario=@CdFuncionario And Ic_Sincronizado=@IcSincronizado.
        Dim temWhere As Boolean

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ProducaoProduto.Cd_Caixa,")
        _sql.AppendLine("       ProducaoProduto.Cd_Funcionario,")
        _sql.AppendLine("       ProducaoProduto.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ProducaoProduto.Cd_ProducaoProduto,")
        _sql.AppendLine("       ProducaoProduto.Dt_ProducaoProduto,")
        _sql.AppendLine("       ProducaoProduto.Ic_Sincronizado,")
        _sql.AppendLine("       Pessoa.Nm_Pessoa,")
        ' BINARY_CHECKSUM(*) covers every column of all the joined tables, so a change in the
        ' Funcionario, Pessoa or Caixa row also changes No_CheckSum, not only a change in
        ' ProducaoProduto.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ProducaoProduto")
        _sql.AppendLine("       LEFT JOIN Funcionario  On Funcionario.Cd_Funcionario  = ProducaoProduto.Cd_Funcionario")
        ' This inner join follows the left join, so a production row whose Cd_Funcionario has no
        ' Pessoa row with the same Cd_Pessoa is left out of the result.
        _sql.AppendLine("       INNER JOIN Pessoa   On Pessoa.Cd_Pessoa  = Funcionario.Cd_Funcionario")
        _sql.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_Caixa = ProducaoProduto.Cd_Caixa")

        If CdCaixa <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            ' Each parameter appears only when its clause is added, so the caller must bind
            ' @CdCaixa exactly when CdCaixa is nonzero, and likewise for the other filters.
            _sql.AppendLine("ProducaoProduto.Cd_Caixa=@CdCaixa")
        End If

        If CdFuncionario <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProducaoProduto.Cd_Funcionario=@CdFuncionario")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProducaoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProducaoProduto <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProducaoProduto.Cd_ProducaoProduto=@CdProducaoProduto")
        End If

        If IcSincronizado <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProducaoProduto.Ic_Sincronizado=@IcSincronizado")
        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Uses the same columns, joins and checksum as _consultarSQLSelect, but filters only by the
    ''' key pair. The ByRef arguments are only read, never assigned. With both arguments zero there
    ''' is no WHERE clause and every joined row is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer) As String

        Dim _sql As New System.Text.StringBuilder
        Dim temWhere As Boolean

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ProducaoProduto.Cd_Caixa,")
        _sql.AppendLine("       ProducaoProduto.Cd_Funcionario,")
        _sql.AppendLine("       ProducaoProduto.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ProducaoProduto.Cd_ProducaoProduto,")
        _sql.AppendLine("       ProducaoProduto.Dt_ProducaoProduto,")
        _sql.AppendLine("       ProducaoProduto.Ic_Sincronizado,")
        _sql.AppendLine("       Pessoa.Nm_Pessoa,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ProducaoProduto")
        _sql.AppendLine("       LEFT JOIN Funcionario  On Funcionario.Cd_Funcionario  = ProducaoProduto.Cd_Funcionario")
        _sql.AppendLine("       INNER JOIN Pessoa   On Pessoa.Cd_Pessoa  = Funcionario.Cd_Funcionario")
        _sql.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_Caixa = ProducaoProduto.Cd_Caixa")

        If CdPessoaUsuaria <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProducaoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProducaoProduto <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProducaoProduto.Cd_ProducaoProduto=@CdProducaoProduto")
        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Reads the ProducaoProduto columns alone, with no joins and no checksum. A row is therefore
    ''' found even when the Pessoa join would drop it from _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer) As String

        Dim _sql As New System.Text.StringBuilder
        Dim temWhere As Boolean

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ProducaoProduto.Cd_Caixa,")
        _sql.AppendLine("       ProducaoProduto.Cd_Funcionario,")
        _sql.AppendLine("       ProducaoProduto.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ProducaoProduto.Cd_ProducaoProduto,")
        _sql.AppendLine("       ProducaoProduto.Dt_ProducaoProduto,")
        _sql.AppendLine("       ProducaoProduto.Ic_Sincronizado")
        _sql.AppendLine("FROM   ProducaoProduto")

        If CdPessoaUsuaria <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProducaoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProducaoProduto <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProducaoProduto.Cd_ProducaoProduto=@CdProducaoProduto")
        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Uses the same FROM and joins as _obterSQLSelect, so for an unchanged row both return the
    ''' same No_CheckSum. Comparing the two shows whether the row or its joined rows changed.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer) As String

        Dim _sql As New System.Text.StringBuilder
        Dim temWhere As Boolean

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ProducaoProduto")
        _sql.AppendLine("       LEFT JOIN Funcionario  On Funcionario.Cd_Funcionario  = ProducaoProduto.Cd_Funcionario")
        _sql.AppendLine("       INNER JOIN Pessoa   On Pessoa.Cd_Pessoa  = Funcionario.Cd_Funcionario")
        _sql.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_Caixa = ProducaoProduto.Cd_Caixa")

        If CdPessoaUsuaria <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProducaoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProducaoProduto <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProducaoProduto.Cd_ProducaoProduto=@CdProducaoProduto")
        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Cd_ProducaoProduto is a parameter here and is not generated by the statement, so the caller
    ''' must supply a key, such as one drawn by _consultarSQLSelectIdentificador.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("INSERT INTO ProducaoProduto")
        _sql.AppendLine("           (Cd_Caixa")
        _sql.AppendLine("           ,Cd_Funcionario")
        _sql.AppendLine("           ,Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_ProducaoProduto")
        _sql.AppendLine("           ,Dt_ProducaoProduto")
        _sql.AppendLine("           ,Ic_Sincronizado)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_Caixa")
        _sql.AppendLine("           ,@Cd_Funcionario")
        _sql.AppendLine("           ,@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Cd_ProducaoProduto")
        _sql.AppendLine("           ,@Dt_ProducaoProduto")
        _sql.AppendLine("           ,@Ic_Sincronizado)")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' The key pair appears only in WHERE, so this statement can't change a row's Cd_PessoaUsuaria
    ''' or Cd_ProducaoProduto. If the pair matches no row, nothing is updated.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("Update ProducaoProduto")
        _sql.AppendLine("SET    Cd_Caixa = @Cd_Caixa")
        _sql.AppendLine("      ,Cd_Funcionario = @Cd_Funcionario")
        _sql.AppendLine("      ,Dt_ProducaoProduto = @Dt_ProducaoProduto")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_ProducaoProduto = @Cd_ProducaoProduto")

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim _sql As New System.Text.StringBuilder

        ' Deletes by the same key pair as the update; when no row matches, the statement removes
        ' nothing.
        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   ProducaoProduto")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And Cd_ProducaoProduto = @Cd_ProducaoProduto")

        Return _sql.ToString

    End Function

End Class
