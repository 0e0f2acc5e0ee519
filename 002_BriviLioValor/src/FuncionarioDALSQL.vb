' Builds the SQL Server statement text used to read, create, change and remove employee rows
' (Funcionario) and the Pessoa rows they join to by sharing the same code, plus statements that
' stamp and check checksums on Pessoa. Every function is Shared, the class keeps no state, and
' each function only returns a string; the caller executes it and binds the @-parameters it names.
' The select builders add their WHERE clause one filter at a time, so a zero or empty argument
' leaves that filter out. The reads return a BINARY_CHECKSUM(*) column, and
' _obterNoCheckSumSQLSelect rebuilds the same FROM clause so that value can be compared later.
Option Explicit On
Option Strict On

Friend Class FuncionarioDALSQL

#Region "Métodos Sobrecarregados"

#Region "Friends"
#Region "Métodos"


    ''' <summary>
    ''' Faz Pesquisas Dinamicas
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        ' Returns a two-statement batch in which the SELECT reads the current counter for
        ' 'Cd_Pessoa' before the UPDATE in the same batch raises it by one, so the value handed
        ' out is the old one and the next one is left stored. The returned number is built from
        ' text, not by arithmetic: No_Sequencial 15 and Parametro.No_BD 3 become '15' + '3' =
        ' '153', then the integer 153. Once the joined digits exceed 2147483647, for example
        ' '2147483' + '648', the Convert to integer raises an error.
        Dim cSQL As New System.Text.StringBuilder
        cSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' No join condition links the two tables, so each SequenciadorGeral row that passes the
        ' filter is paired with each Parametro row, and the SELECT returns one row per pair.
        cSQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        cSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")

        ' Runs after the SELECT in the same batch, so the value already returned is the one before
        ' the increment; putting the UPDATE first would return the next number and skip the
        ' current one.
        cSQL.AppendLine("UPDATE SequenciadorGeral ")
        cSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        cSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Faz Pesquisas Dinamicas
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(
                                              Optional ByVal CdFuncionario As Integer = 0,
                                              Optional ByVal CdPessoaUsuaria As Integer = 0,
                                              Optional ByVal NmFuncionario As String = "",
                                              Optional ByVal CdCgcCpf As String = "",
                                              Optional ByVal CdIEstRg As String = ""
                        ) As String
        ' Builds the full employee read: every Funcionario column, the Pessoa row whose Cd_Pessoa
        ' equals Cd_Funcionario, and the names of the function, state, city and neighbourhood for
        ' both the main address and the Cob address. Each argument adds one AND-ed condition only
        ' when it is non-zero or non-empty. With every argument at its default, no WHERE is
        ' written and all employees that have a Pessoa row come back.
        Dim cSQL As New System.Text.StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       Funcionario.Cd_Funcionario,")
        cSQL.AppendLine("       Funcionario.Cd_PessoaUsuaria,")
        cSQL.AppendLine("       Funcionario.Cd_Banco,")
        cSQL.AppendLine("       Funcionario.Cd_Agencia,")
        cSQL.AppendLine("       Funcionario.Dv_Agencia,")
        cSQL.AppendLine("       Funcionario.Cd_Conta,")
        cSQL.AppendLine("       Funcionario.Dv_Conta,")
        cSQL.AppendLine("       Funcionario.Cd_CidadeNaturalidade,")
        cSQL.AppendLine("       Funcionario.Cd_Funcao,")
        cSQL.AppendLine("       Funcionario.Cd_HorarioTrabalho,")
        cSQL.AppendLine("       Funcionario.Cd_TipoEstadoCivil,")
        cSQL.AppendLine("       Funcionario.Cd_UFNaturalidade,")
        cSQL.AppendLine("       Funcionario.Dt_Admissao,")
        cSQL.AppendLine("       Funcionario.Dt_Demissao,")
        cSQL.AppendLine("       Funcionario.Fl_PermitirDigNumCracha,")
        cSQL.AppendLine("       Funcionario.Ic_Sincronizado,")
        cSQL.AppendLine("       Funcionario.Nm_CatCNH,")
        cSQL.AppendLine("       Funcionario.Nm_CategoriaCertAlistamento,")
        cSQL.AppendLine("       Funcionario.Nm_CertAlistamento,")
        cSQL.AppendLine("       Funcionario.Nm_CNH,")
        cSQL.AppendLine("       Funcionario.Nm_Conjuge,")
        cSQL.AppendLine("       Funcionario.Nm_CTPS,")
        cSQL.AppendLine("       Funcionario.Nm_SerieCertAlistamento,")
        cSQL.AppendLine("       Funcionario.Nm_SerieCTPS,")
        cSQL.AppendLine("       Funcionario.No_PisPasep,")
        cSQL.AppendLine("       Funcionario.No_SecaoEleitoral,")
        cSQL.AppendLine("       Funcionario.No_TituloEleitor,")
        cSQL.AppendLine("       Funcionario.No_ZonaEleitoral,")
        cSQL.AppendLine("       Funcionario.Qt_DepMenor14Anos,")
        cSQL.AppendLine("       Funcionario.Qt_HorasBancoHoras,")
        cSQL.AppendLine("       Funcionario.Tp_GrauInstrucao,")
        cSQL.AppendLine("       Funcionario.Tp_Nacionalidade,")
        cSQL.AppendLine("       Funcionario.Tp_OptanteValeTransporte,")
        cSQL.AppendLine("       Funcionario.Tp_Sexo,")
        cSQL.AppendLine("       Funcionario.No_Cor,")
        cSQL.AppendLine("       Funcao.Nm_Funcao,")
        ' Nm_Pessoa is returned twice, once under the alias Nm_Funcionario and once under its own
        ' name, so a reader can look up either column name.
        cSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        cSQL.AppendLine("       Pessoa.Cd_Pessoa,")
        cSQL.AppendLine("       Pessoa.Nm_Pessoa,")
        cSQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        cSQL.AppendLine("       Pessoa.Cd_EpCob,")
        cSQL.AppendLine("       Pessoa.Cd_Ep,")
        cSQL.AppendLine("       Pessoa.Cd_IEstRg,")
        cSQL.AppendLine("       Pessoa.Cd_Telefone,")
        cSQL.AppendLine("       Pessoa.No_TipoPessoa,")
        cSQL.AppendLine("       Pessoa.Dt_FundNasc,")
        cSQL.AppendLine("       Pessoa.Nm_Fantasia,")
        cSQL.AppendLine("       Pessoa.Nm_Filiacao,")
        cSQL.AppendLine("       Pessoa.Fl_IssRetido,")
        cSQL.AppendLine("       Pessoa.No_Imovel,")
        cSQL.AppendLine("       Pessoa.Ds_ComplementoCob,")
        cSQL.AppendLine("       Pessoa.No_ImovelCob,")
        cSQL.AppendLine("       Pessoa.Cd_Bairro,")
        cSQL.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        cSQL.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        cSQL.AppendLine("       Pessoa.Cd_BairroCob,")
        cSQL.AppendLine("       Pessoa.Cd_CidadeCob,")
        cSQL.AppendLine("       Pessoa.Cd_UfCob,")
        cSQL.AppendLine("       Pessoa.Cd_UF,")
        cSQL.AppendLine("       Pessoa.Cd_Cidade,")
        cSQL.AppendLine("       Pessoa.Dt_Inclusao,")
        cSQL.AppendLine("       Pessoa.Cd_IMunicipal,")
        cSQL.AppendLine("       Pessoa.Ds_Complemento,")
        cSQL.AppendLine("       Pessoa.No_ChecksumPAF,")
        cSQL.AppendLine("       Pessoa.Nm_Logradouro,")
        cSQL.AppendLine("       Pessoa.Nm_LogradouroCob,")
        cSQL.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        cSQL.AppendLine("       UF.Ds_SiglaUF,")
        cSQL.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        cSQL.AppendLine("       Cidade.Nm_Cidade,")
        cSQL.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        cSQL.AppendLine("       Bairro.Nm_Bairro,")
        cSQL.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        ' BINARY_CHECKSUM(*) hashes the columns of every table in the FROM clause for that row,
        ' not only the listed ones, so a change to the Funcionario, Pessoa or joined lookup row
        ' will usually change the value. _obterNoCheckSumSQLSelect rebuilds this exact FROM clause
        ' so its result can be compared with this column for the same row.
        cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cSQL.AppendLine("FROM   Funcionario")
        ' The INNER JOIN drops any Funcionario whose code has no matching Pessoa.Cd_Pessoa, so a
        ' Pessoa row with that code must exist before this query can find the employee. The LEFT
        ' JOINs that follow keep the row and leave the looked-up names NULL when a code has no
        ' match or is NULL.
        cSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Funcionario.Cd_Funcionario")
        cSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        cSQL.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF = Pessoa.Cd_UFCob")
        cSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        cSQL.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        cSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        cSQL.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        cSQL.AppendLine("       LEFT JOIN Funcao On Funcao.Cd_Funcao = Funcionario.Cd_Funcao")
        ' bTemWhere starts False by default, so the first filter that applies writes WHERE and
        ' each later one writes And before its condition. Example: CdFuncionario = 7 and CdCgcCpf
        ' = '123', with the rest defaulted, yields WHERE, the Cd_Funcionario condition, And, then
        ' the Cd_CgcCpf condition. Each keyword and condition sits on its own line, which SQL
        ' Server reads as ordinary whitespace.
        Dim bTemWhere As Boolean

        If CdFuncionario <> 0 Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            ' Only the placeholder is written here. Whenever CdFuncionario is non-zero, the caller
            ' must add @CdFuncionario to the command, or SQL Server rejects the statement because
            ' the variable is undeclared.
            cSQL.AppendLine("Funcionario.Cd_Funcionario=@CdFuncionario")
        End If


        If CdPessoaUsuaria <> 0 Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Funcionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' A Nothing argument also skips this filter, because Visual Basic's = and <> treat Nothing
        ' as equal to an empty string. LIKE is applied without added wildcards, so the caller's
        ' value decides the match: 'Ana%' finds names that start with Ana, while 'Ana' alone
        ' matches only that exact name, subject to the column collation.
        If NmFuncionario <> "" Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Pessoa.Nm_Pessoa like @NmFuncionario")
        End If


        ' Exact equality on the stored document text. Nothing here strips or formats the value, so
        ' it must match the stored text character for character, punctuation included.
        If CdCgcCpf <> String.Empty Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Pessoa.Cd_CgcCpf =@CdCgcCpf")
        End If


        ' Uses the same equality rule as the document number above. This filter, the name filter
        ' and the document filter are tested against Pessoa, while the two numeric filters are
        ' tested against Funcionario.
        If CdIEstRg <> String.Empty Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Pessoa.Cd_IEstRg =@CdIEstRg")
        End If

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Faz Pesquisas Dinamicas
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Returns the same column list and joins as _consultarSQLSelect, limited to the two key
        ' filters. With both keys it reads one employee pair, with one key it can return several
        ' rows, and with both zero it writes no WHERE and returns every employee. The ByRef
        ' arguments are only read here and never assigned.
        Dim cSQL As New System.Text.StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       Funcionario.Cd_Funcionario,")
        cSQL.AppendLine("       Funcionario.Cd_PessoaUsuaria,")
        cSQL.AppendLine("       Funcionario.Cd_Banco,")
        cSQL.AppendLine("       Funcionario.Cd_Agencia,")
        cSQL.AppendLine("       Funcionario.Dv_Agencia,")
        cSQL.AppendLine("       Funcionario.Cd_Conta,")
        cSQL.AppendLine("       Funcionario.Dv_Conta,")
        cSQL.AppendLine("       Funcionario.Cd_CidadeNaturalidade,")
        cSQL.AppendLine("       Funcionario.Cd_Funcao,")
        cSQL.AppendLine("       Funcionario.Cd_HorarioTrabalho,")
        cSQL.AppendLine("       Funcionario.Cd_TipoEstadoCivil,")
        cSQL.AppendLine("       Funcionario.Cd_UFNaturalidade,")
        cSQL.AppendLine("       Funcionario.Dt_Admissao,")
        cSQL.AppendLine("       Funcionario.Dt_Demissao,")
        cSQL.AppendLine("       Funcionario.Fl_PermitirDigNumCracha,")
        cSQL.AppendLine("       Funcionario.Ic_Sincronizado,")
        cSQL.AppendLine("       Funcionario.Nm_CatCNH,")
        cSQL.AppendLine("       Funcionario.Nm_CategoriaCertAlistamento,")
        cSQL.AppendLine("       Funcionario.Nm_CertAlistamento,")
        cSQL.AppendLine("       Funcionario.Nm_CNH,")
        cSQL.AppendLine("       Funcionario.Nm_Conjuge,")
        cSQL.AppendLine("       Funcionario.Nm_CTPS,")
        cSQL.AppendLine("       Funcionario.Nm_SerieCertAlistamento,")
        cSQL.AppendLine("       Funcionario.Nm_SerieCTPS,")
        cSQL.AppendLine("       Funcionario.No_PisPasep,")
        cSQL.AppendLine("       Funcionario.No_SecaoEleitoral,")
        cSQL.AppendLine("       Funcionario.No_TituloEleitor,")
        cSQL.AppendLine("       Funcionario.No_ZonaEleitoral,")
        cSQL.AppendLine("       Funcionario.Qt_DepMenor14Anos,")
        cSQL.AppendLine("       Funcionario.Qt_HorasBancoHoras,")
        cSQL.AppendLine("       Funcionario.Tp_GrauInstrucao,")
        cSQL.AppendLine("       Funcionario.Tp_Nacionalidade,")
        cSQL.AppendLine("       Funcionario.Tp_OptanteValeTransporte,")
        cSQL.AppendLine("       Funcionario.Tp_Sexo,")
        cSQL.AppendLine("       Funcionario.No_Cor,")
        cSQL.AppendLine("       Funcao.Nm_Funcao,")
        cSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        cSQL.AppendLine("       Pessoa.Cd_Pessoa,")
        cSQL.AppendLine("       Pessoa.Nm_Pessoa,")
        cSQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        cSQL.AppendLine("       Pessoa.Cd_EpCob,")
        cSQL.AppendLine("       Pessoa.Cd_Ep,")
        cSQL.AppendLine("       Pessoa.Cd_IEstRg,")
        cSQL.AppendLine("       Pessoa.Cd_Telefone,")
        cSQL.AppendLine("       Pessoa.No_TipoPessoa,")
        cSQL.AppendLine("       Pessoa.Dt_FundNasc,")
        cSQL.AppendLine("       Pessoa.Nm_Fantasia,")
        cSQL.AppendLine("       Pessoa.Nm_Filiacao,")
        cSQL.AppendLine("       Pessoa.Fl_IssRetido,")
        cSQL.AppendLine("       Pessoa.No_Imovel,")
        cSQL.AppendLine("       Pessoa.Ds_ComplementoCob,")
        cSQL.AppendLine("       Pessoa.No_ImovelCob,")
        cSQL.AppendLine("       Pessoa.Cd_Bairro,")
        cSQL.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        cSQL.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        cSQL.AppendLine("       Pessoa.Cd_BairroCob,")
        cSQL.AppendLine("       Pessoa.Cd_CidadeCob,")
        cSQL.AppendLine("       Pessoa.Cd_UfCob,")
        cSQL.AppendLine("       Pessoa.Cd_UF,")
        cSQL.AppendLine("       Pessoa.Cd_Cidade,")
        cSQL.AppendLine("       Pessoa.Dt_Inclusao,")
        cSQL.AppendLine("       Pessoa.Cd_IMunicipal,")
        cSQL.AppendLine("       Pessoa.Ds_Complemento,")
        cSQL.AppendLine("       Pessoa.No_ChecksumPAF,")
        cSQL.AppendLine("       Pessoa.Nm_Logradouro,")
        cSQL.AppendLine("       Pessoa.Nm_LogradouroCob,")
        cSQL.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        cSQL.AppendLine("       UF.Ds_SiglaUF,")
        cSQL.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        cSQL.AppendLine("       Cidade.Nm_Cidade,")
        cSQL.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        cSQL.AppendLine("       Bairro.Nm_Bairro,")
        cSQL.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        ' Hashes the same FROM clause as _consultarSQLSelect and _obterNoCheckSumSQLSelect, so a
        ' value read here can later be compared with _obterNoCheckSumSQLSelect run with the same
        ' keys. Equal values mean the joined row most likely did not change in between.
        cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cSQL.AppendLine("FROM   Funcionario")
        cSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Funcionario.Cd_Funcionario")
        cSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        cSQL.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF = Pessoa.Cd_UFCob")
        cSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        cSQL.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        cSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        cSQL.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        cSQL.AppendLine("       LEFT JOIN Funcao On Funcao.Cd_Funcao = Funcionario.Cd_Funcao")
        Dim bTemWhere As Boolean

        ' The filters are written in the same order and under the same rules as in
        ' _obterNoCheckSumSQLSelect, so for the same arguments both statements select the same
        ' rows.
        If CdFuncionario <> 0 Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Funcionario.Cd_Funcionario=@CdFuncionario")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Funcionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cSQL.ToString
    End Function


    ''' <summary>
    ''' Pesquisa Funcionario pelo Cd_CgcCpf
    ''' </summary>
    Friend Shared Function _obteFuncionarioPeloCdCgcCpfSQL(ByVal CdCgcCpf As String) As String
        ' Looks employees up by the Pessoa document number. Unlike the other employee reads,
        ' Pessoa is LEFT JOINed here, so when no filter is written every Funcionario row comes
        ' back, and rows without a Pessoa row carry NULL in all Pessoa and address columns. Once
        ' the filter is written, the WHERE test on Pessoa.Cd_CgcCpf rejects those NULL rows, and
        ' the result matches what an inner join would give.
        Dim cSQL As New System.Text.StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       Funcionario.Cd_Funcionario,")
        cSQL.AppendLine("       Funcionario.Cd_PessoaUsuaria,")
        cSQL.AppendLine("       Funcionario.Cd_Banco,")
        cSQL.AppendLine("       Funcionario.Cd_Agencia,")
        cSQL.AppendLine("       Funcionario.Dv_Agencia,")
        cSQL.AppendLine("       Funcionario.Cd_Conta,")
        cSQL.AppendLine("       Funcionario.Dv_Conta,")
        cSQL.AppendLine("       Funcionario.Cd_CidadeNaturalidade,")
        cSQL.AppendLine("       Funcionario.Cd_Funcao,")
        cSQL.AppendLine("       Funcionario.Cd_HorarioTrabalho,")
        cSQL.AppendLine("       Funcionario.Cd_TipoEstadoCivil,")
        cSQL.AppendLine("       Funcionario.Cd_UFNaturalidade,")
        cSQL.AppendLine("       Funcionario.Dt_Admissao,")
        cSQL.AppendLine("       Funcionario.Dt_Demissao,")
        cSQL.AppendLine("       Funcionario.Fl_PermitirDigNumCracha,")
        cSQL.AppendLine("       Funcionario.Ic_Sincronizado,")
        cSQL.AppendLine("       Funcionario.Nm_CatCNH,")
        cSQL.AppendLine("       Funcionario.Nm_CategoriaCertAlistamento,")
        cSQL.AppendLine("       Funcionario.Nm_CertAlistamento,")
        cSQL.AppendLine("       Funcionario.Nm_CNH,")
        cSQL.AppendLine("       Funcionario.Nm_Conjuge,")
        cSQL.AppendLine("       Funcionario.Nm_CTPS,")
        cSQL.AppendLine("       Funcionario.Nm_SerieCertAlistamento,")
        cSQL.AppendLine("       Funcionario.Nm_SerieCTPS,")
        cSQL.AppendLine("       Funcionario.No_PisPasep,")
        cSQL.AppendLine("       Funcionario.No_SecaoEleitoral,")
        cSQL.AppendLine("       Funcionario.No_TituloEleitor,")
        cSQL.AppendLine("       Funcionario.No_ZonaEleitoral,")
        cSQL.AppendLine("       Funcionario.Qt_DepMenor14Anos,")
        cSQL.AppendLine("       Funcionario.Qt_HorasBancoHoras,")
        cSQL.AppendLine("       Funcionario.Tp_GrauInstrucao,")
        cSQL.AppendLine("       Funcionario.Tp_Nacionalidade,")
        cSQL.AppendLine("       Funcionario.Tp_OptanteValeTransporte,")
        cSQL.AppendLine("       Funcionario.Tp_Sexo,")
        cSQL.AppendLine("       Funcionario.No_Cor,")
        cSQL.AppendLine("       Funcao.Nm_Funcao,")
        cSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        cSQL.AppendLine("       Pessoa.Cd_Pessoa,")
        cSQL.AppendLine("       Pessoa.Nm_Pessoa,")
        cSQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        cSQL.AppendLine("       Pessoa.Cd_EpCob,")
        cSQL.AppendLine("       Pessoa.Cd_Ep,")
        cSQL.AppendLine("       Pessoa.Cd_IEstRg,")
        cSQL.AppendLine("       Pessoa.Cd_Telefone,")
        cSQL.AppendLine("       Pessoa.No_TipoPessoa,")
        cSQL.AppendLine("       Pessoa.Dt_FundNasc,")
        cSQL.AppendLine("       Pessoa.Nm_Fantasia,")
        cSQL.AppendLine("       Pessoa.Nm_Filiacao,")
        cSQL.AppendLine("       Pessoa.Fl_IssRetido,")
        cSQL.AppendLine("       Pessoa.No_Imovel,")
        cSQL.AppendLine("       Pessoa.Ds_ComplementoCob,")
        cSQL.AppendLine("       Pessoa.No_ImovelCob,")
        cSQL.AppendLine("       Pessoa.Cd_Bairro,")
        cSQL.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        cSQL.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        cSQL.AppendLine("       Pessoa.Cd_BairroCob,")
        cSQL.AppendLine("       Pessoa.Cd_CidadeCob,")
        cSQL.AppendLine("       Pessoa.Cd_UfCob,")
        cSQL.AppendLine("       Pessoa.Cd_UF,")
        cSQL.AppendLine("       Pessoa.Cd_Cidade,")
        cSQL.AppendLine("       Pessoa.Dt_Inclusao,")
        cSQL.AppendLine("       Pessoa.Cd_IMunicipal,")
        cSQL.AppendLine("       Pessoa.Ds_Complemento,")
        cSQL.AppendLine("       Pessoa.No_ChecksumPAF,")
        cSQL.AppendLine("       Pessoa.Nm_Logradouro,")
        cSQL.AppendLine("       Pessoa.Nm_LogradouroCob,")
        cSQL.AppendLine("       Pessoa.Ds_PontoDeReferencia,")
        cSQL.AppendLine("       UF.Ds_SiglaUF,")
        cSQL.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        cSQL.AppendLine("       Cidade.Nm_Cidade,")
        cSQL.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        cSQL.AppendLine("       Bairro.Nm_Bairro,")
        cSQL.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cSQL.AppendLine("FROM   Funcionario")
        cSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Funcionario.Cd_Funcionario")
        cSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        cSQL.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF = Pessoa.Cd_UFCob")
        cSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        cSQL.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        cSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        cSQL.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        cSQL.AppendLine("       LEFT JOIN Funcao On Funcao.Cd_Funcao = Funcionario.Cd_Funcao")
        Dim bTemWhere As Boolean


        ' Only one filter exists, so when it applies it always opens the WHERE. An empty or
        ' Nothing CdCgcCpf writes no WHERE, and every employee is returned.
        If CdCgcCpf <> String.Empty Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Pessoa.Cd_CgcCpf = @CdCgcCpf")
        End If


        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Faz Pesquisas Dinamicas
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Reads only Funcionario, with no joins and no checksum column, so an employee is found
        ' here even when it has no Pessoa row, unlike _obterSQLSelect. Existence shows as rows
        ' coming back. With both keys zero the statement returns every employee, so a zero key
        ' does not test for a missing employee.
        Dim cSQL As New System.Text.StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       Funcionario.Cd_PessoaUsuaria,")
        cSQL.AppendLine("       Funcionario.Cd_Banco,")
        cSQL.AppendLine("       Funcionario.Cd_Agencia,")
        cSQL.AppendLine("       Funcionario.Dv_Agencia,")
        cSQL.AppendLine("       Funcionario.Cd_Conta,")
        cSQL.AppendLine("       Funcionario.Dv_Conta,")
        cSQL.AppendLine("       Funcionario.Cd_CidadeNaturalidade,")
        cSQL.AppendLine("       Funcionario.Cd_Funcao,")
        cSQL.AppendLine("       Funcionario.Cd_Funcionario,")
        cSQL.AppendLine("       Funcionario.Cd_HorarioTrabalho,")
        cSQL.AppendLine("       Funcionario.Cd_TipoEstadoCivil,")
        cSQL.AppendLine("       Funcionario.Cd_UFNaturalidade,")
        cSQL.AppendLine("       Funcionario.Dt_Admissao,")
        cSQL.AppendLine("       Funcionario.Dt_Demissao,")
        cSQL.AppendLine("       Funcionario.Fl_PermitirDigNumCracha,")
        cSQL.AppendLine("       Funcionario.Ic_Sincronizado,")
        cSQL.AppendLine("       Funcionario.Nm_CatCNH,")
        cSQL.AppendLine("       Funcionario.Nm_CategoriaCertAlistamento,")
        cSQL.AppendLine("       Funcionario.Nm_CertAlistamento,")
        cSQL.AppendLine("       Funcionario.Nm_CNH,")
        cSQL.AppendLine("       Funcionario.Nm_Conjuge,")
        cSQL.AppendLine("       Funcionario.Nm_CTPS,")
        cSQL.AppendLine("       Funcionario.Nm_SerieCertAlistamento,")
        cSQL.AppendLine("       Funcionario.Nm_SerieCTPS,")
        cSQL.AppendLine("       Funcionario.No_PisPasep,")
        cSQL.AppendLine("       Funcionario.No_SecaoEleitoral,")
        cSQL.AppendLine("       Funcionario.No_TituloEleitor,")
        cSQL.AppendLine("       Funcionario.No_ZonaEleitoral,")
        cSQL.AppendLine("       Funcionario.Qt_DepMenor14Anos,")
        cSQL.AppendLine("       Funcionario.Qt_HorasBancoHoras,")
        cSQL.AppendLine("       Funcionario.Tp_GrauInstrucao,")
        cSQL.AppendLine("       Funcionario.Tp_Nacionalidade,")
        cSQL.AppendLine("       Funcionario.Tp_OptanteValeTransporte,")
        cSQL.AppendLine("       Funcionario.No_Cor,")
        ' Tp_Sexo is the last item in the list and so has no trailing comma; a column appended
        ' after it needs a comma added to this line.
        cSQL.AppendLine("       Funcionario.Tp_Sexo")
        cSQL.AppendLine("FROM   Funcionario")
        Dim bTemWhere As Boolean

        If CdFuncionario <> 0 Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Funcionario.Cd_Funcionario=@CdFuncionario")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Funcionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cSQL.ToString
    End Function

    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Returns only the checksum column, over the same FROM and joins as _consultarSQLSelect
        ' and _obterSQLSelect. BINARY_CHECKSUM(*) depends on the FROM clause, not on the select
        ' list, so for the same row with unchanged data this value equals the No_CheckSum those
        ' queries returned. Adding or removing a join in only one of these builders breaks that
        ' equality.
        Dim cSQL As New System.Text.StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cSQL.AppendLine("FROM   Funcionario")
        cSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Funcionario.Cd_Funcionario")
        cSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        cSQL.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF = Pessoa.Cd_UFCob")
        cSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        cSQL.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        cSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        cSQL.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        cSQL.AppendLine("       LEFT JOIN Funcao On Funcao.Cd_Funcao = Funcionario.Cd_Funcao")
        Dim bTemWhere As Boolean

        If CdFuncionario <> 0 Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Funcionario.Cd_Funcionario=@CdFuncionario")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Funcionario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return cSQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        ' Inserts one Funcionario row in which every column, including Cd_Funcionario and
        ' Cd_PessoaUsuaria, comes from the caller; nothing here generates a key. Because the
        ' employee reads INNER JOIN Pessoa on Cd_Pessoa = Cd_Funcionario, a Pessoa row with the
        ' same code is needed before the new employee appears in them.
        Dim cSQL As New System.Text.StringBuilder

        cSQL.AppendLine("INSERT INTO Funcionario")
        cSQL.AppendLine("           (Cd_Banco")
        cSQL.AppendLine("           ,Cd_Agencia")
        cSQL.AppendLine("           ,Dv_Agencia")
        cSQL.AppendLine("           ,Cd_Conta")
        cSQL.AppendLine("           ,Dv_Conta")
        cSQL.AppendLine("           ,Cd_CidadeNaturalidade")
        cSQL.AppendLine("           ,Cd_Funcao")
        cSQL.AppendLine("           ,Cd_Funcionario")
        cSQL.AppendLine("           ,Cd_HorarioTrabalho")
        cSQL.AppendLine("           ,Cd_PessoaUsuaria")
        cSQL.AppendLine("           ,Cd_TipoEstadoCivil")
        cSQL.AppendLine("           ,Cd_UFNaturalidade")
        cSQL.AppendLine("           ,Dt_Admissao")
        cSQL.AppendLine("           ,Dt_Demissao")
        cSQL.AppendLine("           ,Fl_PermitirDigNumCracha")
        cSQL.AppendLine("           ,Ic_Sincronizado")
        cSQL.AppendLine("           ,Nm_CatCNH")
        cSQL.AppendLine("           ,Nm_CategoriaCertAlistamento")
        cSQL.AppendLine("           ,Nm_CertAlistamento")
        cSQL.AppendLine("           ,Nm_CNH")
        cSQL.AppendLine("           ,Nm_Conjuge")
        cSQL.AppendLine("           ,Nm_CTPS")
        cSQL.AppendLine("           ,Nm_SerieCertAlistamento")
        cSQL.AppendLine("           ,Nm_SerieCTPS")
        cSQL.AppendLine("           ,No_PisPasep")
        cSQL.AppendLine("           ,No_SecaoEleitoral")
        cSQL.AppendLine("           ,No_TituloEleitor")
        cSQL.AppendLine("           ,No_ZonaEleitoral")
        cSQL.AppendLine("           ,Qt_DepMenor14Anos")
        cSQL.AppendLine("           ,Qt_HorasBancoHoras")
        cSQL.AppendLine("           ,Tp_GrauInstrucao")
        cSQL.AppendLine("           ,Tp_Nacionalidade")
        cSQL.AppendLine("           ,Tp_OptanteValeTransporte")
        cSQL.AppendLine("           ,Tp_Sexo")
        cSQL.AppendLine("           ,No_Cor)")
        ' The column list and the VALUES list pair up by position, and each placeholder is the
        ' column name prefixed with @. A column added to one list must be added at the same
        ' position in the other, and a parameter with that name must be bound.
        cSQL.AppendLine("VALUES")
        cSQL.AppendLine("           (@Cd_Banco")
        cSQL.AppendLine("           ,@Cd_Agencia")
        cSQL.AppendLine("           ,@Dv_Agencia")
        cSQL.AppendLine("           ,@Cd_Conta")
        cSQL.AppendLine("           ,@Dv_Conta")
        cSQL.AppendLine("           ,@Cd_CidadeNaturalidade")
        cSQL.AppendLine("           ,@Cd_Funcao")
        cSQL.AppendLine("           ,@Cd_Funcionario")
        cSQL.AppendLine("           ,@Cd_HorarioTrabalho")
        cSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        cSQL.AppendLine("           ,@Cd_TipoEstadoCivil")
        cSQL.AppendLine("           ,@Cd_UFNaturalidade")
        cSQL.AppendLine("           ,@Dt_Admissao")
        cSQL.AppendLine("           ,@Dt_Demissao")
        cSQL.AppendLine("           ,@Fl_PermitirDigNumCracha")
        cSQL.AppendLine("           ,@Ic_Sincronizado")
        cSQL.AppendLine("           ,@Nm_CatCNH")
        cSQL.AppendLine("           ,@Nm_CategoriaCertAlistamento")
        cSQL.AppendLine("           ,@Nm_CertAlistamento")
        cSQL.AppendLine("           ,@Nm_CNH")
        cSQL.AppendLine("           ,@Nm_Conjuge")
        cSQL.AppendLine("           ,@Nm_CTPS")
        cSQL.AppendLine("           ,@Nm_SerieCertAlistamento")
        cSQL.AppendLine("           ,@Nm_SerieCTPS")
        cSQL.AppendLine("           ,@No_PisPasep")
        cSQL.AppendLine("           ,@No_SecaoEleitoral")
        cSQL.AppendLine("           ,@No_TituloEleitor")
        cSQL.AppendLine("           ,@No_ZonaEleitoral")
        cSQL.AppendLine("           ,@Qt_DepMenor14Anos")
        cSQL.AppendLine("           ,@Qt_HorasBancoHoras")
        cSQL.AppendLine("           ,@Tp_GrauInstrucao")
        cSQL.AppendLine("           ,@Tp_Nacionalidade")
        cSQL.AppendLine("           ,@Tp_OptanteValeTransporte")
        cSQL.AppendLine("           ,@Tp_Sexo")
        cSQL.AppendLine("           ,@No_Cor)")

        Return cSQL.ToString
    End Function

    Friend Shared Function _consultarSQLUpdate() As String
        ' Rewrites every non-key column, so the caller must send all current values and not only
        ' the changed ones; a parameter bound as NULL overwrites whatever was stored.
        ' Cd_Funcionario and Cd_PessoaUsuaria are not in SET, so this statement cannot change
        ' them.
        Dim cSQL As New System.Text.StringBuilder

        cSQL.AppendLine("Update Funcionario")
        cSQL.AppendLine("SET    Cd_Banco = @Cd_Banco")
        cSQL.AppendLine("      ,Cd_Agencia = @Cd_Agencia")
        cSQL.AppendLine("      ,Dv_Agencia = @Dv_Agencia")
        cSQL.AppendLine("      ,Cd_Conta = @Cd_Conta")
        cSQL.AppendLine("      ,Dv_Conta = @Dv_Conta")
        cSQL.AppendLine("      ,Cd_CidadeNaturalidade = @Cd_CidadeNaturalidade")
        cSQL.AppendLine("      ,Cd_Funcao = @Cd_Funcao")
        cSQL.AppendLine("      ,Cd_HorarioTrabalho = @Cd_HorarioTrabalho")
        cSQL.AppendLine("      ,Cd_TipoEstadoCivil = @Cd_TipoEstadoCivil")
        cSQL.AppendLine("      ,Cd_UFNaturalidade = @Cd_UFNaturalidade")
        cSQL.AppendLine("      ,Dt_Admissao = @Dt_Admissao")
        cSQL.AppendLine("      ,Dt_Demissao = @Dt_Demissao")
        cSQL.AppendLine("      ,Fl_PermitirDigNumCracha = @Fl_PermitirDigNumCracha")
        cSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        cSQL.AppendLine("      ,Nm_CatCNH = @Nm_CatCNH")
        cSQL.AppendLine("      ,Nm_CategoriaCertAlistamento = @Nm_CategoriaCertAlistamento")
        cSQL.AppendLine("      ,Nm_CertAlistamento = @Nm_CertAlistamento")
        cSQL.AppendLine("      ,Nm_CNH = @Nm_CNH")
        cSQL.AppendLine("      ,Nm_Conjuge = @Nm_Conjuge")
        cSQL.AppendLine("      ,Nm_CTPS = @Nm_CTPS")
        cSQL.AppendLine("      ,Nm_SerieCertAlistamento = @Nm_SerieCertAlistamento")
        cSQL.AppendLine("      ,Nm_SerieCTPS = @Nm_SerieCTPS")
        cSQL.AppendLine("      ,No_PisPasep = @No_PisPasep")
        cSQL.AppendLine("      ,No_SecaoEleitoral = @No_SecaoEleitoral")
        cSQL.AppendLine("      ,No_TituloEleitor = @No_TituloEleitor")
        cSQL.AppendLine("      ,No_ZonaEleitoral = @No_ZonaEleitoral")
        cSQL.AppendLine("      ,Qt_DepMenor14Anos = @Qt_DepMenor14Anos")
        cSQL.AppendLine("      ,Qt_HorasBancoHoras = @Qt_HorasBancoHoras")
        cSQL.AppendLine("      ,Tp_GrauInstrucao = @Tp_GrauInstrucao")
        cSQL.AppendLine("      ,Tp_Nacionalidade = @Tp_Nacionalidade")
        cSQL.AppendLine("      ,Tp_OptanteValeTransporte = @Tp_OptanteValeTransporte")
        cSQL.AppendLine("      ,Tp_Sexo = @Tp_Sexo")
        cSQL.AppendLine("      ,No_Cor =@No_Cor")
        ' The row is matched on both keys together. If either key differs from the stored pair, no
        ' row is affected and no error is raised, so only the affected-row count shows that
        ' nothing was updated.
        cSQL.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        cSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return cSQL.ToString()
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        ' Deletes only the Funcionario row for the key pair and leaves the Pessoa row that shares
        ' its code, which _consultarPessoaSQLDelete removes separately. As with the update, a key
        ' pair that matches nothing deletes nothing and raises no error.
        Dim cSQL As New System.Text.StringBuilder

        cSQL.AppendLine("DELETE ")
        cSQL.AppendLine("FROM   Funcionario")
        cSQL.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        cSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return cSQL.ToString()
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Stamps one Pessoa row by storing a BINARY_CHECKSUM over a fixed literal and four of its
        ' columns: Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal and Nm_Pessoa. The server computes the
        ' value from the row as it stands, so this must run after any insert or update that sets
        ' those columns. Otherwise the stored value describes the old data and
        ' _selectValidarCheckSumDeRegistroPAFSQL reports a difference. Changes to other Pessoa
        ' columns do not affect it.
        Dim cSQL As New System.Text.StringBuilder
        cSQL.AppendLine("Update Pessoa")
        ' The literal must stay exactly the same as the one in
        ' _selectValidarCheckSumDeRegistroPAFSQL, and the columns must stay in the same order,
        ' because BINARY_CHECKSUM depends on both. Changing one statement without the other makes
        ' every stamped row fail validation.
        cSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal, Nm_Pessoa)")
        cSQL.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")
        Return cSQL.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' Stores the current number of Pessoa rows in the CheckSumTabela row named 'Pessoa'; with
        ' 120 Pessoa rows, No_CheckSum becomes 120. It is a row count, not a content hash, so
        ' edits to existing rows leave it unchanged and only inserts and deletes move it. It must
        ' run after those for _selectValidarCheckSumDeTabelaPAFSQL to report zero. If no 'Pessoa'
        ' row exists in CheckSumTabela, no row is updated and none is created.
        Dim cSQL As New System.Text.StringBuilder
        cSQL.AppendLine("UPDATE CheckSumTabela")
        cSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Pessoa),0) FROM Pessoa)")
        cSQL.AppendLine("WHERE  Nm_Tabela = 'Pessoa'")
        Return cSQL.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim cSQL As New System.Text.StringBuilder
        ' Returns one row whose Qt_DiferencaCheckSum is the live Pessoa count minus the stored
        ' count. For example, 120 rows against a stored 118 gives 2, and one row deleted since the
        ' last stamp gives -1, while zero means the count still agrees. If CheckSumTabela has no
        ' 'Pessoa' row, the subquery yields NULL and so does the difference. If it has more than
        ' one, SQL Server raises an error because the subquery must return a single value.
        cSQL.AppendLine("SELECT ABS(IsNull(Count(Cd_Pessoa),0)) - ABS((SELECT CheckSumTabela.No_CheckSum")
        cSQL.AppendLine("                                              FROM   CheckSumTabela")
        cSQL.AppendLine("                                              WHERE  CheckSumTabela.Nm_Tabela = 'Pessoa')) As Qt_DiferencaCheckSum")
        cSQL.AppendLine("FROM Pessoa")
        Return cSQL.ToString
    End Function


    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim cSQL As New System.Text.StringBuilder
        ' Recomputes the checksum from the same literal and columns as
        ' _selectUpDateCheckSumDeRegistroPAFSQL and subtracts it from the stored value, after
        ' taking the absolute value of each. Zero means the magnitudes agree: stored 5000 against
        ' a recomputed 5000 gives 0, and a later name change that recomputes to 7000 gives -2000.
        ' A row that was never stamped has NULL stored, which is read as 0, so the result is minus
        ' the recomputed magnitude. No row comes back when Cd_Pessoa matches nothing.
        cSQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal, Nm_Pessoa)) As Qt_DiferencaCheckSum")
        cSQL.AppendLine("FROM   Pessoa")
        cSQL.AppendLine("WHERE  Cd_Pessoa =@Cd_Pessoa")
        Return cSQL.ToString
    End Function

    Friend Shared Function _consultarFuncionarioAbastecimentoSQL() As String
        ' Lists employees who have at least one Abastecimento row with the same Cd_PessoaUsuaria
        ' and with Cd_FuncionarioAbasteceu equal to their code. An employee with several such rows
        ' would appear several times after the join, and Select Distinct collapses these rows to
        ' one per code and name. Rows with a Dt_Demissao value are left out. The statement takes
        ' no parameters.
        Dim cSQL As New System.Text.StringBuilder

        cSQL.AppendLine("Select Distinct")
        cSQL.AppendLine("       Funcionario.Cd_Funcionario,")
        cSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario")
        cSQL.AppendLine("From   Funcionario")
        cSQL.AppendLine("       INNER JOIN Abastecimento On Abastecimento.Cd_PessoaUsuaria = Funcionario.Cd_PessoaUsuaria")
        cSQL.AppendLine("                                And Abastecimento.Cd_FuncionarioAbasteceu   = Funcionario.Cd_Funcionario")
        cSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Funcionario.Cd_Funcionario")
        ' This LEFT JOIN neither filters rows nor adds output columns, so it never removes an
        ' employee from the list, and the DISTINCT folds away any extra matches it produces.
        cSQL.AppendLine("       LEFT JOIN CartaoRfId On CartaoRfId.Cd_PessoaUsuaria = Funcionario.Cd_PessoaUsuaria")
        cSQL.AppendLine("                             And CartaoRfId.Cd_Funcionario  = Funcionario.Cd_Funcionario")
        cSQL.AppendLine("Where  Funcionario.Dt_Demissao Is Null")
        ' Nm_Funcionario is the select-list alias of Pessoa.Nm_Pessoa. ORDER BY may refer to that
        ' alias, so the list is sorted by person name.
        cSQL.AppendLine("ORDER BY Nm_Funcionario")
        Return cSQL.ToString

    End Function

    Friend Shared Function _obterPessoaSQL(ByRef CdPessoa As Integer) As String
        ' Reads Pessoa rows with state, city and neighbourhood names for both addresses, plus two
        ' e-mail columns from Cliente, matched on Cd_Cliente = Cd_Pessoa; a person with no Cliente
        ' row still comes back with those two columns NULL. CdPessoa 0 writes no WHERE and returns
        ' every person. The No_CheckSum here hashes a larger FROM clause, which includes
        ' TipoLogradouro and Cliente, so it cannot be compared with the employee reads' checksum.
        Dim cSQL As New System.Text.StringBuilder()

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       Pessoa.Cd_Pessoa,")
        cSQL.AppendLine("       Pessoa.Cd_Bairro,")
        cSQL.AppendLine("       Pessoa.Cd_BairroCob,")
        cSQL.AppendLine("       Pessoa.Cd_CgcCpf,")
        cSQL.AppendLine("       Pessoa.Cd_Cidade,")
        cSQL.AppendLine("       Pessoa.Cd_CidadeCob,")
        cSQL.AppendLine("       Pessoa.Cd_Ep,")
        cSQL.AppendLine("       Pessoa.Cd_EpCob,")
        cSQL.AppendLine("       Pessoa.Cd_IEstRg,")
        cSQL.AppendLine("       Pessoa.Cd_IMunicipal,")
        cSQL.AppendLine("       Pessoa.Cd_TipoLogradouro,")
        cSQL.AppendLine("       Pessoa.Cd_TipoLogradouroCob,")
        cSQL.AppendLine("       Pessoa.Cd_Telefone,")
        cSQL.AppendLine("       Pessoa.Cd_UF,")
        cSQL.AppendLine("       Pessoa.Cd_UfCob,")
        cSQL.AppendLine("       Pessoa.Ds_Complemento,")
        cSQL.AppendLine("       Pessoa.Ds_ComplementoCob,")
        cSQL.AppendLine("       Pessoa.Dt_FundNasc,")
        cSQL.AppendLine("       Pessoa.Dt_Inclusao,")
        cSQL.AppendLine("       Pessoa.Fl_IssRetido,")
        cSQL.AppendLine("       Pessoa.Ic_Sincronizado,")
        cSQL.AppendLine("       Pessoa.Nm_Fantasia,")
        cSQL.AppendLine("       Pessoa.Nm_Filiacao,")
        ' This result returns the name only under the alias Nm_Funcionario, with no column named
        ' Nm_Pessoa, so readers of this result must use the alias.
        cSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        cSQL.AppendLine("       Pessoa.No_ChecksumPAF,")
        cSQL.AppendLine("       Pessoa.No_Imovel,")
        cSQL.AppendLine("       Pessoa.No_ImovelCob,")
        cSQL.AppendLine("       Pessoa.No_TipoPessoa,")
        cSQL.AppendLine("       Pessoa.Ds_PontoDeReferencia,")

        ' Turns No_TipoPessoa into a label: 0, 1, 2 and 3 each give a text, and any other value,
        ' including NULL, falls through to the Else and yields an empty string. Example:
        ' No_TipoPessoa 2 returns 'JURIDICA'.
        cSQL.AppendLine("       Case No_TipoPessoa When 0 Then 'NENHUM' When 1 Then 'FISICA' When 2 Then 'JURIDICA' When 1 Then 'FISICA' When 3 Then 'PRODUTORRURAL' Else '' End As Ds_TipoPessoa,")

        cSQL.AppendLine("       UF.Ds_SiglaUF,")
        cSQL.AppendLine("       UFCob.Ds_SiglaUF As Ds_SiglaUFCob,")
        cSQL.AppendLine("       Cidade.Nm_Cidade,")
        cSQL.AppendLine("       CidadeCob.Nm_Cidade As Nm_CidadeCob,")
        cSQL.AppendLine("       Pessoa.Nm_Logradouro,")
        cSQL.AppendLine("       Pessoa.Nm_LogradouroCob,")
        cSQL.AppendLine("       Bairro.Nm_Bairro,")
        cSQL.AppendLine("       BairroCob.Nm_Bairro As Nm_BairroCob,")
        cSQL.AppendLine("       Cliente.Nm_EMailContasPagar As Nm_EMailContasPagar,")
        cSQL.AppendLine("       Cliente.Ds_EMail As Ds_EMailCliente,")
        cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cSQL.AppendLine("FROM   Pessoa")
        cSQL.AppendLine("       LEFT JOIN UF On UF.Cd_UF = Pessoa.Cd_UF")
        cSQL.AppendLine("       LEFT JOIN UF As UFCob On UFCob.Cd_UF =Pessoa.Cd_UFCob")
        cSQL.AppendLine("       LEFT JOIN Cidade On Cidade.Cd_Cidade = Pessoa.Cd_Cidade")
        cSQL.AppendLine("       LEFT JOIN Cidade As CidadeCob On CidadeCob.Cd_Cidade = Pessoa.Cd_CidadeCob")
        cSQL.AppendLine("       LEFT JOIN TipoLogradouro On TipoLogradouro.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouro")
        cSQL.AppendLine("       LEFT JOIN TipoLogradouro As TipoLogradouroCob On TipoLogradouroCob.Cd_TipoLogradouro = Pessoa.Cd_TipoLogradouroCob")
        cSQL.AppendLine("       LEFT JOIN Bairro On Bairro.Cd_Bairro = Pessoa.Cd_Bairro")
        cSQL.AppendLine("       LEFT JOIN Bairro As BairroCob  On BairroCob.Cd_Bairro = Pessoa.Cd_BairroCob")
        cSQL.AppendLine("       LEFT JOIN Cliente On Cliente.Cd_Cliente = Pessoa.Cd_Pessoa")


        Dim bTemWhere As Boolean

        ' The placeholder here is @CdPessoa, without an underscore, unlike the @Cd_Pessoa used by
        ' the Pessoa insert, update, delete and checksum statements, so the caller must bind the
        ' spelling that matches.
        If CdPessoa <> 0 Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If


        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Faz a inclusão na tabela Pessoa
    ''' </summary>
    Friend Shared Function _consultarPessoaSQLInsert() As String
        ' Inserts one Pessoa row with Cd_Pessoa supplied by the caller, since nothing here
        ' generates it; _consultarSQLSelectIdentificador is the statement in this class whose
        ' counter is named after that column. No_ChecksumPAF is written from a parameter, so it
        ' holds whatever the caller sends until _selectUpDateCheckSumDeRegistroPAFSQL recomputes
        ' it on the server. The column and VALUES lists pair up by position.
        Dim cSQL As New System.Text.StringBuilder


        cSQL.AppendLine("INSERT INTO Pessoa")
        cSQL.AppendLine("           (Cd_Pessoa")
        cSQL.AppendLine("           ,Cd_Bairro")
        cSQL.AppendLine("           ,Cd_BairroCob")
        cSQL.AppendLine("           ,Cd_CgcCpf")
        cSQL.AppendLine("           ,Cd_Cidade")
        cSQL.AppendLine("           ,Cd_CidadeCob")
        cSQL.AppendLine("           ,Cd_Ep")
        cSQL.AppendLine("           ,Cd_EpCob")
        cSQL.AppendLine("           ,Cd_IEstRg")
        cSQL.AppendLine("           ,Cd_IMunicipal")
        cSQL.AppendLine("           ,Cd_TipoLogradouro")
        cSQL.AppendLine("           ,Cd_TipoLogradouroCob")
        cSQL.AppendLine("           ,Cd_Telefone")
        cSQL.AppendLine("           ,Cd_UF")
        cSQL.AppendLine("           ,Cd_UfCob")
        cSQL.AppendLine("           ,Ds_Complemento")
        cSQL.AppendLine("           ,Ds_ComplementoCob")
        cSQL.AppendLine("           ,Dt_FundNasc")
        cSQL.AppendLine("           ,Dt_Inclusao")
        cSQL.AppendLine("           ,Fl_IssRetido")
        cSQL.AppendLine("           ,Ic_Sincronizado")
        cSQL.AppendLine("           ,Nm_Fantasia")
        cSQL.AppendLine("           ,Nm_Filiacao")
        cSQL.AppendLine("           ,Nm_Pessoa")
        cSQL.AppendLine("           ,No_ChecksumPAF")
        cSQL.AppendLine("           ,No_Imovel")
        cSQL.AppendLine("           ,No_ImovelCob")
        cSQL.AppendLine("           ,No_TipoPessoa")
        cSQL.AppendLine("           ,Nm_Logradouro")
        cSQL.AppendLine("           ,Nm_LogradouroCob")
        cSQL.AppendLine("           ,Ds_PontoDeReferencia)")
        cSQL.AppendLine("VALUES")
        cSQL.AppendLine("           (@Cd_Pessoa")
        cSQL.AppendLine("           ,@Cd_Bairro")
        cSQL.AppendLine("           ,@Cd_BairroCob")
        cSQL.AppendLine("           ,@Cd_CgcCpf")
        cSQL.AppendLine("           ,@Cd_Cidade")
        cSQL.AppendLine("           ,@Cd_CidadeCob")
        cSQL.AppendLine("           ,@Cd_Ep")
        cSQL.AppendLine("           ,@Cd_EpCob")
        cSQL.AppendLine("           ,@Cd_IEstRg")
        cSQL.AppendLine("           ,@Cd_IMunicipal")
        cSQL.AppendLine("           ,@Cd_TipoLogradouro")
        cSQL.AppendLine("           ,@Cd_TipoLogradouroCob")
        cSQL.AppendLine("           ,@Cd_Telefone")
        cSQL.AppendLine("           ,@Cd_UF")
        cSQL.AppendLine("           ,@Cd_UfCob")
        cSQL.AppendLine("           ,@Ds_Complemento")
        cSQL.AppendLine("           ,@Ds_ComplementoCob")
        cSQL.AppendLine("           ,@Dt_FundNasc")
        cSQL.AppendLine("           ,@Dt_Inclusao")
        cSQL.AppendLine("           ,@Fl_IssRetido")
        cSQL.AppendLine("           ,@Ic_Sincronizado")
        cSQL.AppendLine("           ,@Nm_Fantasia")
        cSQL.AppendLine("           ,@Nm_Filiacao")
        cSQL.AppendLine("           ,@Nm_Pessoa")
        cSQL.AppendLine("           ,@No_ChecksumPAF")
        cSQL.AppendLine("           ,@No_Imovel")
        cSQL.AppendLine("           ,@No_ImovelCob")
        cSQL.AppendLine("           ,@No_TipoPessoa")
        cSQL.AppendLine("           ,@Nm_Logradouro")
        cSQL.AppendLine("           ,@Nm_LogradouroCob")
        cSQL.AppendLine("           ,@Ds_PontoDeReferencia)")

        Return cSQL.ToString
    End Function

    Friend Shared Function _consultarPessoaSQLUpdate() As String
        ' Rewrites every column except Cd_Pessoa, including Dt_Inclusao and No_ChecksumPAF, so the
        ' caller must resend their stored values or they are replaced. A changed Cd_CgcCpf,
        ' Cd_IEstRg, Cd_IMunicipal or Nm_Pessoa leaves the record checksum stale until
        ' _selectUpDateCheckSumDeRegistroPAFSQL runs afterwards. When Cd_Pessoa matches nothing,
        ' no row is affected and no error is raised.
        Dim cSQL As New System.Text.StringBuilder

        cSQL.AppendLine("Update Pessoa")
        cSQL.AppendLine("SET    Cd_Bairro = @Cd_Bairro")
        cSQL.AppendLine("      ,Cd_BairroCob = @Cd_BairroCob")
        cSQL.AppendLine("      ,Cd_CgcCpf = @Cd_CgcCpf")
        cSQL.AppendLine("      ,Cd_Cidade = @Cd_Cidade")
        cSQL.AppendLine("      ,Cd_CidadeCob = @Cd_CidadeCob")
        cSQL.AppendLine("      ,Cd_Ep = @Cd_Ep")
        cSQL.AppendLine("      ,Cd_EpCob = @Cd_EpCob")
        cSQL.AppendLine("      ,Cd_IEstRg = @Cd_IEstRg")
        cSQL.AppendLine("      ,Cd_IMunicipal = @Cd_IMunicipal")
        cSQL.AppendLine("      ,Cd_TipoLogradouro = @Cd_TipoLogradouro")
        cSQL.AppendLine("      ,Cd_TipoLogradouroCob = @Cd_TipoLogradouroCob")
        cSQL.AppendLine("      ,Cd_Telefone = @Cd_Telefone")
        cSQL.AppendLine("      ,Cd_UF = @Cd_UF")
        cSQL.AppendLine("      ,Cd_UfCob = @Cd_UfCob")
        cSQL.AppendLine("      ,Ds_Complemento = @Ds_Complemento")
        cSQL.AppendLine("      ,Ds_ComplementoCob = @Ds_ComplementoCob")
        cSQL.AppendLine("      ,Dt_FundNasc = @Dt_FundNasc")
        cSQL.AppendLine("      ,Dt_Inclusao = @Dt_Inclusao")
        cSQL.AppendLine("      ,Fl_IssRetido = @Fl_IssRetido")
        cSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        cSQL.AppendLine("      ,Nm_Fantasia = @Nm_Fantasia")
        cSQL.AppendLine("      ,Nm_Filiacao = @Nm_Filiacao")
        cSQL.AppendLine("      ,Nm_Pessoa = @Nm_Pessoa")
        cSQL.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        cSQL.AppendLine("      ,No_Imovel = @No_Imovel")
        cSQL.AppendLine("      ,No_ImovelCob = @No_ImovelCob")
        cSQL.AppendLine("      ,No_TipoPessoa = @No_TipoPessoa")
        cSQL.AppendLine("      ,Nm_Logradouro =@Nm_Logradouro")
        cSQL.AppendLine("      ,Nm_LogradouroCob =@Nm_LogradouroCob")
        cSQL.AppendLine("      ,Ds_PontoDeReferencia =@Ds_PontoDeReferencia")
        cSQL.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")
        Return cSQL.ToString()
    End Function

    Friend Shared Function _consultarPessoaSQLDelete() As String
        ' Removes only the Pessoa row. A Funcionario whose Cd_Funcionario equals that code then
        ' drops out of the INNER JOIN reads but still appears in _existeSQLSelect, until
        ' _consultarSQLDelete removes it. The count stored by _selectUpDateCheckSumDeTabelaPAFSQL
        ' stays one too high until that statement runs again.
        Dim cSQL As New System.Text.StringBuilder

        cSQL.AppendLine("DELETE ")
        cSQL.AppendLine("FROM   Pessoa")
        cSQL.AppendLine("WHERE  Cd_Pessoa = @Cd_Pessoa")

        Return cSQL.ToString()
    End Function

    Friend Shared Function _existePessoaSQLSelect(ByRef CdPessoa As Integer) As String
        ' Returns only the key column, so existence shows as whether any row comes back. CdPessoa
        ' 0 writes no WHERE and returns every Pessoa row, so testing a single person needs a
        ' non-zero code.
        Dim cSQL As New System.Text.StringBuilder
        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       Pessoa.Cd_Pessoa")
        cSQL.AppendLine("FROM   Pessoa")
        Dim bTemWhere As Boolean

        If CdPessoa <> 0 Then
            If bTemWhere = False Then
                cSQL.AppendLine("WHERE    ")
                bTemWhere = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Pessoa.Cd_Pessoa=@CdPessoa")
        End If

        Return cSQL.ToString
    End Function


#End Region 'Metodos
#End Region 'Friends 

#End Region 'Métodos Sobrecarregados


End Class
