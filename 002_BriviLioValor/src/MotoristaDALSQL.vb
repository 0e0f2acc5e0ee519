Friend Class MotoristaDALSQL

#Region "Consultar"

    ''' <summary>
    ''' Returns a batch that runs a read of the 'Cd_Pessoa' counter and then an increment of it,
    ''' both inside one transaction. UPDLOCK with HOLDLOCK keeps the counter row locked from the
    ''' SELECT until COMMIT, so a second caller running the same batch waits and then reads the
    ''' incremented value instead of the same one. The result set comes from the SELECT before the
    ''' UPDATE runs, so the caller gets the current value and the stored counter moves one ahead.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        'Este SQL Retorna em No_Sequencial o inteiro de Pessoa correspondente ao motorista.
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("BEGIN TRANSACTION")
        ' The number is built as text, not by arithmetic: the counter digits are followed by the
        ' digits of Parametro.No_BD, and the whole string is converted back to integer. For
        ' example, counter 57 and No_BD 3 give "573", that is 573, and the next call gives 583. If
        ' the joined digits go beyond the integer range, the Convert raises an error.
        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")

        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        SQL.AppendLine("COMMIT TRANSACTION")

        Return SQL.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoa As Int32 = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmPessoa As String = "") As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Motorista.Cd_Pessoa,")
        SQL.AppendLine("       Motorista.Ic_Sincronizado,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa,")
        SQL.AppendLine("       Pessoa.Cd_Pessoa,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa,")
        SQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        SQL.AppendLine("       Pessoa.Cd_Ep,")
        SQL.AppendLine("       Pessoa.Cd_IEstRg,")
        SQL.AppendLine("       Pessoa.Cd_Telefone,")
        SQL.AppendLine("       Pessoa.No_TipoPessoa,")
        SQL.AppendLine("       Pessoa.Dt_FundNasc,")
        SQL.AppendLine("       Pessoa.Nm_Filiacao,")
        SQL.AppendLine("       Pessoa.No_Imovel,")
        SQL.AppendLine("       Pessoa.Cd_Bairro,")
        SQL.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        SQL.AppendLine("       Pessoa.Cd_UF,")
        SQL.AppendLine("       Pessoa.Cd_Cidade,")
        SQL.AppendLine("       Pessoa.Dt_Inclusao,")
        SQL.AppendLine("       Pessoa.Nm_Logradouro,")
        SQL.AppendLine("       Pessoa.Ds_Complemento,")
        SQL.AppendLine("       Pessoa.Nm_Filiacao,")
        SQL.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        SQL.AppendLine("       UF.Ds_SiglaUF,")
        SQL.AppendLine("       Cidade.Nm_Cidade,")
        SQL.AppendLine("       Pessoa.Nm_Logradouro,")
        SQL.AppendLine("       Bairro.Nm_Bairro,")
        ' BINARY_CHECKSUM(*) is computed over every column of the tables in the FROM clause, not
        ' only the columns listed above, so its value depends on the exact joins that follow.
        ' _obterNoCheckSumSQLSelect repeats these joins, which makes its checksum for the same row
        ' equal to this one.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Motorista")
        ' The INNER JOIN drops any Motorista without a Pessoa row. The lookups are LEFT JOINs, so
        ' a Pessoa whose UF, Cidade or Bairro code is missing or unmatched is still returned, with
        ' null names.
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Motorista.Cd_Pessoa")
        SQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        SQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        SQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")

        ' Records whether WHERE has been written yet, so the first supplied filter opens the
        ' clause and later filters are joined with And.
        Dim VerificarWhere As Boolean

        ' For an Int32, comparing with Nothing is comparing with 0. A CdPessoa of 0 therefore
        ' means "no filter", and key 0 can never be searched for.
        If Not CdPessoa = Nothing Then
            If VerificarWhere = False Then
                SQL.AppendLine("WHERE    ")
                VerificarWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Motorista.Cd_Pessoa=@CdPessoa")
        End If

        ' In Visual Basic a Nothing string compares equal to String.Empty, so both skip this
        ' filter. Append instead of AppendLine keeps WHERE and the condition on one line, and the
        ' resulting SQL means the same either way.
        If Not CdCgcCpf = String.Empty Then
            If VerificarWhere = False Then
                SQL.Append("WHERE    ")
                VerificarWhere = True
            Else
                SQL.Append("          And ")
            End If
            SQL.AppendLine("Pessoa.Cd_CgcCpf=@CdCgcCpf")
        End If

        If Not NmPessoa = String.Empty Then
            If VerificarWhere = False Then
                SQL.AppendLine("WHERE    ")
                VerificarWhere = True
            Else
                SQL.AppendLine("        And  ")
            End If
            ' LIKE uses the value exactly as bound, so wildcards such as % must be inside
            ' @NmPessoa. Without them the whole name has to match the pattern.
            SQL.AppendLine("Pessoa.Nm_Pessoa LIKE @NmPessoa")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Uses the same columns and joins as _consultarSQLSelect but filters by key only. CdPessoa is
    ''' read and never assigned, and a value of 0 returns every Motorista that has a Pessoa row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoa As Int32) As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Motorista.Cd_Pessoa,")
        SQL.AppendLine("       Motorista.Ic_Sincronizado,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa,")
        SQL.AppendLine("       Pessoa.Cd_Pessoa,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa,")
        SQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        SQL.AppendLine("       Pessoa.Cd_Ep,")
        SQL.AppendLine("       Pessoa.Cd_IEstRg,")
        SQL.AppendLine("       Pessoa.Cd_Telefone,")
        SQL.AppendLine("       Pessoa.No_TipoPessoa,")
        SQL.AppendLine("       Pessoa.Dt_FundNasc,")
        SQL.AppendLine("       Pessoa.Nm_Filiacao,")
        SQL.AppendLine("       Pessoa.No_Imovel,")
        SQL.AppendLine("       Pessoa.Cd_Bairro,")
        SQL.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        SQL.AppendLine("       Pessoa.Cd_UF,")
        SQL.AppendLine("       Pessoa.Cd_Cidade,")
        SQL.AppendLine("       Pessoa.Dt_Inclusao,")
        SQL.AppendLine("       Pessoa.Nm_Logradouro,")
        SQL.AppendLine("       Pessoa.Ds_Complemento,")
        SQL.AppendLine("       Pessoa.Nm_Filiacao,")
        SQL.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        SQL.AppendLine("       UF.Ds_SiglaUF,")
        SQL.AppendLine("       Cidade.Nm_Cidade,")
        SQL.AppendLine("       Pessoa.Nm_Logradouro,")
        SQL.AppendLine("       Bairro.Nm_Bairro,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Motorista")
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Motorista.Cd_Pessoa")
        SQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        SQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        SQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")

        Dim VerificarWhere As Boolean

        If Not CdPessoa = Nothing Then
            If VerificarWhere = False Then
                SQL.AppendLine("WHERE    ")
                VerificarWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Motorista.Cd_Pessoa=@CdPessoa")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Reads only Motorista, with no joins, so a Motorista is found even when its Pessoa row is
    ''' absent. With CdPessoa 0 no WHERE is added and every Motorista row comes back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoa As Int32) As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Motorista.Cd_Pessoa,")
        SQL.AppendLine("       Motorista.Ic_Sincronizado")
        SQL.AppendLine("FROM   Motorista")

        Dim VerificarWhere As Boolean

        If Not CdPessoa = Nothing Then
            If VerificarWhere = False Then
                SQL.AppendLine("WHERE    ")
                VerificarWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Motorista.Cd_Pessoa=@CdPessoa")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Returns only the checksum, over the same FROM and joins as _obterSQLSelect, so a No_CheckSum
    ''' kept from that query can be compared with a fresh one for the same key. Different data can
    ''' give the same checksum, so equal values do not prove the joined row is unchanged.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoa As Int32) As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Motorista")
        SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Motorista.Cd_Pessoa")
        SQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        SQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        SQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")

        Dim VerificarWhere As Boolean

        If Not CdPessoa = Nothing Then
            If VerificarWhere = False Then
                SQL.AppendLine("WHERE    ")
                VerificarWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Motorista.Cd_Pessoa=@CdPessoa")
        End If

        Return SQL.ToString()
    End Function

#End Region

#Region "Manutenção da Tabela Motorista"

#Region "Incluir"

    ''' <summary>
    ''' Adds a Motorista row for a key the caller supplies; the statement does not generate one. The
    ''' joined read queries show the new row only once a Pessoa row with the same key exists.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("INSERT INTO Motorista")
        SQL.AppendLine("           (Cd_Pessoa")
        SQL.AppendLine("           ,Ic_Sincronizado)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Pessoa")
        SQL.AppendLine("           ,@Ic_Sincronizado)")

        Return SQL.ToString()

    End Function

#End Region

#Region "Alterar"

    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("Update Motorista")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return SQL.ToString()
    End Function

#End Region

#Region "Deletar"

    ''' <summary>
    ''' Removes only the Motorista row. The Pessoa row with the same key remains until
    ''' _consultarPessoaSQLDelete is run for it.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Motorista")
        SQL.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return SQL.ToString()
    End Function

#End Region

#End Region

#Region "Consultas Customizadas"

    Friend Shared Function _obterMotoristaPeloCdCgcCpfSQL(ByVal CdCgcCpf As String) As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Motorista.Cd_Pessoa,")
        SQL.AppendLine("       Motorista.Ic_Sincronizado,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa,")
        SQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        SQL.AppendLine("       Pessoa.Cd_Ep,")
        SQL.AppendLine("       Pessoa.Cd_IEstRg,")
        SQL.AppendLine("       Pessoa.Cd_Telefone,")
        SQL.AppendLine("       Pessoa.No_TipoPessoa,")
        SQL.AppendLine("       Pessoa.Dt_FundNasc,")
        SQL.AppendLine("       Pessoa.Nm_Filiacao,")
        SQL.AppendLine("       Pessoa.No_Imovel,")
        SQL.AppendLine("       Pessoa.Cd_Bairro,")
        SQL.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        SQL.AppendLine("       Pessoa.Cd_UF,")
        SQL.AppendLine("       Pessoa.Cd_Cidade,")
        SQL.AppendLine("       Pessoa.Dt_Inclusao,")
        SQL.AppendLine("       Pessoa.Nm_Logradouro,")
        SQL.AppendLine("       Pessoa.Ds_Complemento,")
        SQL.AppendLine("       Pessoa.Nm_Filiacao,")
        SQL.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        SQL.AppendLine("       UF.Ds_SiglaUF,")
        SQL.AppendLine("       Cidade.Nm_Cidade,")
        SQL.AppendLine("       Pessoa.Nm_Logradouro,")
        SQL.AppendLine("       Bairro.Nm_Bairro,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Motorista")
        SQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Motorista.Cd_Pessoa")
        SQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        SQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        SQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")

        Dim VerificarWhere As Boolean

        If Not CdCgcCpf = String.Empty Then
            If VerificarWhere = False Then
                SQL.Append("WHERE    ")
                VerificarWhere = True
            Else
                SQL.Append("          And ")
            End If
            SQL.AppendLine("Pessoa.Cd_CgcCpf=@CdCgcCpf")
        End If

        Return SQL.ToString()
    End Function

#End Region

#Region "Sincronização - Pessoa"

    ''' <summary>
    ''' Starts from Pessoa, so a Pessoa with no Motorista row is still returned. Its FROM also
    ''' includes TipoLogradouro and Motorista, so its No_CheckSum covers their columns too. That
    ''' makes it a different value from the checksum of the Motorista queries for the same key.
    ''' </summary>
    Friend Shared Function _obterPessoaSQL(ByRef CdPessoa As Int32) As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Pessoa.Cd_Pessoa,")
        SQL.AppendLine("       Pessoa.Cd_Bairro,")
        SQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        SQL.AppendLine("       Pessoa.Cd_Cidade,")
        SQL.AppendLine("       Pessoa.Cd_Ep,")
        SQL.AppendLine("       Pessoa.Cd_IEstRg,")
        SQL.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        SQL.AppendLine("       Pessoa.Cd_Telefone,")
        SQL.AppendLine("       Pessoa.Cd_UF,")
        SQL.AppendLine("       Pessoa.Ds_Complemento,")
        SQL.AppendLine("       Pessoa.Dt_FundNasc,")
        SQL.AppendLine("       Pessoa.Dt_Inclusao,")
        ' This is Pessoa's own Ic_Sincronizado. Motorista has a column with the same name, which
        ' this list does not select.
        SQL.AppendLine("       Pessoa.Ic_Sincronizado,")
        SQL.AppendLine("       Pessoa.Nm_Filiacao,")
        SQL.AppendLine("       Pessoa.Nm_Pessoa,")
        SQL.AppendLine("       Pessoa.No_Imovel,")
        SQL.AppendLine("       Pessoa.No_TipoPessoa,")
        SQL.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        SQL.AppendLine("       UF.Ds_SiglaUF,")
        SQL.AppendLine("       Cidade.Nm_Cidade,")
        SQL.AppendLine("       Pessoa.Nm_Logradouro,")
        SQL.AppendLine("       Bairro.Nm_Bairro,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Pessoa")
        SQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        SQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        SQL.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        SQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        SQL.AppendLine("       LEFT JOIN Motorista On Motorista.Cd_Pessoa = Pessoa.Cd_Pessoa")

        Dim VerificarWhere As Boolean

        ' As in the other key filters, a CdPessoa of 0 adds no WHERE, and every Pessoa row is
        ' returned.
        If Not CdPessoa = Nothing Then
            If VerificarWhere = False Then
                SQL.AppendLine("WHERE    ")
                VerificarWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Inserts a full Pessoa row with an explicit Cd_Pessoa, and all 19 listed parameters must be
    ''' bound. The statement generates no key. The batch from _consultarSQLSelectIdentificador
    ''' reserves numbers from the 'Cd_Pessoa' counter.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLInsert() As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("INSERT INTO Pessoa")
        SQL.AppendLine("           (Cd_Pessoa")
        SQL.AppendLine("           ,Cd_Bairro")
        SQL.AppendLine("           ,Cd_CgcCpf")
        SQL.AppendLine("           ,Cd_Cidade")
        SQL.AppendLine("           ,Cd_Ep")
        SQL.AppendLine("           ,Cd_IEstRg")
        SQL.AppendLine("           ,Cd_TipoLogradouro")
        SQL.AppendLine("           ,Cd_Telefone")
        SQL.AppendLine("           ,Cd_UF")
        SQL.AppendLine("           ,Ds_Complemento")
        SQL.AppendLine("           ,Dt_FundNasc")
        SQL.AppendLine("           ,Dt_Inclusao")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_Filiacao")
        SQL.AppendLine("           ,Nm_Pessoa")
        SQL.AppendLine("           ,No_Imovel")
        SQL.AppendLine("           ,No_TipoPessoa")
        SQL.AppendLine("           ,Nm_Logradouro")
        SQL.AppendLine("           ,Ds_PontoDeReferencia)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Pessoa")
        SQL.AppendLine("           ,@Cd_Bairro")
        SQL.AppendLine("           ,@Cd_CgcCpf")
        SQL.AppendLine("           ,@Cd_Cidade")
        SQL.AppendLine("           ,@Cd_Ep")
        SQL.AppendLine("           ,@Cd_IEstRg")
        SQL.AppendLine("           ,@Cd_TipoLogradouro")
        SQL.AppendLine("           ,@Cd_Telefone")
        SQL.AppendLine("           ,@Cd_UF")
        SQL.AppendLine("           ,@Ds_Complemento")
        SQL.AppendLine("           ,@Dt_FundNasc")
        SQL.AppendLine("           ,@Dt_Inclusao")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_Filiacao")
        SQL.AppendLine("           ,@Nm_Pessoa")
        SQL.AppendLine("           ,@No_Imovel")
        SQL.AppendLine("           ,@No_TipoPessoa")
        SQL.AppendLine("           ,@Nm_Logradouro")
        SQL.AppendLine("           ,@Ds_PontoDeReferencia)")


        Return SQL.ToString()

    End Function

    Friend Shared Function _consultarPessoaSQLUpdate() As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("Update Pessoa")
        SQL.AppendLine("SET    Cd_Bairro = @Cd_Bairro")
        SQL.AppendLine("      ,Cd_CgcCpf = @Cd_CgcCpf")
        SQL.AppendLine("      ,Cd_Cidade = @Cd_Cidade")
        SQL.AppendLine("      ,Cd_Ep = @Cd_Ep")
        SQL.AppendLine("      ,Cd_IEstRg = @Cd_IEstRg")
        SQL.AppendLine("      ,Cd_TipoLogradouro = @Cd_TipoLogradouro")
        SQL.AppendLine("      ,Cd_Telefone = @Cd_Telefone")
        SQL.AppendLine("      ,Cd_UF = @Cd_UF")
        SQL.AppendLine("      ,Ds_Complemento = @Ds_Complemento")
        SQL.AppendLine("      ,Dt_FundNasc = @Dt_FundNasc")
        SQL.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_Filiacao = @Nm_Filiacao")
        SQL.AppendLine("      ,Nm_Pessoa = @Nm_Pessoa")
        SQL.AppendLine("      ,No_Imovel = @No_Imovel")
        SQL.AppendLine("      ,No_TipoPessoa = @No_TipoPessoa")
        SQL.AppendLine("      ,Nm_Logradouro =@Nm_Logradouro")
        SQL.AppendLine("      ,Ds_PontoDeReferencia =@Ds_PontoDeReferencia")
        SQL.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return SQL.ToString()
    End Function

    Friend Shared Function _consultarPessoaSQLDelete() As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Pessoa")
        SQL.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Checks only the Pessoa table, returning just the key column, so a row comes back whether or
    ''' not a Motorista exists for it. A CdPessoa of 0 returns every Pessoa key.
    ''' </summary>
    Friend Shared Function _existePessoaSQLSelect(ByRef CdPessoa As Int32) As String
        Dim SQL As Text.StringBuilder = New Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Pessoa.Cd_Pessoa")
        SQL.AppendLine("FROM   Pessoa")

        Dim VerificarWhere As Boolean

        If Not CdPessoa = Nothing Then
            If VerificarWhere = False Then
                SQL.AppendLine("WHERE    ")
                VerificarWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return SQL.ToString()
    End Function

#End Region

End Class
