''' <summary>
''' Builds SQL Server command texts for the RegraProgramaFidelidade table and returns them as
''' strings without running any of them, so the caller binds each @ placeholder and executes the
''' text. The select builders share one pattern: a fixed column list and joins, then optional
''' equality filters chained by a local flag, where an argument of zero adds no condition. The
''' listing and checksum selects read from the same joins, so their No_CheckSum values match for the
''' same row. Insert, update and delete address one rule by the pair Cd_PessoaUsuaria and
''' Cd_RegraProgramaFidelidade, while the sequencer batch hands out rule numbers.
''' </summary>
Friend Class RegraProgramaFidelidadeDALSQL


    ''' <summary>
    ''' Returns the number for a new rule and advances the sequence in one transaction. The SELECT,
    ''' which locks the counter's row, runs before the UPDATE, so the caller reads the value before
    ''' the increment. With No_Sequencial at 41, the batch yields 41 and leaves 42 for the next call.
    ''' Swapping the two statements would hand out the already-advanced number.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim ComandoSQL As New System.Text.StringBuilder
        ComandoSQL.AppendLine("BEGIN TRANSACTION")
        ComandoSQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        ' HOLDLOCK keeps the lock until COMMIT, and UPDLOCK makes a second caller's identical
        ' SELECT wait on it, so two concurrent calls cannot both read the same number before
        ' either increments it.
        ComandoSQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK)")
        ' The sequencer table holds one counter per Nm_Atributo, and this literal picks the
        ' counter for this table's rules; the UPDATE must repeat exactly the same literal or it
        ' would advance a different counter.
        ComandoSQL.AppendLine("WHERE   Nm_Atributo = 'Cd_RegraProgramaFidelidade'")

        ' If no counter row exists for this attribute, the SELECT returns no row and the UPDATE
        ' changes nothing, so the caller gets an empty result instead of a number.
        ComandoSQL.AppendLine("UPDATE SequenciadorGeral ")
        ComandoSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        ComandoSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_RegraProgramaFidelidade'")
        ComandoSQL.AppendLine("COMMIT TRANSACTION")

        ' The lines form a single batch, and the SELECT produces its only result set; the UPDATE
        ' returns just a row count.
        Return ComandoSQL.ToString
    End Function

    ''' <summary>
    ''' Lists rules filtered by any mix of the eight codes, joined with And. Each argument left at
    ''' its default of 0 adds no condition, so a call with no arguments returns every rule. Because
    ''' 0 is also the skip value, a filter on Ic_Ativo = 0 cannot be requested here: IcAtivo = 0
    ''' returns active and inactive rules alike.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCliente As Integer = 0,
                                               Optional ByVal CdClienteFidelidade As Integer = 0,
                                               Optional ByVal CdGrupoCliente As Integer = 0,
                                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal CdRegraProgramaFidelidade As Integer = 0,
                                               Optional ByVal CdTipoVenda As Integer = 0,
                                               Optional ByVal IcAtivo As Integer = 0,
                                               Optional ByVal NoPublicoAlvo As Integer = 0) As String
        Dim ComandoSQL As New System.Text.StringBuilder
        ComandoSQL.AppendLine("SELECT ")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_PessoaUsuaria,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_Cliente,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_ClienteFidelidade,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_GrupoCliente,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_RegraProgramaFidelidade,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_TipoVenda,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Ic_Ativo,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,")
        ' Ic_Ativo values other than 0 and 1 match neither WHEN, so Ds_Ativo comes back null for
        ' them.
        ComandoSQL.AppendLine("       Case RegraProgramaFidelidade.Ic_Ativo When 0 Then 'NÃO'")
        ComandoSQL.AppendLine("                                             When 1 Then 'SIM'")
        ComandoSQL.AppendLine("       End As Ds_Ativo,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Ic_Sincronizado,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.No_PublicoAlvo,")
        ComandoSQL.AppendLine("       Pessoa.Nm_Pessoa,")
        ComandoSQL.AppendLine("       TipoVenda.Ds_TipoVenda,")
        ComandoSQL.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        ' Audience codes outside 1 to 6 likewise give a null DS_PUBLICOALVO, while No_PublicoAlvo
        ' still carries the raw number.
        ComandoSQL.AppendLine("       CASE NO_PUBLICOALVO WHEN 1 THEN 'TODAS AS VENDAS' WHEN 2 THEN 'TIPOVENDA' WHEN 3 THEN 'GRUPO DE CLIENTES' WHEN 4 THEN 'CLIENTE' WHEN 5 THEN 'TIPOVENDA E GRUPO DE CLIENTES' WHEN 6 THEN 'TIPOVENDA E CLIENTE' END AS DS_PUBLICOALVO,")
        ' BINARY_CHECKSUM(*) covers every column of all four tables in FROM, so an edit to the
        ' rule itself or to its joined sale type, customer group or person row changes this value.
        ComandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ComandoSQL.AppendLine("FROM   RegraProgramaFidelidade")
        ' LEFT JOINs keep a rule whose code has no matching row, for example a rule with no sale
        ' type; the joined name or description column is then null rather than the rule being
        ' dropped.
        ComandoSQL.AppendLine("       LEFT JOIN TipoVenda  On TipoVenda.Cd_TipoVenda = RegraProgramaFidelidade.Cd_TipoVenda")
        ComandoSQL.AppendLine("       LEFT JOIN GrupoCliente  On GrupoCliente.Cd_GrupoCliente = RegraProgramaFidelidade.Cd_GrupoCliente")
        ' Pessoa is joined through Cd_ClienteFidelidade, not Cd_Cliente, so Nm_Pessoa names the
        ' loyalty client.
        ComandoSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa =  RegraProgramaFidelidade.Cd_ClienteFidelidade")

        ' A Boolean local starts as False, so the first filter that applies writes WHERE and each
        ' later one writes And. With CdCliente = 5 and CdTipoVenda = 3, the text ends in WHERE,
        ' the Cd_Cliente condition, And, then the Cd_TipoVenda condition.
        Dim WhereJaAdicionado As Boolean

        If CdCliente <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ' Filter placeholders have no underscore (@CdCliente), unlike the insert and update
            ' placeholders (@Cd_Cliente), so the caller must bind these names, and needs values
            ' only for the filters actually appended.
            ComandoSQL.AppendLine("RegraProgramaFidelidade.Cd_Cliente=@CdCliente")
        End If

        If CdClienteFidelidade <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ComandoSQL.AppendLine("RegraProgramaFidelidade.Cd_ClienteFidelidade=@CdClienteFidelidade")
        End If

        If CdGrupoCliente <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ComandoSQL.AppendLine("RegraProgramaFidelidade.Cd_GrupoCliente=@CdGrupoCliente")
        End If

        If CdPessoaUsuaria <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ComandoSQL.AppendLine("RegraProgramaFidelidade.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRegraProgramaFidelidade <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ComandoSQL.AppendLine("RegraProgramaFidelidade.Cd_RegraProgramaFidelidade=@CdRegraProgramaFidelidade")
        End If

        If CdTipoVenda <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ComandoSQL.AppendLine("RegraProgramaFidelidade.Cd_TipoVenda=@CdTipoVenda")
        End If

        If IcAtivo <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ComandoSQL.AppendLine("RegraProgramaFidelidade.Ic_Ativo=@IcAtivo")
        End If

        If NoPublicoAlvo <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ' Filters follow the parameter order, so the WHERE clause lists conditions in that
            ' fixed order no matter how the caller named its arguments.
            ComandoSQL.AppendLine("RegraProgramaFidelidade.No_PublicoAlvo=@NoPublicoAlvo")
        End If

        Return ComandoSQL.ToString
    End Function

    ''' <summary>
    ''' Fetches one rule by its key pair with the same columns, descriptions and checksum as the
    ''' listing select. With both arguments zero no WHERE is written and every rule comes back; with
    ''' one zero, only the other key filters. The arguments are ByRef but only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef CdRegraProgramaFidelidade As Integer) As String
        Dim ComandoSQL As New System.Text.StringBuilder
        ComandoSQL.AppendLine("SELECT ")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_PessoaUsuaria,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_Cliente,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_ClienteFidelidade,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_GrupoCliente,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_RegraProgramaFidelidade,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_TipoVenda,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Ic_Ativo,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,")
        ComandoSQL.AppendLine("       Case RegraProgramaFidelidade.Ic_Ativo When 0 Then 'NÃO'")
        ComandoSQL.AppendLine("                                             When 1 Then 'SIM'")
        ComandoSQL.AppendLine("       End As Ds_Ativo,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Ic_Sincronizado,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.No_PublicoAlvo,")
        ComandoSQL.AppendLine("       Pessoa.Nm_Pessoa,")
        ComandoSQL.AppendLine("       TipoVenda.Ds_TipoVenda,")
        ComandoSQL.AppendLine("       GrupoCliente.Nm_GrupoCliente,")
        ComandoSQL.AppendLine("       CASE NO_PUBLICOALVO WHEN 1 THEN 'TODAS AS VENDAS' WHEN 2 THEN 'TIPOVENDA' WHEN 3 THEN 'GRUPO DE CLIENTES' WHEN 4 THEN 'CLIENTE' WHEN 5 THEN 'TIPOVENDA E GRUPO DE CLIENTES' WHEN 6 THEN 'TIPOVENDA E CLIENTE' END AS DS_PUBLICOALVO,")
        ComandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ComandoSQL.AppendLine("FROM   RegraProgramaFidelidade")
        ComandoSQL.AppendLine("       LEFT JOIN TipoVenda  On TipoVenda.Cd_TipoVenda = RegraProgramaFidelidade.Cd_TipoVenda")
        ComandoSQL.AppendLine("       LEFT JOIN GrupoCliente  On GrupoCliente.Cd_GrupoCliente = RegraProgramaFidelidade.Cd_GrupoCliente")
        ComandoSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa =  RegraProgramaFidelidade.Cd_ClienteFidelidade")

        Dim WhereJaAdicionado As Boolean

        ' Same flag pattern as the listing: the first nonzero key writes WHERE, a second writes
        ' And.
        If CdPessoaUsuaria <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ComandoSQL.AppendLine("RegraProgramaFidelidade.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRegraProgramaFidelidade <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ComandoSQL.AppendLine("RegraProgramaFidelidade.Cd_RegraProgramaFidelidade=@CdRegraProgramaFidelidade")
        End If

        Return ComandoSQL.ToString
    End Function

    ''' <summary>
    ''' Reads only the rule's own columns, with no joins, descriptions or checksum, so a returned
    ''' row just shows that a rule with the given keys exists. Zero arguments drop their conditions
    ''' here too, so both zero matches any rule at all.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdRegraProgramaFidelidade As Integer) As String
        Dim ComandoSQL As New System.Text.StringBuilder
        ComandoSQL.AppendLine("SELECT ")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_PessoaUsuaria,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_Cliente,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_ClienteFidelidade,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_GrupoCliente,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_RegraProgramaFidelidade,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Cd_TipoVenda,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Ic_Ativo,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Ic_Sincronizado,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.No_PublicoAlvo,")
        ComandoSQL.AppendLine("       RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade")
        ' No join is needed because nothing outside the rule table is selected.
        ComandoSQL.AppendLine("FROM   RegraProgramaFidelidade")

        Dim WhereJaAdicionado As Boolean

        If CdPessoaUsuaria <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ComandoSQL.AppendLine("RegraProgramaFidelidade.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRegraProgramaFidelidade <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ComandoSQL.AppendLine("RegraProgramaFidelidade.Cd_RegraProgramaFidelidade=@CdRegraProgramaFidelidade")
        End If

        Return ComandoSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum for the key pair. Its FROM clause and joins copy the listing and
    ''' single-row selects, so for the same rule it yields the value those queries report as
    ''' No_CheckSum; changing the joins in one place without the others makes the values stop
    ''' matching.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                     ByRef CdRegraProgramaFidelidade As Integer) As String
        Dim ComandoSQL As New System.Text.StringBuilder

        ComandoSQL.AppendLine("SELECT ")
        ComandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ComandoSQL.AppendLine("FROM   RegraProgramaFidelidade")
        ComandoSQL.AppendLine("       LEFT JOIN TipoVenda  On TipoVenda.Cd_TipoVenda = RegraProgramaFidelidade.Cd_TipoVenda")
        ComandoSQL.AppendLine("       LEFT JOIN GrupoCliente  On GrupoCliente.Cd_GrupoCliente = RegraProgramaFidelidade.Cd_GrupoCliente")
        ComandoSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa =  RegraProgramaFidelidade.Cd_ClienteFidelidade")

        Dim WhereJaAdicionado As Boolean

        ' With both keys zero the query returns one checksum per rule rather than a single value.
        If CdPessoaUsuaria <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ComandoSQL.AppendLine("RegraProgramaFidelidade.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRegraProgramaFidelidade <> 0 Then
            If WhereJaAdicionado = False Then
                ComandoSQL.AppendLine("WHERE    ")
                WhereJaAdicionado = True
            Else
                ComandoSQL.AppendLine("         And ")
            End If

            ComandoSQL.AppendLine("RegraProgramaFidelidade.Cd_RegraProgramaFidelidade=@CdRegraProgramaFidelidade")
        End If

        Return ComandoSQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim ComandoSQL As New System.Text.StringBuilder
        ComandoSQL.AppendLine("INSERT INTO RegraProgramaFidelidade")
        ComandoSQL.AppendLine("           (Cd_Cliente")
        ComandoSQL.AppendLine("           ,Cd_ClienteFidelidade")
        ComandoSQL.AppendLine("           ,Cd_GrupoCliente")
        ComandoSQL.AppendLine("           ,Cd_PessoaUsuaria")
        ComandoSQL.AppendLine("           ,Cd_RegraProgramaFidelidade")
        ComandoSQL.AppendLine("           ,Cd_TipoVenda")
        ComandoSQL.AppendLine("           ,Ic_Ativo")
        ComandoSQL.AppendLine("           ,Ic_Sincronizado")
        ComandoSQL.AppendLine("           ,No_PublicoAlvo")
        ComandoSQL.AppendLine("           ,Qt_CasaDecimaisParaPontosFidelidade)")
        ComandoSQL.AppendLine("VALUES")
        ' VALUES placeholders follow the column list one for one, so adding a column means adding
        ' it in both lists at the same position.
        ComandoSQL.AppendLine("           (@Cd_Cliente")
        ComandoSQL.AppendLine("           ,@Cd_ClienteFidelidade")
        ComandoSQL.AppendLine("           ,@Cd_GrupoCliente")
        ComandoSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        ComandoSQL.AppendLine("           ,@Cd_RegraProgramaFidelidade")
        ComandoSQL.AppendLine("           ,@Cd_TipoVenda")
        ComandoSQL.AppendLine("           ,@Ic_Ativo")
        ComandoSQL.AppendLine("           ,@Ic_Sincronizado")
        ComandoSQL.AppendLine("           ,@No_PublicoAlvo")
        ComandoSQL.AppendLine("           ,@Qt_CasaDecimaisParaPontosFidelidade)")

        Return ComandoSQL.ToString
    End Function

    ''' <summary>
    ''' Overwrites every non-key column at once, so the caller must bind all of them, not only the
    ''' ones that changed. The key pair appears only in WHERE, so an update cannot move a rule to
    ''' another key; a key pair with no row updates zero rows without an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim ComandoSQL As New System.Text.StringBuilder
        ComandoSQL.AppendLine("Update RegraProgramaFidelidade")
        ComandoSQL.AppendLine("SET    Cd_Cliente = @Cd_Cliente")
        ComandoSQL.AppendLine("      ,Cd_ClienteFidelidade = @Cd_ClienteFidelidade")
        ComandoSQL.AppendLine("      ,Cd_GrupoCliente = @Cd_GrupoCliente")
        ComandoSQL.AppendLine("      ,Cd_TipoVenda = @Cd_TipoVenda")
        ComandoSQL.AppendLine("      ,Ic_Ativo = @Ic_Ativo")
        ComandoSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        ComandoSQL.AppendLine("      ,No_PublicoAlvo = @No_PublicoAlvo")
        ComandoSQL.AppendLine("      ,Qt_CasaDecimaisParaPontosFidelidade = @Qt_CasaDecimaisParaPontosFidelidade")
        ' Both parts of the key are required, because the pair, not Cd_RegraProgramaFidelidade
        ' alone, is what identifies a row in every statement here.
        ComandoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ComandoSQL.AppendLine("       And Cd_RegraProgramaFidelidade = @Cd_RegraProgramaFidelidade")

        Return ComandoSQL.ToString
    End Function

    ''' <summary>
    ''' Removes one rule by the same key pair the update uses; a pair with no row deletes nothing
    ''' and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim ComandoSQL As New System.Text.StringBuilder
        ComandoSQL.AppendLine("DELETE ")
        ComandoSQL.AppendLine("FROM   RegraProgramaFidelidade")
        ComandoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ComandoSQL.AppendLine("       And Cd_RegraProgramaFidelidade = @Cd_RegraProgramaFidelidade")

        Return ComandoSQL.ToString
    End Function

End Class
