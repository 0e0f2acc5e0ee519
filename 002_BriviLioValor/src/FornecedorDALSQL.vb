' Builds the SQL Server command text for reading, checking, inserting, updating and deleting
' suppliers (Fornecedor) and the person rows (Pessoa) they join to, plus the integrity checksums
' kept on Pessoa. Every method only returns a string; the caller runs it and binds the @
' parameters. The joined supplier reads match Fornecedor.Cd_Fornecedor to Pessoa.Cd_Pessoa, so a
' supplier appears there only when a Pessoa row with the same code exists. New codes come from the
' Cd_Pessoa counter read by the identifier batch. The checksum update statements must run after
' Pessoa changes for the matching validation statements to report a difference of zero.
Imports System.Text

Friend Class FornecedorDALSQL

#Region "Identificador Unico"
  
    ''' <summary>
    ''' Returns one batch of two statements in one transaction. The SELECT reads and locks the
    ''' current Cd_Pessoa counter before the UPDATE raises it by one, so the caller receives the
    ''' value from before the increment. Swapping the two statements would hand out the next number.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        ' The whole batch is one string, so the caller sends the SELECT, the UPDATE and the COMMIT
        ' together in a single command and reads the identifier from the first result set.
        Dim _sql As New StringBuilder()

        _sql.AppendLine("BEGIN TRANSACTION")
        ' The counter and Parametro.No_BD are joined as text before the integer conversion. For
        ' example, counter 125 and No_BD 3 give '1253', which becomes 1253. A concatenation longer
        ' than the int range, such as anything above 2147483647, makes the conversion raise an
        ' error, and the batch stops before the UPDATE.
        _sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' Parametro is joined with no condition, so the SELECT returns one row per Parametro row.
        ' The lock hints make a second batch running at the same moment wait at this SELECT until
        ' the first commits, so the second batch then reads the already incremented counter.
        _sql.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        _sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")

        ' The UPDATE repeats the SELECT's WHERE. If no SequenciadorGeral row has Nm_Atributo
        ' 'Cd_Pessoa', the SELECT returns no rows and the UPDATE changes nothing.
        _sql.AppendLine("UPDATE SequenciadorGeral ")
        _sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        _sql.AppendLine("COMMIT TRANSACTION")

        Return _sql.ToString

    End Function

#End Region

#Region "Select"

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdFornecedor As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmPessoa As String = "") As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       Fornecedor.Cd_Fornecedor,")
        _sql.AppendLine("       Fornecedor.Cd_PessoaUsuaria,")
        _sql.AppendLine("       Fornecedor.Cd_Agencia,")
        _sql.AppendLine("       Fornecedor.Cd_Banco,")
        _sql.AppendLine("       Fornecedor.Cd_Conta,")
        _sql.AppendLine("       Fornecedor.Ds_EMail,")
        _sql.AppendLine("       Fornecedor.Ic_Sincronizado,")
        _sql.AppendLine("       Fornecedor.Nm_Observacao,")
        _sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        _sql.AppendLine("       Pessoa.Cd_Pessoa,")
        _sql.AppendLine("       Pessoa.Nm_Pessoa,")
        _sql.AppendLine("       Pessoa.Cd_CgcCpf,")
        _sql.AppendLine("       Pessoa.Cd_EpCob,")
        _sql.AppendLine("       Pessoa.Cd_Ep,")
        _sql.AppendLine("       Pessoa.Cd_IEstRg,")
        _sql.AppendLine("       Pessoa.Cd_Telefone,")
        _sql.AppendLine("       Pessoa.No_TipoPessoa,")
        _sql.AppendLine("       Pessoa.Dt_FundNasc,")
        _sql.AppendLine("       Pessoa.Nm_Fantasia,")
        _sql.AppendLine("       Pessoa.Nm_Filiacao,")
        _sql.AppendLine("       Pessoa.Fl_IssRetido,")
        _sql.AppendLine("       Pessoa.No_Imovel,")
        _sql.AppendLine("       Pessoa.Ds_ComplementoCob,")
        _sql.AppendLine("       Pessoa.No_ImovelCob,")
        _sql.AppendLine("       Pessoa.Cd_Bairro,")
        _sql.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        _sql.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        _sql.AppendLine("       Pessoa.Cd_BairroCob,")
        _sql.AppendLine("       Pessoa.Cd_CidadeCob,")
        _sql.AppendLine("       Pessoa.Cd_UfCob,")
        _sql.AppendLine("       Pessoa.Cd_UF,")
        _sql.AppendLine("       Pessoa.Cd_Cidade,")
        _sql.AppendLine("       Pessoa.Dt_Inclusao,")
        _sql.AppendLine("       Pessoa.Cd_IMunicipal,")
        _sql.AppendLine("       Pessoa.Nm_Logradouro,")
        _sql.AppendLine("       Pessoa.Nm_LogradouroCob,")
        _sql.AppendLine("       Pessoa.Ds_Complemento,")
        _sql.AppendLine("       Pessoa.Nm_Filiacao,")
        _sql.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        _sql.AppendLine("       Pessoa.No_ChecksumPAF,")
        ' BINARY_CHECKSUM(*) covers every column of every table in the FROM clause, not only the
        ' listed ones. A change in a joined UF, Cidade, Bairro or TipoLogradouro row therefore
        ' also changes this value.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   Fornecedor")
        ' The INNER JOIN drops Fornecedor rows that have no Pessoa with the same code. The other
        ' lookups are LEFT JOINs, so a missing UF, city, district or street type keeps the row
        ' with nulls from those tables.
        _sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Fornecedor.Cd_Fornecedor")
        _sql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        _sql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF = Pessoa.Cd_UFCob")
        _sql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        _sql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        _sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        _sql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        _sql.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        _sql.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob  On  TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")

        ' Starts as False, the Boolean default, so the first condition that applies writes WHERE
        ' and each later one writes And instead.
        Dim i As Boolean

        ' A code of 0 means no filter on this column, so code 0 itself can never be searched for.
        If CdFornecedor <> 0 Then

            If i = False Then

                _sql.AppendLine("WHERE    ")
                i = True

            Else

                _sql.AppendLine("    And  ")

            End If

            _sql.AppendLine("Fornecedor.Cd_Fornecedor=@CdFornecedor")

        End If


        If CdPessoaUsuaria <> 0 Then

            If i = False Then

                _sql.AppendLine("WHERE    ")
                i = True

            Else

                _sql.AppendLine("         And  ")

            End If

            _sql.AppendLine("Fornecedor.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If


        ' VB string comparison treats Nothing as equal to String.Empty, so a Nothing argument also
        ' adds no condition. Append keeps WHERE or And on the same line as the condition, which
        ' SQL Server reads the same as the separate lines used elsewhere.
        If CdCgcCpf <> String.Empty Then

            If i = False Then

                _sql.Append("WHERE    ")
                i = True

            Else

                _sql.Append("          And ")

            End If
            _sql.AppendLine("Pessoa.Cd_CgcCpf=@CdCgcCpf")

        End If

        ' The statement adds no wildcards around @NmPessoa. A partial-name search needs % inside
        ' the bound value, while a value without wildcards matches the exact name only.
        If NmPessoa <> String.Empty Then

            If i = False Then

                _sql.AppendLine("WHERE    ")
                i = True

            Else

                _sql.AppendLine("        And  ")

            End If
            _sql.AppendLine("Pessoa.Nm_Pessoa LIKE @NmPessoa")

        End If

        ' With every argument at its default, no WHERE is written and the statement returns every
        ' supplier that has a matching Pessoa row.
        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Builds the same columns, joins and checksum as _consultarSQLSelect, but filters only by the
    ''' two codes. A 0 in either code skips that condition. The ByRef arguments are only read, never
    ''' assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32) As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       Fornecedor.Cd_Fornecedor,")
        _sql.AppendLine("       Fornecedor.Cd_PessoaUsuaria,")
        _sql.AppendLine("       Fornecedor.Cd_Agencia,")
        _sql.AppendLine("       Fornecedor.Cd_Banco,")
        _sql.AppendLine("       Fornecedor.Cd_Conta,")
        _sql.AppendLine("       Fornecedor.Ds_EMail,")
        _sql.AppendLine("       Fornecedor.Ic_Sincronizado,")
        _sql.AppendLine("       Fornecedor.Nm_Observacao,")
        _sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        _sql.AppendLine("       Pessoa.Cd_Pessoa,")
        _sql.AppendLine("       Pessoa.Nm_Pessoa,")
        _sql.AppendLine("       Pessoa.Cd_CgcCpf,")
        _sql.AppendLine("       Pessoa.Cd_EpCob,")
        _sql.AppendLine("       Pessoa.Cd_Ep,")
        _sql.AppendLine("       Pessoa.Cd_IEstRg,")
        _sql.AppendLine("       Pessoa.Cd_Telefone,")
        _sql.AppendLine("       Pessoa.No_TipoPessoa,")
        _sql.AppendLine("       Pessoa.Dt_FundNasc,")
        _sql.AppendLine("       Pessoa.Nm_Fantasia,")
        _sql.AppendLine("       Pessoa.Nm_Filiacao,")
        _sql.AppendLine("       Pessoa.Fl_IssRetido,")
        _sql.AppendLine("       Pessoa.No_Imovel,")
        _sql.AppendLine("       Pessoa.Ds_ComplementoCob,")
        _sql.AppendLine("       Pessoa.No_ImovelCob,")
        _sql.AppendLine("       Pessoa.Cd_Bairro,")
        _sql.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        _sql.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        _sql.AppendLine("       Pessoa.Cd_BairroCob,")
        _sql.AppendLine("       Pessoa.Cd_CidadeCob,")
        _sql.AppendLine("       Pessoa.Cd_UfCob,")
        _sql.AppendLine("       Pessoa.Cd_UF,")
        _sql.AppendLine("       Pessoa.Cd_Cidade,")
        _sql.AppendLine("       Pessoa.Dt_Inclusao,")
        _sql.AppendLine("       Pessoa.Cd_IMunicipal,")
        _sql.AppendLine("       Pessoa.Nm_Logradouro,")
        _sql.AppendLine("       Pessoa.Nm_LogradouroCob,")
        _sql.AppendLine("       Pessoa.Ds_Complemento,")
        _sql.AppendLine("       Pessoa.Nm_Filiacao,")
        _sql.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        _sql.AppendLine("       Pessoa.No_ChecksumPAF,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   Fornecedor")
        _sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Fornecedor.Cd_Fornecedor")
        _sql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        _sql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF = Pessoa.Cd_UFCob")
        _sql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        _sql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        _sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        _sql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        _sql.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        _sql.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob  On  TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")

        Dim i As Boolean

        If CdFornecedor <> 0 Then

            If i = False Then

                _sql.AppendLine("WHERE    ")
                i = True

            Else

                _sql.AppendLine("         And ")

            End If

            _sql.AppendLine("Fornecedor.Cd_Fornecedor=@CdFornecedor")

        End If


        If CdPessoaUsuaria <> 0 Then

            If i = False Then

                _sql.AppendLine("WHERE    ")
                i = True

            Else

                _sql.AppendLine("         And ")

            End If

            _sql.AppendLine("Fornecedor.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Reads Fornecedor alone with no Pessoa join, so it finds supplier rows even when no Pessoa
    ''' row matches. It gives no checksum, and with both codes 0 it returns every supplier.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32) As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       Fornecedor.Cd_PessoaUsuaria,")
        _sql.AppendLine("       Fornecedor.Cd_Agencia,")
        _sql.AppendLine("       Fornecedor.Cd_Banco,")
        _sql.AppendLine("       Fornecedor.Cd_Conta,")
        _sql.AppendLine("       Fornecedor.Cd_Fornecedor,")
        _sql.AppendLine("       Fornecedor.Ds_EMail,")
        _sql.AppendLine("       Fornecedor.Ic_Sincronizado,")
        _sql.AppendLine("       Fornecedor.Nm_Observacao")
        _sql.AppendLine("FROM   Fornecedor")

        Dim i As Boolean

        If CdFornecedor <> 0 Then

            If i = False Then

                _sql.AppendLine("WHERE    ")
                i = True

            Else

                _sql.AppendLine("         And ")

            End If

            _sql.AppendLine("Fornecedor.Cd_Fornecedor=@CdFornecedor")

        End If


        If CdPessoaUsuaria <> 0 Then

            If i = False Then

                _sql.AppendLine("WHERE    ")
                i = True

            Else

                _sql.AppendLine("         And ")

            End If

            _sql.AppendLine("Fornecedor.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Uses the same FROM and joins as _obterSQLSelect, so for the same row and unchanged data it
    ''' returns the same No_CheckSum. Comparing a value read earlier with this one shows whether any
    ''' column of the joined tables changed in between, up to checksum collisions.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFornecedor As Int32, ByRef CdPessoaUsuaria As Int32) As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   Fornecedor")
        _sql.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Fornecedor.Cd_Fornecedor")
        _sql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        _sql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF = Pessoa.Cd_UFCob")
        _sql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        _sql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        _sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        _sql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        _sql.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        _sql.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob  On  TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")

        Dim i As Boolean

        If CdFornecedor <> 0 Then

            If i = False Then

                _sql.AppendLine("WHERE    ")
                i = True

            Else

                _sql.AppendLine("         And ")

            End If

            _sql.AppendLine("Fornecedor.Cd_Fornecedor=@CdFornecedor")

        End If


        If CdPessoaUsuaria <> 0 Then

            If i = False Then

                _sql.AppendLine("WHERE    ")
                i = True

            Else

                _sql.AppendLine("         And ")

            End If

            _sql.AppendLine("Fornecedor.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return _sql.ToString

    End Function

    
#End Region

#Region "Insert"

    ''' <summary>
    ''' Cd_Fornecedor is not generated here and must be bound by the caller. For the new supplier to
    ''' appear in the joined reads, a Pessoa row with Cd_Pessoa equal to that value must exist.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("INSERT INTO Fornecedor")
        _sql.AppendLine("           (Cd_Agencia")
        _sql.AppendLine("           ,Cd_Banco")
        _sql.AppendLine("           ,Cd_Conta")
        _sql.AppendLine("           ,Cd_Fornecedor")
        _sql.AppendLine("           ,Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Ds_EMail")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,Nm_Observacao)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_Agencia")
        _sql.AppendLine("           ,@Cd_Banco")
        _sql.AppendLine("           ,@Cd_Conta")
        _sql.AppendLine("           ,@Cd_Fornecedor")
        _sql.AppendLine("           ,@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Ds_EMail")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@Nm_Observacao)")

        Return _sql.ToString

    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Only the bank, e-mail, sync flag and observation columns are rewritten. Cd_Fornecedor and
    ''' Cd_PessoaUsuaria appear only in the WHERE, so this statement never changes a supplier's
    ''' keys.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("Update Fornecedor")
        _sql.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        _sql.AppendLine("      ,Cd_Banco = @Cd_Banco")
        _sql.AppendLine("      ,Cd_Conta = @Cd_Conta")
        _sql.AppendLine("      ,Ds_EMail = @Ds_EMail")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_Observacao = @Nm_Observacao")
        ' Both codes must match; a correct Cd_Fornecedor with a different Cd_PessoaUsuaria updates
        ' no row.
        _sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return _sql.ToString

    End Function


#End Region

#Region "Delete"

    ''' <summary>
    ''' Deletes only the Fornecedor row matching both codes. The Pessoa row with the same code is
    ''' left in place and has its own delete statement.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   Fornecedor")
        _sql.AppendLine("WHERE  Cd_Fornecedor = @Cd_Fornecedor")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return _sql.ToString

    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Reads suppliers by CPF/CNPJ text with the same column list as the other supplier reads. Its
    ''' FROM differs: Pessoa is a LEFT JOIN and the two TipoLogradouro joins are absent, so its
    ''' No_CheckSum covers a different set of columns than _obterNoCheckSumSQLSelect.
    ''' </summary>
    Friend Shared Function _obterFornecedorPeloCdCgcCpfSQL(ByVal CdCgcCpf As String) As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       Fornecedor.Cd_Fornecedor,")
        _sql.AppendLine("       Fornecedor.Cd_PessoaUsuaria,")
        _sql.AppendLine("       Fornecedor.Cd_Agencia,")
        _sql.AppendLine("       Fornecedor.Cd_Banco,")
        _sql.AppendLine("       Fornecedor.Cd_Conta,")
        _sql.AppendLine("       Fornecedor.Ds_EMail,")
        _sql.AppendLine("       Fornecedor.Ic_Sincronizado,")
        _sql.AppendLine("       Fornecedor.Nm_Observacao,")
        _sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        _sql.AppendLine("       Pessoa.Cd_Pessoa,")
        _sql.AppendLine("       Pessoa.Nm_Pessoa,")
        _sql.AppendLine("       Pessoa.Cd_CgcCpf,")
        _sql.AppendLine("       Pessoa.Cd_EpCob,")
        _sql.AppendLine("       Pessoa.Cd_Ep,")
        _sql.AppendLine("       Pessoa.Cd_IEstRg,")
        _sql.AppendLine("       Pessoa.Cd_Telefone,")
        _sql.AppendLine("       Pessoa.No_TipoPessoa,")
        _sql.AppendLine("       Pessoa.Dt_FundNasc,")
        _sql.AppendLine("       Pessoa.Nm_Fantasia,")
        _sql.AppendLine("       Pessoa.Nm_Filiacao,")
        _sql.AppendLine("       Pessoa.Fl_IssRetido,")
        _sql.AppendLine("       Pessoa.No_Imovel,")
        _sql.AppendLine("       Pessoa.Ds_ComplementoCob,")
        _sql.AppendLine("       Pessoa.No_ImovelCob,")
        _sql.AppendLine("       Pessoa.Cd_Bairro,")
        _sql.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        _sql.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        _sql.AppendLine("       Pessoa.Cd_BairroCob,")
        _sql.AppendLine("       Pessoa.Cd_CidadeCob,")
        _sql.AppendLine("       Pessoa.Cd_UfCob,")
        _sql.AppendLine("       Pessoa.Cd_UF,")
        _sql.AppendLine("       Pessoa.Cd_Cidade,")
        _sql.AppendLine("       Pessoa.Dt_Inclusao,")
        _sql.AppendLine("       Pessoa.Cd_IMunicipal,")
        _sql.AppendLine("       Pessoa.Nm_Logradouro,")
        _sql.AppendLine("       Pessoa.Nm_LogradouroCob,")
        _sql.AppendLine("       Pessoa.Ds_Complemento,")
        _sql.AppendLine("       Pessoa.Nm_Filiacao,")
        _sql.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        _sql.AppendLine("       Pessoa.No_ChecksumPAF,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   Fornecedor")
        ' Without a CdCgcCpf filter, this LEFT JOIN keeps Fornecedor rows that have no Pessoa,
        ' with null person columns. With the filter, the condition on Pessoa.Cd_CgcCpf excludes
        ' those rows again.
        _sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Fornecedor.Cd_Fornecedor")
        _sql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        _sql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF = Pessoa.Cd_UFCob")
        _sql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        _sql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        _sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        _sql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")

        Dim i As Boolean


        ' An empty or Nothing CdCgcCpf writes no WHERE, so the statement returns every supplier
        ' rather than none.
        If CdCgcCpf <> String.Empty Then

            If i = False Then

                _sql.Append("WHERE    ")
                i = True

            Else

                _sql.Append("          And ")

            End If
            _sql.AppendLine("Pessoa.Cd_CgcCpf=@CdCgcCpf")

        End If

        Return _sql.ToString

    End Function
#End Region

#Region "Validar CheckSum"

    ''' <summary>
    ''' Stores on one Pessoa row a checksum of a fixed literal plus Cd_CgcCpf, Cd_IEstRg,
    ''' Cd_IMunicipal and Nm_Pessoa, computed by SQL Server from the values already saved. Changes
    ''' to any other Pessoa column leave it unchanged.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("Update Pessoa")
        ' The literal must stay identical to the one in _selectValidarCheckSumDeRegistroPAFSQL. If
        ' only one of them changes, every row's validation stops matching.
        _sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal, Nm_Pessoa)")
        _sql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' The table-level value is simply the number of Pessoa rows, so it has to be refreshed after
    ''' each insert or delete of Pessoa. An update of existing rows does not change it.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("UPDATE CheckSumTabela")
        ' Count never returns null, so the stored value is 0 for an empty table. If no
        ' CheckSumTabela row has Nm_Tabela 'Pessoa', the UPDATE affects nothing.
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Pessoa),0) FROM Pessoa)")
        _sql.AppendLine("WHERE  Nm_Tabela = 'Pessoa'")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Compares the current Pessoa row count with the count stored by
    ''' _selectUpDateCheckSumDeTabelaPAFSQL, giving a single row with Qt_DiferencaCheckSum.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim _sql As New StringBuilder()

        ' For example, 120 rows now and 118 stored gives 2, and equal counts give 0. If the
        ' CheckSumTabela row for 'Pessoa' is missing, the subquery is null and so is the result.
        _sql.AppendLine("SELECT ABS(IsNull(Count(Cd_Pessoa),0)) - ABS((SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                                              FROM   CheckSumTabela")
        _sql.AppendLine("                                              WHERE  CheckSumTabela.Nm_Tabela = 'Pessoa')) As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM Pessoa")

        Return _sql.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim _sql As New StringBuilder()

        ' Both sides pass through ABS before subtracting, so only the magnitudes are compared. For
        ' example, stored -1234 and recomputed 1234 give 0, and stored 1234 and recomputed 1200
        ' give 34. A null stored value counts as 0, so the result equals minus the absolute value
        ' of the recomputed checksum.
        _sql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal, Nm_Pessoa)) As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM   Pessoa")
        _sql.AppendLine("WHERE  Cd_Pessoa =@Cd_Pessoa")

        Return _sql.ToString

    End Function

#End Region

#Region "Pessoa"

    ''' <summary>
    ''' Reads one person, or all persons when CdPessoa is 0, with the names of state, city and
    ''' district for both the main and the billing address, plus two e-mail columns from Cliente.
    ''' The name is returned only under the alias Nm_Fornecedor.
    ''' </summary>
    Friend Shared Function _obterPessoaSQL(ByRef CdPessoa As Int32) As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       Pessoa.Cd_Pessoa,")
        _sql.AppendLine("       Pessoa.Cd_Bairro,")
        _sql.AppendLine("       Pessoa.Cd_BairroCob,")
        _sql.AppendLine("       Pessoa.Cd_CgcCpf,")
        _sql.AppendLine("       Pessoa.Cd_Cidade,")
        _sql.AppendLine("       Pessoa.Cd_CidadeCob,")
        _sql.AppendLine("       Pessoa.Cd_Ep,")
        _sql.AppendLine("       Pessoa.Cd_EpCob,")
        _sql.AppendLine("       Pessoa.Cd_IEstRg,")
        _sql.AppendLine("       Pessoa.Cd_IMunicipal,")
        _sql.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        _sql.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        _sql.AppendLine("       Pessoa.Cd_Telefone,")
        _sql.AppendLine("       Pessoa.Cd_UF,")
        _sql.AppendLine("       Pessoa.Cd_UfCob,")
        _sql.AppendLine("       Pessoa.Ds_Complemento,")
        _sql.AppendLine("       Pessoa.Ds_ComplementoCob,")
        _sql.AppendLine("       Pessoa.Dt_FundNasc,")
        _sql.AppendLine("       Pessoa.Dt_Inclusao,")
        _sql.AppendLine("       Pessoa.Fl_IssRetido,")
        _sql.AppendLine("       Pessoa.Ic_Sincronizado,")
        _sql.AppendLine("       Pessoa.Nm_Fantasia,")
        _sql.AppendLine("       Pessoa.Nm_Filiacao,")
        _sql.AppendLine("       Pessoa.Nm_Pessoa As Nm_Fornecedor,")
        _sql.AppendLine("       Pessoa.No_ChecksumPAF,")
        _sql.AppendLine("       Pessoa.No_Imovel,")
        _sql.AppendLine("       Pessoa.No_ImovelCob,")
        _sql.AppendLine("       Pessoa.No_TipoPessoa,")
        _sql.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        ' Maps No_TipoPessoa 0 to 3 to text; a CASE takes the first WHEN that matches, so the
        ' second When 1 is never reached. Any other value, or null, yields an empty string.
        _sql.AppendLine("       Case No_TipoPessoa When 0 Then 'NENHUM' When 1 Then 'FISICA' When 2 Then 'JURIDICA' When 1 Then 'FISICA' When 3 Then 'PRODUTORRURAL' Else '' End As Ds_TipoPessoa,")
        _sql.AppendLine("       UF.Ds_SiglaUF,")
        _sql.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        _sql.AppendLine("       Cidade.Nm_Cidade,")
        _sql.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        _sql.AppendLine("       Pessoa.Nm_Logradouro,")
        _sql.AppendLine("       Pessoa.Nm_LogradouroCob,")
        _sql.AppendLine("       Bairro.Nm_Bairro,")
        _sql.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        ' Cliente is joined on its code equal to Cd_Pessoa. For a person with no Cliente row, both
        ' e-mail columns come back null.
        _sql.AppendLine("       Cliente.Nm_EMailContasPagar As Nm_EMailContasPagar,")
        _sql.AppendLine("       Cliente.Ds_EMail As Ds_EMailCliente,")
        ' This checksum spans Pessoa, the UF, Cidade, TipoLogradouro and Bairro lookups, and
        ' Cliente, so its value is not comparable with the No_CheckSum of the supplier reads.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   Pessoa")
        _sql.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        _sql.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF =Pessoa.Cd_UFCob")
        _sql.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        _sql.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        _sql.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        _sql.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")
        _sql.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        _sql.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        _sql.AppendLine("       LEFT JOIN Cliente On Cliente.Cd_Cliente = Pessoa.Cd_Pessoa")

        Dim i As Boolean

        If CdPessoa <> 0 Then

            If i = False Then

                _sql.AppendLine("WHERE    ")
                i = True

            Else

                _sql.AppendLine("         And ")

            End If

            _sql.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")

        End If

        Return _sql.ToString

    End Function

#End Region

#Region "Insert"

    ''' <summary>
    ''' Cd_Pessoa and No_ChecksumPAF are both written from bound parameters. The record validation
    ''' compares against whatever was bound here until _selectUpDateCheckSumDeRegistroPAFSQL
    ''' recomputes it on the server.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLInsert() As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("INSERT INTO Pessoa")
        _sql.AppendLine("           (Cd_Pessoa")
        _sql.AppendLine("           ,Cd_Bairro")
        _sql.AppendLine("           ,Cd_BairroCob")
        _sql.AppendLine("           ,Cd_CgcCpf")
        _sql.AppendLine("           ,Cd_Cidade")
        _sql.AppendLine("           ,Cd_CidadeCob")
        _sql.AppendLine("           ,Cd_Ep")
        _sql.AppendLine("           ,Cd_EpCob")
        _sql.AppendLine("           ,Cd_IEstRg")
        _sql.AppendLine("           ,Cd_IMunicipal")
        _sql.AppendLine("           ,Cd_TipoLogradouro")
        _sql.AppendLine("           ,Cd_TipoLogradouroCob")
        _sql.AppendLine("           ,Cd_Telefone")
        _sql.AppendLine("           ,Cd_UF")
        _sql.AppendLine("           ,Cd_UfCob")
        _sql.AppendLine("           ,Ds_Complemento")
        _sql.AppendLine("           ,Ds_ComplementoCob")
        _sql.AppendLine("           ,Dt_FundNasc")
        _sql.AppendLine("           ,Dt_Inclusao")
        _sql.AppendLine("           ,Fl_IssRetido")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,Nm_Fantasia")
        _sql.AppendLine("           ,Nm_Filiacao")
        _sql.AppendLine("           ,Nm_Pessoa")
        _sql.AppendLine("           ,No_ChecksumPAF")
        _sql.AppendLine("           ,No_Imovel")
        _sql.AppendLine("           ,No_ImovelCob")
        _sql.AppendLine("           ,No_TipoPessoa")
        _sql.AppendLine("           ,Nm_Logradouro")
        _sql.AppendLine("           ,Nm_LogradouroCob")
        _sql.AppendLine("           ,Ds_PontoDeReferencia)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_Pessoa")
        _sql.AppendLine("           ,@Cd_Bairro")
        _sql.AppendLine("           ,@Cd_BairroCob")
        _sql.AppendLine("           ,@Cd_CgcCpf")
        _sql.AppendLine("           ,@Cd_Cidade")
        _sql.AppendLine("           ,@Cd_CidadeCob")
        _sql.AppendLine("           ,@Cd_Ep")
        _sql.AppendLine("           ,@Cd_EpCob")
        _sql.AppendLine("           ,@Cd_IEstRg")
        _sql.AppendLine("           ,@Cd_IMunicipal")
        _sql.AppendLine("           ,@Cd_TipoLogradouro")
        _sql.AppendLine("           ,@Cd_TipoLogradouroCob")
        _sql.AppendLine("           ,@Cd_Telefone")
        _sql.AppendLine("           ,@Cd_UF")
        _sql.AppendLine("           ,@Cd_UfCob")
        _sql.AppendLine("           ,@Ds_Complemento")
        _sql.AppendLine("           ,@Ds_ComplementoCob")
        _sql.AppendLine("           ,@Dt_FundNasc")
        _sql.AppendLine("           ,@Dt_Inclusao")
        _sql.AppendLine("           ,@Fl_IssRetido")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@Nm_Fantasia")
        _sql.AppendLine("           ,@Nm_Filiacao")
        _sql.AppendLine("           ,@Nm_Pessoa")
        _sql.AppendLine("           ,@No_ChecksumPAF")
        _sql.AppendLine("           ,@No_Imovel")
        _sql.AppendLine("           ,@No_ImovelCob")
        _sql.AppendLine("           ,@No_TipoPessoa")
        _sql.AppendLine("           ,@Nm_Logradouro")
        _sql.AppendLine("           ,@Nm_LogradouroCob")
        _sql.AppendLine("           ,@Ds_PontoDeReferencia)")

        Return _sql.ToString

    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Rewrites every Pessoa column except the key, including No_ChecksumPAF from its parameter. A
    ''' caller changing Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal or Nm_Pessoa must bind a matching
    ''' checksum or run the record checksum update afterwards, or the record validation reports a
    ''' difference.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLUpdate() As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("Update Pessoa")
        _sql.AppendLine("SET    Cd_Bairro = @Cd_Bairro")
        _sql.AppendLine("      ,Cd_BairroCob = @Cd_BairroCob")
        _sql.AppendLine("      ,Cd_CgcCpf = @Cd_CgcCpf")
        _sql.AppendLine("      ,Cd_Cidade = @Cd_Cidade")
        _sql.AppendLine("      ,Cd_CidadeCob = @Cd_CidadeCob")
        _sql.AppendLine("      ,Cd_Ep = @Cd_Ep")
        _sql.AppendLine("      ,Cd_EpCob = @Cd_EpCob")
        _sql.AppendLine("      ,Cd_IEstRg = @Cd_IEstRg")
        _sql.AppendLine("      ,Cd_IMunicipal = @Cd_IMunicipal")
        _sql.AppendLine("      ,Cd_TipoLogradouro = @Cd_TipoLogradouro")
        _sql.AppendLine("      ,Cd_TipoLogradouroCob = @Cd_TipoLogradouroCob")
        _sql.AppendLine("      ,Cd_Telefone = @Cd_Telefone")
        _sql.AppendLine("      ,Cd_UF = @Cd_UF")
        _sql.AppendLine("      ,Cd_UfCob = @Cd_UfCob")
        _sql.AppendLine("      ,Ds_Complemento = @Ds_Complemento")
        _sql.AppendLine("      ,Ds_ComplementoCob = @Ds_ComplementoCob")
        _sql.AppendLine("      ,Dt_FundNasc = @Dt_FundNasc")
        _sql.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        _sql.AppendLine("      ,Fl_IssRetido = @Fl_IssRetido")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_Fantasia = @Nm_Fantasia")
        _sql.AppendLine("      ,Nm_Filiacao = @Nm_Filiacao")
        _sql.AppendLine("      ,Nm_Pessoa = @Nm_Pessoa")
        _sql.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        _sql.AppendLine("      ,No_Imovel = @No_Imovel")
        _sql.AppendLine("      ,No_ImovelCob = @No_ImovelCob")
        _sql.AppendLine("      ,No_TipoPessoa = @No_TipoPessoa")
        _sql.AppendLine("      ,Nm_Logradouro =@Nm_Logradouro")
        _sql.AppendLine("      ,Nm_LogradouroCob =@Nm_LogradouroCob")
        _sql.AppendLine("      ,Ds_PontoDeReferencia =@Ds_PontoDeReferencia")
        _sql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return _sql.ToString

    End Function


#End Region

#Region "Delete"

    ''' <summary>
    ''' Removes the person by code. Fornecedor rows with this code then disappear from the joined
    ''' supplier reads, and the stored table count no longer matches until
    ''' _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLDelete() As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   Pessoa")
        _sql.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return _sql.ToString

    End Function


#End Region

#Region "Existe"

    ''' <summary>
    ''' Returns only Cd_Pessoa, so a caller can test for a row without reading the full record.
    ''' </summary>
    Friend Shared Function _existePessoaSQLSelect(ByRef CdPessoa As Int32) As String

        Dim _sql As New StringBuilder()

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       Pessoa.Cd_Pessoa")
        _sql.AppendLine("FROM   Pessoa")

        Dim i As Boolean

        ' With CdPessoa 0, no WHERE is written and the statement returns every Pessoa code, which
        ' yields rows whenever the table is not empty.
        If CdPessoa <> 0 Then

            If i = False Then

                _sql.AppendLine("WHERE    ")
                i = True

            Else

                _sql.AppendLine("         And ")

            End If

            _sql.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")

        End If

        Return _sql.ToString

    End Function


#End Region

End Class
