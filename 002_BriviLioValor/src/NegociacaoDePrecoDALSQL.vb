' Builds, as plain strings, the SQL Server statements for the NegociacaoDePreco table, where a row
' is picked out by Cd_NegociacaoDePreco together with Cd_PessoaUsuaria. They cover a batch that
' hands out a new Cd_NegociacaoDePreco, filtered reads joined to GrupoCliente, TipoVenda and
' Pessoa for display names, a checksum read, and insert, update and delete. Each method is Shared,
' keeps no state, appends lines to a fresh StringBuilder and returns the text for the caller to
' parameterise and execute. The read builders add a WHERE condition only for arguments that differ
' from their "no filter" value and use names like @CdCliente, while insert, update and delete use
' column-style names such as @Cd_Cliente.
Imports System.Text

Friend Class NegociacaoDePrecoDALSQL

    #Region "Variáveis"

    #End Region

    #Region "Inserir"

    ''' <summary>
    ''' Returns a two-statement batch. The SELECT reads the counter stored under
    ''' Cd_NegociacaoDePreco before the UPDATE increments it, so the id is built from the
    ''' pre-increment value and the next run gets the following number.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim loStringSQL As New StringBuilder()
        ' The id is the counter followed by Parametro.No_BD left-padded with zeros to two digits.
        ' Counter 57 with No_BD 3 gives '57' + '0' + '3' = 5703, and No_BD 12 gives 5712. The text
        ' is then converted to integer, so counter 21474837 with No_BD 48 gives 2147483748, which
        ' is outside the integer range, and the conversion fails.
        loStringSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) +  Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")

        ' The comma join pairs the counter row with every Parametro row, so one id comes back per
        ' Parametro row. A No_BD of three or more digits makes the Replicate count negative, which
        ' yields NULL and so a NULL id.
        loStringSQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")

        loStringSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_NegociacaoDePreco'")

        ' Runs in the same batch after the SELECT and advances only the counter row for
        ' Cd_NegociacaoDePreco.
        loStringSQL.AppendLine("UPDATE SequenciadorGeral ")
        loStringSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")

        loStringSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_NegociacaoDePreco'")

        Return loStringSQL.ToString
    End Function

    #End Region

    #Region "Consultar"

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCliente As Integer = 0,
                                               Optional ByVal CdGrupoCliente As Integer = 0,
                                               Optional ByVal CdNegociacaoDePreco As Integer = 0,
                                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal CdTipoVenda As Integer = 0,
                                               Optional ByVal IcAtivo As Integer = -1,
                                               Optional ByVal NoPublicoAlvo As Integer = 0) As String
        Dim loStringSQL As New StringBuilder()

        loStringSQL.AppendLine("SELECT ")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_Cliente,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_GrupoCliente,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_NegociacaoDePreco,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_PessoaUsuaria,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_TipoVenda,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Ic_Ativo,")

        ' The CASE has no ELSE, so any Ic_Ativo other than 0 or 1, NULL included, leaves Ds_Ativo
        ' NULL.
        loStringSQL.AppendLine("       Case NegociacaoDePreco.Ic_Ativo When 0 Then 'NÃO'")
        loStringSQL.AppendLine("                                       When 1 Then 'SIM'")
        loStringSQL.AppendLine("       End As Ds_Ativo,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Ic_Sincronizado,")

        loStringSQL.AppendLine("       NegociacaoDePreco.No_PublicoAlvo,")

        loStringSQL.AppendLine("       GrupoCliente.Nm_GrupoCliente,")

        loStringSQL.AppendLine("       TipoVenda.Ds_TipoVenda,")

        loStringSQL.AppendLine("       Pessoa.Nm_Pessoa,")

        ' Turns No_PublicoAlvo codes 1 to 6 into labels; any other value gives NULL.
        loStringSQL.AppendLine("       CASE NO_PUBLICOALVO WHEN 1 THEN 'TODAS AS VENDAS' WHEN 2 THEN 'TIPOVENDA' WHEN 3 THEN 'GRUPO DE CLIENTES' WHEN 4 THEN 'CLIENTE' WHEN 5 THEN 'TIPOVENDA E GRUPO DE CLIENTES' WHEN 6 THEN 'TIPOVENDA E CLIENTE' END AS DS_PUBLICOALVO,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Ic_AceitarProgramaFidelidadeAdministradora,")

        loStringSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loStringSQL.AppendLine("FROM   NegociacaoDePreco")
        ' LEFT JOINs keep negotiations that have no group, sale type or client, and the matching
        ' name columns are then NULL. TipoVenda is matched on both its code and Cd_PessoaUsuaria,
        ' and Pessoa supplies the client's name through Cd_Cliente.
        loStringSQL.AppendLine("       LEFT JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = NegociacaoDePreco.Cd_GrupoCliente")
        loStringSQL.AppendLine("       LEFT JOIN TipoVenda  On TipoVenda.Cd_TipoVenda  = NegociacaoDePreco.Cd_TipoVenda And TipoVenda.Cd_PessoaUsuaria = NegociacaoDePreco.Cd_PessoaUsuaria")
        loStringSQL.AppendLine("       LEFT JOIN Pessoa  On Pessoa.Cd_Pessoa = NegociacaoDePreco.Cd_Cliente")


        ' Filters are tested in parameter order, which is also the order of the conditions in the
        ' text.
        Dim lcWhere As Boolean

        If CdCliente <> 0 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.Cd_Cliente=@CdCliente")
        End If

        If CdGrupoCliente <> 0 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.Cd_GrupoCliente=@CdGrupoCliente")
        End If

        If CdNegociacaoDePreco <> 0 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.Cd_NegociacaoDePreco=@CdNegociacaoDePreco")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdTipoVenda <> 0 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.Cd_TipoVenda=@CdTipoVenda")
        End If

        ' Compared with -1 rather than 0, so an explicit 0 keeps only negotiations whose Ic_Ativo
        ' is 0.
        If IcAtivo <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.Ic_Ativo=@IcAtivo")
        End If

        If NoPublicoAlvo <> 0 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.No_PublicoAlvo=@NoPublicoAlvo")
        End If

        Return loStringSQL.ToString
    End Function

    ''' <summary>
    ''' Reads negotiations by their pair of keys, with the same columns and joins as
    ''' _consultarSQLSelect. A 0 for either key drops that condition, so 0 for Cd_NegociacaoDePreco
    ''' returns every negotiation of that Cd_PessoaUsuaria. The ByRef arguments are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim loStringSQL As New StringBuilder()

        loStringSQL.AppendLine("SELECT ")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_Cliente,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_GrupoCliente,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_NegociacaoDePreco,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_PessoaUsuaria,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_TipoVenda,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Ic_Ativo,")

        loStringSQL.AppendLine("       Case NegociacaoDePreco.Ic_Ativo When 0 Then 'NÃO'")
        loStringSQL.AppendLine("                                       When 1 Then 'SIM'")
        loStringSQL.AppendLine("       End As Ds_Ativo,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Ic_Sincronizado,")

        loStringSQL.AppendLine("       NegociacaoDePreco.No_PublicoAlvo,")

        loStringSQL.AppendLine("       GrupoCliente.Nm_GrupoCliente,")

        loStringSQL.AppendLine("       TipoVenda.Ds_TipoVenda,")

        loStringSQL.AppendLine("       Pessoa.Nm_Pessoa,")

        loStringSQL.AppendLine("       CASE NO_PUBLICOALVO WHEN 1 THEN 'TODAS AS VENDAS' WHEN 2 THEN 'TIPOVENDA' WHEN 3 THEN 'GRUPO DE CLIENTES' WHEN 4 THEN 'CLIENTE' WHEN 5 THEN 'TIPOVENDA E GRUPO DE CLIENTES' WHEN 6 THEN 'TIPOVENDA E CLIENTE' END AS DS_PUBLICOALVO,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Ic_AceitarProgramaFidelidadeAdministradora,")

        loStringSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loStringSQL.AppendLine("FROM   NegociacaoDePreco")
        loStringSQL.AppendLine("       LEFT JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = NegociacaoDePreco.Cd_GrupoCliente")
        loStringSQL.AppendLine("       LEFT JOIN TipoVenda  On TipoVenda.Cd_TipoVenda  = NegociacaoDePreco.Cd_TipoVenda And TipoVenda.Cd_PessoaUsuaria = NegociacaoDePreco.Cd_PessoaUsuaria")
        loStringSQL.AppendLine("       LEFT JOIN Pessoa  On Pessoa.Cd_Pessoa = NegociacaoDePreco.Cd_Cliente")

        Dim lcWhere As Boolean

        If CdNegociacaoDePreco <> 0 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.Cd_NegociacaoDePreco=@CdNegociacaoDePreco")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return loStringSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only NegociacaoDePreco's own columns, with no joins, Ds_ labels or checksum,
    ''' filtered by the same two keys and the same 0 rule.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim loStringSQL As New StringBuilder()

        loStringSQL.AppendLine("SELECT ")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_PessoaUsuaria,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_Cliente,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_GrupoCliente,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_NegociacaoDePreco,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Cd_TipoVenda,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Ic_Ativo,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Ic_Sincronizado,")

        loStringSQL.AppendLine("       NegociacaoDePreco.No_PublicoAlvo,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Ic_ExigirIdentificacaoDoClienteNoAbastecimento,")

        loStringSQL.AppendLine("       NegociacaoDePreco.Ic_AceitarProgramaFidelidadeAdministradora")

        loStringSQL.AppendLine("FROM   NegociacaoDePreco")

        Dim lcWhere As Boolean

        If CdNegociacaoDePreco <> 0 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.Cd_NegociacaoDePreco=@CdNegociacaoDePreco")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return loStringSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same FROM and LEFT JOINs as _consultarSQLSelect and _obterSQLSelect.
    ''' BINARY_CHECKSUM(*) is therefore taken over the same rows and columns, and its value can be
    ''' compared with the No_CheckSum those queries returned earlier.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer) As String
        Dim loStringSQL As New StringBuilder()

        loStringSQL.AppendLine("SELECT ")

        loStringSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loStringSQL.AppendLine("FROM   NegociacaoDePreco")
        loStringSQL.AppendLine("       LEFT JOIN GrupoCliente On GrupoCliente.Cd_GrupoCliente = NegociacaoDePreco.Cd_GrupoCliente")
        loStringSQL.AppendLine("       LEFT JOIN TipoVenda  On TipoVenda.Cd_TipoVenda  = NegociacaoDePreco.Cd_TipoVenda And TipoVenda.Cd_PessoaUsuaria = NegociacaoDePreco.Cd_PessoaUsuaria")
        loStringSQL.AppendLine("       LEFT JOIN Pessoa  On Pessoa.Cd_Pessoa = NegociacaoDePreco.Cd_Cliente")

        Dim lcWhere As Boolean

        If CdNegociacaoDePreco <> 0 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.Cd_NegociacaoDePreco=@CdNegociacaoDePreco")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NegociacaoDePreco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return loStringSQL.ToString
    End Function

    #End Region

    #Region "Inserir"

    ''' <summary>
    ''' Every column comes from a parameter, Cd_NegociacaoDePreco included, so the key is not
    ''' generated here. A value of the form built by _consultarSQLSelectIdentificador can be
    ''' supplied for it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim loStringSQL As New StringBuilder()

        loStringSQL.AppendLine("INSERT INTO NegociacaoDePreco")
        loStringSQL.AppendLine("           (Cd_Cliente")
        loStringSQL.AppendLine("           ,Cd_GrupoCliente")
        loStringSQL.AppendLine("           ,Cd_NegociacaoDePreco")
        loStringSQL.AppendLine("           ,Cd_PessoaUsuaria")
        loStringSQL.AppendLine("           ,Cd_TipoVenda")
        loStringSQL.AppendLine("           ,Ic_Ativo")
        loStringSQL.AppendLine("           ,Ic_Sincronizado")
        loStringSQL.AppendLine("           ,No_PublicoAlvo")
        loStringSQL.AppendLine("           ,Ic_ExigirIdentificacaoDoClienteNoAbastecimento")
        loStringSQL.AppendLine("           ,Ic_AceitarProgramaFidelidadeAdministradora)")
        loStringSQL.AppendLine("VALUES")
        loStringSQL.AppendLine("           (@Cd_Cliente")
        loStringSQL.AppendLine("           ,@Cd_GrupoCliente")
        loStringSQL.AppendLine("           ,@Cd_NegociacaoDePreco")
        loStringSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        loStringSQL.AppendLine("           ,@Cd_TipoVenda")
        loStringSQL.AppendLine("           ,@Ic_Ativo")
        loStringSQL.AppendLine("           ,@Ic_Sincronizado")
        loStringSQL.AppendLine("           ,@No_PublicoAlvo")
        loStringSQL.AppendLine("           ,@Ic_ExigirIdentificacaoDoClienteNoAbastecimento")
        loStringSQL.AppendLine("           ,@Ic_AceitarProgramaFidelidadeAdministradora)")

        Return loStringSQL.ToString
    End Function

    #End Region

    #Region "Alterar"

    ''' <summary>
    ''' Rewrites all eight non-key columns, and the two keys appear only in WHERE, so neither key
    ''' can be changed here. All ten parameters must be bound, even for fields whose values did not
    ''' change.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim loStringSQL As New StringBuilder()
        loStringSQL.AppendLine("Update NegociacaoDePreco")

        loStringSQL.AppendLine("SET    Cd_Cliente = @Cd_Cliente")
        loStringSQL.AppendLine("      ,Cd_GrupoCliente = @Cd_GrupoCliente")
        loStringSQL.AppendLine("      ,Cd_TipoVenda = @Cd_TipoVenda")
        loStringSQL.AppendLine("      ,Ic_Ativo = @Ic_Ativo")
        loStringSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        loStringSQL.AppendLine("      ,No_PublicoAlvo = @No_PublicoAlvo")
        loStringSQL.AppendLine("      ,Ic_ExigirIdentificacaoDoClienteNoAbastecimento =@Ic_ExigirIdentificacaoDoClienteNoAbastecimento")
        loStringSQL.AppendLine("      ,Ic_AceitarProgramaFidelidadeAdministradora =@Ic_AceitarProgramaFidelidadeAdministradora")
        loStringSQL.AppendLine("WHERE  Cd_NegociacaoDePreco = @Cd_NegociacaoDePreco")
        loStringSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")


        Return loStringSQL.ToString
    End Function

    #End Region

    #Region "Deletar"

    ''' <summary>
    ''' Both keys are always in WHERE, so only rows matching that exact pair are removed. A missing
    ''' parameter makes execution fail instead of widening the delete.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim loStringSQL As New StringBuilder()

        loStringSQL.AppendLine("DELETE ")
        loStringSQL.AppendLine("FROM   NegociacaoDePreco")
        loStringSQL.AppendLine("WHERE  Cd_NegociacaoDePreco = @Cd_NegociacaoDePreco")
        loStringSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return loStringSQL.ToString
    End Function

    #End Region

End Class
