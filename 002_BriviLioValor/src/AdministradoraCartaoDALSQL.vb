''' <summary>
''' Builds the SQL text for reading, checking and writing card-administrator rows and the Pessoa
''' rows that share their codes. The class runs no commands: every member returns a string whose
''' values come from named parameters that the caller must bind. Cd_AdministradoraCartao is joined
''' to Pessoa.Cd_Pessoa, so one code drawn from the 'Cd_Pessoa' sequencer identifies both rows. The
''' PAF members keep a stored checksum per Pessoa row and a stored Pessoa row count in
''' CheckSumTabela, and each has a matching validation query that recomputes the value and returns
''' the difference. Optional Integer filters use zero to mean no filter.
''' </summary>
Friend Class AdministradoraCartaoDALSQL

    ''' <summary>
    ''' Returns a two-statement batch: a SELECT that reads the current sequence, then an UPDATE that
    ''' advances it by one. Because the SELECT runs first, the caller gets the value from before the
    ''' increment. The result is the sequence digits followed by Parametro.No_BD digits, joined as
    ''' text and then converted. For example, No_Sequencial 125 and No_BD 3 give "1253", which
    ''' becomes 1253. The joined digits must fit in an integer or the Convert fails. The batch does
    ''' not lock the sequencer row between the SELECT and the UPDATE.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim s = New Text.StringBuilder

        ' Parametro is listed without a join condition, so this is a cross join, and each
        ' Parametro row yields one result row.
        s.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        s.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        s.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")

        ' This must run in the same batch as the SELECT above. If it is dropped, every call
        ' returns the same number.
        s.AppendLine("UPDATE SequenciadorGeral ")
        s.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        s.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")

        Return s.ToString

    End Function

    Friend Shared Function _consultarSQLSelect( _
                                            Optional ByVal CdAdministradoraCartao As Integer = 0, _
                                            Optional ByVal NmAdministradoraCartao As String = "", _
                                            Optional ByVal CdCgcCpf As String = "", _
                                            Optional ByVal CdIEstRg As String = "" _
                                         ) As String

        Dim s As New Text.StringBuilder

        s.AppendLine("SELECT ")
        s.AppendLine("       AdministradoraCartao.Cd_AdministradoraCartao,")
        s.AppendLine("       AdministradoraCartao.Cd_Agencia,")
        s.AppendLine("       AdministradoraCartao.Cd_Banco,")
        s.AppendLine("       AdministradoraCartao.Cd_Conta,")
        s.AppendLine("       AdministradoraCartao.Ic_Sincronizado,")
        s.AppendLine("       AdministradoraCartao.Nm_Observacao,")
        s.AppendLine("       AdministradoraCartao.Cd_AdministradoraCartaoEDI,")
        s.AppendLine("       AdministradoraCartao.No_AdquirenteNaConciliadoraCartao,")
        s.AppendLine("       Pessoa.Nm_Pessoa As Nm_AdministradoraCartao,")
        s.AppendLine("       Pessoa.Nm_Fantasia,")
        s.AppendLine("       Pessoa.Cd_Pessoa,")
        s.AppendLine("       Pessoa.Cd_CgcCpf,")
        s.AppendLine("       Pessoa.Cd_Ep,")
        s.AppendLine("       Pessoa.Cd_IEstRg,")
        s.AppendLine("       Pessoa.Cd_Telefone,")
        s.AppendLine("       Pessoa.No_TipoPessoa,")
        s.AppendLine("       Pessoa.Dt_FundNasc,")
        s.AppendLine("       Pessoa.No_Imovel,")
        s.AppendLine("       Pessoa.Cd_Bairro,")
        s.AppendLine("       Pessoa.Nm_Logradouro,")
        s.AppendLine("       Pessoa.Cd_UF,")
        s.AppendLine("       Pessoa.Cd_Cidade,")
        s.AppendLine("       Pessoa.Dt_Inclusao,")
        s.AppendLine("       Pessoa.Cd_IMunicipal,")
        s.AppendLine("       Pessoa.Nm_Filiacao,")
        s.AppendLine("       Pessoa.Ds_Complemento,")
        s.AppendLine("       Pessoa.No_ChecksumPAF,")
        s.AppendLine("       TipoLogradouro.Ds_AbreviadoTipoLogradouro,")
        s.AppendLine("       TipoLogradouro.Nm_TipoLogradouro,")
        s.AppendLine("       TipoLogradouro.Cd_TipoLogradouro,")
        s.AppendLine("       Cidade.Nm_Cidade,")
        s.AppendLine("       UF.Nm_UF,")
        s.AppendLine("       UF.Ds_SiglaUF,")
        ' BINARY_CHECKSUM(*) covers every column of every table in the FROM clause, including
        ' Bairro, even though no Bairro column is selected. Adding or removing a join therefore
        ' changes every checksum value, not only the column list.
        s.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        ' INNER JOIN drops any administrator that has no Pessoa row with the same code. The LEFT
        ' JOINs keep the row and return NULL location columns when a UF, city, district or street
        ' type is missing.
        s.AppendLine("FROM   AdministradoraCartao")
        s.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = AdministradoraCartao.Cd_AdministradoraCartao")
        s.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        s.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        s.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        s.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")

        ' The flag makes the first emitted condition open with WHERE and every later one open with
        ' And. Each filter block below must keep this pattern so that conditions can be added or
        ' removed in any combination.
        Dim CondicaoSQL As Boolean = False

        ' An Integer compared with Nothing is compared with 0, so a code of 0 is treated as no
        ' filter.
        If CdAdministradoraCartao <> Nothing Then
            If CondicaoSQL = False Then
                s.AppendLine("WHERE    ")
                CondicaoSQL = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("AdministradoraCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
        End If

        ' The caller supplies any LIKE wildcards in the parameter value. A value with no wildcards
        ' matches only the exact name.
        If NmAdministradoraCartao <> String.Empty Then
            If CondicaoSQL = False Then
                s.AppendLine("WHERE    ")
                CondicaoSQL = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("Pessoa.Nm_Pessoa Like @NmAdministradoraCartao")
        End If

        ' Example: calling with only NmAdministradoraCartao and CdCgcCpf set yields "WHERE
        ' Pessoa.Nm_Pessoa Like @NmAdministradoraCartao And Pessoa.Cd_CgcCpf = @CdCgcCpf".
        If CdCgcCpf <> String.Empty Then
            If CondicaoSQL = False Then
                s.AppendLine("WHERE    ")
                CondicaoSQL = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("Pessoa.Cd_CgcCpf = @CdCgcCpf")
        End If

        If CdIEstRg <> String.Empty Then
            If CondicaoSQL = False Then
                s.AppendLine("WHERE    ")
                CondicaoSQL = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("Pessoa.Cd_IEstRg = @CdIEstRg")
        End If

        ' This sorts on the select-list alias for Pessoa.Nm_Pessoa, which ORDER BY can reference
        ' directly.
        s.AppendLine("ORDER BY Nm_AdministradoraCartao")

        Return s.ToString

    End Function

    ''' <summary>
    ''' Returns the single-administrator query with the same joins and columns as the listing query,
    ''' but with no ORDER BY. The argument is only read. A code of 0 emits no WHERE clause, so the
    ''' query then returns every administrator. The column order differs slightly from the listing
    ''' query, so readers should fetch columns by name.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAdministradoraCartao As Integer) As String

        Dim s As New Text.StringBuilder

        s.AppendLine("SELECT ")
        s.AppendLine("       AdministradoraCartao.Cd_AdministradoraCartao,")
        s.AppendLine("       AdministradoraCartao.Cd_Agencia,")
        s.AppendLine("       AdministradoraCartao.Cd_Banco,")
        s.AppendLine("       AdministradoraCartao.Cd_Conta,")
        s.AppendLine("       AdministradoraCartao.Ic_Sincronizado,")
        s.AppendLine("       AdministradoraCartao.Nm_Observacao,")
        s.AppendLine("       AdministradoraCartao.Cd_AdministradoraCartaoEDI,")
        s.AppendLine("       AdministradoraCartao.No_AdquirenteNaConciliadoraCartao,")
        s.AppendLine("       Pessoa.Nm_Pessoa As Nm_AdministradoraCartao,")
        s.AppendLine("       Pessoa.Nm_Fantasia,")
        s.AppendLine("       Pessoa.Cd_Pessoa,")
        s.AppendLine("       Pessoa.Cd_CgcCpf,")
        s.AppendLine("       Pessoa.Cd_Ep,")
        s.AppendLine("       Pessoa.Cd_IEstRg,")
        s.AppendLine("       Pessoa.Cd_Telefone,")
        s.AppendLine("       Pessoa.No_TipoPessoa,")
        s.AppendLine("       Pessoa.Dt_FundNasc,")
        s.AppendLine("       Pessoa.No_Imovel,")
        s.AppendLine("       Pessoa.Cd_Bairro,")
        s.AppendLine("       Pessoa.Nm_Logradouro,")
        s.AppendLine("       Pessoa.Cd_UF,")
        s.AppendLine("       Pessoa.Cd_Cidade,")
        s.AppendLine("       Pessoa.Dt_Inclusao,")
        s.AppendLine("       Pessoa.Cd_IMunicipal,")
        s.AppendLine("       Pessoa.Ds_Complemento,")
        s.AppendLine("       Pessoa.No_ChecksumPAF,")
        s.AppendLine("       Pessoa.Nm_Filiacao,")
        s.AppendLine("       TipoLogradouro.Ds_AbreviadoTipoLogradouro,")
        s.AppendLine("       TipoLogradouro.Nm_TipoLogradouro,")
        s.AppendLine("       TipoLogradouro.Cd_TipoLogradouro,")
        s.AppendLine("       Cidade.Nm_Cidade,")
        s.AppendLine("       UF.Nm_UF,")
        s.AppendLine("       UF.Ds_SiglaUF,")
        ' This covers the same tables as the listing query and as _obterNoCheckSumSQLSelect, so
        ' for unchanged data all three return the same checksum for a given code.
        s.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        s.AppendLine("FROM   AdministradoraCartao")
        s.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = AdministradoraCartao.Cd_AdministradoraCartao")
        s.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        s.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        s.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        s.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")

        Dim CondicaoSQL As Boolean = False

        If CdAdministradoraCartao <> Nothing Then
            If CondicaoSQL = False Then
                s.AppendLine("WHERE    ")
                CondicaoSQL = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("AdministradoraCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
        End If

        Return s.ToString

    End Function

    ''' <summary>
    ''' Queries only AdministradoraCartao with no joins, so it finds a row even when no matching
    ''' Pessoa row exists. The joined queries above would not return such a row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAdministradoraCartao As Integer) As String

        Dim s As New Text.StringBuilder

        s.AppendLine("SELECT ")

        s.AppendLine("       AdministradoraCartao.Cd_AdministradoraCartao,")
        s.AppendLine("       AdministradoraCartao.Cd_Agencia,")
        s.AppendLine("       AdministradoraCartao.Cd_Banco,")
        s.AppendLine("       AdministradoraCartao.Cd_Conta,")
        s.AppendLine("       AdministradoraCartao.Ic_Sincronizado,")
        s.AppendLine("       AdministradoraCartao.Nm_Observacao,")
        s.AppendLine("       AdministradoraCartao.Cd_AdministradoraCartaoEDI,")
        s.AppendLine("       AdministradoraCartao.No_AdquirenteNaConciliadoraCartao")

        s.AppendLine("FROM   AdministradoraCartao")

        Dim CondicaoSQL As Boolean = False

        If CdAdministradoraCartao <> Nothing Then
            If CondicaoSQL = False Then
                s.AppendLine("WHERE    ")
                CondicaoSQL = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("AdministradoraCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
        End If

        Return s.ToString

    End Function

    ''' <summary>
    ''' Returns only the row checksum, using exactly the same FROM and joins as the full selects. A
    ''' value read earlier with the full row can be compared with this result to see whether any
    ''' joined column has changed since. Any join change here must be mirrored in those queries, or
    ''' the values stop matching.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAdministradoraCartao As Integer) As String

        Dim s As New Text.StringBuilder

        s.AppendLine("SELECT ")

        s.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        s.AppendLine("FROM   AdministradoraCartao")
        s.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = AdministradoraCartao.Cd_AdministradoraCartao")
        s.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        s.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        s.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        s.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")

        Dim CondicaoSQL As Boolean = False

        If CdAdministradoraCartao <> Nothing Then
            If CondicaoSQL = False Then
                s.AppendLine("WHERE    ")
                CondicaoSQL = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("AdministradoraCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
        End If

        Return s.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim s As New Text.StringBuilder

        ' The column list and the VALUES list are matched by position. Any column added to one
        ' list must be added to the other at the same place.
        s.AppendLine("INSERT INTO AdministradoraCartao")
        s.AppendLine("           (Cd_AdministradoraCartao")
        s.AppendLine("           ,Cd_Agencia")
        s.AppendLine("           ,Cd_Banco")
        s.AppendLine("           ,Cd_Conta")
        s.AppendLine("           ,Ic_Sincronizado")
        s.AppendLine("           ,Nm_Observacao")
        s.AppendLine("           ,Cd_AdministradoraCartaoEDI")
        s.AppendLine("           ,No_AdquirenteNaConciliadoraCartao)")
        s.AppendLine("VALUES")
        s.AppendLine("           (@Cd_AdministradoraCartao")
        s.AppendLine("           ,@Cd_Agencia")
        s.AppendLine("           ,@Cd_Banco")
        s.AppendLine("           ,@Cd_Conta")
        s.AppendLine("           ,@Ic_Sincronizado")
        s.AppendLine("           ,@Nm_Observacao")
        s.AppendLine("           ,@Cd_AdministradoraCartaoEDI")
        s.AppendLine("           ,@No_AdquirenteNaConciliadoraCartao)")

        Return s.ToString

    End Function

    ''' <summary>
    ''' The key appears only in the WHERE clause, so it cannot be changed here. When no row has that
    ''' code the statement affects zero rows and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim s As New Text.StringBuilder

        s.AppendLine("Update AdministradoraCartao")
        s.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        s.AppendLine("      ,Cd_Banco = @Cd_Banco")
        s.AppendLine("      ,Cd_Conta = @Cd_Conta")
        s.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        s.AppendLine("      ,Nm_Observacao = @Nm_Observacao")
        s.AppendLine("      ,Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        s.AppendLine("      ,No_AdquirenteNaConciliadoraCartao =@No_AdquirenteNaConciliadoraCartao")
        s.AppendLine("WHERE  Cd_AdministradoraCartao = @Cd_AdministradoraCartao")

        Return s.ToString

    End Function

    ''' <summary>
    ''' This removes only the AdministradoraCartao row. The Pessoa row with the same code stays
    ''' until _consultarPessoaSQLDelete is run for it.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim s As New Text.StringBuilder

        s.AppendLine("DELETE ")
        s.AppendLine("FROM   AdministradoraCartao")
        s.AppendLine("WHERE  Cd_AdministradoraCartao = @Cd_AdministradoraCartao")

        Return s.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim s As New Text.StringBuilder

        s.AppendLine("Update Pessoa")
        ' The literal and the column list must be identical to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL, or the validation will never return zero.
        s.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal, Nm_Pessoa)")
        s.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return s.ToString

    End Function

    ''' <summary>
    ''' Stores the current Pessoa row count as the table checksum. It must be rerun after every
    ''' Pessoa insert or delete, or the validation below will report a difference. When
    ''' CheckSumTabela has no 'Pessoa' row, the statement affects zero rows.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim s As New Text.StringBuilder

        s.AppendLine("UPDATE CheckSumTabela")
        ' COUNT never returns NULL, so the IsNull here never replaces the count.
        s.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Pessoa),0) FROM Pessoa)")
        s.AppendLine("WHERE  Nm_Tabela = 'Pessoa'")

        Return s.ToString

    End Function

    ''' <summary>
    ''' Returns the current Pessoa row count minus the stored count. For example, a stored 40 with
    ''' 41 rows now gives 1, and 0 means the counts agree. When there is no 'Pessoa' row in
    ''' CheckSumTabela the subquery is NULL, so the result is NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim s As New Text.StringBuilder

        s.AppendLine("SELECT ABS(IsNull(Count(Cd_Pessoa),0)) - ABS((SELECT CheckSumTabela.No_CheckSum")
        s.AppendLine("                                              FROM   CheckSumTabela")
        s.AppendLine("                                              WHERE  CheckSumTabela.Nm_Tabela = 'Pessoa')) As Qt_DiferencaCheckSum")
        s.AppendLine("FROM Pessoa")

        Return s.ToString

    End Function

    ''' <summary>
    ''' Recomputes the same checksum as _selectUpDateCheckSumDeRegistroPAFSQL and subtracts it from
    ''' the stored one. For example, stored 1500 and recomputed 1500 give 0, while a changed name
    ''' that recomputes to 1720 gives -220. A NULL stored value counts as 0, so the result is zero
    ''' only if the recomputed checksum is also 0.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim s As New Text.StringBuilder

        s.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal, Nm_Pessoa)) As Qt_DiferencaCheckSum")
        s.AppendLine("FROM   Pessoa")
        s.AppendLine("WHERE  Cd_Pessoa =@Cd_Pessoa")

        Return s.ToString

    End Function

    ''' <summary>
    ''' Returns one Pessoa with its main address and its Cob address. Each address part is resolved
    ''' through a separate alias of UF, Cidade, TipoLogradouro and Bairro. A code of 0 emits no
    ''' WHERE clause, so the query then returns every Pessoa.
    ''' </summary>
    Friend Shared Function _obterPessoaSQL(ByRef CdPessoa As Integer) As String

        Dim s As New Text.StringBuilder

        s.AppendLine("SELECT ")
        s.AppendLine("       Pessoa.Cd_Pessoa,")
        s.AppendLine("       Pessoa.Cd_Bairro,")
        s.AppendLine("       Pessoa.Cd_BairroCob,")
        s.AppendLine("       Pessoa.Cd_CgcCpf,")
        s.AppendLine("       Pessoa.Cd_Cidade,")
        s.AppendLine("       Pessoa.Cd_CidadeCob,")
        s.AppendLine("       Pessoa.Cd_Ep,")
        s.AppendLine("       Pessoa.Cd_EpCob,")
        s.AppendLine("       Pessoa.Cd_IEstRg,")
        s.AppendLine("       Pessoa.Cd_IMunicipal,")
        s.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        s.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        s.AppendLine("       Pessoa.Cd_Telefone,")
        s.AppendLine("       Pessoa.Cd_UF,")
        s.AppendLine("       Pessoa.Cd_UfCob,")
        s.AppendLine("       Pessoa.Ds_Complemento,")
        s.AppendLine("       Pessoa.Ds_ComplementoCob,")
        s.AppendLine("       Pessoa.Dt_FundNasc,")
        s.AppendLine("       Pessoa.Dt_Inclusao,")
        s.AppendLine("       Pessoa.Fl_IssRetido,")
        s.AppendLine("       Pessoa.Ic_Sincronizado,")
        s.AppendLine("       Pessoa.Nm_Fantasia,")
        s.AppendLine("       Pessoa.Nm_Filiacao,")
        ' The name is returned under the alias Nm_Fornecedor, so readers of this result must use
        ' that column name, not Nm_Pessoa.
        s.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        s.AppendLine("       Pessoa.No_ChecksumPAF,")
        s.AppendLine("       Pessoa.No_Imovel,")
        s.AppendLine("       Pessoa.No_ImovelCob,")
        s.AppendLine("       Pessoa.No_TipoPessoa,")
        s.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        ' Maps No_TipoPessoa to a label: 0 to NENHUM, 1 to FISICA, 2 to JURIDICA and 3 to
        ' PRODUTORRURAL. Any other value, such as 7 or NULL, gives an empty string.
        s.AppendLine("       Case No_TipoPessoa When 0 Then 'NENHUM' When 1 Then 'FISICA' When 2 Then 'JURIDICA' When 1 Then 'FISICA' When 3 Then 'PRODUTORRURAL' Else '' End As Ds_TipoPessoa,")
        s.AppendLine("       UF.Ds_SiglaUF,")
        s.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        s.AppendLine("       Cidade.Nm_Cidade,")
        s.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        s.AppendLine("       Pessoa.Nm_Logradouro,")
        s.AppendLine("       Pessoa.Nm_LogradouroCob,")
        s.AppendLine("       Bairro.Nm_Bairro,")
        s.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        ' These Cliente columns come from the LEFT JOIN on Cd_Cliente = Cd_Pessoa, so they are
        ' NULL for a Pessoa that has no Cliente row with that code.
        s.AppendLine("       Cliente.Nm_EMailContasPagar As Nm_EMailContasPagar,")
        s.AppendLine("       Cliente.Ds_EMail As Ds_EMailCliente,")
        ' This checksum covers Pessoa, both copies of each lookup table and Cliente. It is a
        ' different table set from the administrator queries, so its values cannot be compared
        ' with theirs.
        s.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        s.AppendLine("FROM   Pessoa")
        s.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        s.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF =Pessoa.Cd_UFCob")
        s.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        s.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        s.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        s.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")
        s.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        s.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        s.AppendLine("       LEFT JOIN Cliente On Cliente.Cd_Cliente = Pessoa.Cd_Pessoa")

        Dim CondicaoSQL As Boolean = False

        If CdPessoa <> Nothing Then
            If CondicaoSQL = False Then
                s.AppendLine("WHERE    ")
                CondicaoSQL = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return s.ToString

    End Function
    ''' <summary>
    ''' Inserts a full Pessoa row, with both address sets, using an explicit Cd_Pessoa. That is the
    ''' same code later used as Cd_AdministradoraCartao. As in the administrator insert, the two
    ''' lists are matched by position.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLInsert() As String

        Dim s As New Text.StringBuilder

        s.AppendLine("INSERT INTO Pessoa")
        s.AppendLine("           (Cd_Pessoa")
        s.AppendLine("           ,Cd_Bairro")
        s.AppendLine("           ,Cd_BairroCob")
        s.AppendLine("           ,Cd_CgcCpf")
        s.AppendLine("           ,Cd_Cidade")
        s.AppendLine("           ,Cd_CidadeCob")
        s.AppendLine("           ,Cd_Ep")
        s.AppendLine("           ,Cd_EpCob")
        s.AppendLine("           ,Cd_IEstRg")
        s.AppendLine("           ,Cd_IMunicipal")
        s.AppendLine("           ,Cd_TipoLogradouro")
        s.AppendLine("           ,Cd_TipoLogradouroCob")
        s.AppendLine("           ,Cd_Telefone")
        s.AppendLine("           ,Cd_UF")
        s.AppendLine("           ,Cd_UfCob")
        s.AppendLine("           ,Ds_Complemento")
        s.AppendLine("           ,Ds_ComplementoCob")
        s.AppendLine("           ,Dt_FundNasc")
        s.AppendLine("           ,Dt_Inclusao")
        s.AppendLine("           ,Fl_IssRetido")
        s.AppendLine("           ,Ic_Sincronizado")
        s.AppendLine("           ,Nm_Fantasia")
        s.AppendLine("           ,Nm_Filiacao")
        s.AppendLine("           ,Nm_Pessoa")
        s.AppendLine("           ,No_ChecksumPAF")
        s.AppendLine("           ,No_Imovel")
        s.AppendLine("           ,No_ImovelCob")
        s.AppendLine("           ,No_TipoPessoa")
        s.AppendLine("           ,Nm_Logradouro")
        s.AppendLine("           ,Nm_LogradouroCob")
        s.AppendLine("           ,Ds_PontoDeReferencia)")
        s.AppendLine("VALUES")
        s.AppendLine("           (@Cd_Pessoa")
        s.AppendLine("           ,@Cd_Bairro")
        s.AppendLine("           ,@Cd_BairroCob")
        s.AppendLine("           ,@Cd_CgcCpf")
        s.AppendLine("           ,@Cd_Cidade")
        s.AppendLine("           ,@Cd_CidadeCob")
        s.AppendLine("           ,@Cd_Ep")
        s.AppendLine("           ,@Cd_EpCob")
        s.AppendLine("           ,@Cd_IEstRg")
        s.AppendLine("           ,@Cd_IMunicipal")
        s.AppendLine("           ,@Cd_TipoLogradouro")
        s.AppendLine("           ,@Cd_TipoLogradouroCob")
        s.AppendLine("           ,@Cd_Telefone")
        s.AppendLine("           ,@Cd_UF")
        s.AppendLine("           ,@Cd_UfCob")
        s.AppendLine("           ,@Ds_Complemento")
        s.AppendLine("           ,@Ds_ComplementoCob")
        s.AppendLine("           ,@Dt_FundNasc")
        s.AppendLine("           ,@Dt_Inclusao")
        s.AppendLine("           ,@Fl_IssRetido")
        s.AppendLine("           ,@Ic_Sincronizado")
        s.AppendLine("           ,@Nm_Fantasia")
        s.AppendLine("           ,@Nm_Filiacao")
        s.AppendLine("           ,@Nm_Pessoa")
        ' This writes whatever value the caller binds. _selectUpDateCheckSumDeRegistroPAFSQL then
        ' replaces it with the computed checksum.
        s.AppendLine("           ,@No_ChecksumPAF")
        s.AppendLine("           ,@No_Imovel")
        s.AppendLine("           ,@No_ImovelCob")
        s.AppendLine("           ,@No_TipoPessoa")
        s.AppendLine("           ,@Nm_Logradouro")
        s.AppendLine("           ,@Nm_LogradouroCob")
        s.AppendLine("           ,@Ds_PontoDeReferencia)")

        Return s.ToString

    End Function
    ''' <summary>
    ''' Overwrites every non-key column of one Pessoa, so the caller must bind all parameters,
    ''' including unchanged values. After it runs, the record checksum needs to be restamped for the
    ''' validation to pass.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLUpdate() As String
        Dim s As New Text.StringBuilder

        s.AppendLine("Update Pessoa")
        s.AppendLine("SET    Cd_Bairro = @Cd_Bairro")
        s.AppendLine("      ,Cd_BairroCob = @Cd_BairroCob")
        s.AppendLine("      ,Cd_CgcCpf = @Cd_CgcCpf")
        s.AppendLine("      ,Cd_Cidade = @Cd_Cidade")
        s.AppendLine("      ,Cd_CidadeCob = @Cd_CidadeCob")
        s.AppendLine("      ,Cd_Ep = @Cd_Ep")
        s.AppendLine("      ,Cd_EpCob = @Cd_EpCob")
        s.AppendLine("      ,Cd_IEstRg = @Cd_IEstRg")
        s.AppendLine("      ,Cd_IMunicipal = @Cd_IMunicipal")
        s.AppendLine("      ,Cd_TipoLogradouro = @Cd_TipoLogradouro")
        s.AppendLine("      ,Cd_TipoLogradouroCob = @Cd_TipoLogradouroCob")
        s.AppendLine("      ,Cd_Telefone = @Cd_Telefone")
        s.AppendLine("      ,Cd_UF = @Cd_UF")
        s.AppendLine("      ,Cd_UfCob = @Cd_UfCob")
        s.AppendLine("      ,Ds_Complemento = @Ds_Complemento")
        s.AppendLine("      ,Ds_ComplementoCob = @Ds_ComplementoCob")
        s.AppendLine("      ,Dt_FundNasc = @Dt_FundNasc")
        s.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        s.AppendLine("      ,Fl_IssRetido = @Fl_IssRetido")
        s.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        s.AppendLine("      ,Nm_Fantasia = @Nm_Fantasia")
        s.AppendLine("      ,Nm_Filiacao = @Nm_Filiacao")
        s.AppendLine("      ,Nm_Pessoa = @Nm_Pessoa")
        s.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        s.AppendLine("      ,No_Imovel = @No_Imovel")
        s.AppendLine("      ,No_ImovelCob = @No_ImovelCob")
        s.AppendLine("      ,No_TipoPessoa = @No_TipoPessoa")
        s.AppendLine("      ,Nm_Logradouro =@Nm_Logradouro")
        s.AppendLine("      ,Nm_LogradouroCob =@Nm_LogradouroCob")
        s.AppendLine("      ,Ds_PontoDeReferencia =@Ds_PontoDeReferencia")
        s.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")


        Return s.ToString

    End Function

    ''' <summary>
    ''' This deletes the Pessoa row by code. It is a separate statement from the
    ''' AdministradoraCartao delete, and the caller decides the order of the two.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLDelete() As String

        Dim s As New Text.StringBuilder

        s.AppendLine("DELETE ")
        s.AppendLine("FROM   Pessoa")
        s.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return s.ToString

    End Function

    ''' <summary>
    ''' Selects only Cd_Pessoa, so a returned row is enough to show that the Pessoa exists. A code
    ''' of 0 emits no WHERE clause, and the query then returns every Pessoa code.
    ''' </summary>
    Friend Shared Function _existePessoaSQLSelect(ByRef CdPessoa As Integer) As String

        Dim s As New Text.StringBuilder

        s.AppendLine("SELECT ")
        s.AppendLine("       Pessoa.Cd_Pessoa")
        s.AppendLine("FROM   Pessoa")

        Dim CondicaoSQL As Boolean = False

        If CdPessoa <> Nothing Then
            If CondicaoSQL = False Then
                s.AppendLine("WHERE    ")
                CondicaoSQL = True
            Else
                s.AppendLine("         And ")
            End If
            s.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return s.ToString

    End Function

End Class
